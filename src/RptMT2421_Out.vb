''' <summary>
''' Prints one detail row for each row of gdtbMain as an ActiveReports report, one row per store
''' code plus a combined row where TENPO is 99999, with the header showing the print conditions. The
''' constructor captures the row count and calls InitializeReport, which loads the layout and binds
''' every section and control by its position. DataInitialize then fills the header labels from the
''' print-range form and global settings, registers the unbound fields and resets the counters.
''' FetchData hands the engine one row per call, formatting the column values into fields and
''' advancing the shared cursor mintI until it reports EOF. Detail_Format then runs for the same
''' row, shading alternate rows and computing the SORI amount and rate from the formatted text
''' boxes.
''' </summary>
Public Class RptMT2421_Out
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' mintI is the index of the next gdtbMain row for FetchData to read. i counts formatted detail
    ''' rows so that Detail_Format can alternate the background colour.
    ''' </summary>
    Private mintI, i As Integer
    ''' <summary>
    ''' The row most recently read by FetchData. Every field value for the current detail line is
    ''' taken from it.
    ''' </summary>
    Private mRow_Main As DataRow
    '明細行管理
    Private mintGyo As Integer '明細
    Private mintDataMax, mintDetailMax As Integer '明細
    Private mintMaxPage, mintPage As Integer
    Private mbln1LinePrint As Boolean

    Public Sub New()
        MyBase.New()

        mintI = 0
        i = 1
        ' The row count is taken once, here. FetchData stops at this count, so rows added to
        ' gdtbMain after the report is constructed are never printed.
        mintDetailMax = ModMT2421_Main.gdtbMain.Rows.Count

        'この呼び出しは、Visual Basic Reportデザイナで必要です。
        InitializeReport()


    End Sub

    ''' <summary>
    ''' The sections are declared WithEvents so that the Handles Detail.Format clause attaches its
    ''' handler when InitializeReport assigns the section.
    ''' </summary>
    Private WithEvents ReportHeader As DataDynamics.ActiveReports.ReportHeader = Nothing
    Public WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader = Nothing
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail = Nothing
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter = Nothing
    Private WithEvents ReportFooter As DataDynamics.ActiveReports.ReportFooter = Nothing

    ''' <summary>
    ''' Each of these controls is bound by its index within its section in InitializeReport, not by
    ''' its name.
    ''' </summary>
    Private txtHead As DataDynamics.ActiveReports.TextBox
    Private lblDATE As DataDynamics.ActiveReports.Label
    Private Label1 As DataDynamics.ActiveReports.Label
    Private Label3 As DataDynamics.ActiveReports.Label
    Private Label4 As DataDynamics.ActiveReports.Label
    Private txtPGMID As DataDynamics.ActiveReports.TextBox
    Private txtVer As DataDynamics.ActiveReports.TextBox
    Private txtSEQ As DataDynamics.ActiveReports.TextBox
    Private txtPage As DataDynamics.ActiveReports.TextBox
    Private txtTotalPage As DataDynamics.ActiveReports.TextBox
    Private Label5 As DataDynamics.ActiveReports.Label
    Private Label6 As DataDynamics.ActiveReports.Label
    Private lblH15 As DataDynamics.ActiveReports.Label
    Private lblH09 As DataDynamics.ActiveReports.Label
    Private lblH03 As DataDynamics.ActiveReports.Label
    Private lbl11 As DataDynamics.ActiveReports.Label
    Private lbl12 As DataDynamics.ActiveReports.Label
    Private LineHead As DataDynamics.ActiveReports.Line
    Private lbl10Kara As DataDynamics.ActiveReports.Label
    Private lbl10To As DataDynamics.ActiveReports.Label
    Private lbl9To As DataDynamics.ActiveReports.Label
    Private lbl10From As DataDynamics.ActiveReports.Label
    Private lbl9From As DataDynamics.ActiveReports.Label
    Private lbl9Kara As DataDynamics.ActiveReports.Label
    Private lbl10 As DataDynamics.ActiveReports.Label
    Private lbl9 As DataDynamics.ActiveReports.Label
    Private lbl8To As DataDynamics.ActiveReports.Label
    Private lbl7To As DataDynamics.ActiveReports.Label
    Private lbl8From As DataDynamics.ActiveReports.Label
    Private lbl7From As DataDynamics.ActiveReports.Label
    Private lbl8Kara As DataDynamics.ActiveReports.Label
    Private lbl7Kara As DataDynamics.ActiveReports.Label
    Private lbl8 As DataDynamics.ActiveReports.Label
    Private lbl7 As DataDynamics.ActiveReports.Label
    Private lbl6To As DataDynamics.ActiveReports.Label
    Private lbl5To As DataDynamics.ActiveReports.Label
    Private lbl6From As DataDynamics.ActiveReports.Label
    Private lbl5From As DataDynamics.ActiveReports.Label
    Private lbl6Kara As DataDynamics.ActiveReports.Label
    Private lbl5Kara As DataDynamics.ActiveReports.Label
    Private lbl4To As DataDynamics.ActiveReports.Label
    Private lbl3To As DataDynamics.ActiveReports.Label
    Private lbl4From As DataDynamics.ActiveReports.Label
    Private lbl3From As DataDynamics.ActiveReports.Label
    Private lbl2To As DataDynamics.ActiveReports.Label
    Private lbl2From As DataDynamics.ActiveReports.Label
    Private lbl1To As DataDynamics.ActiveReports.Label
    Private lbl1From As DataDynamics.ActiveReports.Label
    Private lbl3Kara As DataDynamics.ActiveReports.Label
    Private lbl4Kara As DataDynamics.ActiveReports.Label
    Private lbl2Kara As DataDynamics.ActiveReports.Label
    Private lbl1Kara As DataDynamics.ActiveReports.Label
    Private lbl6 As DataDynamics.ActiveReports.Label
    Private lbl5 As DataDynamics.ActiveReports.Label
    Private lbl4 As DataDynamics.ActiveReports.Label
    Private lbl3 As DataDynamics.ActiveReports.Label
    Private lbl2 As DataDynamics.ActiveReports.Label
    Private lbl1 As DataDynamics.ActiveReports.Label
    Private Line1 As DataDynamics.ActiveReports.Line
    Private lblH10 As DataDynamics.ActiveReports.Label
    Private lblH12 As DataDynamics.ActiveReports.Label
    Private lblH13 As DataDynamics.ActiveReports.Label
    Private lblH01 As DataDynamics.ActiveReports.Label
    Private lblH04 As DataDynamics.ActiveReports.Label
    Private lblH02 As DataDynamics.ActiveReports.Label
    Private lblH05 As DataDynamics.ActiveReports.Label
    Private lblH14 As DataDynamics.ActiveReports.Label
    Private lblH08 As DataDynamics.ActiveReports.Label
    Private lblH07 As DataDynamics.ActiveReports.Label
    Private lblH06 As DataDynamics.ActiveReports.Label
    Private lblH11 As DataDynamics.ActiveReports.Label
    Private lblH17 As DataDynamics.ActiveReports.Label
    Private lblH16 As DataDynamics.ActiveReports.Label
    Private lblH18 As DataDynamics.ActiveReports.Label
    Private lbl13 As DataDynamics.ActiveReports.Label
    Private lblH31 As DataDynamics.ActiveReports.Label
    Private lblH32 As DataDynamics.ActiveReports.Label
    Private txtSZAI_TA_KOSU As DataDynamics.ActiveReports.TextBox
    Private txtSIRALL_DKEI As DataDynamics.ActiveReports.TextBox
    Private txtSIRALL_KOSU As DataDynamics.ActiveReports.TextBox
    Private txtSZAI_TA_DKEI As DataDynamics.ActiveReports.TextBox
    Private txtTENPO_CD As DataDynamics.ActiveReports.TextBox
    Private txtTENPO_NM As DataDynamics.ActiveReports.TextBox
    Private txtURIALL_KOSU As DataDynamics.ActiveReports.TextBox
    Private txtIDO_I_DKEI As DataDynamics.ActiveReports.TextBox
    Private txtURIALL_DKEI As DataDynamics.ActiveReports.TextBox
    Private txtIDO_O_KOSU As DataDynamics.ActiveReports.TextBox
    Private txtZAI_R_KOSU As DataDynamics.ActiveReports.TextBox
    Private txtZAI_R_DKEI As DataDynamics.ActiveReports.TextBox
    Private txtIDO_O_DKEI As DataDynamics.ActiveReports.TextBox
    Private txtEZAI_TY_KOSU As DataDynamics.ActiveReports.TextBox
    Private txtEZAI_TY_DKEI As DataDynamics.ActiveReports.TextBox
    Private txtIDO_I_KOSU As DataDynamics.ActiveReports.TextBox
    Private txtTASSEI As DataDynamics.ActiveReports.TextBox
    Private txtYOSAN As DataDynamics.ActiveReports.TextBox
    Private txtURIALL_NEBI As DataDynamics.ActiveReports.TextBox
    Private txtSIRALL_UKEI As DataDynamics.ActiveReports.TextBox
    Private txtSZAI_TA_UKEI As DataDynamics.ActiveReports.TextBox
    Private txtIDO_I_UKEI As DataDynamics.ActiveReports.TextBox
    Private txtURIALL_UKEI As DataDynamics.ActiveReports.TextBox
    Private txtZAI_R_UKEI As DataDynamics.ActiveReports.TextBox
    Private txtIDO_O_UKEI As DataDynamics.ActiveReports.TextBox
    Private txtEZAI_TY_UKEI As DataDynamics.ActiveReports.TextBox
    Private txtSORIRITU As DataDynamics.ActiveReports.TextBox
    Private txtSORI As DataDynamics.ActiveReports.TextBox
    Private txtNYU_KOSU As DataDynamics.ActiveReports.TextBox
    Private txtNYU_DKEI As DataDynamics.ActiveReports.TextBox
    Private txtNYU_UKEI As DataDynamics.ActiveReports.TextBox
    Private LineDetail As DataDynamics.ActiveReports.Line
    Private TextBox2 As DataDynamics.ActiveReports.TextBox
    Private TextBox3 As DataDynamics.ActiveReports.TextBox
    Private TextBox4 As DataDynamics.ActiveReports.TextBox
    Private TextBox5 As DataDynamics.ActiveReports.TextBox
    Private TextBox6 As DataDynamics.ActiveReports.TextBox
    Private TextBox7 As DataDynamics.ActiveReports.TextBox
    Private txtROSS As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_URIAGE_YOSAN As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_ARARI_YOSAN As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_ARARI_ARA As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_ARARI_ARAKIN As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_ARARI_ZENNEN As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_KINGAKU_P_TANKA As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_KINGAKU_K_TANKA As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_KINGAKU_NEBIK As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_KINGAKU_ZENNEN As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_KINGAKU_KINGAKU As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_KYAKU_ZENNEN As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_KYAKU_KYAKU As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_KOSU_K_POINT As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_KOSU_ZENNEN As DataDynamics.ActiveReports.TextBox
    Private txtTOTAL_KOSU_KOSU As DataDynamics.ActiveReports.TextBox
    Private Label7 As DataDynamics.ActiveReports.Label
    Private Line4 As DataDynamics.ActiveReports.Line

    '*******************************************************************************
    '機能　：フィールド
    '備考　：
    '*******************************************************************************
    Public Sub InitializeReport()

        ' Loads the layout from the embedded resource with this name. Sections and controls
        ' defined there exist only after this call, so every lookup below must come after it.
        Me.LoadLayout(Me.GetType, "MT2421.RptMT2421_Out.rpx")
        ' Sections are looked up by name, so these names must match the section names in the
        ' layout. ReportFooter and PageFooter are bound even though the code here never writes
        ' values to them.
        Me.ReportHeader = Me.Sections("ReportHeader")
        Me.PageHeader = Me.Sections("PageHeader")
        Me.Detail = Me.Sections("Detail")
        Me.PageFooter = Me.Sections("PageFooter")
        Me.ReportFooter = Me.Sections("ReportFooter")

        ' Controls are taken by index in the order the layout defines them. Adding, removing or
        ' reordering a control in the designer shifts every later index, and a control of the
        ' wrong kind at an index causes an invalid-cast failure on these assignments.
        txtHead = Me.PageHeader.Controls(0)
        lblDATE = Me.PageHeader.Controls(1)
        Label1 = Me.PageHeader.Controls(2)
        Label3 = Me.PageHeader.Controls(3)
        Label4 = Me.PageHeader.Controls(4)
        txtPGMID = Me.PageHeader.Controls(5)
        txtVer = Me.PageHeader.Controls(6)
        txtSEQ = Me.PageHeader.Controls(7)
        txtPage = Me.PageHeader.Controls(8)
        txtTotalPage = Me.PageHeader.Controls(9)
        Label5 = Me.PageHeader.Controls(10)
        Label6 = Me.PageHeader.Controls(11)
        lblH15 = Me.PageHeader.Controls(12)
        lblH09 = Me.PageHeader.Controls(13)
        lblH03 = Me.PageHeader.Controls(14)
        lbl11 = Me.PageHeader.Controls(15)
        lbl12 = Me.PageHeader.Controls(16)
        LineHead = Me.PageHeader.Controls(17)
        lbl10Kara = Me.PageHeader.Controls(18)
        lbl10To = Me.PageHeader.Controls(19)
        lbl9To = Me.PageHeader.Controls(20)
        lbl10From = Me.PageHeader.Controls(21)
        lbl9From = Me.PageHeader.Controls(22)
        lbl9Kara = Me.PageHeader.Controls(23)
        lbl10 = Me.PageHeader.Controls(24)
        lbl9 = Me.PageHeader.Controls(25)
        lbl8To = Me.PageHeader.Controls(26)
        lbl7To = Me.PageHeader.Controls(27)
        lbl8From = Me.PageHeader.Controls(28)
        lbl7From = Me.PageHeader.Controls(29)
        lbl8Kara = Me.PageHeader.Controls(30)
        lbl7Kara = Me.PageHeader.Controls(31)
        lbl8 = Me.PageHeader.Controls(32)
        lbl7 = Me.PageHeader.Controls(33)
        lbl6To = Me.PageHeader.Controls(34)
        lbl5To = Me.PageHeader.Controls(35)
        lbl6From = Me.PageHeader.Controls(36)
        lbl5From = Me.PageHeader.Controls(37)
        lbl6Kara = Me.PageHeader.Controls(38)
        lbl5Kara = Me.PageHeader.Controls(39)
        lbl4To = Me.PageHeader.Controls(40)
        lbl3To = Me.PageHeader.Controls(41)
        lbl4From = Me.PageHeader.Controls(42)
        lbl3From = Me.PageHeader.Controls(43)
        lbl2To = Me.PageHeader.Controls(44)
        lbl2From = Me.PageHeader.Controls(45)
        lbl1To = Me.PageHeader.Controls(46)
        lbl1From = Me.PageHeader.Controls(47)
        lbl3Kara = Me.PageHeader.Controls(48)
        lbl4Kara = Me.PageHeader.Controls(49)
        lbl2Kara = Me.PageHeader.Controls(50)
        lbl1Kara = Me.PageHeader.Controls(51)
        lbl6 = Me.PageHeader.Controls(52)
        lbl5 = Me.PageHeader.Controls(53)
        lbl4 = Me.PageHeader.Controls(54)
        lbl3 = Me.PageHeader.Controls(55)
        lbl2 = Me.PageHeader.Controls(56)
        lbl1 = Me.PageHeader.Controls(57)
        Line1 = Me.PageHeader.Controls(58)
        lblH10 = Me.PageHeader.Controls(59)
        lblH12 = Me.PageHeader.Controls(60)
        lblH13 = Me.PageHeader.Controls(61)
        lblH01 = Me.PageHeader.Controls(62)
        lblH04 = Me.PageHeader.Controls(63)
        lblH02 = Me.PageHeader.Controls(64)
        lblH05 = Me.PageHeader.Controls(65)
        lblH14 = Me.PageHeader.Controls(66)
        lblH08 = Me.PageHeader.Controls(67)
        lblH07 = Me.PageHeader.Controls(68)
        lblH06 = Me.PageHeader.Controls(69)
        lblH11 = Me.PageHeader.Controls(70)
        lblH17 = Me.PageHeader.Controls(71)
        lblH16 = Me.PageHeader.Controls(72)
        lblH18 = Me.PageHeader.Controls(73)
        lbl13 = Me.PageHeader.Controls(74)
        lblH31 = Me.PageHeader.Controls(75)
        lblH32 = Me.PageHeader.Controls(76)

        ' Detail controls are bound by index in the same way. Detail_Format reads txtURIALL_DKEI,
        ' txtURIALL_UKEI and txtROSS and writes txtSORI and txtSORIRITU, so those indices must
        ' stay correct.
        txtSZAI_TA_KOSU = Me.Detail.Controls(0)
        txtSIRALL_DKEI = Me.Detail.Controls(1)
        txtSIRALL_KOSU = Me.Detail.Controls(2)
        txtSZAI_TA_DKEI = Me.Detail.Controls(3)
        txtTENPO_CD = Me.Detail.Controls(4)
        txtTENPO_NM = Me.Detail.Controls(5)
        txtURIALL_KOSU = Me.Detail.Controls(6)
        txtIDO_I_DKEI = Me.Detail.Controls(7)
        txtURIALL_DKEI = Me.Detail.Controls(8)
        txtIDO_O_KOSU = Me.Detail.Controls(9)
        txtZAI_R_KOSU = Me.Detail.Controls(10)
        txtZAI_R_DKEI = Me.Detail.Controls(11)
        txtIDO_O_DKEI = Me.Detail.Controls(12)
        txtEZAI_TY_KOSU = Me.Detail.Controls(13)
        txtEZAI_TY_DKEI = Me.Detail.Controls(14)
        txtIDO_I_KOSU = Me.Detail.Controls(15)
        txtTASSEI = Me.Detail.Controls(16)
        txtYOSAN = Me.Detail.Controls(17)
        txtURIALL_NEBI = Me.Detail.Controls(18)
        txtSIRALL_UKEI = Me.Detail.Controls(19)
        txtSZAI_TA_UKEI = Me.Detail.Controls(20)
        txtIDO_I_UKEI = Me.Detail.Controls(21)
        txtURIALL_UKEI = Me.Detail.Controls(22)
        txtZAI_R_UKEI = Me.Detail.Controls(23)
        txtIDO_O_UKEI = Me.Detail.Controls(24)
        txtEZAI_TY_UKEI = Me.Detail.Controls(25)
        txtSORIRITU = Me.Detail.Controls(26)
        txtSORI = Me.Detail.Controls(27)
        txtNYU_KOSU = Me.Detail.Controls(28)
        txtNYU_DKEI = Me.Detail.Controls(29)
        txtNYU_UKEI = Me.Detail.Controls(30)
        LineDetail = Me.Detail.Controls(31)
        TextBox2 = Me.Detail.Controls(32)
        TextBox3 = Me.Detail.Controls(33)
        TextBox4 = Me.Detail.Controls(34)
        TextBox5 = Me.Detail.Controls(35)
        TextBox6 = Me.Detail.Controls(36)
        TextBox7 = Me.Detail.Controls(37)
        txtROSS = Me.Detail.Controls(38)

        ' ReportFooter controls are bound here, but the code shown never assigns their text.
        txtTOTAL_URIAGE_YOSAN = Me.ReportFooter.Controls(0)
        txtTOTAL_ARARI_YOSAN = Me.ReportFooter.Controls(1)
        txtTOTAL_ARARI_ARA = Me.ReportFooter.Controls(2)
        txtTOTAL_ARARI_ARAKIN = Me.ReportFooter.Controls(3)
        txtTOTAL_ARARI_ZENNEN = Me.ReportFooter.Controls(4)
        txtTOTAL_KINGAKU_P_TANKA = Me.ReportFooter.Controls(5)
        txtTOTAL_KINGAKU_K_TANKA = Me.ReportFooter.Controls(6)
        txtTOTAL_KINGAKU_NEBIK = Me.ReportFooter.Controls(7)
        txtTOTAL_KINGAKU_ZENNEN = Me.ReportFooter.Controls(8)
        txtTOTAL_KINGAKU_KINGAKU = Me.ReportFooter.Controls(9)
        txtTOTAL_KYAKU_ZENNEN = Me.ReportFooter.Controls(10)
        txtTOTAL_KYAKU_KYAKU = Me.ReportFooter.Controls(11)
        txtTOTAL_KOSU_K_POINT = Me.ReportFooter.Controls(12)
        txtTOTAL_KOSU_ZENNEN = Me.ReportFooter.Controls(13)
        txtTOTAL_KOSU_KOSU = Me.ReportFooter.Controls(14)
        Label7 = Me.ReportFooter.Controls(15)
        Line4 = Me.ReportFooter.Controls(16)
    End Sub

    Private Sub RptMT2421_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.DataInitialize

        ' When the global setting is 1, the header shows only a total page count. txtTotalPage
        ' becomes a running summary over the whole report, the page-number box and its label are
        ' hidden, and Label6 is moved to a fixed Left of 9.66.
        If ModMT2421_Main.gintIniTotalPage = 1 Then
            Me.Label6.Left = 9.66
            Me.txtTotalPage.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.All
            Me.txtPage.Visible = False
            Me.Label5.Visible = False
        End If

        '検索条件設定処理
        Call sub検索条件設定処理()

        ' Registers the unbound fields. FetchData and the assignments below set values by these
        ' exact names, so every name used there must be added here first.
        Me.Fields.Add("PGMID")
        Me.Fields.Add("VER")
        Me.Fields.Add("SEQ")
        Me.Fields.Add("DATE")
        Me.Fields.Add("TITLE")
        Me.Fields.Add("BUNRI_KEY")
        Me.Fields.Add("DBNRI_KEY")
        Me.Fields.Add("TENPO_KEY")
        Me.Fields.Add("SZAI_TA_KOSU")
        Me.Fields.Add("SZAI_TA_DKEI")
        Me.Fields.Add("SZAI_TA_UKEI")
        Me.Fields.Add("SIRALL_KOSU")
        Me.Fields.Add("SIRALL_DKEI")
        Me.Fields.Add("SIRALL_UKEI")
        Me.Fields.Add("URIALL_KOSU")
        Me.Fields.Add("URIALL_DKEI")
        Me.Fields.Add("URIALL_UKEI")
        Me.Fields.Add("URIALL_NEBI")
        Me.Fields.Add("IDO_I_KOSU")
        Me.Fields.Add("IDO_I_DKEI")
        Me.Fields.Add("IDO_I_UKEI")
        Me.Fields.Add("IDO_O_KOSU")
        Me.Fields.Add("IDO_O_DKEI")
        Me.Fields.Add("IDO_O_UKEI")
        Me.Fields.Add("ZAI_R_KOSU")
        Me.Fields.Add("ZAI_R_DKEI")
        Me.Fields.Add("ZAI_R_UKEI")
        Me.Fields.Add("EZAI_TY_KOSU")
        Me.Fields.Add("EZAI_TY_DKEI")
        Me.Fields.Add("EZAI_TY_UKEI")
        Me.Fields.Add("TASSEI")
        Me.Fields.Add("YOSAN")
        Me.Fields.Add("TENPO_CD")
        Me.Fields.Add("TENPO_NM")
        Me.Fields.Add("NYU_KOSU")
        Me.Fields.Add("NYU_DKEI")
        Me.Fields.Add("NYU_UKEI")
        Me.Fields.Add("FUR_I_KOSU")
        Me.Fields.Add("FUR_I_DKEI")
        Me.Fields.Add("FUR_I_UKEI")
        Me.Fields.Add("FUR_O_KOSU")
        Me.Fields.Add("FUR_O_DKEI")
        Me.Fields.Add("FUR_O_UKEI")
        Me.Fields.Add("ROSS")


        ' i is reset to 0 even though the constructor set it to 1. Detail_Format therefore paints
        ' the first row White and the second WhiteSmoke.
        i = 0
        mintPage = 0
        mintGyo = 0
        ' mintPage, mintGyo and mbln1LinePrint are reset at the start of each data pass.
        mbln1LinePrint = True

        ' These header fields are set once per run. FetchData does not change them, so every page
        ' shows the same values.
        Me.Fields("PGMID").Value = ModMT2421_Main.gstrPGMID
        Me.Fields("VER").Value = ModMT2421_Main.gstrVER
        ' The sequence number prints as plain digits with no separators. A value of zero still
        ' prints as "0" because of the trailing 0 placeholder.
        Me.Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' The format string contains a literal Japanese caption and date words around the year,
        ' month, day and 24-hour time. The time is captured when data initialization runs, not
        ' when each page prints.
        Me.Fields("DATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")
        ' Sets the progress-bar maximum to the row count. FetchData sets slot 1 to the number of
        ' rows fetched so far, so the bar reaches this maximum on the last row.
        gcntFP.mcntFPintPbar(0) = mintDetailMax   'プログレスバー最大

    End Sub

    'レポートの内容をもつデータをセットするには、レポートの Fetch Dataイベントを使います。
    Private Sub RptMT2421_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) _
        Handles MyBase.FetchData

        '値がなくなった場合は、eArgs.EOF を TRUE にセットします。
        If mintI > mintDetailMax - 1 Then
            ' Ends the data once mintI passes the last index. With an empty gdtbMain,
            ' mintDetailMax - 1 is -1, so the first call already returns EOF and no detail row
            ' prints.
            eArgs.EOF = True
            Exit Sub
        End If

        ' Several fields below do not copy the column of the same name. The URIALL_UKEI field
        ' shows the URIALL_URKEI column, and URIALL_NEBI is column URIALL_UKEI minus URIALL_URKEI.
        ' For example, 1,050,000 - 1,000,000 prints "50,000".
        mRow_Main = gdtbMain.Rows(mintI)

        ' Sets the title suffix for the flag values 3, 5 and 6. Any other value leaves TITLE as it
        ' was, which for the first row means it was never set.
        Select Case gintRbnFlag2
            Case 3      '月次
                Me.Fields("TITLE").Value = gHeaderTitle & "（月次）"
            Case 5      '年次
                Me.Fields("TITLE").Value = gHeaderTitle & "（年次）"
            Case 6      '期間
                Me.Fields("TITLE").Value = gHeaderTitle & "（期間指定）"
        End Select

        '店舗が 99999の時 ・・・総計
        If CInt(Me.mRow_Main("TENPO")) = 99999 Then
            ' TENPO 99999 marks the combined row. The line is shown above it and the code is left
            ' blank, so its bookmark reads "(店舗：)店舗合計".
            LineDetail.Visible = True
            Me.Fields("TENPO_CD").Value = ""
            Me.Fields("TENPO_NM").Value = "店舗合計"
        Else
            ' The line must be hidden explicitly on ordinary rows. The Visible setting is a
            ' property of the shared Detail section and would otherwise carry over from a
            ' preceding 99999 row.
            LineDetail.Visible = False
            ' "####0" prints the code with no separators or padding; for example, 123 prints as
            ' "123". The next line looks up the name by the same code converted with CInt.
            Me.Fields("TENPO_CD").Value = Format(Me.mRow_Main("TENPO"), "####0")
            Me.Fields("TENPO_NM").Value = gFnc店舗名称取得(CInt(Me.mRow_Main("TENPO")))
        End If

        '在庫高表期首売価
        Me.Fields("SZAI_TA_KOSU").Value = Format(Me.mRow_Main("SZAI_TA_KOSU"), "####,###,##0")
        '在庫高表期首原価
        Me.Fields("SZAI_TA_DKEI").Value = Format(Me.mRow_Main("SZAI_TA_DKEI"), "####,###,##0")
        '在庫高表期首率
        Me.Fields("SZAI_TA_UKEI").Value = Format(Me.mRow_Main("SZAI_TA_UKEI"), "####,###,##0")
        '仕入高表小計数
        Me.Fields("SIRALL_KOSU").Value = Format(Me.mRow_Main("SIRALL_KOSU"), "####,###,##0")
        '仕入高表原価
        Me.Fields("SIRALL_DKEI").Value = Format(Me.mRow_Main("SIRALL_DKEI"), "####,###,##0")
        '仕入高表小計率
        Me.Fields("SIRALL_UKEI").Value = Format(Me.mRow_Main("SIRALL_UKEI"), "####,###,##0")
        '売上高表小計数
        Me.Fields("URIALL_KOSU").Value = Format(Me.mRow_Main("URIALL_KOSU"), "####,###,##0")
        '売上高表原価
        Me.Fields("URIALL_DKEI").Value = Format(Me.mRow_Main("URIALL_DKEI"), "####,###,##0")
        '売上高表売上
        Me.Fields("URIALL_UKEI").Value = Format(Me.mRow_Main("URIALL_URKEI"), "####,###,##0")
        '売上高表値引
        Me.Fields("URIALL_NEBI").Value = Format(CDec(Me.mRow_Main("URIALL_UKEI")) - CDec(Me.mRow_Main("URIALL_URKEI")), "####,###,##0")
        '店間移動高表取込小計数
        Me.Fields("IDO_I_KOSU").Value = Format(Me.mRow_Main("IDO_I_KOSU"), "####,###,##0")
        '店間移動高表取込原価
        Me.Fields("IDO_I_DKEI").Value = Format(Me.mRow_Main("IDO_I_DKEI"), "####,###,##0")
        '店間移動高表取込小計率
        Me.Fields("IDO_I_UKEI").Value = Format(Me.mRow_Main("IDO_I_UKEI"), "####,###,##0")
        '店間移動高表払出小計数
        Me.Fields("IDO_O_KOSU").Value = Format(Me.mRow_Main("IDO_O_KOSU"), "####,###,##0")
        '店間移動高表払出原価
        Me.Fields("IDO_O_DKEI").Value = Format(Me.mRow_Main("IDO_O_DKEI"), "####,###,##0")
        '店間移動高表払出小計率
        Me.Fields("IDO_O_UKEI").Value = Format(Me.mRow_Main("IDO_O_UKEI"), "####,###,##0")
        '在庫訂正増減表小計数
        Me.Fields("ZAI_R_KOSU").Value = Format(Me.mRow_Main("ZAI_R_KOSU"), "####,###,##0")
        '在庫訂正原価
        Me.Fields("ZAI_R_DKEI").Value = Format(Me.mRow_Main("ZAI_R_DKEI"), "####,###,##0")
        '在庫訂正小計率
        Me.Fields("ZAI_R_UKEI").Value = Format(Me.mRow_Main("ZAI_R_UKEI"), "####,###,##0")
        '現在庫表売価
        Me.Fields("EZAI_TY_KOSU").Value = Format(Me.mRow_Main("EZAI_TY_KOSU"), "####,###,##0")
        '現在庫表原価
        Me.Fields("EZAI_TY_DKEI").Value = Format(Me.mRow_Main("EZAI_TY_DKEI"), "####,###,##0")
        '現在庫表率
        Me.Fields("EZAI_TY_UKEI").Value = Format(Me.mRow_Main("EZAI_TY_UKEI"), "####,###,##0")
        '達成率(現在庫 ÷ 前年度末)
        Me.Fields("YOSAN").Value = Format(Me.mRow_Main("YOS_B_ZAIKO"), "####,###,##0")
        ' TASSEI is left blank when either amount is zero. This avoids dividing by a zero
        ' YOS_B_ZAIKO and also suppresses a "0.00%" result when EZAI_TY_DKEI is zero.
        If CDec(Me.mRow_Main("YOS_B_ZAIKO")) = 0 Or CDec(Me.mRow_Main("EZAI_TY_DKEI")) = 0 Then
            Me.Fields("TASSEI").Value = ""
        Else
            ' The ratio is multiplied by 100 and "%" is appended as text. For example, 8,000,000 /
            ' 10,000,000 * 100 = 80 prints "80.00%". Negative amounts are not excluded, so they
            ' can print a negative rate.
            Me.Fields("TASSEI").Value = Format((CDec(Me.mRow_Main("EZAI_TY_DKEI")) / CDec(Me.mRow_Main("YOS_B_ZAIKO"))) * 100, "###0.00") & "%"
        End If
        '前年度末在庫額
        Me.Fields("YOSAN").Value = Format(Me.mRow_Main("YOS_B_ZAIKO"), "####,###,##0")

        '入小計数
        Me.Fields("NYU_KOSU").Value = Format(CDec(Me.mRow_Main("SIRALL_KOSU")) + _
            CDec(Me.mRow_Main("FUR_I_KOSU")) + CDec(Me.mRow_Main("FUR_O_KOSU")) + _
            CDec(Me.mRow_Main("IDO_I_KOSU")) + CDec(Me.mRow_Main("IDO_O_KOSU")) _
            , "####,###,##0")
        '入原価
        Me.Fields("NYU_DKEI").Value = Format(CDec(Me.mRow_Main("SIRALL_DKEI")) + _
            CDec(Me.mRow_Main("FUR_I_DKEI")) + CDec(Me.mRow_Main("FUR_O_DKEI")) + _
            CDec(Me.mRow_Main("IDO_I_DKEI")) + CDec(Me.mRow_Main("IDO_O_DKEI")) _
            , "####,###,##0")
        '入率
        Me.Fields("NYU_UKEI").Value = Format(CDec(Me.mRow_Main("SIRALL_UKEI")) + _
            CDec(Me.mRow_Main("FUR_I_UKEI")) + CDec(Me.mRow_Main("FUR_O_UKEI")) + _
            CDec(Me.mRow_Main("IDO_I_UKEI")) + CDec(Me.mRow_Main("IDO_O_UKEI")) _
            , "####,###,##0")
        '振替高表取込小計数
        Me.Fields("FUR_I_KOSU").Value = Format(Me.mRow_Main("FUR_I_KOSU"), "#,##0")
        '振替高表取込原価
        Me.Fields("FUR_I_DKEI").Value = Format(Me.mRow_Main("FUR_I_DKEI"), "#,##0")
        '振替高表取込小計率
        Me.Fields("FUR_I_UKEI").Value = Format(Me.mRow_Main("FUR_I_UKEI"), "#,##0")
        '振替高表払出小計数
        Me.Fields("FUR_O_KOSU").Value = Format(Me.mRow_Main("FUR_O_KOSU"), "#,##0")
        '振替高表払出原価
        Me.Fields("FUR_O_DKEI").Value = Format(Me.mRow_Main("FUR_O_DKEI"), "#,##0")
        '振替高表払出小計率
        Me.Fields("FUR_O_UKEI").Value = Format(Me.mRow_Main("FUR_O_UKEI"), "#,##0")

        ' ROSS uses the shorter "#,##0" pattern like the FUR fields. Its formatted text is what
        ' Detail_Format parses back when gintSORI_Type is not 0. The NYU fields above each add
        ' five columns; for example, SIRALL 100 + FUR_I 10 + FUR_O -5 + IDO_I 20 + IDO_O -15 gives
        ' 110.
        Me.Fields("ROSS").Value = Format(Me.mRow_Main("ROSS"), "#,##0")

        ' The cursor advances only after every field has been filled, so the next call reads the
        ' following row. This count of fetched rows is also the progress value.
        mintI = mintI + 1
        gcntFP.mcntFPintPbar(1) = mintI

        ' Called once per fetched row with argument 6, after the progress value has been updated.
        Call gcntFP.cntsubFP_Disp(6)
        ' Tells the engine that a record is available, so it formats a detail row from the fields
        ' set above.
        eArgs.EOF = False
    End Sub

    ''' <summary>
    ''' Runs once for each detail row after the field values have reached the text boxes. It reads
    ''' the formatted text back, because the calculation uses the values as printed rather than the
    ''' data row.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        '店コードにしおり作成
        Detail.AddBookmark("(店舗：" & Me.txtTENPO_CD.Text & ")" & Me.txtTENPO_NM.Text)

        'ゼブラ
        If i Mod 2 = 0 Then
            ' Even counts get White and odd counts get WhiteSmoke. Starting from 0, the rows
            ' alternate White, WhiteSmoke, White and so on down the report.
            Detail.BackColor = Color.White
        Else
            Detail.BackColor = Color.WhiteSmoke
        End If

        ' Incremented after the colour is chosen, so the parity test above always uses the count
        ' before the current row.
        i += 1

        ' GENKA is the cost subtracted from URIAGE. URIAGE is parsed from txtURIALL_UKEI, which
        ' FetchData filled from the URIALL_URKEI column.
        Dim GENKA, URIAGE As Decimal
        GENKA = 0
        URIAGE = 0

        '売上表原価
        If gintSORI_Type = 0 Then
            ' GENKA is the amount subtracted from URIAGE to get the gross profit. It is parsed
            ' back from the formatted detail text, so these text boxes must hold numeric text,
            ' including on the store-total row. CDec of an empty string throws.
            GENKA = CDec(txtURIALL_DKEI.Text)
        Else
            ' When gintSORI_Type is not 0, ROSS is deducted from the cost. For example, DKEI
            ' 780,000 and ROSS 20,000 give GENKA 760,000, so with URIAGE 1,000,000 the SORI amount
            ' becomes 240,000 instead of 220,000.
            GENKA = CDec(txtURIALL_DKEI.Text) - CDec(txtROSS.Text)
        End If

        '売上表売上
        URIAGE = CDec(txtURIALL_UKEI.Text)


        '売上総利額
        txtSORI.Text = Format(URIAGE - GENKA, "####,###,##0")

        '売上総利率（少額関係なし）
        If URIAGE - GENKA < 1 Or URIAGE < 1 Then
            ' The rate is blank whenever the profit or URIAGE is below 1. Losses, zero sales and
            ' fractional amounts therefore print no rate, and the division below never sees a zero
            ' or negative divisor.
            txtSORIRITU.Text = ""
        Else
            ' The "%" in the format multiplies by 100. For example, URIAGE 1,000,000 and GENKA
            ' 780,000 give 220,000 / 1,000,000 = 0.22, printed as "22.00%".
            txtSORIRITU.Text = Format((URIAGE - GENKA) / URIAGE, "##0.00%")
        End If

    End Sub

    '検索条件設定処理
    Private Sub sub検索条件設定処理()
        ' Builds a table of the active print conditions, reorders it by screen position, and
        ' writes it into the numbered header labels. It then fills the three option labels and the
        ' column titles. DataInitialize calls it before any data is fetched.
        Dim dtbSort As DataTable
        Dim dtbTitle As New DataTable
        Dim intMax As Integer
        ' Sort expression for the DataView, ordering the condition rows by POSY ascending. The
        ' surrounding spaces are ignored by the sort parser.
        Dim strSort As String = " POSY "

        ' Creates the NAME, POSY, FROM, To and TOFLAG columns. The collecting routine assumes they
        ' exist.
        Call subdtbTitle_New_Set(dtbTitle)
        ' Sub検索条件格納 adds 1 for every row it appends. Starting at -1 therefore leaves intMax equal
        ' to the last row index, or -1 when no condition is active.
        intMax = -1
        Call Sub検索条件格納(dtbTitle, intMax)

        Dim dvwTitle As DataView = dtbTitle.DefaultView
        ' Clone copies only the column schema. The rows are imported below in sorted order, so
        ' that index 0 of the new table is the condition with the smallest POSY.
        dtbSort = dtbTitle.Clone()
        dvwTitle.Sort = strSort
        Dim drvTitle As DataRowView
        For Each drvTitle In dvwTitle
            dtbSort.ImportRow(drvTitle.Row)
        Next
        dtbTitle.Clear()
        ' From here on the sorted copy replaces the original. The label slots are filled by row
        ' index, which now follows POSY.
        dtbTitle = dtbSort
        ' intMax is still valid after sorting, because sorting changes only the order of the rows,
        ' not their number.
        Call Sub検索条件設定(dtbTitle, intMax)
        dtbTitle = Nothing

        ' Option labels map as follows: entry 2 goes to lbl11, entry 1 to lbl12 and entry 3 to
        ' lbl13. A flag of 1 makes the label visible. A type outside 1 to 8 leaves it visible with
        ' whatever text the layout gave it.
        With gudtラジオボックス項目Data(2)
            If .mintFlag = 1 Then
                lbl11.Visible = True
                Select Case gintRbn2_Type
                    Case 1
                        ' The text is the group name, two spaces, then the caption for the chosen
                        ' choice. For example, type 3 appends mstrchkNm3.
                        lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm1
                    Case 2
                        lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm2
                    Case 3
                        lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm3
                    Case 4
                        lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm4
                    Case 5
                        lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm5
                    Case 6
                        lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm6
                    Case 7
                        lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm7
                    Case 8
                        lbl11.Text = .mstrGbxNm & Space(2) & .mstrchkNm8
                End Select
            End If
        End With

        ' Same pattern as above, using entry 1 and gintRbn1_Type to fill lbl12.
        With gudtラジオボックス項目Data(1)
            If .mintFlag = 1 Then
                lbl12.Visible = True
                Select Case gintRbn1_Type
                    Case 1
                        lbl12.Text = .mstrGbxNm & Space(2) & .mstrchkNm1
                    Case 2
                        lbl12.Text = .mstrGbxNm & Space(2) & .mstrchkNm2
                    Case 3
                        lbl12.Text = .mstrGbxNm & Space(2) & .mstrchkNm3
                    Case 4
                        lbl12.Text = .mstrGbxNm & Space(2) & .mstrchkNm4
                    Case 5
                        lbl12.Text = .mstrGbxNm & Space(2) & .mstrchkNm5
                    Case 6
                        lbl12.Text = .mstrGbxNm & Space(2) & .mstrchkNm6
                    Case 7
                        lbl12.Text = .mstrGbxNm & Space(2) & .mstrchkNm7
                    Case 8
                        lbl12.Text = .mstrGbxNm & Space(2) & .mstrchkNm8
                End Select
            End If
        End With

        ' Same pattern again, using entry 3 and gintRbn3_Type to fill lbl13.
        With gudtラジオボックス項目Data(3)
            If .mintFlag = 1 Then
                lbl13.Visible = True
                Select Case gintRbn3_Type
                    Case 1
                        lbl13.Text = .mstrGbxNm & Space(2) & .mstrchkNm1
                    Case 2
                        lbl13.Text = .mstrGbxNm & Space(2) & .mstrchkNm2
                    Case 3
                        lbl13.Text = .mstrGbxNm & Space(2) & .mstrchkNm3
                    Case 4
                        lbl13.Text = .mstrGbxNm & Space(2) & .mstrchkNm4
                    Case 5
                        lbl13.Text = .mstrGbxNm & Space(2) & .mstrchkNm5
                    Case 6
                        lbl13.Text = .mstrGbxNm & Space(2) & .mstrchkNm6
                    Case 7
                        lbl13.Text = .mstrGbxNm & Space(2) & .mstrchkNm7
                    Case 8
                        lbl13.Text = .mstrGbxNm & Space(2) & .mstrchkNm8
                End Select
            End If
        End With

        '帳票ヘッダー項目
        With gudt帳票ヘッダー項目Data(1)
            ' Column titles come from the first header-settings entry. Names 1 to 18 are copied
            ' straight to lblH01 to lblH18 without any default.
            lblH01.Text = .mstrHeaderNm1
            lblH02.Text = .mstrHeaderNm2
            lblH03.Text = .mstrHeaderNm3
            lblH04.Text = .mstrHeaderNm4
            lblH05.Text = .mstrHeaderNm5
            lblH06.Text = .mstrHeaderNm6
            lblH07.Text = .mstrHeaderNm7
            lblH08.Text = .mstrHeaderNm8
            lblH09.Text = .mstrHeaderNm9
            lblH10.Text = .mstrHeaderNm10
            lblH11.Text = .mstrHeaderNm11
            lblH12.Text = .mstrHeaderNm12
            lblH13.Text = .mstrHeaderNm13
            lblH14.Text = .mstrHeaderNm14
            lblH15.Text = .mstrHeaderNm15
            lblH16.Text = .mstrHeaderNm16
            lblH17.Text = .mstrHeaderNm17
            lblH18.Text = .mstrHeaderNm18
            ' Only names 19 and 20 have fallback captions, used when the setting is an empty
            ' string.
            If .mstrHeaderNm19 = "" Then
                lblH31.Text = "振替＋"
            Else
                lblH31.Text = .mstrHeaderNm19
            End If
            If .mstrHeaderNm20 = "" Then
                lblH32.Text = "振替－"
            Else
                lblH32.Text = .mstrHeaderNm20
            End If
        End With
    End Sub

    '検索条件テーブル作成
    Private Sub subdtbTitle_New_Set(ByRef dtbtitle As DataTable)
        ' Called on a freshly created table. Calling it again on the same table would fail,
        ' because the columns would already exist.
        dtbtitle.Clear()
        ' The column is created as "To", but the code writes and reads it as "TO". DataTable
        ' column lookup ignores case when only one column matches, so both refer to the same
        ' column.
        dtbtitle.Columns.Add("NAME", GetType(String))
        dtbtitle.Columns.Add("POSY", GetType(Integer))
        dtbtitle.Columns.Add("FROM", GetType(String))
        dtbtitle.Columns.Add("To", GetType(String))
        dtbtitle.Columns.Add("TOFLAG", GetType(Integer))
        ' The defaults matter. Rows that never set TO or TOFLAG get "" and 0, so the later CStr
        ' and CInt calls do not fail on DBNull, and the range labels stay hidden.
        dtbtitle.Columns("NAME").DefaultValue = ""
        dtbtitle.Columns("POSY").DefaultValue = 0
        dtbtitle.Columns("FROM").DefaultValue = ""
        dtbtitle.Columns("To").DefaultValue = ""
        dtbtitle.Columns("TOFLAG").DefaultValue = 0
    End Sub

    '検索条件格納
    Private Sub Sub検索条件格納(ByRef dtbTitle As DataTable, ByRef intJ As Integer)
        ' Walks the 23 condition items on the print-range form and appends one row per active
        ' condition, sometimes two. intJ is passed ByRef so the caller learns the last index.
        Dim drTitle As DataRow
        Dim intI As Integer

        ' The item index chooses which form text boxes supply FROM and TO. Each case pairs a fixed
        ' item number with its own pair of boxes.
        For intI = 1 To 23
            With gFrmプリント範囲.gudt項目Data(intI)
                Select Case intI
                    Case 1
                        ' Item 1 is added when its flag is 1 or when the processing store is not
                        ' 99999. Only when the store is 99999 does the row get a TO value and the
                        ' item's TOFLAG; otherwise it shows a single FROM value.
                        If .mintFlag = 1 Or Not (gintIni処理店舗 = 99999) Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt店舗From.Text
                            If gintIni処理店舗 = 99999 Then
                                drTitle("TO") = gFrmプリント範囲.txt店舗To.Text
                                drTitle("TOFLAG") = .mintToTxtFlag
                            End If
                            dtbTitle.Rows.Add(drTitle)
                        End If
                        ' Flag 10 or 11 adds a second row with the fixed text "自由選択" and no range.
                        ' In item 1 this can coincide with the row above when the store is not
                        ' 99999, giving two rows at the same POSY.
                        If .mintFlag = 10 Or .mintFlag = 11 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = "自由選択"
                            drTitle("TO") = ""
                            drTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 2
                        ' Item 2 is controlled by whether the form's year-month label is visible,
                        ' not by its flag.
                        If gFrmプリント範囲.lbl年月.Visible Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt年月From.Text
                            drTitle("TO") = gFrmプリント範囲.txt年月To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 3
                        ' Item 3 takes FROM from the date box. The range end is shown only when
                        ' the To box is visible, and TOFLAG is then forced to 1 instead of using
                        ' the item's own setting.
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt日付From.Text
                            If gFrmプリント範囲.txt日付To.Visible Then
                                drTitle("TO") = gFrmプリント範囲.txt日付To.Text
                                drTitle("TOFLAG") = 1
                            End If
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 4
                        ' Items 4 to 23 mostly follow one pattern: flag 1 adds a From/To row using
                        ' the item's TOFLAG. Items 6, 7, 8 and 19 also have the "自由選択" row.
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt大分類From.Text
                            drTitle("TO") = gFrmプリント範囲.txt大分類To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 5
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt分類From.Text
                            drTitle("TO") = gFrmプリント範囲.txt分類To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 6
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt部門From.Text
                            drTitle("TO") = gFrmプリント範囲.txt部門To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                        ' Same free-selection row as item 1, added for flag 10 or 11 on item 6.
                        If .mintFlag = 10 Or .mintFlag = 11 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = "自由選択"
                            drTitle("TO") = ""
                            drTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 7
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt仕入先From.Text
                            drTitle("TO") = gFrmプリント範囲.txt仕入先To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                        ' Free-selection row for item 7.
                        If .mintFlag = 10 Or .mintFlag = 11 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = "自由選択"
                            drTitle("TO") = ""
                            drTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 8
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txtメーカーFrom.Text
                            drTitle("TO") = gFrmプリント範囲.txtメーカーTo.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                        ' Free-selection row for item 8.
                        If .mintFlag = 10 Or .mintFlag = 11 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = "自由選択"
                            drTitle("TO") = ""
                            drTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 9
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt商品From.Text
                            drTitle("TO") = gFrmプリント範囲.txt商品To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 10
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt得意先From.Text
                            drTitle("TO") = gFrmプリント範囲.txt得意先To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 11
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt担当者From.Text
                            drTitle("TO") = gFrmプリント範囲.txt担当者To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 12
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txtクラスFrom.Text
                            drTitle("TO") = gFrmプリント範囲.txtクラスTo.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 13
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt委託From.Text
                            drTitle("TO") = gFrmプリント範囲.txt委託To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 14
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txtレポートFrom.Text
                            drTitle("TO") = gFrmプリント範囲.txtレポートTo.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 15
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txtレジFrom.Text
                            drTitle("TO") = gFrmプリント範囲.txtレジTo.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 16
                        ' Item 16 reads its range end from a box whose name has a lower-case "to".
                        ' Control names are not case-sensitive in Visual Basic, so this makes no
                        ' difference.
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt品番From.Text
                            drTitle("TO") = gFrmプリント範囲.txt品番to.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 17
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txtカラーFrom.Text
                            drTitle("TO") = gFrmプリント範囲.txtカラーTo.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 18
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txtサイズFrom.Text
                            drTitle("TO") = gFrmプリント範囲.txtサイズTo.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 19
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt季節From.Text
                            drTitle("TO") = gFrmプリント範囲.txt季節To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                        ' Free-selection row for item 19, the last item that has one.
                        If .mintFlag = 10 Or .mintFlag = 11 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = "自由選択"
                            drTitle("TO") = ""
                            drTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 20
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt年月日From.Text
                            drTitle("TO") = gFrmプリント範囲.txt年月日To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 21
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt年月日２From.Text
                            drTitle("TO") = gFrmプリント範囲.txt年月日２To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 22
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt年月日３From.Text
                            drTitle("TO") = gFrmプリント範囲.txt年月日３To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                    Case 23
                        ' Item 23 is the last item read. Conditions beyond it are never collected.
                        If .mintFlag = 1 Then
                            intJ = intJ + 1
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .mintPosY
                            drTitle("NAME") = Replace(.mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt年月日４From.Text
                            drTitle("TO") = gFrmプリント範囲.txt年月日４To.Text
                            drTitle("TOFLAG") = .mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If
                End Select
            End With
        Next
    End Sub

    '検索条件設定
    Private Sub Sub検索条件設定(ByVal dtbTitle As DataTable, ByVal intmax As Integer)
        ' Copies each sorted condition row into the numbered header slots. Row 0 goes to
        ' lbl1/lbl1From/lbl1Kara/lbl1To, row 1 to the lbl2 set, and so on.
        Dim drTitle As DataRow
        Dim intI As Integer

        ' With intmax -1 the loop body never runs and all slots keep their layout state. Rows
        ' after index 9 are read but match no case, so at most ten conditions are printed.
        For intI = 0 To intmax
            drTitle = dtbTitle.Rows(intI)
            Select Case intI
                Case 0
                    ' A TOFLAG of 1 shows the separator label and the range end. Otherwise only
                    ' the name and FROM are shown, for example a single value or "自由選択".
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        lbl1Kara.Visible = True
                        lbl1To.Visible = True
                        lbl1To.Text = CStr(drTitle("TO"))
                    End If
                    ' Name and FROM are shown for every row that reaches a slot, whether or not it
                    ' has a range.
                    lbl1.Visible = True
                    lbl1From.Visible = True
                    lbl1.Text = CStr(drTitle("NAME"))
                    lbl1From.Text = CStr(drTitle("FROM"))
                Case 1
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        lbl2Kara.Visible = True
                        lbl2To.Visible = True
                        lbl2To.Text = CStr(drTitle("TO"))
                    End If
                    lbl2.Visible = True
                    lbl2From.Visible = True
                    lbl2.Text = CStr(drTitle("NAME"))
                    lbl2From.Text = CStr(drTitle("FROM"))
                Case 2
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        lbl3Kara.Visible = True
                        lbl3To.Visible = True
                        lbl3To.Text = CStr(drTitle("TO"))
                    End If
                    lbl3.Visible = True
                    lbl3From.Visible = True
                    lbl3.Text = CStr(drTitle("NAME"))
                    lbl3From.Text = CStr(drTitle("FROM"))
                Case 3
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        lbl4Kara.Visible = True
                        lbl4To.Visible = True
                        lbl4To.Text = CStr(drTitle("TO"))
                    End If
                    lbl4.Visible = True
                    lbl4From.Visible = True
                    lbl4.Text = CStr(drTitle("NAME"))
                    lbl4From.Text = CStr(drTitle("FROM"))
                Case 4
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        lbl5Kara.Visible = True
                        lbl5To.Visible = True
                        lbl5To.Text = CStr(drTitle("TO"))
                    End If
                    lbl5.Visible = True
                    lbl5From.Visible = True
                    lbl5.Text = CStr(drTitle("NAME"))
                    lbl5From.Text = CStr(drTitle("FROM"))
                Case 5
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        lbl6Kara.Visible = True
                        lbl6To.Visible = True
                        lbl6To.Text = CStr(drTitle("TO"))
                    End If
                    lbl6.Visible = True
                    lbl6From.Visible = True
                    lbl6.Text = CStr(drTitle("NAME"))
                    lbl6From.Text = CStr(drTitle("FROM"))
                Case 6
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        lbl7Kara.Visible = True
                        lbl7To.Visible = True
                        lbl7To.Text = CStr(drTitle("TO"))
                    End If
                    lbl7.Visible = True
                    lbl7From.Visible = True
                    lbl7.Text = CStr(drTitle("NAME"))
                    lbl7From.Text = CStr(drTitle("FROM"))
                Case 7
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        lbl8Kara.Visible = True
                        lbl8To.Visible = True
                        lbl8To.Text = CStr(drTitle("TO"))
                    End If
                    lbl8.Visible = True
                    lbl8From.Visible = True
                    lbl8.Text = CStr(drTitle("NAME"))
                    lbl8From.Text = CStr(drTitle("FROM"))
                Case 8
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        lbl9Kara.Visible = True
                        lbl9To.Visible = True
                        lbl9To.Text = CStr(drTitle("TO"))
                    End If
                    lbl9.Visible = True
                    lbl9From.Visible = True
                    lbl9.Text = CStr(drTitle("NAME"))
                    lbl9From.Text = CStr(drTitle("FROM"))
                ' The tenth and last slot. Any further condition rows have no label to go to and
                ' are dropped silently.
                Case 9
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        lbl10Kara.Visible = True
                        lbl10To.Visible = True
                        lbl10To.Text = CStr(drTitle("TO"))
                    End If
                    lbl10.Visible = True
                    lbl10From.Visible = True
                    lbl10.Text = CStr(drTitle("NAME"))
                    lbl10From.Text = CStr(drTitle("FROM"))
            End Select
        Next
    End Sub
End Class
