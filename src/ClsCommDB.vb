Imports System.IO

''' <summary>
''' 共通ＤＢクラス。初期設定ファイル、データベース接続、システム日付、メッセージ、
''' ＣＳＶ／ＰＤＦの保存ダイアログと書込みを受け持つ。
''' </summary>
Public Class ClsCommDB

    Public mstrPATH As String
    Public mcnnMate As New Npgsql.NpgsqlConnection
    Public Xml初期設定 As New XmlIniData
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String = ""
    Public mintPrintSEQ_999 As Integer

    Public mstrCSV_Write_Title As String
    Public mstrCSV_Write_Path As String
    Public mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter As String
    Public mstrCSV_Write_Filter_Chk As String
    Public mstrCSV_Write_File_Name As String
    Public mintCSV_Write_Status As Integer

    ''' <summary>
    ''' Relative to mstrPATH and starts with a backslash, so mstrPATH is expected to carry no
    ''' trailing separator; both loading and saving build the same full path from it.
    ''' </summary>
    Private mstrIni_File As String = "\INI\MT2421_初期設定.xml"
    ''' <summary>
    ''' The same encoding reads and writes the settings file and also writes every CSV file, so a
    ''' settings file saved by psb共通終了 is read back unchanged by pfc共通開始.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlIniData))

    '**初期設定項目（全て文字列）***************************************************************
    Public Class XmlIniData
        Public Xml会社, Xml店舗, Xml名称, Xml端末, Xml端末名称, Xml担当者, Xml複数起動, Xmlオラクル As String
        Public XmlCSV_READ_PATH, XmlCSV_READ_PATHLast, XmlCSV_READ_Last As String
        Public XmlCSV_WRITE_PATH, XmlCSV_WRITE_PATHLast, XmlCSV_WRITE_Last As String
        Public XmlEXCEL_PATH, XmlPDF_PATH, XmlLOG_PATH, XmlLOG As String
        Public Xml端末Level, Xml担当Level, XmlメンテMode, Xml実行チェック, XmlSuperPassWord, XmlPrintNo As String
        Public Xml検索, Xml処理店舗, Xmlプリンター, Xml週開始曜日, XmlTotalPage As String
    End Class

    ''' <summary>初期設定ファイルを読む。読めない場合は False。</summary>
    Public Function pfc共通開始(ByVal obj As Object) As Boolean
        ' Any failure, such as a missing file or malformed XML, yields False. Xml初期設定 is replaced
        ' only after a successful deserialize, so on failure it keeps its previous contents.
        Try
            Using sr As New StreamReader(mstrPATH & mstrIni_File, Shift_JIS)
                Xml初期設定 = CType(serializer.Deserialize(sr), XmlIniData)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>初期設定を書き戻す。</summary>
    Public Sub psb共通終了()
        ' Overwrites the whole settings file with the current Xml初期設定. Unlike loading, errors here
        ' are not caught and reach the caller.
        Using sw As New StreamWriter(mstrPATH & mstrIni_File, False, Shift_JIS)
            serializer.Serialize(sw, Xml初期設定)
        End Using
    End Sub

    Public Function pfcDBOpen() As Boolean
        Try
            ' The connection string comes from the Xmlオラクル setting, so pfc共通開始 must have loaded
            ' the settings first. Any error while building or opening the connection returns
            ' False.
            mcnnMate = New Npgsql.NpgsqlConnection(Xml初期設定.Xmlオラクル)
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub pfcGetSysdate()
        ' The timestamp comes from the database server's clock as a 14-digit yyyyMMddHH24MISS
        ' string, not from the client's clock, and mcnnMate must already be open.
        Using cmd As New Npgsql.NpgsqlCommand("SELECT TO_CHAR(LOCALTIMESTAMP, 'YYYYMMDDHH24MISS')", mcnnMate)
            Dim strNow As String = CStr(cmd.ExecuteScalar())
            mintSYSDATE = CInt(strNow.Substring(0, 8))
            ' The last six digits become an integer, so leading zeros are lost: a time of 093005
            ' is stored as 93005.
            mintSYSDATE_Time = CInt(strNow.Substring(8))
        End Using
    End Sub

    ''' <summary>メッセージ intFrom を mstrMsg_1 へ取得する。</summary>
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        ' Only the first column of the first matching row is read. With no match it returns False
        ' and mstrMsg_1 keeps its previous text.
        Using cmd As New Npgsql.NpgsqlCommand("SELECT MSG_1 FROM MSG WHERE MSG_NO = @MSG_NO", mcnnMate)
            cmd.Parameters.AddWithValue("MSG_NO", intFrom)
            Dim obj As Object = cmd.ExecuteScalar()
            If obj Is Nothing Then Return False
            mstrMsg_1 = CStr(obj)
            Return True
        End Using
    End Function

    '**書出しファイル選択  0:ＯＫ 1:キャンセル 2:エラー***************************************
    Public Sub pfcCSV_Write_Main()
        Try
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = mstrCSV_Write_Path
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                ' Cancelling sets status 1 and leaves mstrCSV_Write_File_Name and
                ' mstrCSV_Write_Path unchanged.
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 1
                    Return
                End If
                mstrCSV_Write_File_Name = dlg.FileName
                ' The extension check ignores case. With Filter_Chk ".csv", a typed "data" becomes
                ' "data.csv", while "DATA.CSV" is kept as is.
                If Not mstrCSV_Write_File_Name.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) Then
                    mstrCSV_Write_File_Name = mstrCSV_Write_File_Name & mstrCSV_Write_Filter_Chk
                End If
                ' The chosen folder is stored back so the next call opens the dialog there.
                mstrCSV_Write_Path = Path.GetDirectoryName(mstrCSV_Write_File_Name)
                mintCSV_Write_Status = 0
            End Using
        Catch ex As Exception
            ' Any exception, including one thrown while showing the dialog, is reported as status
            ' 2.
            mintCSV_Write_Status = 2
        End Try
    End Sub

    ''' <summary>Shift_JIS で書込む。blnAppend False は新規作成でそのまま、True は追記して改行。書けない時は False。</summary>
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strText As String) As Boolean
        Try
            ' mstrCSV_Write_File_Name must come from a successful pfcCSV_Write_Main. Only IO and
            ' access errors return False; other exceptions propagate to the caller.
            Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                sw.Write(strText)
                ' Only appending calls add CRLF, so after a first non-appending write, each later
                ' appended call ends its text with a line break.
                If blnAppend Then sw.Write(vbCrLf)
            End Using
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return False
        End Try
    End Function

End Class
