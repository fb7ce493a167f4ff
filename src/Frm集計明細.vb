''' <summary>
''' 集計明細画面。呼出し元が入力をセットして ShowDialog すると、Shown で取得項目ごとに
''' パラメータ付きの問合せを流し、gudtOutTable_1 に集計単位ごとの一行を作って閉じる。
''' F3／中止で止めると gblnCancel = True。
''' </summary>
Public Class Frm集計明細
    Inherits Form

    ''' <summary>
    ''' Settings for each condition slot 0 to 29, whose column comes from mstrWhereCol by slot
    ''' number. blnWhereFlag adds a filter on that column. An intGroup of 0 or more makes the column
    ''' a grouping key, ordered by intGroup. The lngFrom and lngTo of slot 1 are the date range used
    ''' by every query.
    ''' </summary>
    Public Structure Para基本
        Public blnWhereFlag As Boolean
        Public lngFrom As Long
        Public lngTo As Long
        Public intGroup As Integer
    End Structure

    ''' <summary>
    ''' blnGetFlag selects item n for querying. For each t from 1 to 4, intTotal4t is the factor by
    ''' which item n's sums are added into the TOTt columns, and only when flag 40+t is also set.
    ''' </summary>
    Public Structure Para取得
        Public blnGetFlag As Boolean
        Public intTotal41, intTotal42, intTotal43, intTotal44 As Integer
    End Structure

    ''' <summary>
    ''' Flags for measures 1 to 5, matched by index to mstr明細Col, so index 1 means KOSU; index 0 is
    ''' never read.
    ''' </summary>
    Public Structure Para明細
        Public blnGetFlag As Boolean
    End Structure

    ''' <summary>
    ''' Text placed straight after SELECT. The slot is chosen by table in fncヒント番号, and a slot left
    ''' Nothing adds nothing.
    ''' </summary>
    Public Structure Paraヒント
        Public strHint As String
    End Structure

    ''' <summary>
    ''' Upper bounds, so these arrays hold 30 slots, items 0 to 60, measures 0 to 5 and hints 0 to
    ''' 9; item 0 is never read.
    ''' </summary>
    Public gPara基本(29) As Para基本
    Public gPara取得(60) As Para取得
    Public gPara明細(5) As Para明細
    Public gParaヒント(9) As Paraヒント
    ''' <summary>
    ''' Used instead of lngFrom/lngTo for slot 26 (HINBAN), compared as strings.
    ''' </summary>
    Public gstrHINBANFrom, gstrHINBANTo As String
    ''' <summary>
    ''' When set, the filter for slot 3, 6, 7, 8 or 29 matches a list of codes instead of a From–To
    ''' range.
    ''' </summary>
    Public mblnTenpoFree, mblnBumonFree, mblnSiireFree, mblnMakerFree, mblnKisetuFree As Boolean
    ''' <summary>
    ''' Only the first *_Free_MAX entries are used. A MAX larger than the array just yields the
    ''' whole array, and an empty list gives = ANY of an empty array, which matches no row.
    ''' </summary>
    Public mudtTENPO_SET(), mudtBUMON_SET(), mudtSIIRE_SET(), mudtMAKER_SET(), mudtKISETU_SET() As Integer
    Public mintTENPO_Free_MAX, mintBUMON_Free_MAX, mintSIIRE_Free_MAX, mintMAKER_Free_MAX, mintKISETU_Free_MAX As Integer
    ''' <summary>
    ''' 0 means each store's stocktake date is looked up as its latest zaiko YMD before the From
    ''' date; any other value is used as the stocktake date for all stores.
    ''' </summary>
    Public gintTanaDate As Integer
    ''' <summary>
    ''' Shadows the module variable of the same name inside this class, so only the form's own field
    ''' controls the department exclusion in the queries.
    ''' </summary>
    Public gblnBumonZkubnNot2 As Boolean
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    Public gblnFrmDisp As Boolean
    ''' <summary>
    ''' Connection for every query.
    ''' </summary>
    Public gcnnMate As Npgsql.NpgsqlConnection
    ''' <summary>
    ''' Reset to False each time the form becomes visible. Set by F3, by the button, or by an Npgsql
    ''' error, so after ShowDialog it tells whether every selected item was summed.
    ''' </summary>
    Public gblnCancel As Boolean
    ''' <summary>
    ''' Replaced by a new table at the start of each run, so a reference kept from an earlier run
    ''' still holds the old rows.
    ''' </summary>
    Public gudtOutTable_1 As New DataTable

    ''' <summary>条件の枠番号と列。</summary>
    Private ReadOnly mstrWhereCol() As String = {"", "YMD", "", "TENPO", "DBNRI", "BUNRI", "BUMON", "SIIRE", "MAKER", "CLASS", "SYOHN",
        "TANTO", "TOKUI", "", "", "REPORT", "", "", "", "", "REGNO", "", "", "", "", "", "HINBAN", "COLOR", "SIZE", "KISETU"}
    ''' <summary>明細 1～5 の列名。</summary>
    Private ReadOnly mstr明細Col() As String = {"", "KOSU", "DKEI", "UKEI", "URKEI", "ZAIKO"}

    ''' <summary>
    ''' Its click only sets gblnCancel. That flag is checked between items, so a query already
    ''' running still finishes first.
    ''' </summary>
    Private WithEvents btn中止 As New Button With {.Text = "F3" & vbCrLf & "中止", .Location = New Point(300, 70), .Size = New Size(80, 40),
                                                   .BackColor = Color.LightPink, .ForeColor = Color.Red}
    Private mlbl項目 As New Label With {.Location = New Point(12, 12), .Size = New Size(370, 20)}
    Private mpgbBar As New ProgressBar With {.Location = New Point(12, 38), .Size = New Size(370, 20)}

    ''' <summary>
    ''' Calls subPara_new so that every input has its default before the caller sets anything.
    ''' </summary>
    Public Sub New()
        Me.Text = "集計中"
        Me.ClientSize = New Size(394, 120)
        ' Lets F3 reach the form's KeyDown even while the button has focus.
        Me.KeyPreview = True
        ' With no close box, the window ends only through the Close at the end of sub集計.
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Controls.AddRange(New Control() {mlbl項目, mpgbBar, btn中止})
        Call subPara_new()
    End Sub

    ''' <summary>入力を全て初期化する。集計単位は -1（使わない）。</summary>
    Public Sub subPara_new()
        ' ReDim throws away every value the caller set, so this must run before the inputs of a
        ' new run are set, not after.
        ReDim gPara基本(29), gPara取得(60), gPara明細(5), gParaヒント(9)
        For k As Integer = 0 To 29
            ' A new Para基本 has intGroup 0, and fnc集計単位 treats 0 as a grouping key. Without this
            ' loop, every slot that has a column would group the results.
            gPara基本(k).intGroup = -1
        Next
        gstrHINBANFrom = "" : gstrHINBANTo = ""
        mblnTenpoFree = False : mblnBumonFree = False : mblnSiireFree = False : mblnMakerFree = False : mblnKisetuFree = False
        ' Empty arrays, not Nothing, so Take in sub条件作成 works even if a Free flag is set without a
        ' list.
        ReDim mudtTENPO_SET(-1), mudtBUMON_SET(-1), mudtSIIRE_SET(-1), mudtMAKER_SET(-1), mudtKISETU_SET(-1)
        mintTENPO_Free_MAX = 0 : mintBUMON_Free_MAX = 0 : mintSIIRE_Free_MAX = 0 : mintMAKER_Free_MAX = 0 : mintKISETU_Free_MAX = 0
        gintTanaDate = 0
        gblnBumonZkubnNot2 = False
        gintDataTableNo = 0
        gintBaraType = 0
        gblnFrmDisp = False
    End Sub

    Private Sub Frm集計明細_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Only raises the flag. The loop sees it because sub集計 calls Application.DoEvents before
        ' each item.
        If e.KeyCode = Keys.F3 Then gblnCancel = True
    End Sub

    Private Sub btn中止_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn中止.Click
        gblnCancel = True
    End Sub

    ''' <summary>Shown は初回しか起きないので、表示される度にループへ集計を預ける。</summary>
    Private Sub Frm集計明細_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
        ' Closing a modal form hides it, which also raises this event; returning here keeps that
        ' from starting another run.
        If Me.Visible = False Then Return
        gblnCancel = False
        ' Posts sub集計 to run once the show has finished, so the label and bar can paint. Running
        ' it directly here would do all the queries before the window is drawn.
        Me.BeginInvoke(New MethodInvoker(AddressOf sub集計))
    End Sub

    Private Sub sub集計()
        ' Items 1 to 40 and 51 to 60 are queried. Flags 41 to 44 only switch on the TOT columns,
        ' and 45 to 50 are never read.
        Dim lstItem As New List(Of Integer)
        For n As Integer = 1 To 40
            If gPara取得(n).blnGetFlag Then lstItem.Add(n)
        Next
        For n As Integer = 51 To 60
            If gPara取得(n).blnGetFlag Then lstItem.Add(n)
        Next
        ' Builds the columns before any query, since sub加算 skips any column that does not exist.
        Call subOutTable_Set()
        mpgbBar.Maximum = Math.Max(lstItem.Count, 1)
        mpgbBar.Value = 0

        Try
            For Each n As Integer In lstItem
                ' For example, the third of five selected items shows its item number followed by
                ' （3／5）.
                mlbl項目.Text = "集計中：" & n & "（" & (mpgbBar.Value + 1) & "／" & lstItem.Count & "）"
                Me.Refresh()
                ' Handles the F3 key and button clicks between queries; the check that follows
                ' stops the run before the next item.
                Application.DoEvents()
                If gblnCancel Then Exit For
                Call sub項目集計(n)
                mpgbBar.Value += 1
            Next
        Catch ex As Npgsql.NpgsqlException
            gblnCancel = True
            MsgBox(ex.Message)
        End Try
        Application.DoEvents()
        ' Ends ShowDialog. A modal form is hidden rather than disposed, so the same instance can
        ' be shown again for another run.
        Me.Close()
    End Sub

    ''' <summary>出力表を作る。集計単位の列 G＋列名と、接頭辞ごと／合計ごとの Decimal 列。</summary>
    Private Sub subOutTable_Set()
        ' For example, TENPO with intGroup 0 and BUMON with intGroup 1 give the columns GTENPO
        ' (Long) and GBUMON (Long) in that order; only HINBAN gives a String column.
        gudtOutTable_1 = New DataTable
        For Each k As Integer In fnc集計単位()
            gudtOutTable_1.Columns.Add("G" & mstrWhereCol(k), If(k = 26, GetType(String), GetType(Long)))
        Next
        Dim lstPrefix As New List(Of String)
        For n As Integer = 1 To 60
            ' Only items with a prefix (3, 27, 51 and 53) get columns of their own; all other
            ' items count only through the TOT columns.
            If gPara取得(n).blnGetFlag AndAlso fnc項目定義(n).strPrefix <> "" Then lstPrefix.Add(fnc項目定義(n).strPrefix)
            If n >= 41 And n <= 44 AndAlso gPara取得(n).blnGetFlag Then lstPrefix.Add("TOT" & (n - 40))
        Next
        For Each strPrefix As String In lstPrefix.Distinct
            For m As Integer = 1 To 5
                If gPara明細(m).blnGetFlag Then
                    ' One column for each prefix and each flagged measure, such as SIRALL_KOSU,
                    ' even when the item's table lacks that measure. DefaultValue 0 lets sub加算 add
                    ' to a new row without a DBNull check.
                    gudtOutTable_1.Columns.Add(strPrefix & "_" & mstr明細Col(m), GetType(Decimal)).DefaultValue = 0D
                End If
            Next
        Next
    End Sub

    ''' <summary>intGroup が 0 以上の枠を intGroup の順に返す。</summary>
    Private Function fnc集計単位() As List(Of Integer)
        ' A slot needs both a column name and intGroup ≥ 0. OrderBy is stable, so equal intGroup
        ' values keep slot order; for example, slot 6 with 0 and slot 3 with 1 give [6, 3].
        Return Enumerable.Range(1, 29).Where(Function(k) gPara基本(k).intGroup >= 0 And mstrWhereCol(k) <> "").OrderBy(Function(k) gPara基本(k).intGroup).ToList
    End Function

    ''' <summary>
    ''' Describes one item's query: the source table, an IDO_KBN list, the sign applied to every
    ''' sum, and the prefix of its own output columns.
    ''' </summary>
    Private Structure 項目定義
        Public strTable As String
        Public strIdoKbn As String
        ''' <summary>S 棚卸時点、C 棚卸後の繰越、R 範囲、M 月（予算）。</summary>
        Public strDate As String
        Public intSign As Integer
        Public strPrefix As String
    End Structure

    ''' <summary>
    ''' Defaults to IDOTZ over the From–To range with sign 1. Any number without a Case gets an
    ''' empty table and is skipped by sub項目集計 even if flagged.
    ''' </summary>
    Private Function fnc項目定義(ByVal n As Integer) As 項目定義
        Dim udt As New 項目定義 With {.strIdoKbn = "", .intSign = 1, .strPrefix = "", .strDate = "R", .strTable = "IDOTZ"}
        Select Case n
            ' Stock as it was on the stocktake date.
            Case 1 : udt.strTable = "ZAIKO" : udt.strDate = "S"
            ' "C" items sum movements between the stocktake date and the From date, which carries
            ' the stock forward to the start of the range.
            Case 7 : udt.strTable = "SITZM" : udt.strDate = "C"
            Case 8 : udt.strIdoKbn = "1,6" : udt.strDate = "C"
            Case 9 : udt.strIdoKbn = "3" : udt.strDate = "C"
            Case 10 : udt.strIdoKbn = "5" : udt.strDate = "C"
            Case 11 : udt.strTable = "URTZM" : udt.strDate = "C"
            Case 12 : udt.strIdoKbn = "2,4,7" : udt.strDate = "C"
            Case 3 : udt.strTable = "SITZM" : udt.strPrefix = "SIRALL"
            Case 51 : udt.strTable = "URTZM" : udt.strPrefix = "URIALL"
            Case 53 : udt.strIdoKbn = "5" : udt.strPrefix = "ZAI_R"
            ' A sign of -1 negates every sum of these kinds in the SQL, before any TOT factor is
            ' applied.
            Case 17 : udt.strIdoKbn = "2" : udt.intSign = -1
            Case 21 : udt.strIdoKbn = "7" : udt.intSign = -1
            Case 18 : udt.strIdoKbn = "1"
            Case 22 : udt.strIdoKbn = "6"
            Case 19 : udt.strIdoKbn = "4" : udt.intSign = -1
            Case 20 : udt.strIdoKbn = "3"
            Case 27 : udt.strTable = "YOSAN" : udt.strDate = "M" : udt.strPrefix = "YOS_B"
            Case Else : udt.strTable = ""
        End Select
        Return udt
    End Function

    ''' <summary>一項目を問合せ、集計単位ごとに出力表へ加える。</summary>
    Private Sub sub項目集計(ByVal n As Integer)
        Dim udt As 項目定義 = fnc項目定義(n)
        ' Items with no table produce no query and no rows.
        If udt.strTable = "" Then Return
        Dim lstGroup As List(Of Integer) = fnc集計単位()
        ' Lower case because fncヒント番号 and fnc列有無 compare against lower-case names.
        Dim strTable As String = udt.strTable.ToLower
        Dim lstValue As New List(Of String)
        Using cmd As New Npgsql.NpgsqlCommand("", gcnnMate)
            ' A hint left Nothing becomes empty. zaiko and yosan map to hint slot 0.
            Dim strSQL As New System.Text.StringBuilder("SELECT " & If(gParaヒント(fncヒント番号(strTable)).strHint, "") & " ")
            For Each k As Integer In lstGroup
                ' Grouping columns come first, in the same order as the GROUP BY, so fnc出力行 can
                ' read them by name.
                strSQL.Append("T." & mstrWhereCol(k) & ", ")
            Next
            For m As Integer = 1 To 5
                If gPara明細(m).blnGetFlag AndAlso fnc列有無(strTable, mstr明細Col(m)) Then
                    ' For item 17 and KOSU this gives "COALESCE(SUM(T.KOSU), 0) * -1 AS KOSU".
                    ' lstValue keeps the alias so the value can be read back from the result row.
                    strSQL.Append("COALESCE(SUM(T." & mstr明細Col(m) & "), 0) * " & udt.intSign & " AS " & mstr明細Col(m) & ", ")
                    lstValue.Add(mstr明細Col(m))
                End If
            Next
            ' "0 AS DUMMY" takes up the trailing comma, so the SELECT is valid even with no groups
            ' and no measures.
            strSQL.Append("0 AS DUMMY FROM " & strTable & " T WHERE T.KAISYA = @KAISYA")
            cmd.Parameters.AddWithValue("KAISYA", gintIni会社)

            ' 棚卸の日：指定があればその日、無ければ店舗ごとに lngFrom 前の直近の棚卸日。
            Dim strSnap As String = "(SELECT MAX(X.YMD) FROM zaiko X WHERE X.KAISYA = T.KAISYA AND X.TENPO = T.TENPO AND X.YMD < @FROM)"
            ' TANA is added even when the subquery is used; a parameter that is not referenced
            ' does no harm.
            If gintTanaDate <> 0 Then strSnap = "@TANA"
            cmd.Parameters.AddWithValue("TANA", gintTanaDate)
            ' lngFrom and lngTo must fit in Integer, since CInt throws OverflowException
            ' otherwise.
            cmd.Parameters.AddWithValue("FROM", CInt(gPara基本(1).lngFrom))
            cmd.Parameters.AddWithValue("TO", CInt(gPara基本(1).lngTo))
            Select Case udt.strDate
                Case "S" : strSQL.Append(" AND T.YMD = " & strSnap)
                ' With a stocktake at YMD 100 and From 150, rows 101 to 149 are summed. If no
                ' stocktake exists, COALESCE gives 0, so every row before From counts.
                Case "C" : strSQL.Append(" AND T.YMD > COALESCE(" & strSnap & ", 0) AND T.YMD < @FROM")
                Case "R" : strSQL.Append(" AND T.YMD BETWEEN @FROM AND @TO")
                ' Both operands are integers, so the division drops the last two digits; for
                ' example, a To of 123456 gives 1234.
                Case "M" : strSQL.Append(" AND T.YM = @TO / 100")
            End Select
            ' The kind list goes into the SQL as written, for example "2,4,7".
            If udt.strIdoKbn <> "" Then strSQL.Append(" AND T.IDO_KBN IN (" & udt.strIdoKbn & ")")

            ' Slots 1 and 2 are skipped here; slot 1 is already applied as the date range above.
            For k As Integer = 3 To 29
                If gPara基本(k).blnWhereFlag And mstrWhereCol(k) <> "" Then Call sub条件作成(cmd, strSQL, k)
            Next
            If gblnBumonZkubnNot2 Then
                strSQL.Append(" AND NOT EXISTS (SELECT 1 FROM bumon B WHERE B.KAISYA = T.KAISYA AND B.BUMON = T.BUMON AND B.ZKUBN2 = 2)")
            End If
            If lstGroup.Count > 0 Then
                ' With no groups there is no GROUP BY, so the aggregate returns exactly one row,
                ' and that row adds into the single output row.
                strSQL.Append(" GROUP BY " & String.Join(", ", lstGroup.Select(Function(k) "T." & mstrWhereCol(k))))
            End If
            cmd.CommandText = strSQL.ToString

            Dim dtb As New DataTable
            Using da As New Npgsql.NpgsqlDataAdapter(cmd)
                da.Fill(dtb)
            End Using
            For Each dRow As DataRow In dtb.Rows
                ' Finds or creates the output row for this row's grouping values.
                Dim dRowOut As DataRow = fnc出力行(dRow, lstGroup)
                For Each strCol As String In lstValue
                    If udt.strPrefix <> "" Then sub加算(dRowOut, udt.strPrefix & "_" & strCol, CDec(dRow(strCol)))
                    For t As Integer = 1 To 4
                        Dim intTotal As Integer = CallByName(gPara取得(n), "intTotal4" & t, CallType.Get)
                        ' For example, with intTotal41 = 2 and a KOSU of 5, TOT1_KOSU grows by 10;
                        ' a factor of 0 adds nothing.
                        If gPara取得(40 + t).blnGetFlag Then sub加算(dRowOut, "TOT" & t & "_" & strCol, intTotal * CDec(dRow(strCol)))
                    Next
                Next
            Next
        End Using
    End Sub

    Private Function fncヒント番号(ByVal strTable As String) As Integer
        Select Case strTable
            ' Hint slots by table; any other table uses slot 0.
            Case "urtzm" : Return 4
            Case "sitzm" : Return 6
            Case "idotz" : Return 8
            Case Else : Return 0
        End Select
    End Function

    Private Function fnc列有無(ByVal strTable As String, ByVal strCol As String) As Boolean
        Select Case strCol
            ' URKEI exists only in urtzm, and ZAIKO only in yosan. Every other measure exists in
            ' every table except yosan, so a yosan item sums ZAIKO alone.
            Case "URKEI" : Return strTable = "urtzm"
            Case "ZAIKO" : Return strTable = "yosan"
            Case Else : Return strTable <> "yosan"
        End Select
    End Function

    ''' <summary>枠 k の条件を足す。自由選択は IN、品番は文字、それ以外は From～To。</summary>
    Private Sub sub条件作成(ByVal cmd As Npgsql.NpgsqlCommand, ByVal strSQL As System.Text.StringBuilder, ByVal k As Integer)
        Dim strCol As String = "T." & mstrWhereCol(k)
        Dim intList() As Integer = Nothing
        Select Case k
            ' A list is used only for these five slots, and only when their Free flag is set;
            ' every other slot uses a range.
            Case 3 : If mblnTenpoFree Then intList = mudtTENPO_SET.Take(mintTENPO_Free_MAX).ToArray
            Case 6 : If mblnBumonFree Then intList = mudtBUMON_SET.Take(mintBUMON_Free_MAX).ToArray
            Case 7 : If mblnSiireFree Then intList = mudtSIIRE_SET.Take(mintSIIRE_Free_MAX).ToArray
            Case 8 : If mblnMakerFree Then intList = mudtMAKER_SET.Take(mintMAKER_Free_MAX).ToArray
            Case 29 : If mblnKisetuFree Then intList = mudtKISETU_SET.Take(mintKISETU_Free_MAX).ToArray
        End Select
        If intList IsNot Nothing Then
            ' Parameter names include the slot number, so several slots never clash.
            cmd.Parameters.AddWithValue("L" & k, intList)
            strSQL.Append(" AND " & strCol & " = ANY(@L" & k & ")")
        ElseIf k = 26 Then
            ' An inclusive text range, so the result depends on PostgreSQL string ordering.
            cmd.Parameters.AddWithValue("F26", gstrHINBANFrom)
            cmd.Parameters.AddWithValue("T26", gstrHINBANTo)
            strSQL.Append(" AND " & strCol & " BETWEEN @F26 AND @T26")
        Else
            ' An inclusive range on Long values.
            cmd.Parameters.AddWithValue("F" & k, gPara基本(k).lngFrom)
            cmd.Parameters.AddWithValue("T" & k, gPara基本(k).lngTo)
            strSQL.Append(" AND " & strCol & " BETWEEN @F" & k & " AND @T" & k)
        End If
    End Sub

    ''' <summary>集計単位の値が同じ出力行。無ければ作る。</summary>
    Private Function fnc出力行(ByVal dRow As DataRow, ByVal lstGroup As List(Of Integer)) As DataRow
        ' The search is linear over the output rows, so its cost grows with the number of query
        ' rows times the number of output rows.
        For Each dRowOut As DataRow In gudtOutTable_1.Rows
            ' CTypeDynamic converts the query value to the column's type, for example Integer to
            ' Long; a boxed Integer would never Equals a boxed Long. With no groups, All over an
            ' empty list is True, so the first row always matches.
            If lstGroup.All(Function(k) dRowOut("G" & mstrWhereCol(k)).Equals(CTypeDynamic(dRow(mstrWhereCol(k)), gudtOutTable_1.Columns("G" & mstrWhereCol(k)).DataType))) Then Return dRowOut
        Next
        Dim dRowNew As DataRow = gudtOutTable_1.NewRow
        For Each k As Integer In lstGroup
            dRowNew("G" & mstrWhereCol(k)) = dRow(mstrWhereCol(k))
        Next
        gudtOutTable_1.Rows.Add(dRowNew)
        Return dRowNew
    End Function

    Private Sub sub加算(ByVal dRowOut As DataRow, ByVal strCol As String, ByVal decValue As Decimal)
        ' Columns that were never created, because the measure or the TOT flag is off, are skipped
        ' without error.
        If gudtOutTable_1.Columns.Contains(strCol) Then dRowOut(strCol) = CDec(dRowOut(strCol)) + decValue
    End Sub

End Class
