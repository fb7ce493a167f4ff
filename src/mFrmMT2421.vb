' Runs a store-level stock report. Load opens or reuses the shared database connection and hands
' it to the global master objects, then loads the screen definition XML, writing a default one if
' none exists, and unpacks its comma-separated lines into the global item, check box, radio and
' header arrays. Shown passes those arrays to gFrmプリント範囲 and shows it modally; the dialog reports
' function keys back through gFrmプリント範囲_Out. A run (subプリント実行処理) fixes the date range, then drives
' gFrm集計明細 through up to four aggregation passes, each folding its output rows into gdtbMain keyed
' by TENPO, with 99999 as the all-store total row. The sorted table then goes to mFrmRptPrint with
' gintPrintType 1, 2 or 3, or is written to CSV; when this form closes, session values go back
' into the settings object and the shared objects are released.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Data
Imports DataDynamics.ActiveReports

Public Class mFrmMT2421

    '------------------------------<<変更履歴>>-------------------------------
    '管理Ｎｏ  日付      ｱｲｺﾑ  内容
    '20100922 20100916  在庫  スタンバイ
    '--------------------------------------------------------------Ver3.09----
    '20120720 20120709  在庫  集計処理変更、在庫種類、自社区分(2)=1面の場合は前月末の在庫／それ以外は直近の棚卸日
    '--------------------------------------------------------------Ver3.22----
    '20160818 20160815  在庫  在庫ロスに値引ロス額を加算する。ZZ検収区分=0 AND ZZ委託区分=0 AND Z自社区分(2)=2
    '--------------------------------------------------------------Ver5.00----
    '20170912    オラクル 12C対応

    Private mblnDBOpen As Boolean
    ''' <summary>
    ''' Relative path of the screen definition file. subXml_画面定義_Read prefixes it with gstrAPL_PATH,
    ''' and the leading backslash supplies the separator because Application.StartupPath has no
    ''' trailing one.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\MT2421_店舗在庫詳細表.xml"
    ''' <summary>
    ''' Full path built in subXml_画面定義_Read. subXML_NoFile writes to this same path, so that method
    ''' must only run after this field has been set.
    ''' </summary>
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' The same Shift_JIS encoding is used to read and to write the definition file, so a file
    ''' written by subXML_NoFile reads back with the same Japanese text.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Holds the raw definition lines, either as read or as defaulted. subXml_to_項目Data splits them
    ''' into the global arrays, and Shown reads Xmlプリンター directly from here.
    ''' </summary>
    Public mXml画面定義 As XmlData = New XmlData
    ''' <summary>
    ''' One serializer for XmlData serves both Deserialize in subXml_画面定義_Read and Serialize in
    ''' subXML_NoFile. It maps each public field of XmlData to an XML element of the same name.
    ''' </summary>
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlData))

    ''' <summary>
    ''' Total number of output rows returned by all aggregation passes of the current run.
    ''' subプリント実行処理 resets it to 0 at the start and again when any pass is cancelled, and
    ''' gFrmプリント範囲_Out only produces output while it is above 0.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0

    Private mTxtBox As NnsTextBox.NnsTextBox
    Private mintTag As Integer
    ''' <summary>
    ''' Raw command line, captured in Load before the definition file is parsed; subXml_to_項目Data
    ''' splits it on commas into gudtCommandData.
    ''' </summary>
    Private mstrCommand As String

    ''' <summary>
    ''' Start of the aggregation period as a number: text yyyy/mm/dd with the slashes removed
    ''' becomes yyyymmdd. subプリント実行処理 sets it from the radio selection.
    ''' </summary>
    Private mlngDate_S As Long
    ''' <summary>
    ''' The budget pass uses only this end value, as both From and To. The opening stock pass uses
    ''' only mlngDate_S, and the two period passes use both values.
    ''' </summary>
    Private mlngDate_E As Long

    '**帳票定義項目セット***************************************************************************************
    Public Structure XmlData
        ''' <summary>
        ''' Each field carries one whole comma-separated definition line as text. XmlSerializer
        ''' names the XML elements after these fields, so renaming a field leaves it unfilled when
        ''' an existing definition file is read.
        ''' </summary>
        Public Xml名称 As String
        Public Xmlタイトル As String
        Public Xml店舗 As String
        Public Xml年月 As String
        Public Xml日付 As String
        Public Xml大分類 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String
        Public Xmlクラス As String
        Public Xml委託 As String
        Public Xmlレポート As String
        Public Xmlレジ As String
        Public Xml品番 As String
        Public Xmlカラー As String
        Public Xmlサイズ As String
        Public Xml季節 As String
        Public Xml年月日 As String
        Public Xml年月日２ As String
        Public Xml年月日３ As String
        Public Xml年月日４ As String
        Public Xmlラジオ3 As String
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String
        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        ''' <summary>
        ''' Headers A to D become gudt帳票ヘッダー項目Data(1) to (4). fncCSV_Write_Title takes its first two
        ''' column names from B and all the others from A.
        ''' </summary>
        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String
        ''' <summary>
        ''' Optional printer name. When it is not blank, Shown puts it into header slot 11;
        ''' subXml_to_項目Data copies it into gstrPrinterNm either way.
        ''' </summary>
        Public Xmlプリンター As String
    End Structure


    '---------------------------------------------------------------------------------------------------------
    '   Main処理
    '---------------------------------------------------------------------------------------------------------
    Public Shared Sub Main()
        ' Application.Run keeps the process in the message loop until this form closes. The form
        ' closes itself right after gFrmプリント範囲 is dismissed.
        Application.Run(New mFrmMT2421)
    End Sub

    ''' <summary>
    ''' Writes session values back before the shared objects are released. The order matters:
    ''' psb共通終了 runs with whatever Xml初期設定 holds at that moment, and the globals are set to Nothing
    ''' only afterwards.
    ''' </summary>
    Private Sub mFrmMT2421_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        '初期設定項目をＩＮＩファイルへ書き出し
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        ' The operator number is stored as five digits, so 42 becomes "00042". The level is stored
        ' as a single digit through the "0" format.
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        ' Holds the folder of the last successful CSV write. subＣＳＶ書出処理 updates it only after the
        ' title, the header and every data row were written.
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        gobjCommDB.psb共通終了()

        ' mblnDBOpen is True only when Load opened the connection itself. A connection that was
        ' already open on entry is left open for its owner.
        If mblnDBOpen = True Then
            gobjCommDB.mcnnMate.Close()
        End If

        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjDbnri = Nothing
        gobjBunri = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSiire = Nothing
        gobjMaker = Nothing
        gobjRegmf = Nothing
        gobjSystm = Nothing
        gobjClass = Nothing
        gobjSNAME = Nothing

        gFrmMs_Get = Nothing
        gFrm集計明細 = Nothing
        gFrmプリント範囲 = Nothing

    End Sub

    '---------------------------------------------------------------------------------------------------------
    '   フォームロード
    '---------------------------------------------------------------------------------------------------------
    Private Sub mFrmMT2421_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '専用プロパティセット
        gstrVER = "Ver " & Me.ProductVersion      'プログラムバージョン
        ' StartupPath is the base for the definition file path and for gobjCommDB.mstrPATH.
        ' mstrPATH is set first so that it is in place when pfc共通開始 runs.
        gstrAPL_PATH = Application.StartupPath      'アプリケーションパス

        gobjCommDB.mstrPATH = gstrAPL_PATH

        ' On failure, End stops the process at once. End does not raise FormClosed, so no settings
        ' are written back and no objects are released.
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        '*** 以下は呼び出し元がある場合は不要と思われる ***************************************************************************************
        '===== オラクルオープン(start) ==================================================================================================
        If mcnnMate.State = ConnectionState.Closed Then
            ' A closed mcnnMate means no caller supplied a connection, so this form opens its own
            ' and marks itself as the owner. An open connection is reused and is not closed in
            ' FormClosed.
            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            Else
                mcnnMate = gobjCommDB.mcnnMate
                mblnDBOpen = True
            End If
        Else
            ' Reuse path: the already open module-level connection becomes gobjCommDB's
            ' connection, so the assignments below still hand out a single connection object.
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If
        '===== オラクルオープン(end) ====================================================================================================

        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        ' Every master object and helper form gets the same connection object as gobjCommDB. An
        ' object added later needs this assignment too before it is used.
        gobjDbnri.mcnnMate = gobjCommDB.mcnnMate
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate
        gobjClass.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate

        gobjRegmf.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate

        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate

        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        '**メモリーテーブルへセット**************************************************************************************************************
        gobjTenpo.mobjcommDB = gobjCommDB
        ' Each master object also gets a reference to gobjCommDB, the same instance that the print
        ' range dialog receives below.
        gobjDbnri.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB

        gobjRegmf.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB

        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gobjClass.mobjcommDB = gobjCommDB
        gobjSNAME.mobjcommDB = gobjCommDB

        gFrmプリント範囲.gobjCommDB = gobjCommDB


        '**稼働開始日付／時刻取得***************************************************************************************
        '稼働開始日付／時刻取得
        Call gobjCommDB.pfcGetSysdate()
        ' pfcGetSysdate must run first; the start date and time are read from gobjCommDB only
        ' after it returns.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        '**初期設定値取得***************************************************************************************
        '初期設定値取得
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        ' Settings are copied into globals once, here. The code in this form reads the globals,
        ' and only the operator, the level and the last CSV path are written back at close.
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称

        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称

        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動

        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル

        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last

        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last

        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH

        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH

        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH

        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG

        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level

        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level

        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo

        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        ' The value 99999 here means all stores may be chosen. Any other value fixes processing to
        ' that one store, which changes the initial selection, the default check boxes, the store
        ' filter and how stores are seeded into gdtbMain.
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗

        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター

        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日

        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

        ' Defaults to 0. When fncその他名_get finds the 999/96 record, its VALUE1 replaces the
        ' default. fncCSV_Write_Item takes cost of sales as is for 0, and for any other value it
        ' subtracts ROSS from the cost first.
        gintSORI_Type = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 96

            If .fncその他名_get = True Then
                gintSORI_Type = .mudtSNAME(0).mdecVALUE1
            End If
        End With

        '2011.08.04
        gblnBumonZkubnNot2 = False
        ' Same lookup with sub code 97. VALUE1 is converted to Boolean under Option Strict Off, so
        ' any nonzero value turns the flag on. The flag makes subプリント実行処理 reset the book stock
        ' before the last pass, and makes case 4 of subMain_Update add that pass's stock figures.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 97

            If .fncその他名_get = True Then
                gblnBumonZkubnNot2 = .mudtSNAME(0).mdecVALUE1
            End If
        End With

        ' Command() returns the arguments without the program name. It must be captured before
        ' subXml_画面定義_Read, because that method's last step splits it into gudtCommandData.
        mstrCommand = Command()

        ' Fills the global definition arrays that Shown passes to gFrmプリント範囲. On a read error it
        ' closes the form instead.
        Call subXml_画面定義_Read()
        ' Message 90 closed the form, and FormClosed has released the objects used below.
        If gFrmプリント範囲 Is Nothing Then Exit Sub

        'システムマスタ情報取得
        gobjSystm.subシステム_Clear_All()
        ' The system record for the company supplies the fiscal start and the closing day.
        ' subプリント実行処理 hands both to gobj日付管理 for the month and year ranges.
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        Call gobjSystm.fncシステム_get()
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        'メインデータテーブル定義
        Call subMainDataTable_Set()

    End Sub

    ''' <summary>
    ''' Raised by gFrmプリント範囲 through the Frmプリント範囲_ShownGo event registered in Shown. With a fixed
    ''' store, the store item gets ToTxtFlag 0, so only a single store value is used, and the
    ''' year-month text is preselected.
    ''' </summary>
    Private Sub gFrmプリント範囲_ShownGo()
        '初期フォーカス設定
        If gintIni処理店舗 <> 99999 Then
            gFrmプリント範囲.gudt項目Data(1).mintToTxtFlag = 0
            gFrmプリント範囲.txt年月From.SelectAll()
        End If
    End Sub


    ''' <summary>
    ''' Runs the whole session. It wires up gFrmプリント範囲, hands it the definition arrays, builds its
    ''' header and function key bar, applies the defaults and the command argument, and then blocks
    ''' in ShowDialog until the dialog closes.
    ''' </summary>
    Private Sub FrmMT2421_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim i As Integer
        ' Load closed the form (message 90): Mono still raises Shown.
        If gFrmプリント範囲 Is Nothing Then Exit Sub
        With gFrmプリント範囲
            '開始時に処理する内容（ローカルプロシージャ）をイベントハンドラへ追加
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out

            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo


            'In用パラメーターセット
            .mstr画面定義_File = mstr画面定義_File

            ' Array assignment copies the reference, so after each assignment the dialog and this
            ' form share the same array. A change made through the dialog's field, as
            ' subCommand_処理 does, is seen in the global, and the other way round.
            ReDim .gudtCommandData(UBound(gudtCommandData) + 1)
            .gudtCommandData = gudtCommandData

            ReDim .gudtチェックボックス項目Data(UBound(gudtチェックボックス項目Data) + 1)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data

            ReDim .gudtラジオボックス項目Data(UBound(gudtラジオボックス項目Data) + 1)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            ReDim .gudt項目Data(UBound(gudt項目Data) + 1)
            .gudt項目Data = gudt項目Data

            ' The title comes from Memo1 of item 0, with trailing spaces trimmed. It feeds the
            ' window text, header slot 0 and the CSV and PDF names.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd

            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, ChrW(&H3000), ""), " ", "")

            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrIni名称
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            ' "####0" prints the number without padding, so 12 shows as "12". Slot 8 is set again
            ' further down with "00000", which gives "00012".
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")

            ' A printer name from the definition file replaces header slot 11 only when it is not
            ' blank.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If

            .CntHP.mcntHP_Disp()

            .CntFP.mcntFP_Init()
            ' Slots 0 and 1 of the key bar start enabled. Each block below sets the label, caption
            ' and colours for one key, and slots 3, 13 and 17 start disabled.
            .CntFP.mcntFPintF_FUNC(0) = True '設定ボタン
            .CntFP.mcntFPintF_FUNC(1) = True '終了ボタン

            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = Color.Black

            .CntFP.mcntFPintF_FUNC(3) = False
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red

            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示

            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字

            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ

            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray
            .CntFP.mcntFPcolFColor(13) = Color.Black

            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray
            .CntFP.mcntFPcolFColor(17) = Color.Black

            ' Copies the bar's enable flags into the dialog's Fkey array for keys 1 to 24, before
            ' the display call.
            For i = 1 To 24
                .Fkey(i) = .CntFP.mcntFPintF_FUNC(i)
            Next

            .CntFP.cntsubFP_Disp(1)

            .mblnChk_Cancel = False


            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' These assignments run after the copy above, so keys 3, 13 and 17 also end up True in
            ' Fkey even though their bar entries were set False. subFkey_Function is then called
            ' with these final values.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(13) = True
            .Fkey(17) = True

            Call .subFkey_Function()

            '初期表示値を設定　'20120620
            If gintIni処理店舗 = 99999 Then
                .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = True
            Else
                .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = False
            End If

            ' The first option of radio group 1 starts selected. Group 2 is set by subCommand_処理
            ' from the command line.
            .gudtラジオボックス項目Data(1).mblnchkNm1_Chk = True

            '起動引数処理
            Call subCommand_処理()

            '開始時に処理する内容（ローカルプロシージャ）を実行
            .ShowDialog()
            ' Reached only after the dialog returns. Closing here raises FormClosed, which writes
            ' the settings back and ends Application.Run.
            Me.Close()
        End With

    End Sub

    ''' <summary>
    ''' Maps the first command-line argument to an option of radio group 2, and does so only when
    ''' that group's flag is 1. Values 1 to 6 select the matching option; no argument, a non-numeric
    ''' one, 0 or any other value selects option 6. With the default definition, only options 3, 5
    ''' and 6 have flag 1, labelled 月次, 年次 and 期間指定.
    ''' </summary>
    Private Sub subCommand_処理()

        With gFrmプリント範囲
            Dim i As Integer = 2

            If .gudtラジオボックス項目Data(i).mintFlag = 1 Then
                ' Comparing a String with = Nothing is also True for an empty string, so an empty
                ' first argument counts as absent. CInt rounds "2.7" to 3, a negative value falls
                ' to Case Else, and a numeric value beyond the Integer range makes CInt throw.
                If gudtCommandData(1).mstrCommand = Nothing Then
                    .gudtラジオボックス項目Data(i).mblnchkNm6_Chk = True
                ElseIf IsNumeric(gudtCommandData(1).mstrCommand) = False Then
                    .gudtラジオボックス項目Data(i).mblnchkNm6_Chk = True
                ElseIf CInt(gudtCommandData(1).mstrCommand) = 0 Then
                    .gudtラジオボックス項目Data(i).mblnchkNm6_Chk = True
                Else
                    Select Case (CInt(gudtCommandData(1).mstrCommand))
                        Case 1
                            .gudtラジオボックス項目Data(i).mblnchkNm1_Chk = True
                        Case 2
                            .gudtラジオボックス項目Data(i).mblnchkNm2_Chk = True
                        Case 3
                            .gudtラジオボックス項目Data(i).mblnchkNm3_Chk = True
                        Case 4
                            .gudtラジオボックス項目Data(i).mblnchkNm4_Chk = True
                        Case 5
                            .gudtラジオボックス項目Data(i).mblnchkNm5_Chk = True
                        Case 6
                            .gudtラジオボックス項目Data(i).mblnchkNm6_Chk = True
                        Case Else
                            .gudtラジオボックス項目Data(i).mblnchkNm6_Chk = True
                    End Select
                End If
            End If
        End With

    End Sub

    '---------------------------------------------------------------------------------------------------------
    '   コンストラクタ
    '---------------------------------------------------------------------------------------------------------
    Public Sub New()

        ' デザイナのサポートに必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    '***帳票定義項目セット*******************************************************************
    Private Sub subXml_画面定義_Read()

        ' The file is read when it is present. Otherwise subXML_NoFile writes the built-in
        ' defaults to the same path, and they are parsed as if they had been read.
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
        If File.Exists(mstrXml画面定義_File) = True Then
            'ファイルが存在した場合――――――――――――――――――――――
            Dim sr As System.IO.StreamReader

            ' The reader is created before the Try, so only errors from deserializing or from
            ' subXml_to_項目Data reach the Catch.
            sr = New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                ' Because subXml_to_項目Data also runs inside the Try, a definition line with too
                ' few comma fields, or with a non-numeric value, is handled like a malformed file:
                ' message 90 and then the form closes.
                mXml画面定義 = CType(serializer.Deserialize(sr), XmlData)
                sr.Close()

                Call subXml_to_項目Data()
            Catch ex As System.Exception
                '例外が発生した時の処理
                With gobjCommDB
                    ' Message 90 is shown only if FncGET_MSG finds it; the reader is closed and
                    ' the form closes either way.
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                sr.Close()
                Me.Close()

            End Try
        Else
            'Xmlファイルが存在しない場合　処理
            Call subXML_NoFile()
            Call subXml_to_項目Data()
        End If

    End Sub


    ''' <summary>
    ''' Builds the default definitions. In an item line, field 0 is a placeholder that every parser
    ''' skips, and fields 1 to 18 follow the columns listed in the Xml名称 line, from Name through
    ''' Meno2. Check box and radio lines hold a group flag, a caption, a location and a size, then a
    ''' flag, x, y and caption for each box.
    ''' </summary>
    Private Sub subXML_NoFile()

        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        ' The title line's flag is 2. subプリント実行処理 uses item 0's flag to choose how stores are
        ' seeded, and its Memo1 text becomes the report title.
        mXml画面定義.Xmlタイトル = "Dummy,           ,0002,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,店舗別商品管理表                                    ,                  ,"
        ' Store line: flag 1, ToTxtFlag 1 and a range of 0 to 99999. When the range is left at
        ' full width, sub集計明細_共通項目作成 treats it as no store filter.
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0001,003,0270,0124,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0001,000,0270,0176,0002,0001,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,基準日付*:     ,0001,001,0270,0202,0003,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000099999999,0000000007,00000000,日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0270,0234,0004,0001,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0270,0286,0005,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:         ,0000,006,0270,0336,0006,0001,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0270,0386,0000,0000,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0000,008,0270,0442,0000,0000,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0270,0498,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,0999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,得意先*:     ,0000,012,0270,0554,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000000,0999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0270,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0270,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,委託   :     　,0000,019,0270,0554,0000,0000,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,レポート : ,0000,015,0270,0582,0000,0000,0999,00001,0000,レポート　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レポート番号を設定してください。　０－９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0270,0480,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' The 品番 line keeps a blank InitFrom and a text InitTo. sub各項目定義変換処理 stores index 16 as
        ' strings, since CLng would throw on the blank field.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0270,0400,0000,0000,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,カラー*: 　　,0000,021,0270,0450,0000,0000,1308,00001,0000,カラー　　            ,000000001,0000000000000,0000000000999,0000000003,00000001,カラー番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,サイズ*: 　　,0000,021,0270,0500,0000,0000,1306,00001,0000,サイズ                ,000000001,0000000000000,0000000000099,0000000003,00000001,サイズ番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,シーズン*: 　　,0000,021,0270,0550,0000,0000,1303,00001,0000,シーズン              ,000000001,0000000000000,0000000000009,0000000001,00000001,シーズン番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        mXml画面定義.Xml年月日 = "Dummy,  仕入期間*: ,0000,001,0220,0215,0000,0000,0900,00001,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,仕入対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        ' Worked split of this line: field 1 is group flag 1, and fields 3 to 6 give location
        ' 270,410 and size 590,062. Box 1 is flag 1 at 152,024 labelled 個別店舗, and box 2 is flag 1
        ' at 388,024 labelled 店舗合計. CBool turns "1" into True and "0" into False.
        mXml画面定義.Xmlチェック1 = "Use     ,1,プリント店舗,270,410,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "使用禁止,0,プリント店舗,222,400,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ1 = "　使用禁止,0,プリント明細,220,480,590,062,1,152,024,部門別  ,1,388,024,分類別  ,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ2 = "　Use     ,1,期間指定    ,030,114,220,180,0,060,040,NotUse  ,0,060,080,NotUse  ,1,060,040,月　次  ,0,060,160,NotUse  ,1,060,080,年　次  ,1,060,120,期間指定,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ3 = "　Dummy   ,0,集計単位    ,220,505,590,050,1,100,018,アイテム  ,1,300,018,ブランド,0,450,018,月 間     ,0,040,105,仕入額    ,0,040,130,在庫数　  ,0,040,155,在庫額　        ,0,040,180,粗利益率,0,040,205,粗利益額,"

        ' In header A, fields 1 and 2 are the store columns, fields 3 to 5 serve as sub-headings,
        ' and fields 6 to 20 serve as group names.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,店舗,店舗名称,数量,原価,売価,繰越在庫,仕入,売上,(売上値引),移動入,移動出,棚卸ロス,帳簿在庫,予算,達成率,粗利益,粗利率,入庫計,振替＋,振替－,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,店舗,店舗名称,数量　　　,　　　　　,　　　　　,          ,          ,　　　　  ,　　　　　,　　　　　,　　　　　,　　　　  ,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,商品名称　,        ,金額　　　,　　　　　,　　　　　,          ,          ,　　　　  ,　　　　　,　　　　　,達成率　　,　　      ,,,,,,,,,,,,,,,,,,,,"
        ' Every header line must split into at least 31 fields, because sub帳票ヘッダー項目定義変換処理 reads
        ' indexes 1 to 30.
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        mXml画面定義.Xmlプリンター = ""

        Dim sw As System.IO.StreamWriter
        ' False means overwrite rather than append. The default file is written with Shift_JIS,
        ' like the file that is read.
        sw = New IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(sw, mXml画面定義)
        sw.Close()

    End Sub

    ''' <summary>
    ''' Unpacks each definition line into its slot, in this order: items 0 to 15, check boxes 1 and
    ''' 2, radio groups 1 and 2, headers 1 to 4, items 16 to 23 and radio group 3, then the printer
    ''' name and the command line. The indexes are fixed: other methods address items by these
    ''' numbers, and index 16 is the only item stored as text.
    ''' </summary>
    Private Sub subXml_to_項目Data()
        Dim strData() As String

        '項目Data
        gudt項目Data(0).mintHome = 14

        strData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strData, 0)

        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strData, 4)

        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, 5)

        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, 6)

        strData = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strData, 7)

        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, 8)

        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, 9)

        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, 10)

        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, 11)

        strData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strData, 12)

        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, 13)

        strData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strData, 14)

        strData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strData, 15)

        strData = Split(mXml画面定義.Xmlチェック1, ",")
        Call subチェックボックス定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 4)

        strData = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strData, 16)

        strData = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strData, 17)

        strData = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strData, 18)

        strData = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strData, 19)

        strData = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(strData, 20)

        strData = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strData, 21)

        strData = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strData, 22)

        strData = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strData, 23)

        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, 3)


        'プリンター名称
        gstrPrinterNm = mXml画面定義.Xmlプリンター


        'Command項目Data
        strData = Split(mstrCommand, ",")
        ' Splitting an empty command line gives one empty element, so gudtCommandData(1) becomes
        ' an empty string, which subCommand_処理 treats as no argument.
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)
    End Sub

    '***Ｃｏｍｍａｎｄ項目定義変換処理*******************************************************************
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim i As Integer
        ' Only the first five comma fields are kept, in gudtCommandData(1) to (5). Further fields
        ' are ignored, and entries past the given fields are left untouched. For example, "3,1"
        ' sets (1) to "3" and (2) to "1".
        For i = 0 To strData.GetUpperBound(0)
            Select Case i
                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)
            End Select
        Next i
    End Sub
    '帳票ヘッダー項目定義変換処理 'Add 20120409
    '***帳票ヘッダー項目定義変換処理*******************************************************************
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Field 0 of the header line is skipped. Fields 1 to 30 fill mstrHeaderNm1 to 30
        ' untrimmed, so fncCSV_Write_Title trims each name as it uses it.
        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With

    End Sub

    '***チェックボックス定義変換処理*******************************************************************
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Field 1 is the group flag, and fields 2 to 6 are its caption, location and size. Each
        ' box then takes four fields (flag, x, y, caption), starting at field 7. Only boxes 1 to 6
        ' are read, so the box7 and box8 fields in the line are ignored.
        With gudtチェックボックス項目Data(intI)
            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))
            .mintLocationY = CInt(strData(4))
            .mintSizeWidth = CInt(strData(5))
            .mintSizeHeight = CInt(strData(6))

            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = strData(10)

            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = strData(14)

            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = strData(18)

            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = strData(22)

            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = strData(26)

            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = strData(30)

        End With

    End Sub

    '***ラジオボックス定義変換処理*******************************************************************
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Same layout as subチェックボックス定義変換処理, but filling gudtラジオボックス項目Data. subCommand_処理 checks
        ' the mintFlag of group 2 that is set here.
        With gudtラジオボックス項目Data(intI)
            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))
            .mintLocationY = CInt(strData(4))
            .mintSizeWidth = CInt(strData(5))
            .mintSizeHeight = CInt(strData(6))

            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = strData(10)

            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = strData(14)

            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = strData(18)

            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = strData(22)

            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = strData(26)

            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = strData(30)

        End With

    End Sub

    '***各項目定義変換処理*******************************************************************
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Fields 1 to 18 fill one item in the order of the Xml名称 columns. Every numeric field goes
        ' through CInt or CLng, so a non-numeric value throws and ends up in the Catch of
        ' subXml_画面定義_Read.
        With gudt項目Data(intI)
            .mstrName = strData(1)
            .mintFlag = CInt(strData(2))
            .mintKey = CInt(strData(3))
            .mintPosX = CInt(strData(4))
            .mintPosY = CInt(strData(5))
            .mintIndex = CInt(strData(6))
            .mintTabStop = CInt(strData(7))
            .mintHome = CInt(strData(8))
            .mintOrder = CInt(strData(9))
            .mintNoteFlag = CInt(strData(10))
            .mstrNoteContents = strData(11)

            ' ToTxtFlag is kept only for flag 1; any other flag forces it to 0, so sub集計明細_共通項目作成
            ' uses the From value as both ends of that item's range. For example, the default 大分類
            ' line has flag 0, so its ToTxtFlag of 1 is dropped.
            If .mintFlag = 1 Then
                .mintToTxtFlag = CInt(strData(12))
            Else
                .mintToTxtFlag = 0
            End If

            ' Item 16 (品番) keeps its limits as text, with only InitTo trimmed. All other items
            ' convert their limits with CLng.
            If intI = 16 Then
                .mstrInitFrom = strData(13)
                .mstrInitTo = strData(14).Trim
            Else
                .mlngInitFrom = CLng(strData(13))
                .mlngInitTo = CLng(strData(14))
            End If
            .mintNnsMaxByte = CInt(strData(15))
            ' Under Option Strict Off the text is converted implicitly, so "00000001" becomes 1.
            .mintCopyFlag = strData(16)

            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)
        End With

    End Sub

    '**//////////////////////////////////////////////////////////////////////////////////////////////**
    Private Sub subＣＳＶ書出処理()

        Dim strCSV_Write_File_Name As String 'CSV出力ファイル名
        Dim intCSV_Write_Status As Integer 'CSV出力ファイル  0:オープンＯＫ 1:キャンセル 2:エラー

        ' Message 26 is shown in the key bar before the file dialog opens.
        With gobjCommDB
            If .FncGET_MSG(26, 26) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ' The title, folder, default name and filter are placed on gobjCommDB. pfcCSV_Write_Main
        ' is then called, and the chosen file name and status are read back from gobjCommDB.
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, ChrW(&H3000), ""), " ", "") & "ＣＳＶ書出し"

        ' When gintIniCSV_WRITE_Last is 1 the dialog starts in the last folder used; for any other
        ' value it starts in the configured CSV folder.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If

        ' For example, a title "在庫 表" becomes "在庫表_" followed by gstrPGMID and ".csv".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, ChrW(&H3000), ""), " ", "") & "_" & gstrPGMID & ".csv"

        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        gobjCommDB.pfcCSV_Write_Main()
        strCSV_Write_File_Name = gobjCommDB.mstrCSV_Write_File_Name
        intCSV_Write_Status = gobjCommDB.mintCSV_Write_Status

        Select Case intCSV_Write_Status
            Case 0  '0:オープンＯＫ
                ' Data rows are written only after the title and header lines succeed. Message 27
                ' and the remembered folder are updated only when every row was written, so a
                ' failed write keeps the previous folder.
                If fncCSV_Write_Head() = True Then
                    If fncCSV_Write_Item() = True Then
                        '終了メッセージ
                        With gobjCommDB
                            If .FncGET_MSG(27, 27) = True Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                    End If
                End If

            Case 1  '1:キャンセル
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            Case 2  '2:エラー
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            ' Any status other than 0, 1 or 2 shows message 20.
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        End Select

    End Sub

    ''' <summary>
    ''' Writes the first line: the cleaned title, then (月次), (年次) or (期間指定) for radio cases 3, 5 and
    ''' 6, then gstrPGMID, with vbCrLf inside the text. Any other radio value leaves the line empty.
    ''' The title line is passed with the second argument False; the header and data lines are
    ''' passed with True.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        Dim wstrItem As String = ""

        Select Case gintRbnFlag2
            Case 3
                wstrItem = Replace(Replace(gHeaderTitle, ChrW(&H3000), ""), " ", "") & "(月次)(" & gstrPGMID & ")" & vbCrLf
            Case 5
                wstrItem = Replace(Replace(gHeaderTitle, ChrW(&H3000), ""), " ", "") & "(年次)(" & gstrPGMID & ")" & vbCrLf
            Case 6
                wstrItem = Replace(Replace(gHeaderTitle, ChrW(&H3000), ""), " ", "") & "(期間指定)(" & gstrPGMID & ")" & vbCrLf
        End Select

        ' タイトル書込み
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, wstrItem) = True Then
            ' データ項目書込み
            If fncCSV_Write_Title() = True Then
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If
        Else
            '書込みエラー
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Head = False
        End If
    End Function

    ''' <summary>
    ''' Builds the header line in the same column order that fncCSV_Write_Item writes. It starts
    ''' with two names from header B. Then come three columns each, suffixed with fields 3, 4 and 5,
    ''' for header A fields 6, 7, 10, 11, 19, 20, 18, 8, 12 and 13. Fields 14 to 17 follow alone,
    ''' for 36 columns in all, each followed by a comma.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean

        Dim lngI As Integer
        Dim lngJ As Integer
        Dim strData As String = ""

        ' lngI = 2 selects header B for the first two names; lngJ = 1 selects header A for the
        ' rest.
        lngI = 2

        strData = strData & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm1.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm2.Trim & ","

        lngJ = 1

        ' Each column name is the group name, an underscore and the sub-heading. With the
        ' defaults, fields 6 and 3 give "繰越在庫_数量".
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm6.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm6.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm6.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm5.Trim & ","

        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm7.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm7.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm7.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm5.Trim & ","

        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm10.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm10.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm10.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm5.Trim & ","

        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm11.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm11.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm11.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm5.Trim & ","

        ' If field 19 of header A is exactly empty, the fixed text 振替＋ is used. A field holding
        ' only spaces is not empty here, so after Trim it yields names such as "_数量".
        If gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm19 = "" Then
            strData = strData & "振替＋" & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm3.Trim & ","
            strData = strData & "振替＋" & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm4.Trim & ","
            strData = strData & "振替＋" & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm5.Trim & ","
        Else
            strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm19.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm3.Trim & ","
            strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm19.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm4.Trim & ","
            strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm19.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm5.Trim & ","
        End If

        ' Same rule for field 20, with the fixed text 振替－.
        If gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm20 = "" Then
            strData = strData & "振替－" & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm3.Trim & ","
            strData = strData & "振替－" & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm4.Trim & ","
            strData = strData & "振替－" & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm5.Trim & ","
        Else
            strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm20.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm3.Trim & ","
            strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm20.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm4.Trim & ","
            strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm20.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm5.Trim & ","
        End If

        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm18.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm18.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm18.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm5.Trim & ","

        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm8.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm8.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm8.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm5.Trim & ","

        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm12.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm12.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm12.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm5.Trim & ","

        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm13.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm13.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm13.Trim & "_" & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm5.Trim & ","

        ' The last four columns take fields 14 to 17 alone, without sub-headings.
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm14.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm15.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm16.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(lngJ).mstrHeaderNm17.Trim & ","

        'データ項目書込み
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
            fncCSV_Write_Title = True '正常終了
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Title = False '異常終了
        End If

    End Function

    ''' <summary>
    ''' Writes one line per gdtbMain row, in the table's current order. subプリント実行処理 has already
    ''' sorted that order by TENPO, so the 99999 total comes last. The progress bar counts rows. The
    ''' first failed write shows message 20 and returns False without writing the remaining rows; an
    ''' empty table writes nothing and returns True.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean

        Dim intK As Integer
        Dim intL As Integer
        Dim strData As String

        intK = gdtbMain.Columns.Count
        intL = 0

        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intL

        fncCSV_Write_Item = True '正常終了

        For Each dRow As DataRow In gdtbMain.Rows

            intL = intL + 1
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intL
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            'データ項目書込み
            strData = ""

            ' TENPO 99999 is the all-store total row built by subRowData_Syori; it gets an empty
            ' code column and the name 店舗合計. Every other row looks up its name with gFnc店舗名称取得
            ' rather than reading the NAME column.
            If CInt(dRow.Item("TENPO")) = 99999 Then
                strData = strData & ","
                strData = strData & "店舗合計" & ","
            Else
                strData = strData & dRow.Item("TENPO").ToString & ","
                strData = strData & gFnc店舗名称取得(CInt(dRow.Item("TENPO"))) & ","
            End If

            ' ToString keeps the stored Decimal scale, so 12.50 stays "12.50". The FUR columns
            ' below go through Format "0" and are rounded to whole numbers, so 12.6 gives "13".
            strData = strData & dRow.Item("SZAI_TA_KOSU").ToString & ","
            strData = strData & dRow.Item("SZAI_TA_DKEI").ToString & ","
            strData = strData & dRow.Item("SZAI_TA_UKEI").ToString & ","

            strData = strData & dRow.Item("SIRALL_KOSU").ToString & ","
            strData = strData & dRow.Item("SIRALL_DKEI").ToString & ","
            strData = strData & dRow.Item("SIRALL_UKEI").ToString & ","

            strData = strData & dRow.Item("IDO_I_KOSU").ToString & ","
            strData = strData & dRow.Item("IDO_I_DKEI").ToString & ","
            strData = strData & dRow.Item("IDO_I_UKEI").ToString & ","

            strData = strData & dRow.Item("IDO_O_KOSU").ToString & ","
            strData = strData & dRow.Item("IDO_O_DKEI").ToString & ","
            strData = strData & dRow.Item("IDO_O_UKEI").ToString & ","

            strData = strData & Format(dRow.Item("FUR_I_KOSU"), "0") & ","
            strData = strData & Format(dRow.Item("FUR_I_DKEI"), "0") & ","
            strData = strData & Format(dRow.Item("FUR_I_UKEI"), "0") & ","

            strData = strData & Format(dRow.Item("FUR_O_KOSU"), "0") & ","
            strData = strData & Format(dRow.Item("FUR_O_DKEI"), "0") & ","
            strData = strData & Format(dRow.Item("FUR_O_UKEI"), "0") & ","

            ' These three sums add SIRALL, IDO_I, IDO_O, FUR_I and FUR_O; nothing is subtracted,
            ' so each value counts with the sign it carries in gdtbMain. For example, 100, 20, -5,
            ' 3 and -1 give 117.
            strData = strData & Format(CDec(dRow.Item("SIRALL_KOSU")) + CDec(dRow.Item("IDO_I_KOSU")) + CDec(dRow.Item("IDO_O_KOSU")) + _
                                       CDec(dRow.Item("FUR_I_KOSU")) + CDec(dRow.Item("FUR_O_KOSU")), "0") & ","

            strData = strData & Format(CDec(dRow.Item("SIRALL_DKEI")) + CDec(dRow.Item("IDO_I_DKEI")) + CDec(dRow.Item("IDO_O_DKEI")) + _
                                       CDec(dRow.Item("FUR_I_DKEI")) + CDec(dRow.Item("FUR_O_DKEI")), "0") & ","

            strData = strData & Format(CDec(dRow.Item("SIRALL_UKEI")) + CDec(dRow.Item("IDO_I_UKEI")) + CDec(dRow.Item("IDO_O_UKEI")) + _
                                       CDec(dRow.Item("FUR_I_UKEI")) + CDec(dRow.Item("FUR_O_UKEI")), "0") & ","

            strData = strData & dRow.Item("URIALL_KOSU").ToString & ","
            strData = strData & dRow.Item("URIALL_DKEI").ToString & ","
            strData = strData & dRow.Item("URIALL_URKEI").ToString & ","

            strData = strData & dRow.Item("ZAI_R_KOSU").ToString & ","
            strData = strData & dRow.Item("ZAI_R_DKEI").ToString & ","
            strData = strData & dRow.Item("ZAI_R_UKEI").ToString & ","

            strData = strData & dRow.Item("EZAI_TY_KOSU").ToString & ","
            strData = strData & dRow.Item("EZAI_TY_DKEI").ToString & ","
            strData = strData & dRow.Item("EZAI_TY_UKEI").ToString & ","

            '達成率
            strData = strData & dRow.Item("YOS_B_ZAIKO").ToString & ","
            ' The rate is EZAI_TY_DKEI divided by YOS_B_ZAIKO, times 100, so 450 against a budget
            ' of 500 gives 90. When either value is 0, a formatted 0 is written instead, which
            ' also avoids dividing by zero.
            If CDec(dRow.Item("YOS_B_ZAIKO")) = 0 Or CDec(dRow.Item("EZAI_TY_DKEI")) = 0 Then
                strData = strData & Format(0, "###0.00") & ","
            Else
                strData = strData & Format(CDec(dRow.Item("EZAI_TY_DKEI")) / CDec(dRow.Item("YOS_B_ZAIKO")) * 100, "###0.00,") & ","
            End If

            Dim decUriKei1 As Decimal = 0
            Dim decUriKei2 As Decimal = 0
            ' Cost used for gross profit: URIALL_DKEI as is when gintSORI_Type is 0, otherwise
            ' URIALL_DKEI minus ROSS. For example, sales 1000, cost 700 and ROSS 50 give a profit
            ' of 300 with type 0 and 350 otherwise.
            If gintSORI_Type = 0 Then
                decUriKei1 = CDec(dRow.Item("URIALL_DKEI"))
            Else
                decUriKei1 = CDec(dRow.Item("URIALL_DKEI")) - CDec(dRow.Item("ROSS"))
            End If

            decUriKei2 = CDec(dRow.Item("URIALL_URKEI"))
            ' The profit is written with "#0", so it is rounded to a whole number.
            strData = strData & Format(decUriKei2 - decUriKei1, "#0") & ","

            ' The rate is written as 0 when the profit is below 1 or the sales are below 1, so a
            ' loss never shows a negative rate and zero sales never divide by zero. For example,
            ' 350 on 1000 gives "35.00".
            If (decUriKei2 - decUriKei1) < 1 Or decUriKei2 < 1 Then
                strData = strData & "0" & ","
            Else
                strData = strData & Format((decUriKei2 - decUriKei1) / decUriKei2 * 100, "##0.00") & ","
            End If

            'データ項目書込み
            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
            Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                Return False '異常終了
            End If
        Next dRow

    End Function

    ''' <summary>
    ''' Defines the schema of gdtbMain, once, from Load. Clear removes rows only, so a second call
    ''' on the same table would fail when Columns.Add meets an existing column name.
    ''' </summary>
    Private Sub subMainDataTable_Set()

        gdtbMain.Clear()

        '店舗
        Dim KEY_Col(0) As DataColumn
        ' TENPO is the primary key, so Rows.Find in subRowData_Syori can locate a store's row, and
        ' adding a second row with the same store number throws.
        KEY_Col(0) = gdtbMain.Columns.Add("TENPO", GetType(System.Int32))
        gdtbMain.Columns("TENPO").DefaultValue = 0
        gdtbMain.PrimaryKey = KEY_Col

        gdtbMain.Columns.Add("NAME", GetType(System.String))
        gdtbMain.Columns("NAME").DefaultValue = ""

        '在庫繰越数量
        gdtbMain.Columns.Add("SZAI_TA_KOSU", GetType(System.Decimal))
        ' Every numeric column defaults to 0, so a row from NewRow can be updated with CDec(...) +
        ' ... right away; a DBNull value would make CDec throw.
        gdtbMain.Columns("SZAI_TA_KOSU").DefaultValue = 0

        '在庫繰越金額
        gdtbMain.Columns.Add("SZAI_TA_DKEI", GetType(System.Decimal))
        gdtbMain.Columns("SZAI_TA_DKEI").DefaultValue = 0

        '在庫繰越売価
        gdtbMain.Columns.Add("SZAI_TA_UKEI", GetType(System.Decimal))
        gdtbMain.Columns("SZAI_TA_UKEI").DefaultValue = 0

        '棚卸ロス数量
        gdtbMain.Columns.Add("ZAI_R_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("ZAI_R_KOSU").DefaultValue = 0

        '棚卸ロス金額
        gdtbMain.Columns.Add("ZAI_R_DKEI", GetType(System.Decimal))
        gdtbMain.Columns("ZAI_R_DKEI").DefaultValue = 0

        '棚卸ロス売価
        gdtbMain.Columns.Add("ZAI_R_UKEI", GetType(System.Decimal))
        gdtbMain.Columns("ZAI_R_UKEI").DefaultValue = 0

        '在庫帳簿残数量
        gdtbMain.Columns.Add("EZAI_TY_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("EZAI_TY_KOSU").DefaultValue = 0

        '在庫帳簿残金額
        gdtbMain.Columns.Add("EZAI_TY_DKEI", GetType(System.Decimal))
        gdtbMain.Columns("EZAI_TY_DKEI").DefaultValue = 0

        '在庫帳簿残売価
        gdtbMain.Columns.Add("EZAI_TY_UKEI", GetType(System.Decimal))
        gdtbMain.Columns("EZAI_TY_UKEI").DefaultValue = 0

        '移動出数量
        gdtbMain.Columns.Add("IDO_O_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("IDO_O_KOSU").DefaultValue = 0

        '移動出金額
        gdtbMain.Columns.Add("IDO_O_DKEI", GetType(System.Decimal))
        gdtbMain.Columns("IDO_O_DKEI").DefaultValue = 0

        '移動出売価
        gdtbMain.Columns.Add("IDO_O_UKEI", GetType(System.Decimal))
        gdtbMain.Columns("IDO_O_UKEI").DefaultValue = 0

        '移動入数量
        gdtbMain.Columns.Add("IDO_I_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("IDO_I_KOSU").DefaultValue = 0

        '移動入金額
        gdtbMain.Columns.Add("IDO_I_DKEI", GetType(System.Decimal))
        gdtbMain.Columns("IDO_I_DKEI").DefaultValue = 0

        '移動入売価
        gdtbMain.Columns.Add("IDO_I_UKEI", GetType(System.Decimal))
        gdtbMain.Columns("IDO_I_UKEI").DefaultValue = 0

        '売上数量
        gdtbMain.Columns.Add("URIALL_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("URIALL_KOSU").DefaultValue = 0

        '売上原価
        gdtbMain.Columns.Add("URIALL_DKEI", GetType(System.Decimal))
        gdtbMain.Columns("URIALL_DKEI").DefaultValue = 0

        '売上売価
        gdtbMain.Columns.Add("URIALL_UKEI", GetType(System.Decimal))
        gdtbMain.Columns("URIALL_UKEI").DefaultValue = 0

        '売上金額
        gdtbMain.Columns.Add("URIALL_URKEI", GetType(System.Decimal))
        ' The CSV uses URIALL_URKEI as the sales figure for gross profit, while subMain_Update
        ' subtracts URIALL_UKEI from EZAI_TY_UKEI.
        gdtbMain.Columns("URIALL_URKEI").DefaultValue = 0

        '仕入数量
        gdtbMain.Columns.Add("SIRALL_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("SIRALL_KOSU").DefaultValue = 0

        '仕入金額
        gdtbMain.Columns.Add("SIRALL_DKEI", GetType(System.Decimal))
        gdtbMain.Columns("SIRALL_DKEI").DefaultValue = 0

        '仕入売価
        gdtbMain.Columns.Add("SIRALL_UKEI", GetType(System.Decimal))
        gdtbMain.Columns("SIRALL_UKEI").DefaultValue = 0

        '在庫予算
        gdtbMain.Columns.Add("YOS_B_ZAIKO", GetType(System.Decimal))
        gdtbMain.Columns("YOS_B_ZAIKO").DefaultValue = 0

        '振替出数量
        gdtbMain.Columns.Add("FUR_O_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("FUR_O_KOSU").DefaultValue = 0

        '振替出金額
        gdtbMain.Columns.Add("FUR_O_DKEI", GetType(System.Decimal))
        gdtbMain.Columns("FUR_O_DKEI").DefaultValue = 0

        '振替出売価
        gdtbMain.Columns.Add("FUR_O_UKEI", GetType(System.Decimal))
        gdtbMain.Columns("FUR_O_UKEI").DefaultValue = 0

        '振替入数量
        gdtbMain.Columns.Add("FUR_I_KOSU", GetType(System.Decimal))
        gdtbMain.Columns("FUR_I_KOSU").DefaultValue = 0

        '振替入金額
        gdtbMain.Columns.Add("FUR_I_DKEI", GetType(System.Decimal))
        gdtbMain.Columns("FUR_I_DKEI").DefaultValue = 0

        '振替入売価
        gdtbMain.Columns.Add("FUR_I_UKEI", GetType(System.Decimal))
        gdtbMain.Columns("FUR_I_UKEI").DefaultValue = 0

        '在庫ロス金額
        gdtbMain.Columns.Add("ROSS", GetType(System.Decimal))
        ' ROSS is filled only by case 4 of subMain_Update, from ZAI_R_DKEI of the last pass. It is
        ' read only when gintSORI_Type is not 0.
        gdtbMain.Columns("ROSS").DefaultValue = 0


    End Sub

    ''' <summary>
    ''' Folds every row of gFrm集計明細.gudtOutTable_1 into gdtbMain with the given pass type. The four
    ''' cases differ only in the type they pass on, and any other type does nothing.
    ''' </summary>
    Private Sub subdtbData_To_dtbMain_Syori(ByVal intType As Integer)

        Dim lngRow As Integer
        Dim lngI As Integer

        With gFrm集計明細
            lngI = .gudtOutTable_1.Rows.Count

            Select Case intType
                Case 1
                    For lngRow = 0 To lngI - 1
                        Call subRowData_Syori(1, .gudtOutTable_1.Rows(lngRow))
                    Next
                Case 2
                    For lngRow = 0 To lngI - 1
                        Call subRowData_Syori(2, .gudtOutTable_1.Rows(lngRow))
                    Next
                Case 3
                    For lngRow = 0 To lngI - 1
                        Call subRowData_Syori(3, .gudtOutTable_1.Rows(lngRow))
                    Next
                Case 4
                    For lngRow = 0 To lngI - 1
                        Call subRowData_Syori(4, .gudtOutTable_1.Rows(lngRow))
                    Next
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Adds one output row to the store's own row when gblnItemTenpo is set, and to the 99999 total
    ''' row when gblnAllTenpo is set, inserting either row on first use. With both set, rows for
    ''' stores 3 and 5 produce rows 3, 5 and 99999, the last holding their sum. With neither set
    ''' nothing is added, which is why fnc実行条件チェック rejects that choice.
    ''' </summary>
    Private Sub subRowData_Syori(ByVal intTYpe As Integer, ByVal dROW As DataRow)

        Dim KEY_COL(0) As Object
        Dim dRowFind As DataRow


        ' gItemData.intTENPO is shared state: subMain_Insert reads it as the new row's key, so it
        ' must hold the right store number before each Insert call.
        gItemData.intTENPO = dROW.Item("GTENPO")

        If gblnItemTenpo = True Then

            KEY_COL(0) = gItemData.intTENPO
            dRowFind = gdtbMain.Rows.Find(KEY_COL)

            If dRowFind Is Nothing Then

                Call subMain_Insert(intTYpe, dROW)
            Else
                Call subMain_Update(intTYpe, dRowFind, dROW)
            End If

        End If

        If gblnAllTenpo = True Then

            ' The store number is overwritten with 99999 only after the per-store update, so the
            ' total row gets its own key.
            gItemData.intTENPO = 99999

            KEY_COL(0) = gItemData.intTENPO
            dRowFind = gdtbMain.Rows.Find(KEY_COL)

            If dRowFind Is Nothing Then

                Call subMain_Insert(intTYpe, dROW)
            Else
                Call subMain_Update(intTYpe, dRowFind, dROW)
            End If

        End If


    End Sub

    ''' <summary>
    ''' The new row is filled through subMain_Update before Rows.Add, so its key and totals are in
    ''' place when the primary key is checked. Because the columns start at 0, the first update
    ''' leaves exactly the incoming values.
    ''' </summary>
    Private Sub subMain_Insert(ByVal inttype As Integer, ByVal drow As DataRow)
        Dim dRowInsert As DataRow

        dRowInsert = gdtbMain.NewRow
        dRowInsert.Item("TENPO") = gItemData.intTENPO
        Call subMain_Update(inttype, dRowInsert, drow)
        gdtbMain.Rows.Add(dRowInsert)

    End Sub


    ''' <summary>
    ''' Adds one aggregation output row into a gdtbMain row, according to the pass type. EZAI_TY
    ''' holds the book stock as it builds up. Case 1 starts it from the opening stock; case 2 adds
    ''' every movement into it except sales, which are subtracted. Case 3 adds only the budget. Case
    ''' 4 feeds ROSS and, when gblnBumonZkubnNot2 is set, adds loss and stock again.
    ''' </summary>
    Private Sub subMain_Update(ByVal intType As Integer, ByVal rowFind As DataRow, ByVal dRow As DataRow)

        Select Case intType
            Case 1

                ' Opening stock goes into both SZAI_TA and EZAI_TY, so later passes can adjust
                ' EZAI_TY while SZAI_TA keeps the opening figure.
                rowFind.Item("SZAI_TA_KOSU") = CDec(rowFind.Item("SZAI_TA_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
                rowFind.Item("SZAI_TA_DKEI") = CDec(rowFind.Item("SZAI_TA_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
                rowFind.Item("SZAI_TA_UKEI") = CDec(rowFind.Item("SZAI_TA_UKEI")) + CDec(dRow.Item("TOT1_UKEI"))

                rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
                rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
                rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("TOT1_UKEI"))

            Case 2

                ' Worked case: an opening quantity of 100, purchases of 30, sales of 40 and all
                ' other movement columns at 0 leave EZAI_TY_KOSU at 90.
                rowFind.Item("SIRALL_KOSU") = CDec(rowFind.Item("SIRALL_KOSU")) + CDec(dRow.Item("SIRALL_KOSU"))
                rowFind.Item("SIRALL_DKEI") = CDec(rowFind.Item("SIRALL_DKEI")) + CDec(dRow.Item("SIRALL_DKEI"))
                rowFind.Item("SIRALL_UKEI") = CDec(rowFind.Item("SIRALL_UKEI")) + CDec(dRow.Item("SIRALL_UKEI"))
                rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("SIRALL_KOSU"))
                rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("SIRALL_DKEI"))
                rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("SIRALL_UKEI"))

                rowFind.Item("URIALL_KOSU") = CDec(rowFind.Item("URIALL_KOSU")) + CDec(dRow.Item("URIALL_KOSU"))
                rowFind.Item("URIALL_DKEI") = CDec(rowFind.Item("URIALL_DKEI")) + CDec(dRow.Item("URIALL_DKEI"))
                rowFind.Item("URIALL_URKEI") = CDec(rowFind.Item("URIALL_URKEI")) + CDec(dRow.Item("URIALL_URKEI"))
                rowFind.Item("URIALL_UKEI") = CDec(rowFind.Item("URIALL_UKEI")) + CDec(dRow.Item("URIALL_UKEI"))
                rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) - CDec(dRow.Item("URIALL_KOSU"))
                rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) - CDec(dRow.Item("URIALL_DKEI"))
                rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) - CDec(dRow.Item("URIALL_UKEI"))

                ' IDO_O takes TOT2, IDO_I takes TOT1, FUR_O takes TOT4 and FUR_I takes TOT3. All
                ' four are added to EZAI_TY, so their direction depends on the sign in the output
                ' row.
                rowFind.Item("IDO_O_KOSU") = CDec(rowFind.Item("IDO_O_KOSU")) + CDec(dRow.Item("TOT2_KOSU"))
                rowFind.Item("IDO_O_DKEI") = CDec(rowFind.Item("IDO_O_DKEI")) + CDec(dRow.Item("TOT2_DKEI"))
                rowFind.Item("IDO_O_UKEI") = CDec(rowFind.Item("IDO_O_UKEI")) + CDec(dRow.Item("TOT2_UKEI"))
                rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("TOT2_KOSU"))

                rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("TOT2_DKEI"))
                rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("TOT2_UKEI"))

                rowFind.Item("IDO_I_KOSU") = CDec(rowFind.Item("IDO_I_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
                rowFind.Item("IDO_I_DKEI") = CDec(rowFind.Item("IDO_I_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
                rowFind.Item("IDO_I_UKEI") = CDec(rowFind.Item("IDO_I_UKEI")) + CDec(dRow.Item("TOT1_UKEI"))
                rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
                rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
                rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("TOT1_UKEI"))

                rowFind.Item("ZAI_R_KOSU") = CDec(rowFind.Item("ZAI_R_KOSU")) + CDec(dRow.Item("ZAI_R_KOSU"))
                rowFind.Item("ZAI_R_DKEI") = CDec(rowFind.Item("ZAI_R_DKEI")) + CDec(dRow.Item("ZAI_R_DKEI"))
                rowFind.Item("ZAI_R_UKEI") = CDec(rowFind.Item("ZAI_R_UKEI")) + CDec(dRow.Item("ZAI_R_UKEI"))
                rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("ZAI_R_KOSU"))
                rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("ZAI_R_DKEI"))
                rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("ZAI_R_UKEI"))

                rowFind.Item("FUR_O_KOSU") = CDec(rowFind.Item("FUR_O_KOSU")) + CDec(dRow.Item("TOT4_KOSU"))
                rowFind.Item("FUR_O_DKEI") = CDec(rowFind.Item("FUR_O_DKEI")) + CDec(dRow.Item("TOT4_DKEI"))
                rowFind.Item("FUR_O_UKEI") = CDec(rowFind.Item("FUR_O_UKEI")) + CDec(dRow.Item("TOT4_UKEI"))
                rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("TOT4_KOSU"))
                rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("TOT4_DKEI"))
                rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("TOT4_UKEI"))

                rowFind.Item("FUR_I_KOSU") = CDec(rowFind.Item("FUR_I_KOSU")) + CDec(dRow.Item("TOT3_KOSU"))
                rowFind.Item("FUR_I_DKEI") = CDec(rowFind.Item("FUR_I_DKEI")) + CDec(dRow.Item("TOT3_DKEI"))
                rowFind.Item("FUR_I_UKEI") = CDec(rowFind.Item("FUR_I_UKEI")) + CDec(dRow.Item("TOT3_UKEI"))
                rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("TOT3_KOSU"))
                rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("TOT3_DKEI"))
                rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("TOT3_UKEI"))

            Case 3
                ' The budget pass touches only YOS_B_ZAIKO.
                rowFind.Item("YOS_B_ZAIKO") = CDec(rowFind.Item("YOS_B_ZAIKO")) + CDec(dRow.Item("YOS_B_ZAIKO"))

            Case 4
                ''ADD START 20120620 在庫種類、自社区分(2)=1面の場合は前月末の在庫／それ以外は直近の棚卸日
                If gblnBumonZkubnNot2 = True Then

                    ' These additions run on rows whose EZAI_TY and ZAI_R were reset to the
                    ' opening stock and 0 in subプリント実行処理. The book stock therefore becomes the
                    ' opening stock plus this pass's TOT1 and ZAI_R.
                    rowFind.Item("ZAI_R_KOSU") = CDec(rowFind.Item("ZAI_R_KOSU")) + CDec(dRow.Item("ZAI_R_KOSU"))
                    rowFind.Item("ZAI_R_DKEI") = CDec(rowFind.Item("ZAI_R_DKEI")) + CDec(dRow.Item("ZAI_R_DKEI"))
                    rowFind.Item("ZAI_R_UKEI") = CDec(rowFind.Item("ZAI_R_UKEI")) + CDec(dRow.Item("ZAI_R_UKEI"))

                    rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
                    rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
                    rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("TOT1_UKEI"))

                End If

                ' ROSS collects ZAI_R_DKEI of this pass whatever the flag. subプリント実行処理 runs this
                ' pass whenever the earlier passes succeeded.
                rowFind.Item("ROSS") = CDec(rowFind.Item("ROSS")) + CDec(dRow.Item("ZAI_R_DKEI"))
                'ADD END 20120620

        End Select

    End Sub

    '---------------------------------------------------------------------------------------------------
    '   END処理（フル）
    '---------------------------------------------------------------------------------------------------
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)

        ' A new report form is created for each key event and shown at most once, for the output
        ' type set in gintPrintType just before ShowDialog.
        Dim prnForm As New mFrmRptPrint
        With gFrmプリント範囲
            '**プログレスバークリヤー**************************************************************************************************************************
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            ' Radio group 2 is mapped to 1 to 6 in button order, or 0 if none is checked. Only 3,
            ' 5 and 6 set a date range in subプリント実行処理, so other values leave mlngDate_S and
            ' mlngDate_E at their values from the previous run.
            gintRbnFlag2 = 0
            If gFrmプリント範囲.rbn2_1.Checked = True Then
                gintRbnFlag2 = 1
            ElseIf gFrmプリント範囲.rbn2_2.Checked = True Then
                gintRbnFlag2 = 2
            ElseIf gFrmプリント範囲.rbn2_3.Checked = True Then
                gintRbnFlag2 = 3
            ElseIf gFrmプリント範囲.rbn2_4.Checked = True Then
                gintRbnFlag2 = 4
            ElseIf gFrmプリント範囲.rbn2_5.Checked = True Then
                gintRbnFlag2 = 5
            ElseIf gFrmプリント範囲.rbn2_6.Checked = True Then
                gintRbnFlag2 = 6
            End If

            gintRbn2_Type = gintRbnFlag2

            '**ファンクションキー処理**************************************************************************************************************************
            Select Case e

                ' F17 opens the settings dialog modally and redraws the key bar when it returns.
                Case 17
                    Dim frm As New FrmMT2421_設定
                    frm.ShowDialog()
                    frm = Nothing
                    .CntFP.cntsubFP_Disp(1)
                ' F1 takes the operator number from the dialog so that FormClosed writes it back,
                ' then closes the dialog and this form.
                Case 1
                    glngIni担当者 = .glngIni担当者

                    .Close()
                    Me.Close()

                ' Keys 5 to 8 all check the conditions and run the aggregation first, then produce
                ' output only when mdecRec_Cnt is above 0. Key 5 uses gintPrintType 1, key 6 uses
                ' 2, key 7 uses 3 after the PDF file dialog, and key 8 writes a CSV file.
                Case 5
                    If fnc実行条件チェック() = True Then
                        Call subプリント実行処理()

                        '2.05.31
                        If mdecRec_Cnt > 0 Then
                            gintPrintType = 1
                            prnForm.ShowDialog()
                            prnForm = Nothing
                        End If

                    End If
                Case 6
                    If fnc実行条件チェック() = True Then
                        Call subプリント実行処理()

                        If mdecRec_Cnt > 0 Then
                            gintPrintType = 2
                            prnForm.ShowDialog()
                            prnForm = Nothing
                        End If

                    End If
                Case 7
                    If fnc実行条件チェック() = True Then
                        Call subプリント実行処理()

                        If mdecRec_Cnt > 0 Then
                            Dim lngPDFFile_Out As Integer

                            '2.05.31
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                            ' Only status 0 from the PDF file dialog goes on to mFrmRptPrint. On
                            ' cancel or error, subPDFFile_Out has already put its message in the
                            ' key bar.
                            lngPDFFile_Out = subPDFFile_Out()

                            If lngPDFFile_Out = 0 Then
                                gintPrintType = 3
                                prnForm.ShowDialog()
                                prnForm = Nothing
                            End If
                        Else
                            ' With no rows, the message line is cleared; subプリント実行処理 has already
                            ' shown message 15.
                            With gobjCommDB
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            .CntFP.cntsubFP_Disp(5)

                        End If

                    End If

                Case 8
                    If fnc実行条件チェック() = True Then
                        Call subプリント実行処理()

                        If mdecRec_Cnt > 0 Then
                            Call subＣＳＶ書出処理()
                        Else
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)

                        End If

                    End If

            End Select

        End With
        e = 0

    End Sub

    ''' <summary>
    ''' Returns False and shows message 17 when the dialog reports an input error, or when neither
    ''' chk1_1 nor chk1_2 is ticked. In the second case subRowData_Syori would add nothing to
    ''' gdtbMain.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean

        Dim flg As Boolean = True

        With gFrmプリント範囲

            If .mblnERR_On = True Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                flg = False
                Return flg
            End If

            '2020.08.04ADD
            If .chk1_1.Checked = False And .chk1_2.Checked = False Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                flg = False
                Return flg
            End If

        End With

        Return flg

    End Function

    ''' <summary>
    ''' Resets gFrm集計明細 with subPara_new and sets the filters shared by all four passes, so each
    ''' pass starts from the same conditions. Item indexes and gPara基本 indexes differ: item 12 feeds
    ''' slot 9, item 9 feeds slot 10, item 10 feeds slot 12, item 14 feeds slot 15 and item 15 feeds
    ''' slot 20. A new filter must therefore be mapped by hand.
    ''' </summary>
    Private Sub sub集計明細_共通項目作成()
        With gFrm集計明細
            .subPara_new()
            .gintDataTableNo = 1
            .gintBaraType = 1
            .gblnFrmDisp = True

            .gintTanaDate = 0

            .gPara基本(3).intGroup = 0

            ' These SQL optimizer hint comments are passed to gFrm集計明細 as literal text.
            .gParaヒント(4).strHint = " /*+ INDEX(urtzm urtzm_idx_3) */ "
            .gParaヒント(6).strHint = " /*+ INDEX(sitzm sitzm_idx_3) */ "
            .gParaヒント(8).strHint = " /*+ INDEX(idotz idotz_idx_3) */ "

            '店舗
            If gudt項目Data(1).mintFlag = 0 Then
            Else
                ' Store filter when all stores are allowed: flag 10 or 11 takes the stores picked
                ' in the selection list; otherwise the typed range is used, where From 0 with To
                ' 99999 or more means no filter, and 3 to 7 filters stores 3 to 7. With a fixed
                ' store, exactly that store is used.
                If gintIni処理店舗 = 99999 Then
                    If gudt項目Data(1).mintFlag = 10 Or _
                       gudt項目Data(1).mintFlag = 11 Then
                        Call sub店舗_範囲_To_集計()
                    Else
                        If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                            .gPara基本(3).blnWhereFlag = False
                        Else
                            .gPara基本(3).blnWhereFlag = True
                            .gPara基本(3).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                            .gPara基本(3).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                        End If
                    End If
                Else
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗
                End If
            End If

            ' For items with flag 1, a full range (From 0 and To at its maximum) leaves the filter
            ' off. Otherwise ToTxtFlag 1 uses From to To, and ToTxtFlag 0 uses From for both ends,
            ' so 12 and 30 with ToTxtFlag 0 give 12 to 12. An empty text box makes CLng throw.
            If gudt項目Data(4).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt大分類From.Text) = 0 And CLng(gFrmプリント範囲.txt大分類To.Text) >= 9999 Then
                Else
                    .gPara基本(4).blnWhereFlag = True
                    If gudt項目Data(4).mintToTxtFlag = 1 Then
                        .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類To.Text)
                    Else
                        .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類From.Text)
                    End If
                End If
            End If

            If gudt項目Data(5).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt分類From.Text) = 0 And CLng(gFrmプリント範囲.txt分類To.Text) >= 9999 Then
                Else
                    .gPara基本(5).blnWhereFlag = True
                    If gudt項目Data(5).mintToTxtFlag = 1 Then
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類To.Text)
                    Else
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類From.Text)
                    End If
                End If
            End If

            ' Items 6, 7, 8 and 19 also accept flags 10 and 11, which switch to the codes picked
            ' in the matching selection dialog. Any other nonzero flag uses the typed range, as
            ' above.
            If gudt項目Data(6).mintFlag = 0 Then
            Else
                If gudt項目Data(6).mintFlag = 10 Or _
                   gudt項目Data(6).mintFlag = 11 Then

                    Call sub部門_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt部門From.Text) = 0 And CLng(gFrmプリント範囲.txt部門To.Text) >= 9999 Then
                    Else
                        .gPara基本(6).blnWhereFlag = True
                        If gudt項目Data(6).mintToTxtFlag = 1 Then
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門To.Text)
                        Else
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門From.Text)
                        End If
                    End If
                End If
            End If

            If gudt項目Data(7).mintFlag = 0 Then
            Else
                If gudt項目Data(7).mintFlag = 10 Or _
                   gudt項目Data(7).mintFlag = 11 Then
                    Call sub仕入先_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt仕入先From.Text) = 0 And CLng(gFrmプリント範囲.txt仕入先To.Text) >= 999999 Then
                    Else
                        .gPara基本(7).blnWhereFlag = True
                        If gudt項目Data(7).mintToTxtFlag = 1 Then
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先To.Text)
                        Else
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先From.Text)
                        End If
                    End If
                End If
            End If

            If gudt項目Data(8).mintFlag = 0 Then
            Else
                If gudt項目Data(8).mintFlag = 10 Or _
                   gudt項目Data(8).mintFlag = 11 Then
                    Call subメーカー_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txtメーカーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtメーカーTo.Text) >= 999999999 Then
                    Else
                        .gPara基本(8).blnWhereFlag = True
                        If gudt項目Data(8).mintToTxtFlag = 1 Then
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーTo.Text)
                        Else
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                        End If
                    End If
                End If
            End If

            If gudt項目Data(12).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtクラスFrom.Text) = 0 And CLng(gFrmプリント範囲.txtクラスTo.Text) >= 9999 Then
                Else
                    .gPara基本(9).blnWhereFlag = True
                    If gudt項目Data(12).mintToTxtFlag = 1 Then
                        .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスTo.Text)
                    Else
                        .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                    End If
                End If
            End If

            If gudt項目Data(9).mintFlag = 0 Then
            Else
                ' Thirteen nines still fit in a Long, so the comparison covers the full product
                ' code range.
                If CLng(gFrmプリント範囲.txt商品From.Text) = 0 And CLng(gFrmプリント範囲.txt商品To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(10).blnWhereFlag = True
                    If gudt項目Data(9).mintToTxtFlag = 1 Then
                        .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品To.Text)
                    Else
                        .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品From.Text)
                    End If
                End If
            End If

            If gudt項目Data(11).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then

                Else
                    .gPara基本(11).blnWhereFlag = True
                    If gudt項目Data(11).mintToTxtFlag = 1 Then
                        .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者To.Text)
                    Else
                        .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者From.Text)
                    End If
                End If
            End If

            If gudt項目Data(10).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt得意先From.Text) = 0 And CLng(gFrmプリント範囲.txt得意先To.Text) >= 9999999999999 Then

                Else
                    .gPara基本(12).blnWhereFlag = True
                    If gudt項目Data(10).mintToTxtFlag = 1 Then
                        .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先To.Text)
                    Else
                        .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先From.Text)
                    End If
                End If
            End If

            If gudt項目Data(14).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtレポートFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレポートTo.Text) >= 9999 Then
                Else
                    .gPara基本(15).blnWhereFlag = True
                    If gudt項目Data(14).mintToTxtFlag = 1 Then
                        .gPara基本(15).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                        .gPara基本(15).lngTo = CLng(gFrmプリント範囲.txtレポートTo.Text)
                    Else
                        .gPara基本(15).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                        .gPara基本(15).lngTo = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                    End If
                End If
            End If

            If gudt項目Data(15).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtレジFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレジTo.Text) >= 9999 Then
                Else
                    .gPara基本(20).blnWhereFlag = True
                    If gudt項目Data(15).mintToTxtFlag = 1 Then
                        .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)
                        .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジTo.Text)
                    Else
                        .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)
                        .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジFrom.Text)
                    End If
                End If
            End If

            If gudt項目Data(16).mintFlag = 1 Then
                ' 品番 is compared as text: a blank From with a To at or above the default run of
                ' z's means no filter. Otherwise the text itself goes into gstrHINBANFrom and
                ' gstrHINBANTo, not into gPara基本.
                If gFrmプリント範囲.txt品番From.Text.Trim = "" And gFrmプリント範囲.txt品番to.Text >= "zzzzzzzzzzzzzzz" Then
                Else
                    .gPara基本(26).blnWhereFlag = True
                    If gudt項目Data(16).mintToTxtFlag = 1 Then
                        .gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                        .gstrHINBANTo = gFrmプリント範囲.txt品番to.Text
                    Else
                        .gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                        .gstrHINBANTo = gFrmプリント範囲.txt品番From.Text
                    End If
                End If
            End If

            If gudt項目Data(17).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtカラーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtカラーTo.Text) >= 999 Then
                Else
                    .gPara基本(27).blnWhereFlag = True
                    If gudt項目Data(17).mintToTxtFlag = 1 Then
                        .gPara基本(27).lngFrom = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                        .gPara基本(27).lngTo = CLng(gFrmプリント範囲.txtカラーTo.Text)
                    Else
                        .gPara基本(27).lngFrom = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                        .gPara基本(27).lngTo = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                    End If
                End If
            End If

            If gudt項目Data(18).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtサイズFrom.Text) = 0 And CLng(gFrmプリント範囲.txtサイズTo.Text) >= 999 Then
                Else
                    .gPara基本(28).blnWhereFlag = True
                    If gudt項目Data(18).mintToTxtFlag = 1 Then
                        .gPara基本(28).lngFrom = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                        .gPara基本(28).lngTo = CLng(gFrmプリント範囲.txtサイズTo.Text)
                    Else
                        .gPara基本(28).lngFrom = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                        .gPara基本(28).lngTo = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                    End If
                End If
            End If

            If gudt項目Data(19).mintFlag = 0 Then
            Else
                If gudt項目Data(19).mintFlag = 10 Or _
                   gudt項目Data(19).mintFlag = 11 Then
                    Call sub季節_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt季節From.Text) = 0 And CLng(gFrmプリント範囲.txt季節To.Text) >= 999 Then
                    Else
                        .gPara基本(29).blnWhereFlag = True
                        If gudt項目Data(19).mintToTxtFlag = 1 Then
                            .gPara基本(29).lngFrom = CLng(gFrmプリント範囲.txt季節From.Text)
                            .gPara基本(29).lngTo = CLng(gFrmプリント範囲.txt季節To.Text)
                        Else
                            .gPara基本(29).lngFrom = CLng(gFrmプリント範囲.txt季節From.Text)
                            .gPara基本(29).lngTo = CLng(gFrmプリント範囲.txt季節From.Text)
                        End If
                    End If
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Copies the store codes ticked in gFrm店舗選択 into gFrm集計明細.mudtTENPO_SET, growing the array by
    ''' one per pick with ReDim Preserve, so mintTENPO_Free_MAX ends up equal to the number of
    ''' picks. For example, ticks at positions 0 and 2 of 4 give a two-element array and a count of
    ''' 2. No ticks leave an empty array and 0, with the store filter still switched on.
    ''' </summary>
    Private Sub sub店舗_範囲_To_集計()

        Dim lngI As Integer
        Dim lngC As Integer
        Dim lngMax As Integer
        '選択数取得
        lngMax = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max

        With gFrm集計明細

            lngC = -1

            .gPara基本(3).blnWhereFlag = True

            ' ReDim to -1 gives an empty array, which clears picks from a previous run.
            ReDim .mudtTENPO_SET(-1)
            .mintTENPO_Free_MAX = 0

            .mblnTenpoFree = True

            '選択を対象として集計処理　件数に合わせて集計用の配列を再定義
            For lngI = 0 To lngMax - 1
                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(lngI).blnTSEL = True Then
                    lngC = lngC + 1
                    .mintTENPO_Free_MAX = lngC + 1
                    ReDim Preserve .mudtTENPO_SET(lngC)
                    .mudtTENPO_SET(lngC) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(lngI).intCd
                End If
            Next lngI

        End With

    End Sub

    ''' <summary>
    ''' Same copy as for stores, for 部門 picks into mudtBUMON_SET and mintBUMON_Free_MAX.
    ''' </summary>
    Private Sub sub部門_範囲_To_集計()

        Dim lngI As Integer
        Dim lngC As Integer
        Dim lngMax As Integer

        lngMax = gFrmプリント範囲.gFrm部門選択.mintBumon_Max

        With gFrm集計明細

            lngC = -1

            .gPara基本(6).blnWhereFlag = True

            ReDim .mudtBUMON_SET(-1)
            .mintBUMON_Free_MAX = 0

            .mblnBumonFree = True

            '選択を対象として集計処理　件数に合わせて集計用の配列を再定義
            For lngI = 0 To lngMax - 1
                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(lngI).blnBSEL = True Then
                    lngC = lngC + 1
                    .mintBUMON_Free_MAX = lngC + 1
                    ReDim Preserve .mudtBUMON_SET(lngC)
                    .mudtBUMON_SET(lngC) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(lngI).intCd
                End If
            Next lngI

        End With

    End Sub

    ''' <summary>
    ''' Same copy for 仕入先 picks, reading mudtSiire_SET and filling mudtSIIRE_SET.
    ''' </summary>
    Private Sub sub仕入先_範囲_To_集計()

        Dim lngI As Integer
        Dim lngC As Integer
        Dim lngMax As Integer

        lngMax = gFrmプリント範囲.gFrm仕入選択.mintSiire_Max

        With gFrm集計明細

            lngC = -1

            .gPara基本(7).blnWhereFlag = True

            ReDim .mudtSIIRE_SET(-1)
            .mintSIIRE_Free_MAX = 0

            .mblnSiireFree = True

            '選択を対象として集計処理　件数に合わせて集計用の配列を再定義
            For lngI = 0 To lngMax - 1
                If gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(lngI).blnSEL = True Then
                    lngC = lngC + 1
                    .mintSIIRE_Free_MAX = lngC + 1
                    ReDim Preserve .mudtSIIRE_SET(lngC)
                    .mudtSIIRE_SET(lngC) = gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(lngI).intCd
                End If
            Next lngI

        End With

    End Sub

    ''' <summary>
    ''' Same copy for メーカー picks, reading mudtmaker_SET and filling mudtMAKER_SET.
    ''' </summary>
    Private Sub subメーカー_範囲_To_集計()

        Dim lngI As Integer
        Dim lngC As Integer
        Dim lngMax As Integer

        lngMax = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max

        With gFrm集計明細

            lngC = -1

            .gPara基本(8).blnWhereFlag = True

            ReDim .mudtMAKER_SET(-1)
            .mintMAKER_Free_MAX = 0

            .mblnMakerFree = True

            '選択を対象として集計処理　件数に合わせて集計用の配列を再定義
            For lngI = 0 To lngMax - 1
                If gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(lngI).blnSEL = True Then
                    lngC = lngC + 1
                    .mintMAKER_Free_MAX = lngC + 1
                    ReDim Preserve .mudtMAKER_SET(lngC)
                    .mudtMAKER_SET(lngC) = gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(lngI).intCd
                End If
            Next lngI

        End With

    End Sub

    ''' <summary>
    ''' Same copy for 季節 picks, setting filter slot 29.
    ''' </summary>
    Private Sub sub季節_範囲_To_集計()

        Dim lngI As Integer
        Dim lngC As Integer
        Dim lngMax As Integer

        lngMax = gFrmプリント範囲.gFrm季節選択.mintKisetu_Max

        With gFrm集計明細

            lngC = -1

            .gPara基本(29).blnWhereFlag = True

            ReDim .mudtKISETU_SET(-1)
            .mintKISETU_Free_MAX = 0

            .mblnKisetuFree = True

            '選択を対象として集計処理　件数に合わせて集計用の配列を再定義
            For lngI = 0 To lngMax - 1
                If gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(lngI).blnSEL = True Then
                    lngC = lngC + 1
                    .mintKISETU_Free_MAX = lngC + 1
                    ReDim Preserve .mudtKISETU_SET(lngC)
                    .mudtKISETU_SET(lngC) = gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(lngI).intCd
                End If
            Next lngI

        End With

    End Sub

    ''' <summary>
    ''' Reuses the CSV file dialog fields of gobjCommDB with a PDF name and filter, always starting
    ''' in gstrIniPDF_PATH. It shows message 29, 21, 23 or 20 in the key bar and returns the dialog
    ''' status (0 open, 1 cancel, 2 error); gFrmプリント範囲_Out decides from that value whether to
    ''' continue.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer

        Dim strPDF_OUT_File_Name As String 'ＰＤＦ出力ファイル名
        Dim intPDF_OUT_Status As Integer 'ＰＤＦ出力ファイル  0:オープンＯＫ 1:キャンセル 2:エラー

        'ＰＤＦファイルデータのセット
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, ChrW(&H3000), ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, ChrW(&H3000), ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"

        gobjCommDB.pfcCSV_Write_Main()
        strPDF_OUT_File_Name = gobjCommDB.mstrCSV_Write_File_Name
        intPDF_OUT_Status = gobjCommDB.mintCSV_Write_Status

        Select Case intPDF_OUT_Status
            Case 0  '0:オープンＯＫ
                'メッセージ
                With gobjCommDB
                    If .FncGET_MSG(29, 29) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            Case 1  '1:キャンセル
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            Case 2  '2:エラー
                With gobjCommDB
                    If .FncGET_MSG(23, 23) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            Case Else

                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        End Select

        Return intPDF_OUT_Status

    End Function

    ''' <summary>
    ''' First pass: opening stock on the single day mlngDate_S. Each selected quantity carries a
    ''' weight of 1 or -1 in intTotal41, with 11 and 12 at -1. On success the output row count is
    ''' added to mdecRec_Cnt and the rows are folded in as type 1; a cancel in the dialog returns
    ''' False.
    ''' </summary>
    Public Function Fnc初期在庫取得() As Boolean

        Dim flg As Boolean = True

        '**初期共通集計明細項目作成***********************************************************************************************************************
        Call sub集計明細_共通項目作成()

        With gFrm集計明細
            ' Passes on the flag read in Load. The fourth pass instead sets this flag to True
            ' unconditionally.
            .gblnBumonZkubnNot2 = gblnBumonZkubnNot2 'Add 20120620 在庫種類、自社区分(2)=1面の場合は前月末の在庫／それ以外は直近の棚卸日
            .gPara基本(1).blnWhereFlag = True
            .gPara基本(1).lngFrom = mlngDate_S
            .gPara基本(1).lngTo = mlngDate_S

            .gPara取得(41).blnGetFlag = True

            .gPara取得(1).blnGetFlag = True
            .gPara取得(1).intTotal41 = 1

            .gPara取得(7).blnGetFlag = True
            .gPara取得(7).intTotal41 = 1

            .gPara取得(8).blnGetFlag = True
            .gPara取得(8).intTotal41 = 1

            .gPara取得(9).blnGetFlag = True
            .gPara取得(9).intTotal41 = 1

            .gPara取得(10).blnGetFlag = True
            .gPara取得(10).intTotal41 = 1

            .gPara取得(11).blnGetFlag = True
            .gPara取得(11).intTotal41 = -1

            .gPara取得(12).blnGetFlag = True
            .gPara取得(12).intTotal41 = -1

            .gPara明細(1).blnGetFlag = True
            .gPara明細(2).blnGetFlag = True
            .gPara明細(3).blnGetFlag = True

            ' ShowDialog runs the aggregation in gFrm集計明細; gblnCancel and gudtOutTable_1 are read
            ' only after it returns.
            .ShowDialog()

            If .gblnCancel = False Then
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
                'Main処理
                Call subdtbData_To_dtbMain_Syori(1)
            Else
                flg = False
            End If

        End With

        Return flg

    End Function

    ''' <summary>
    ''' Second pass, over mlngDate_S to mlngDate_E, spreading weights over four total slots
    ''' (intTotal41 to intTotal44). Case 2 of subMain_Update reads the SIRALL, URIALL, ZAI_R and
    ''' TOT1 to TOT4 columns of its output. Detail set 4 is requested here in addition to sets 1 to
    ''' 3.
    ''' </summary>
    Public Function Fnc期間在庫取得() As Boolean

        Dim flg As Boolean = True

        '**初期共通集計明細項目作成***********************************************************************************************************************
        Call sub集計明細_共通項目作成()

        With gFrm集計明細

            .gPara基本(1).blnWhereFlag = True
            .gPara基本(1).lngFrom = mlngDate_S
            .gPara基本(1).lngTo = mlngDate_E

            .gPara取得(41).blnGetFlag = True

            .gPara取得(42).blnGetFlag = True 'sum
            .gPara取得(43).blnGetFlag = True
            .gPara取得(44).blnGetFlag = True
            .gPara取得(53).blnGetFlag = True
            .gPara取得(51).blnGetFlag = True

            .gPara取得(3).blnGetFlag = True

            .gPara取得(18).blnGetFlag = True
            .gPara取得(18).intTotal41 = 1

            .gPara取得(20).blnGetFlag = True
            .gPara取得(20).intTotal43 = 1

            .gPara取得(22).blnGetFlag = True
            .gPara取得(22).intTotal41 = 1

            .gPara取得(17).blnGetFlag = True
            .gPara取得(17).intTotal42 = 1

            .gPara取得(19).blnGetFlag = True
            .gPara取得(19).intTotal44 = 1

            .gPara取得(21).blnGetFlag = True
            .gPara取得(21).intTotal42 = 1

            .gPara明細(1).blnGetFlag = True
            .gPara明細(2).blnGetFlag = True
            .gPara明細(3).blnGetFlag = True
            .gPara明細(4).blnGetFlag = True

            .ShowDialog()

            If .gblnCancel = False Then
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
                'Main処理
                Call subdtbData_To_dtbMain_Syori(2)
            Else
                flg = False

            End If

        End With

        Return flg

    End Function

    ''' <summary>
    ''' Third pass: the budget on the single day mlngDate_E, folded in as type 3.
    ''' </summary>
    Public Function Fnc在庫予算取得() As Boolean

        Dim flg As Boolean = True

        '**初期共通集計明細項目作成***********************************************************************************************************************
        Call sub集計明細_共通項目作成()

        With gFrm集計明細

            .gPara基本(1).blnWhereFlag = True
            .gPara基本(1).lngFrom = mlngDate_E
            .gPara基本(1).lngTo = mlngDate_E

            .gPara取得(27).blnGetFlag = True

            .gPara明細(5).blnGetFlag = True

            .ShowDialog()
            If .gblnCancel = False Then
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
                'Main処理
                Call subdtbData_To_dtbMain_Syori(3)
            Else
                flg = False
            End If

        End With

        Return flg

    End Function

    '2.05.31
    Public Function Fnc期間在庫取得ZkubnNot2() As Boolean

        ' Fourth pass, over the same period, with gblnBumonZkubnNot2 forced to True on gFrm集計明細.
        ' Every selected quantity weights into intTotal41, with 51 at -1, and the rows are folded
        ' in as type 4.
        Dim flg As Boolean = True

        '**初期共通集計明細項目作成***********************************************************************************************************************
        Call sub集計明細_共通項目作成()

        With gFrm集計明細

            .gblnBumonZkubnNot2 = True

            .gPara基本(1).blnWhereFlag = True
            .gPara基本(1).lngFrom = mlngDate_S
            .gPara基本(1).lngTo = mlngDate_E

            .gPara取得(41).blnGetFlag = True

            .gPara取得(53).blnGetFlag = True
            .gPara取得(53).intTotal41 = 1

            .gPara取得(51).blnGetFlag = True
            .gPara取得(51).intTotal41 = -1

            .gPara取得(3).blnGetFlag = True
            .gPara取得(3).intTotal41 = 1

            .gPara取得(18).blnGetFlag = True
            .gPara取得(18).intTotal41 = 1

            .gPara取得(20).blnGetFlag = True
            .gPara取得(20).intTotal41 = 1

            .gPara取得(22).blnGetFlag = True
            .gPara取得(22).intTotal41 = 1

            .gPara取得(17).blnGetFlag = True
            .gPara取得(17).intTotal41 = 1

            .gPara取得(19).blnGetFlag = True
            .gPara取得(19).intTotal41 = 1

            .gPara取得(21).blnGetFlag = True
            .gPara取得(21).intTotal41 = 1

            .gPara明細(1).blnGetFlag = True
            .gPara明細(2).blnGetFlag = True
            .gPara明細(3).blnGetFlag = True

            .ShowDialog()

            If .gblnCancel = False Then
                mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
                'Main処理
                Call subdtbData_To_dtbMain_Syori(4)
            Else
                flg = False

            End If

        End With

        Return flg

    End Function

    '****プリント実行処理*********************************************************************
    Private Sub subプリント実行処理()

        ' flg carries the result of each pass; any False skips the remaining passes and the sort.
        Dim flg As Boolean
        Dim intI As Integer
        ' Sorting on TENPO ascending puts the 99999 total row after every store.
        Dim strSort As String = "TENPO "

        flg = True

        '**初期共通集計明細項目作成***********************************************************************************************************************
        Dim objdtb As DataTable
        Dim objdv As DataView
        Dim ordr As DataRowView

        With gFrmプリント範囲
            ' The progress bar has 7 steps, and the step number is advanced before each stage.
            .CntFP.mcntFPintPbar(0) = 7
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)

            With gobjCommDB
                If .FncGET_MSG(37, 37) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            .CntFP.cntsubFP_Disp(5)

            'チェック
            gblnItemTenpo = .chk1_1.Checked
            ' The two check boxes decide whether rows go to each store's row, to the 99999 total
            ' row, or to both.
            gblnAllTenpo = .chk1_2.Checked

            ' Removes the previous run's rows. By now gdtbMain may be the sorted clone from that
            ' run, which keeps the same schema and key.
            gdtbMain.Clear()
            gobj日付管理.mint週開始 = gintIni週開始曜日
            gobj日付管理.mint期首 = gint期首
            gobj日付管理.mint締日 = gint締日
            gobj日付管理.mintStartDate = Replace(.txt日付From.Text, "/", "")
            gobj日付管理.mintEndDate = Replace(.txt日付From.Text, "/", "")
            ' mintStart月日付, mintEnd月日付 and the year bounds used below are read only after these
            ' two calls.
            gobj日付管理.Fnc日付範囲取得()
            gobj日付管理.Fnc年月範囲取得()

            mdecRec_Cnt = 0

            ' Radio 3 takes the month bounds and radio 5 the year bounds from gobj日付管理. Radio 6
            ' takes the typed From and To dates with the slashes removed, so under Option Strict
            ' Off yyyy/mm/dd becomes the number yyyymmdd.
            Select Case gintRbnFlag2
                Case 3
                    mlngDate_S = gobj日付管理.mintStart月日付
                    mlngDate_E = gobj日付管理.mintEnd月日付
                Case 5
                    mlngDate_S = gobj日付管理.mintStart年日付
                    mlngDate_E = gobj日付管理.mintEnd年日付
                Case 6
                    mlngDate_S = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
                    mlngDate_E = Replace(gFrmプリント範囲.txt日付To.Text, "/", "")
            End Select

            ' Item 0's flag chooses how FncTENPO_DataTable_Get is called to seed gdtbMain. With
            ' all stores allowed, flag 1 uses 0 to 99999 and flag 2 uses the typed range; with a
            ' fixed store, flag 2 uses the From value for both ends. Rows it adds are later found
            ' by Rows.Find and updated rather than inserted.
            If gudt項目Data(0).mintFlag = 1 Then
                gobjTenpo.mintKAISYA = gintIni会社
                If gintIni処理店舗 = 99999 Then
                    '2020.08.04  ADD
                    Call gobjTenpo.FncTENPO_DataTable_Get(gdtbMain, gblnItemTenpo, gblnAllTenpo, 0, 99999)
                Else
                    ' CInt on an empty store box throws here.
                    Call gobjTenpo.FncTENPO_DataTable_Get(gdtbMain, gblnItemTenpo, gblnAllTenpo, CInt(.txt店舗From.Text), CInt(.txt店舗To.Text))
                End If
            End If

            If gudt項目Data(0).mintFlag = 2 Then
                gobjTenpo.mintKAISYA = gintIni会社
                If gintIni処理店舗 = 99999 Then
                    Call gobjTenpo.FncTENPO_DataTable_Get(gdtbMain, gblnItemTenpo, gblnAllTenpo, CInt(.txt店舗From.Text), CInt(.txt店舗To.Text))
                Else
                    Call gobjTenpo.FncTENPO_DataTable_Get(gdtbMain, gblnItemTenpo, gblnAllTenpo, CInt(.txt店舗From.Text), CInt(.txt店舗From.Text))
                End If
            End If

            '=============================================================================
            'ADD START 2012/03/15
            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)

            ' Each step runs only if the previous one returned True, so a cancel in any
            ' aggregation dialog stops the rest, and nothing is output from the partly filled
            ' gdtbMain.
            flg = Fnc初期在庫取得()
            If flg = True Then
                .CntFP.mcntFPintPbar(1) = 3
                .CntFP.cntsubFP_Disp(6)
                flg = Fnc期間在庫取得()
            End If

            If flg = True Then
                .CntFP.mcntFPintPbar(1) = 4
                .CntFP.cntsubFP_Disp(6)
                flg = Fnc在庫予算取得()
            End If

            '2.05.31
            If flg = True Then

                '2020.08.04ADD
                If gblnBumonZkubnNot2 = True Then
                    .CntFP.mcntFPintPbar(1) = 5
                    .CntFP.cntsubFP_Disp(6)

                    'If 　店舗データがある場合は　（予想）繰越在庫を直近の棚卸の在庫に差し替える
                    For intI = 0 To gdtbMain.Rows.Count() - 1

                        ' Before the last pass, every row, including the 99999 total, has its book
                        ' stock reset to the opening stock and its loss set to zero, so case 4 of
                        ' subMain_Update rebuilds them from that pass. For example, an opening
                        ' stock of 100, with a book stock of 90 and a loss of -2 after the second
                        ' pass, becomes 100 and 0. ROSS is not reset here.
                        With gdtbMain.Rows(intI)
                            .Item("EZAI_TY_KOSU") = .Item("SZAI_TA_KOSU")
                            .Item("EZAI_TY_DKEI") = .Item("SZAI_TA_DKEI")
                            .Item("EZAI_TY_UKEI") = .Item("SZAI_TA_UKEI")
                            .Item("ZAI_R_KOSU") = 0
                            .Item("ZAI_R_DKEI") = 0
                            .Item("ZAI_R_UKEI") = 0
                        End With

                    Next

                End If

                ' Runs whether or not gblnBumonZkubnNot2 is set; without the flag, case 4 only
                ' adds ROSS.
                flg = Fnc期間在庫取得ZkubnNot2()

            End If


            If flg = True Then
                .CntFP.mcntFPintPbar(1) = 6
                .CntFP.cntsubFP_Disp(6)

                ' Sorting works by importing the rows of the sorted DefaultView into a Clone,
                ' which copies the columns, key and defaults but no rows. gdtbMain is then pointed
                ' at the new table, so any code still holding the old table object sees it empty.
                objdv = gdtbMain.DefaultView
                objdtb = gdtbMain.Clone

                objdv.Sort = strSort

                For Each ordr In objdv
                    objdtb.ImportRow(ordr.Row)
                Next

                gdtbMain.Clear()
                gdtbMain = objdtb

                .CntFP.mcntFPintPbar(1) = 7
                .CntFP.cntsubFP_Disp(6)

                .CntFP.mcntFPstrMsg = ""
                .CntFP.cntsubFP_Disp(5)

                ' No rows came from any pass: message 15 is shown, and focus goes to the store
                ' From box, or to the date From box when the store box is disabled.
                If mdecRec_Cnt = 0 Then
                    With gobjCommDB
                        If .FncGET_MSG(15, 15) = True Then
                            MsgBox(.mstrMsg_1)
                        End If
                    End With
                    If .txt店舗From.Enabled = True Then
                        .txt店舗From.Focus()
                    Else
                        .txt日付From.Focus()
                    End If
                    .CntFP.mcntFPintPbar(1) = 0
                    .CntFP.cntsubFP_Disp(6)
                End If

            End If

            ' gFrmプリント範囲_Out tests mdecRec_Cnt > 0 after this method returns, so this zero is what
            ' blocks output after a cancel.
            If flg = False Then mdecRec_Cnt = 0

            ' The progress bar and the message line are cleared on every exit path, including
            ' after a cancel.
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

        End With

    End Sub

End Class
