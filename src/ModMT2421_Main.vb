''' <summary>
''' MT2421 店舗在庫詳細表の共通モジュール。両フォームと帳票が読むグローバル項目を持つ。
''' </summary>
Public Module ModMT2421_Main

    ''' <summary>
    ''' Appears in the title of the report viewer.
    ''' </summary>
    Public Const gstrPGMID As String = "MT2421"
    Public gstrVER As String
    Public gstrAPL_PATH As String

    '**共通オブジェクト*********************************************************************
    Public mcnnMate As New Npgsql.NpgsqlConnection
    Public gobjCommDB As New ClsCommDB
    Public gobjTenpo As New ClsTenpo
    Public gobjSNAME As New ClsSNAME
    Public gobjSystm As New ClsSystm
    Public gobjDbnri As New ClsMaster
    Public gobjBunri As New ClsMaster
    Public gobjBumon As New ClsMaster
    Public gobjTanto As New ClsMaster
    Public gobjSiire As New ClsMaster
    Public gobjMaker As New ClsMaster
    Public gobjRegmf As New ClsMaster
    Public gobjClass As New ClsMaster
    Public gobjSyohn As New ClsMaster
    Public gobjKmf As New ClsMaster
    Public gobj日付管理 As New Cls日付管理

    ''' <summary>
    ''' Created once, when the module is first used. The same Frm集計明細 is reused for every run, which
    ''' is why its inputs need subPara_new.
    ''' </summary>
    Public gFrmMs_Get As New FrmMs_Get
    Public gFrm集計明細 As New Frm集計明細
    Public gFrmプリント範囲 As New Frmプリント範囲

    ''' <summary>
    ''' Shared result table.
    ''' </summary>
    Public gdtbMain As New DataTable

    '**初期設定値*************************************************************************
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    ''' <summary>
    ''' The printer used when gstrPrinterNm is blank; if both are blank, the stub's Print uses the
    ''' default printer.
    ''' </summary>
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIniTotalPage As Integer

    '**実行時項目*************************************************************************
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gintSORI_Type As Integer
    ''' <summary>
    ''' A separate variable from Frm集計明細.gblnBumonZkubnNot2. Setting this one has no effect on that
    ''' form's queries unless it is copied across.
    ''' </summary>
    Public gblnBumonZkubnNot2 As Boolean
    Public gblnItemTenpo As Boolean
    Public gblnAllTenpo As Boolean
    Public gintRbnFlag2 As Integer
    Public gintRbn1_Type As Integer
    Public gintRbn2_Type As Integer
    Public gintRbn3_Type As Integer
    ''' <summary>
    ''' Read by mFrmRptPrint: 1 view, 2 print, 3 PDF. Any other value leaves the viewer empty until
    ''' Esc.
    ''' </summary>
    Public gintPrintType As Integer
    Public gstrPrinterNm As String = ""
    ''' <summary>
    ''' Read in mFrmRptPrint's constructor, so it must be set before that form is created.
    ''' </summary>
    Public gHeaderTitle As String = ""
    Public gItemData As ItemData

    '**ファンクションキー色*****************************************************************
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.PaleTurquoise
    Public gcolFＣＳＶ As Color = Color.Black

    '**画面定義項目*************************************************************************
    Public gudt項目Data(23) As 項目Data
    Public gudtチェックボックス項目Data(2) As ボックス項目Data
    Public gudtラジオボックス項目Data(3) As ボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As 帳票ヘッダー項目Data
    Public gudtCommandData(5) As CommandData

    Public Structure ItemData
        Public intTENPO As Integer
    End Structure

    Public Structure CommandData
        Public mstrCommand As String
    End Structure

    Public Structure 項目Data
        Public mstrName As String
        Public mintFlag As Integer
        Public mintKey As Integer
        Public mintPosX As Integer
        Public mintPosY As Integer
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        Public mstrInitFrom As String
        Public mstrInitTo As String
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    ''' <summary>チェックボックス／ラジオボックスのグループ定義。選択肢は 1～8。</summary>
    Public Structure ボックス項目Data
        ''' <summary>
        ''' Names exist for choices 1 to 8, but flags, positions and check states exist only for
        ''' choices 1 to 6.
        ''' </summary>
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        Public mblnchkNm1Flag, mblnchkNm2Flag, mblnchkNm3Flag, mblnchkNm4Flag, mblnchkNm5Flag, mblnchkNm6Flag As Boolean
        Public mintchkNm1_X, mintchkNm2_X, mintchkNm3_X, mintchkNm4_X, mintchkNm5_X, mintchkNm6_X As Integer
        Public mintchkNm1_Y, mintchkNm2_Y, mintchkNm3_Y, mintchkNm4_Y, mintchkNm5_Y, mintchkNm6_Y As Integer
        Public mstrchkNm1, mstrchkNm2, mstrchkNm3, mstrchkNm4, mstrchkNm5, mstrchkNm6, mstrchkNm7, mstrchkNm8 As String
        Public mblnchkNm1_Chk, mblnchkNm2_Chk, mblnchkNm3_Chk, mblnchkNm4_Chk, mblnchkNm5_Chk, mblnchkNm6_Chk As Boolean
    End Structure

    Public Structure 帳票ヘッダー項目Data
        ''' <summary>
        ''' Thirty header captions per entry.
        ''' </summary>
        Public mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5 As String
        Public mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
        Public mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15 As String
        Public mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
        Public mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25 As String
        Public mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
    End Structure

    ''' <summary>印字中の進捗を出すファンクションバー（プリント範囲画面のもの）。</summary>
    Public ReadOnly Property gcntFP As CntFP
        Get
            ' Read from the print range form on every access, so it always reflects that instance.
            Return gFrmプリント範囲.CntFP
        End Get
    End Property

    ''' <summary>店舗マスタから店舗名称を返す。無い場合は空白。</summary>
    Public Function gFnc店舗名称取得(ByVal intTenpo As Integer) As String
        ' Uses gobjCommDB's connection, which must already be open. ExecuteScalar gives Nothing
        ' when no store row matches, and that becomes "".
        Using cmd As New Npgsql.NpgsqlCommand("SELECT NAME FROM TENPO WHERE KAISYA = @KAISYA AND TENPO = @TENPO", gobjCommDB.mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", gintIni会社)
            cmd.Parameters.AddWithValue("TENPO", intTenpo)
            Return CStr(If(cmd.ExecuteScalar(), ""))
        End Using
    End Function

End Module
