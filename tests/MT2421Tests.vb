Imports System.Text

''' <summary>
''' Tests of start-up, the definition file, the start argument, F1 and the input checks. Each test
''' runs the main form through subRun, so its body executes inside the shown print-range dialog and
''' F1 is pressed afterwards.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Start_WritesDefinitionFile_AndReadsItBackOnTheNextStart()
        ' subInit deletes this file before the first run, so the first start must write it. The
        ' later subInit(True) keeps it, so the second start reads the edited copy.
        Dim strFile As String = Application.StartupPath & "/INI/MT2421_店舗在庫詳細表.xml"
        subRun(Sub(frm)
                   Assert.True(File.Exists(strFile))
                   Assert.Equal("本社", gFrmプリント範囲.CntHP.mcntHP_NAME(1))
                   Assert.True(gFrmプリント範囲.txt店舗From.Visible And gFrmプリント範囲.txt日付From.Visible And gFrmプリント範囲.chk1_2.Visible)
                   ' No start argument: 期間指定 with the date To box.
                   Assert.True(gFrmプリント範囲.rbn2_6.Checked And gFrmプリント範囲.txt日付To.Visible)
               End Sub)
        Dim encSJIS As Encoding = Encoding.GetEncoding("Shift_JIS")
        ' The file is read and rewritten as Shift_JIS. Replacing the title text shows that the
        ' next start takes mcntHP_NAME(0) from the file.
        File.WriteAllText(strFile, File.ReadAllText(strFile, encSJIS).Replace("店舗別商品管理表", "店舗在庫詳細表"), encSJIS)
        subInit(True)
        ' False skips a second subInit, which would delete the edited file that was just kept.
        subRun(Sub(frm) Assert.Equal("店舗在庫詳細表", gFrmプリント範囲.CntHP.mcntHP_NAME(0)), False)
    End Sub

    <Fact>
    Public Sub UnreadableDefinition_ShowsMessage90_AndCloses()
        subInit()
        ' An unclosed root element leaves the XML unreadable; the form must show the one message
        ' and leave gFrmプリント範囲 as Nothing.
        File.WriteAllText(Application.StartupPath & "/INI/MT2421_店舗在庫詳細表.xml", "<XmlData>", Encoding.GetEncoding("Shift_JIS"))
        Dim frm As New mFrmMT2421
        Assert.Equal({"画面定義ファイルを読めませんでした。"}, fncMsgBox(Sub() frm.Show()))
        Assert.Null(gFrmプリント範囲)
    End Sub

    <Fact>
    Public Sub StartArgument_ChoosesThePeriodOption()
        subRun(Sub(frm)
                   For Each strArg As String In {"3", "5", "x"}
                       ' Each pass resets the radio items to four entries with index 2 flagged, so
                       ' a previous argument's check flags cannot carry over.
                       ReDim gFrmプリント範囲.gudtラジオボックス項目Data(3)
                       gFrmプリント範囲.gudtラジオボックス項目Data(2).mintFlag = 1
                       fncCall(frm, "subＣｏｍｍａｎｄ項目定義変換処理", New Object() {Split(strArg, ",")})
                       fncCall(frm, "subCommand_処理")
                       With gFrmプリント範囲.gudtラジオボックス項目Data(2)
                           ' Exactly one flag is expected per argument: "3" sets chk3, "5" sets
                           ' chk5, and "x" ends up on chk6.
                           Assert.Equal(New Boolean() {strArg = "3", strArg = "5", strArg = "x"}, New Boolean() {.mblnchkNm3_Chk, .mblnchkNm5_Chk, .mblnchkNm6_Chk})
                       End With
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub F1_WritesTheOperatorBackToTheSettings()
        ' The body only sets the operator; subRun presses F1 after it, and the read-back expects
        ' 42 saved zero-padded to five digits.
        subRun(Sub(frm) gFrmプリント範囲.glngIni担当者 = 42)
        ' A fresh ClsCommDB reads the settings from disk, so the assertion sees what F1 wrote
        ' rather than the in-memory object.
        Dim objDB As New ClsCommDB With {.mstrPATH = Application.StartupPath}
        Assert.True(objDB.pfc共通開始(Nothing))
        Assert.Equal("00042", objDB.Xml初期設定.Xml担当者)
    End Sub

    <Fact>
    Public Sub InputCheck_FlagsBadValues_AndStopsTheOutput()
        subRun(Sub(frm)
                   With gFrmプリント範囲
                       Assert.False(.mblnERR_On)
                       ' A non-numeric store code raises the error flag as soon as the text
                       ' changes, and the run check then refuses with the shared message.
                       .txt店舗From.Text = "a"
                       Assert.True(.mblnERR_On)
                       Assert.False(CBool(fncCall(frm, "fnc実行条件チェック")))
                       Assert.Equal("入力内容に誤りがあります。", .CntFP.mcntFPstrMsg)
                       .txt店舗From.Text = "500"
                       ' From 500 above To 20 is an inverted range and must raise the flag.
                       .txt店舗To.Text = "20"
                       Assert.True(.mblnERR_On)
                       .txt店舗To.Text = "900"
                       ' February 30 does not exist, so it is flagged; February 28 clears the last
                       ' error.
                       .txt日付From.Text = "2026/02/30"
                       Assert.True(.mblnERR_On)
                       .txt日付From.Text = "2026/02/28"
                       Assert.False(.mblnERR_On)
                       ' With both output options unticked there is nothing to print, so the run
                       ' check fails although every field is valid.
                       .chk1_1.Checked = False
                       .chk1_2.Checked = False
                       Assert.False(CBool(fncCall(frm, "fnc実行条件チェック")))
                   End With
               End Sub)
    End Sub

End Class

Public Class AggregationTests

    ''' <summary>
    ''' Writes the header and then the items to a fresh temp file, and returns its lines read back
    ''' as Shift_JIS.
    ''' </summary>
    Private Function fncCSV(ByVal frm As mFrmMT2421) As String()
        gobjCommDB.mstrCSV_Write_File_Name = Path.GetTempFileName
        Assert.True(CBool(fncCall(frm, "fncCSV_Write_Head")))
        Assert.True(CBool(fncCall(frm, "fncCSV_Write_Item")))
        Return File.ReadAllLines(gobjCommDB.mstrCSV_Write_File_Name, Encoding.GetEncoding("Shift_JIS"))
    End Function

    <Fact>
    Public Sub F8_Monthly_WritesStoresAndTotal()
        subRun(Sub(frm)
                   gFrmプリント範囲.txt日付From.Text = "2026/12/16"
                   fnc集計(frm, 3)
                   Dim strLine() As String = fncCSV(frm)
                   Assert.Equal("店舗別商品管理表(月次)(MT2421)", strLine(0))
                   Assert.StartsWith("店舗,店舗名称,繰越在庫_数量,", strLine(1))
                   ' Six lines: title, column header, the three stores of company 1 and the total;
                   ' company 2's store is not listed.
                   Assert.Equal(6, strLine.Length)
                   ' Store 1: opening 105 = 100 counted on 10/31 + 10 bought − 5 sold in November.
                   ' 70.80 is the 70800 closing cost over the 100000 budget. 10000 gross profit =
                   ' 28000 sales − 18000 cost, which is 35.71% of sales.
                   Assert.Equal("1,本店,105,63000,105000,40,24000,40000,9,5400,9000,-4,-2400,-4000,0,0,0,0,0,0,45,27000,45000,30,18000,28000," &
                                "-2,-1200,-2000,118,70800,118000,100000,70.80,10000,35.71,", strLine(2))
                   ' Store 3 has no movement rows and still appears, with zeros.
                   Assert.StartsWith("3,郊外店,0,", strLine(4))
                   ' The total adds the stores: 155 = 105 + 50 opening, and 36.00 is 13500 profit
                   ' over 37500 sales (28000 + 9500).
                   Assert.Equal(",店舗合計,155,93000,155000,60,36000,60000,9,5400,9000,-4,-2400,-4000,2,1200,2000,-1,-600,-1000,66,39600,66000,40,24000,37500," &
                                "-2,-1200,-2000,179,107400,179000,140000,76.71,13500,36.00,", strLine(5))
                   ' A directory cannot be opened as a file, so the write must return False.
                   gobjCommDB.mstrCSV_Write_File_Name = Path.GetTempPath
                   Assert.False(gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, "x"))
                   ' 店舗合計 off: the stores only.
                   gFrmプリント範囲.chk1_2.Checked = False
                   ' Unticking 店舗合計 drops the total row, leaving the three stores.
                   Assert.Equal(3, fnc集計(frm, 3).Rows.Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub MonthBookStock_IsTheNextMonthsOpening_AndYearAndPeriodRanges()
        subRun(Sub(frm)
                   gFrmプリント範囲.txt日付From.Text = "2026/11/16"
                   Dim decNov As Decimal = fncRow(fnc集計(frm, 3), 1)("EZAI_TY_DKEI")
                   gFrmプリント範囲.txt日付From.Text = "2026/12/01"
                   ' December's opening at cost must equal November's closing book stock, so the
                   ' months chain without a new stocktake.
                   Assert.Equal(decNov, fncRow(fnc集計(frm, 3), 1)("SZAI_TA_DKEI"))
                   ' 期首 4: the year 2026/04-2027/03 opens with no stocktake before it.
                   Dim dRow As DataRow = fncRow(fnc集計(frm, 5), 1)
                   ' 18 = 0 opening + 50 bought (10 + 40) − 35 sold (5 + 30) + 3 from the movement
                   ' rows.
                   Assert.Equal(New Decimal() {0, 50, 35, 18}, New Decimal() {dRow("SZAI_TA_KOSU"), dRow("SIRALL_KOSU"), dRow("URIALL_KOSU"), dRow("EZAI_TY_KOSU")})
                   gFrmプリント範囲.txt日付From.Text = "2026/12/06"
                   gFrmプリント範囲.txt日付To.Text = "2026/12/08"
                   dRow = fncRow(fnc集計(frm, 6), 1)
                   ' Range 12/06–12/08: opening 145 is the 105 brought into December plus the 40
                   ' bought on 12/05. There are no purchases in range, the 30 sold is the 12/06
                   ' row, and 5 in and 3 out are the 12/08 movements.
                   Assert.Equal(New Decimal() {145, 0, 30, 5, -3}, New Decimal() {dRow("SZAI_TA_KOSU"), dRow("SIRALL_KOSU"), dRow("URIALL_KOSU"), dRow("IDO_I_KOSU"), dRow("IDO_O_KOSU")})
               End Sub)
    End Sub

    <Fact>
    Public Sub DateManager_ClosingDayAndFirstMonth()
        Dim obj As New Cls日付管理 With {.mint期首 = 4, .mint締日 = 20, .mintStartDate = 20261205, .mintEndDate = 20261205}
        Assert.True(obj.Fnc日付範囲取得())
        obj.Fnc年月範囲取得()
        ' With closing day 20, 12/05 falls in the month 11/21–12/20. The year runs from 3/21 to
        ' the next 3/20, because month 4 begins the day after the 3/20 close.
        Assert.Equal(New Integer() {20261121, 20261220, 20260321, 20270320}, New Integer() {obj.mintStart月日付, obj.mintEnd月日付, obj.mintStart年日付, obj.mintEnd年日付})
        obj.mint締日 = 0
        obj.mintStartDate = 20270215
        obj.Fnc年月範囲取得()
        ' Closing day 0 means calendar months: February 2027 ends on the 28th, and the year is
        ' 2026/04/01–2027/03/31.
        Assert.Equal(New Integer() {20270201, 20270228, 20260401, 20270331}, New Integer() {obj.mintStart月日付, obj.mintEnd月日付, obj.mintStart年日付, obj.mintEnd年日付})
        obj.mintEndDate = 20270214
        ' An end date before the start date is refused.
        Assert.False(obj.Fnc日付範囲取得())
    End Sub

    <Fact>
    Public Sub SettingRows_ZKUBN2FilterAndGrossProfitLessLoss()
        subInit()
        subExec("INSERT INTO sname VALUES (1, 999, 97, '', 1), (1, 999, 96, '', 1)")
        subRun(Sub(frm)
                   gFrmプリント範囲.txt日付From.Text = "2026/12/16"
                   ' Store 2's sale is in department 20 (ZKUBN2 = 2): book stock leaves it out.
                   Assert.Equal(71D, fncRow(fnc集計(frm, 3), 2)("EZAI_TY_KOSU"))
                   ' Store 1's loss is −1200, the cost value of the movement row with −2 units.
                   Assert.Equal(-1200D, fncRow(gdtbMain, 1)("ROSS"))
                   ' Gross profit less loss: 10000 − 1200 = 8800, which is 31.43% of 28000 sales.
                   Assert.EndsWith(",8800,31.43,", fncCSV(frm)(2))
               End Sub, False)
    End Sub

    <Fact>
    Public Sub F3_DuringTheSecondRun_StopsAndWritesNothing()
        subRun(Sub(frm)
                   ' Counts showings of the detail form, and cancels on the second one.
                   ' BeginInvoke queues the click so it runs after the visibility change
                   ' completes.
                   Dim intShown As Integer = 0
                   AddHandler gFrm集計明細.VisibleChanged,
                       Sub()
                           If gFrm集計明細.Visible Then intShown += 1
                           If gFrm集計明細.Visible And intShown = 2 Then gFrm集計明細.BeginInvoke(Sub() fncCall(gFrm集計明細, "btn中止_Click", Nothing, EventArgs.Empty))
                       End Sub
                   gFrmプリント範囲.txt日付From.Text = "2026/12/16"
                   gFrmプリント範囲.rbn2_3.Checked = True
                   fncCall(frm, "gFrmプリント範囲_Out", 8)
                   Assert.True(gFrm集計明細.gblnCancel)
                   ' After the cancel the record count must be zero and no message may be set.
                   Assert.Equal(0D, fncField(frm, "mdecRec_Cnt"))
                   Assert.Equal("", gFrmプリント範囲.CntFP.mcntFPstrMsg)
               End Sub)
    End Sub

End Class

Public Class ReportTests

    ''' <summary>
    ''' Gathers the text of every drawn item on every page, skipping items without text.
    ''' </summary>
    Private Function fncTexts(ByVal rpt As RptMT2421_Out) As List(Of String)
        Return rpt.Document.Pages.SelectMany(Function(p) p.Items).Where(Function(i) i.Text IsNot Nothing).Select(Function(i) i.Text).ToList
    End Function

    <Fact>
    Public Sub Report_HoldsEveryRow_TotalAndGrossProfit()
        subInit()
        ' An extra store-3 sale costing 1000 but sold for 800 gives a gross profit of −200.
        subExec("INSERT INTO urtzm (kaisya,ymd,tenpo,bumon,kosu,dkei,ukei,urkei) VALUES (1,20261206,3,10,1,1000,1000,800)")
        subRun(Sub(frm)
                   gFrmプリント範囲.txt日付From.Text = "2026/12/16"
                   fnc集計(frm, 3)
                   Dim rpt As New RptMT2421_Out
                   rpt.Run()
                   Dim lst As List(Of String) = fncTexts(rpt)
                   Assert.Equal(1, rpt.Document.Pages.Count)
                   For Each strText As String In {"店舗別商品管理表（月次）", "MT2421", "本店", "店舗合計", "118,000", "70.80%", "10,000", "35.71%", "2,000", "-200"}
                       Assert.Contains(strText, lst)
                   Next
                   Assert.Contains(lst, Function(t) t.StartsWith("期間指定") And t.Contains("月　次"))
                   ' Store 3 sold at a loss: its rate stays blank.
                   Dim sngY As Single = rpt.Document.Pages(0).Items.First(Function(i) i.Text = "-200").Y
                   Assert.DoesNotContain(rpt.Document.Pages(0).Items, Function(i) i.Y = sngY And i.Text IsNot Nothing AndAlso i.Text.EndsWith("%"))
               End Sub, False)
    End Sub

    <Fact>
    Public Sub F7_F6_PdfAndPrint()
        ' Printing to printer "PDF" adds a file to this folder; its file count before the run is
        ' the baseline.
        Dim strOut As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "/PDF"
        Dim intBefore As Integer = If(Directory.Exists(strOut), Directory.GetFiles(strOut).Length, 0)
        subRun(Sub(frm)
                   gFrmプリント範囲.txt日付From.Text = "2026/12/16"
                   fnc集計(frm, 3)
                   gobjCommDB.mstrCSV_Write_File_Name = Path.GetTempFileName
                   gintPrintType = 3
                   Call New mFrmRptPrint().ShowDialog()
                   ' Print type 3 writes a PDF to the CSV file name, so the first four bytes must
                   ' be the PDF signature.
                   Assert.Equal("%PDF", Encoding.ASCII.GetString(File.ReadAllBytes(gobjCommDB.mstrCSV_Write_File_Name), 0, 4))
                   ' A file that can't be written: message 20, and the viewer closes.
                   gobjCommDB.mstrCSV_Write_File_Name = Path.GetTempPath
                   ' A directory given as the file name makes the write fail with a single
                   ' message.
                   Assert.Equal({"書込み中にエラーが発生しました。"}, fncMsgBox(Sub() Call New mFrmRptPrint().ShowDialog()))
                   gstrPrinterNm = "PDF"
                   gintPrintType = 2
                   Call New mFrmRptPrint().ShowDialog()
               End Sub)
        ' The printed file may appear later, so the folder is polled for up to 60 × 0.5 s = 30
        ' seconds.
        For i As Integer = 1 To 60
            If Directory.Exists(strOut) AndAlso Directory.GetFiles(strOut).Length > intBefore Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.True(Directory.GetFiles(strOut).Length > intBefore)
    End Sub

End Class

Public Class SettingTests

    <Fact>
    Public Sub ChosenPrinter_IsWrittenToTheDefinition_AndReadBack()
        subRun(Sub(frm)
                   Dim frmSet As New FrmMT2421_設定
                   ' Picks the printer in the form's combo box and confirms with OK.
                   CType(fncField(frmSet, "mcmbPrinter"), ComboBox).SelectedItem = "PDF"
                   fncCall(frmSet, "btnOK_Click", Nothing, EventArgs.Empty)
                   ' The choice is stored in slot 11 of the definition names. Clearing
                   ' gstrPrinterNm and reading the definition again must restore it.
                   Assert.Equal("PDF", gFrmプリント範囲.CntHP.mcntHP_NAME(11))
                   gstrPrinterNm = ""
                   fncCall(frm, "subXml_画面定義_Read")
                   Assert.Equal("PDF", gstrPrinterNm)
               End Sub)
    End Sub

End Class

Public Class FreeSelectionTests

    <Fact>
    Public Sub TickedStores_ReachTheAggregationFilter_AndNoneTicked()
        subRun(Sub(frm)
                   ' Flag 10 switches the store item to free selection, so the ticked list filters
                   ' the stores.
                   gudt項目Data(1).mintFlag = 10
                   gFrmプリント範囲.txt日付From.Text = "2026/12/16"
                   With gFrmプリント範囲.gFrm店舗選択
                       .mudtSEL = {New Frm選択.選択SET With {.intCd = 1, .blnSEL = True}, New Frm選択.選択SET With {.intCd = 2},
                                   New Frm選択.選択SET With {.intCd = 3, .blnSEL = True}}
                       Dim dtb As DataTable = fnc集計(frm, 3)
                       ' Stores 1 and 3 and the total 99999 remain; unticked store 2 is gone.
                       Assert.Equal(New Integer() {1, 3, 99999}, dtb.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("TENPO"))).ToArray)
                       ' The total opening of 105 is store 1's 105 plus store 3's 0, without store
                       ' 2's 50.
                       Assert.Equal(105D, fncRow(dtb, 99999)("SZAI_TA_KOSU"))
                       .mudtSEL = {New Frm選択.選択SET With {.intCd = 1}}
                   End With
                   fncCall(frm, "sub集計明細_共通項目作成")
                   ' With nothing ticked, free selection and its where flag stay on, and the count
                   ' of chosen stores is 0.
                   Assert.True(gFrm集計明細.mblnTenpoFree And gFrm集計明細.gPara基本(3).blnWhereFlag)
                   Assert.Equal(0, gFrm集計明細.mintTENPO_Free_MAX)
               End Sub)
    End Sub

End Class
