Imports System.IO

''' <summary>
''' 設定画面（Shift＋F5）。帳票のプリンターを選び、ＯＫで画面定義ファイルの Xmlプリンター、
''' gstrPrinterNm、ヘッダーのプリンター欄へ入れる。
''' </summary>
Public Class FrmMT2421_設定
    Inherits Form

    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Reads and writes the screen definition file, not the common settings file.
    ''' </summary>
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(mFrmMT2421.XmlData))
    Private mcmbPrinter As New ComboBox With {.Location = New Point(100, 16), .Size = New Size(260, 24), .DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents btnOK As New Button With {.Text = "ＯＫ", .Location = New Point(196, 56), .Size = New Size(80, 30)}
    ''' <summary>
    ''' Cancel closes through its DialogResult without touching the file or globals.
    ''' </summary>
    Private btnCancel As New Button With {.Text = "キャンセル", .Location = New Point(280, 56), .Size = New Size(80, 30), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = gstrPGMID & " 設定"
        Me.ClientSize = New Size(372, 96)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Controls.AddRange(New Control() {New Label With {.Text = "プリンター", .Location = New Point(12, 20), .AutoSize = True}, mcmbPrinter, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        For Each strPrinter As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            mcmbPrinter.Items.Add(strPrinter)
        Next
        ' If the current printer is not installed, nothing is selected, and OK does nothing until
        ' one is chosen.
        mcmbPrinter.SelectedItem = gstrPrinterNm
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If mcmbPrinter.SelectedItem Is Nothing Then Return
        Dim strFile As String = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        Dim udtXml As mFrmMT2421.XmlData
        ' The whole definition is read, only Xmlプリンター is changed, and the whole file is written
        ' back, so all other settings are kept.
        Using sr As New StreamReader(strFile, Shift_JIS)
            udtXml = CType(serializer.Deserialize(sr), mFrmMT2421.XmlData)
        End Using
        udtXml.Xmlプリンター = CStr(mcmbPrinter.SelectedItem)
        Using sw As New StreamWriter(strFile, False, Shift_JIS)
            serializer.Serialize(sw, udtXml)
        End Using
        gstrPrinterNm = udtXml.Xmlプリンター
        ' Slot 11 of the header is the printer field; mcntHP_Disp is needed to redraw it.
        gFrmプリント範囲.CntHP.mcntHP_NAME(11) = gstrPrinterNm
        gFrmプリント範囲.CntHP.mcntHP_Disp()
        Me.Close()
    End Sub
End Class
