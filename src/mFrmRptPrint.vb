''' <summary>
''' 帳票ビューアー。RptMT2421_Out を作って流し、gintPrintType で 1 表示、2 印字
''' （gstrPrinterNm、空白なら gstrIniプリンター、共に空白なら既定のプリンター）、3 ＰＤＦ書出し（書けない時はメッセージ 20）。
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    Private mViewer As New DataDynamics.ActiveReports.Viewer With {.Dock = DockStyle.Fill}
    Private mrpt As RptMT2421_Out

    Public Sub New()
        Me.Text = gstrPGMID & " " & gHeaderTitle
        Me.Bounds = Screen.PrimaryScreen.WorkingArea
        Me.WindowState = FormWindowState.Maximized
        Me.KeyPreview = True
        Me.Controls.Add(mViewer)
    End Sub

    ''' <summary>Esc で閉じて範囲画面へ戻る。</summary>
    Private Sub mFrmRptPrint_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        ' A new report is built and run on every show, before the output type is chosen.
        mrpt = New RptMT2421_Out
        mrpt.Run()
        Select Case gintPrintType
            Case 1
                mViewer.Document = mrpt.Document
            Case 2
                mrpt.Document.Print(If(gstrPrinterNm <> "", gstrPrinterNm, gstrIniプリンター))
                ' Print and PDF close the form straight away; only the view mode stays open until
                ' Esc.
                Me.Close()
            Case 3
                Dim objPdf As New DataDynamics.ActiveReports.Export.Pdf.PdfExport
                Try
                    ' Written to the same path held for CSV output.
                    objPdf.Export(mrpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    ' 書けないファイルは書込みエラー（ＣＳＶと同じメッセージ 20）。
                    If gobjCommDB.FncGET_MSG(20, 20) = True Then MsgBox(gobjCommDB.mstrMsg_1)
                End Try
                Me.Close()
        End Select
    End Sub
End Class
