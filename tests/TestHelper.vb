Imports System.Reflection

''' <summary>
''' Test harness: the settings file on the test database, the tests' own rows, and a run of the
''' program's main form with the test's actions done inside the print-range dialog.
''' </summary>
Public Module TestHelper

    Public Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>Three stores, a stocktake on 2026/10/31 and movements in November and December.</summary>
    Public Const BaseRows As String =
        "TRUNCATE zaiko, sitzm, urtzm, idotz, yosan, tenpo, bumon, sname, systm;" &
        "INSERT INTO systm VALUES (1, 4, 0);" &
        "INSERT INTO tenpo VALUES (1,1,'本店'),(1,2,'駅前店'),(1,3,'郊外店'),(2,1,'別会社');" &
        "INSERT INTO bumon VALUES (1,10,'衣料',0),(1,20,'委託',2);" &
        "INSERT INTO zaiko (kaisya,ymd,tenpo,bumon,kosu,dkei,ukei) VALUES (1,20261031,1,10,100,60000,100000),(1,20261031,2,10,50,30000,50000),(2,20261031,1,10,7,7,7);" &
        "INSERT INTO sitzm (kaisya,ymd,tenpo,bumon,kosu,dkei,ukei) VALUES (1,20261115,1,10,10,6000,10000),(1,20261205,1,10,40,24000,40000),(1,20261210,2,10,20,12000,20000);" &
        "INSERT INTO urtzm (kaisya,ymd,tenpo,bumon,kosu,dkei,ukei,urkei) VALUES (1,20261120,1,10,5,3000,5000,4800),(1,20261206,1,10,30,18000,30000,28000),(1,20261207,2,20,10,6000,10000,9500);" &
        "INSERT INTO idotz (kaisya,ymd,tenpo,bumon,ido_kbn,kosu,dkei,ukei) VALUES (1,20261208,1,10,1,5,3000,5000),(1,20261208,1,10,2,3,1800,3000)," &
        "(1,20261209,2,10,3,2,1200,2000),(1,20261209,2,10,4,1,600,1000),(1,20261211,1,10,5,-2,-1200,-2000),(1,20261212,1,10,6,4,2400,4000),(1,20261212,1,10,7,1,600,1000);" &
        "INSERT INTO yosan (kaisya,ym,tenpo,bumon,zaiko) VALUES (1,202612,1,10,100000),(1,202612,2,10,40000);"

    Public Sub subExec(ByVal strSQL As String)
        Using cnn As New Npgsql.NpgsqlConnection("Host=localhost;Database=mt2421_test;Username=mt2421;Password=mt2421")
            cnn.Open()
            Using cmd As New Npgsql.NpgsqlCommand(strSQL, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Writes the settings file and gives the program its objects afresh, as at a start.</summary>
    Public Sub subInit(Optional ByVal blnKeepDefinition As Boolean = False)
        subExec(BaseRows)
        Directory.CreateDirectory(Application.StartupPath & "/INI")
        If Not blnKeepDefinition Then File.Delete(Application.StartupPath & "/INI/MT2421_店舗在庫詳細表.xml")
        gobjCommDB = New ClsCommDB With {.mstrPATH = Application.StartupPath}
        gobjCommDB.Xml初期設定 = New ClsCommDB.XmlIniData With {.Xml会社 = "1", .Xml店舗 = "1", .Xml名称 = "本社", .Xml端末 = "1", .Xml担当者 = "00001",
            .Xml複数起動 = "0", .Xmlオラクル = "Host=localhost;Database=mt2421_test;Username=mt2421;Password=mt2421", .XmlCSV_READ_Last = "0",
            .XmlCSV_WRITE_PATH = Path.GetTempPath, .XmlCSV_WRITE_PATHLast = Path.GetTempPath, .XmlCSV_WRITE_Last = "0", .XmlPDF_PATH = Path.GetTempPath,
            .Xml端末Level = "0", .Xml担当Level = "0", .XmlメンテMode = "0", .Xml実行チェック = "0", .XmlSuperPassWord = "0", .XmlPrintNo = "0", .Xml検索 = "0",
            .Xml処理店舗 = "99999", .Xmlプリンター = "", .Xml週開始曜日 = "1", .XmlTotalPage = "0"}
        gobjCommDB.psb共通終了()
        gobjCommDB = New ClsCommDB
        mcnnMate = New Npgsql.NpgsqlConnection
        gobjTenpo = New ClsTenpo : gobjSNAME = New ClsSNAME : gobjSystm = New ClsSystm
        For Each strName As String In {"gobjDbnri", "gobjBunri", "gobjBumon", "gobjTanto", "gobjSiire", "gobjMaker", "gobjRegmf", "gobjClass", "gobjSyohn", "gobjKmf"}
            GetType(ModMT2421_Main).GetField(strName).SetValue(Nothing, New ClsMaster)
        Next
        gFrmMs_Get = New FrmMs_Get
        gFrm集計明細 = New Frm集計明細
        gFrmプリント範囲 = New Frmプリント範囲
        gdtbMain = New DataTable
    End Sub

    ''' <summary>
    ''' Starts the main form as Main does (Load, then Shown opens the dialog), runs the body inside
    ''' the dialog, then presses F1 there.
    ''' </summary>
    Public Sub subRun(ByVal body As Action(Of mFrmMT2421), Optional ByVal blnInit As Boolean = True)
        If blnInit Then subInit()
        Dim frm As New mFrmMT2421
        Dim exBody As Exception = Nothing
        Dim dlg As Frmプリント範囲 = gFrmプリント範囲
        AddHandler dlg.Shown, Sub()
                                  Try
                                      body(frm)
                                  Catch ex As Exception
                                      exBody = ex
                                  End Try
                                  subKey(dlg, 1)
                                  ' F1 ends the process once the dialog's loop finds no dialog left
                                  ' (Frmプリント範囲_FormClosed): a fresh one keeps the runner alive.
                                  gFrmプリント範囲 = New Frmプリント範囲
                              End Sub
        frm.Show()
        If exBody IsNot Nothing Then Throw New Exception("test body failed", exBody)
    End Sub

    ''' <summary>Presses function key n (13-24: Shift) on the print-range dialog.</summary>
    Public Sub subKey(ByVal dlg As Frmプリント範囲, ByVal n As Integer)
        fncCall(dlg, "subKey_処理", n)
    End Sub

    ''' <summary>Runs the body and answers each message box it shows with OK; returns their texts.</summary>
    Public Function fncMsgBox(ByVal body As Action) As List(Of String)
        Dim lst As New List(Of String)
        Using tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub()
                                     For Each frm As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList
                                         lst.Add(CStr(fncField(frm, "msgbox_text")))
                                         frm.Close()
                                     Next
                                 End Sub
            tmr.Start()
            body()
        End Using
        Return lst
    End Function

    Public Function fncCall(ByVal obj As Object, ByVal strName As String, ParamArray args() As Object) As Object
        Return obj.GetType.GetMethod(strName, Flags).Invoke(obj, args)
    End Function

    Public Function fncField(ByVal obj As Object, ByVal strName As String) As Object
        Return obj.GetType.GetField(strName, Flags).GetValue(obj)
    End Function

    ''' <summary>Runs the four aggregations as F5-F8 do and returns gdtbMain.</summary>
    Public Function fnc集計(ByVal frm As mFrmMT2421, ByVal intPeriod As Integer) As DataTable
        CType(GetType(Frmプリント範囲).GetField("rbn2_" & intPeriod).GetValue(gFrmプリント範囲), RadioButton).Checked = True
        gintRbnFlag2 = intPeriod
        gintRbn2_Type = intPeriod
        fncCall(frm, "subプリント実行処理")
        Return gdtbMain
    End Function

    Public Function fncRow(ByVal dtb As DataTable, ByVal intTenpo As Integer) As DataRow
        Return dtb.Rows.Find(intTenpo)
    End Function

End Module
