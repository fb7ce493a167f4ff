''' <summary>
''' プリント範囲画面。呼出し元から渡された画面定義で入力項目を並べ、ファンクションキーを
''' Frmプリント範囲_Out で呼出し元へ返す。
''' </summary>
Public Class Frmプリント範囲
    Inherits Form

    ''' <summary>
    ''' Carries the pressed key number, 1 to 24, except 13, which this form handles itself.
    ''' </summary>
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    ''' <summary>
    ''' Raised at the end of Shown, after focus has been placed in the first input.
    ''' </summary>
    Public Event Frmプリント範囲_ShownGo()

    ''' <summary>
    ''' Relative to gstrAPL_PATH; the settings form rewrites this file.
    ''' </summary>
    Public mstr画面定義_File As String
    Public gudtCommandData() As CommandData
    Public gudtチェックボックス項目Data() As ボックス項目Data
    Public gudtラジオボックス項目Data() As ボックス項目Data
    ''' <summary>
    ''' Indexed 1 to 23 in the same order as mstr項目Nm, and it must be filled before Load runs.
    ''' </summary>
    Public gudt項目Data() As 項目Data
    ''' <summary>
    ''' Enable flag per key, 1 to 24. subKey_処理 ignores disabled keys for both keyboard and buttons.
    ''' </summary>
    Public Fkey(24) As Boolean
    Public mblnChk_Cancel As Boolean
    ''' <summary>表示中の入力項目に誤りがある間 True。</summary>
    Public mblnERR_On As Boolean
    Public glngIni担当者 As Long
    Public gobjCommDB As ClsCommDB
    Public mcnnMate As Npgsql.NpgsqlConnection

    Public WithEvents CntHP As New CntHP
    Public WithEvents CntFP As New CntFP

    ''' <summary>
    ''' Each selection form is created once and reused, so checks and mudtSEL survive between
    ''' openings.
    ''' </summary>
    Public gFrm店舗選択 As New Frm店舗選択
    Public gFrm部門選択 As New Frm部門選択
    Public gFrm仕入選択 As New Frm仕入選択
    Public gFrmメーカー選択 As New Frmメーカー選択
    Public gFrm季節選択 As New Frm季節選択

    ''' <summary>
    ''' These public fields are filled by reflection in the constructor from mstr項目Nm, so each name
    ''' must match exactly.
    ''' </summary>
    Public txt店舗From, txt店舗To, txt年月From, txt年月To, txt日付From, txt日付To, txt大分類From, txt大分類To,
           txt分類From, txt分類To, txt部門From, txt部門To, txt仕入先From, txt仕入先To, txtメーカーFrom, txtメーカーTo,
           txt商品From, txt商品To, txt得意先From, txt得意先To, txt担当者From, txt担当者To, txtクラスFrom, txtクラスTo,
           txt委託From, txt委託To, txtレポートFrom, txtレポートTo, txtレジFrom, txtレジTo, txt品番From, txt品番To,
           txtカラーFrom, txtカラーTo, txtサイズFrom, txtサイズTo, txt季節From, txt季節To, txt年月日From, txt年月日To,
           txt年月日２From, txt年月日２To, txt年月日３From, txt年月日３To, txt年月日４From, txt年月日４To As NnsTextBox.NnsTextBox
    Public lbl年月 As Label
    Public chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6, chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6 As CheckBox
    Public rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6, rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6,
           rbn3_1, rbn3_2, rbn3_3, rbn3_4, rbn3_5, rbn3_6 As RadioButton

    ''' <summary>項目番号 1～23 の名前。入力欄は txt＋名前＋From/To。</summary>
    Private ReadOnly mstr項目Nm() As String = {"", "店舗", "年月", "日付", "大分類", "分類", "部門", "仕入先", "メーカー", "商品", "得意先",
        "担当者", "クラス", "委託", "レポート", "レジ", "品番", "カラー", "サイズ", "季節", "年月日", "年月日２", "年月日３", "年月日４"}
    ''' <summary>
    ''' Index 0 of each control array is unused, to line up with item numbers 1 to 23.
    ''' </summary>
    Private mlbl項目(23), mlblKara(23) As Label
    Private mtxtFrom(23), mtxtTo(23) As NnsTextBox.NnsTextBox
    Private mbtn選択(23) As Button
    Private mgbxBox(5) As GroupBox

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.ClientSize = New Size(816, 720)
        Me.KeyPreview = True
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        CntFP.Location = New Point(0, 616)
        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)

        For i As Integer = 1 To 23
            mlbl項目(i) = New Label With {.AutoSize = True, .Visible = False}
            mlblKara(i) = New Label With {.Text = "～", .AutoSize = True, .Visible = False}
            mtxtFrom(i) = New NnsTextBox.NnsTextBox With {.Name = "txt" & mstr項目Nm(i) & "From", .Visible = False, .Tag = i}
            mtxtTo(i) = New NnsTextBox.NnsTextBox With {.Name = "txt" & mstr項目Nm(i) & "To", .Visible = False, .Tag = i}
            ' GetField finds the public field with the generated name. A name with no matching
            ' field makes GetField return Nothing and SetValue throw.
            Me.GetType.GetField(mtxtFrom(i).Name).SetValue(Me, mtxtFrom(i))
            Me.GetType.GetField(mtxtTo(i).Name).SetValue(Me, mtxtTo(i))
            AddHandler mtxtFrom(i).Enter, AddressOf txt_Enter
            AddHandler mtxtTo(i).Enter, AddressOf txt_Enter
            AddHandler mtxtFrom(i).TextChanged, AddressOf txt_TextChanged
            AddHandler mtxtTo(i).TextChanged, AddressOf txt_TextChanged
            mbtn選択(i) = New Button With {.Text = "自由選択", .Size = New Size(100, 24), .Visible = False, .Tag = i}
            ' The Tag gives the item number. The button is visible only when fnc選択画面 returns a
            ' form for that item.
            AddHandler mbtn選択(i).Click, Sub(sender As Object, e As EventArgs) fnc選択画面(CInt(CType(sender, Control).Tag)).ShowDialog(Me)
            Me.Controls.AddRange(New Control() {mlbl項目(i), mtxtFrom(i), mlblKara(i), mtxtTo(i), mbtn選択(i)})
        Next
        ' lbl年月 is the same label as item 2's caption, not a separate control.
        lbl年月 = mlbl項目(2)

        ' グループ 1～2 はチェックボックス chkN_k、3～5 はラジオボックス rbnN_k（N は 1～3）。
        For intG As Integer = 1 To 5
            mgbxBox(intG) = New GroupBox With {.Visible = False}
            For k As Integer = 1 To 6
                Dim ctl As ButtonBase
                If intG <= 2 Then
                    ctl = New CheckBox With {.Name = "chk" & intG & "_" & k}
                Else
                    ctl = New RadioButton With {.Name = "rbn" & (intG - 2) & "_" & k}
                End If
                ctl.AutoSize = True
                ' Same reflection rule: chk1_k, chk2_k and rbn1_k to rbn3_k must exist as public
                ' fields.
                Me.GetType.GetField(ctl.Name).SetValue(Me, ctl)
                mgbxBox(intG).Controls.Add(ctl)
            Next
            Me.Controls.Add(mgbxBox(intG))
        Next
        ' Wired by hand because rbn2_6 is assigned through reflection and has no WithEvents
        ' handler.
        AddHandler rbn2_6.CheckedChanged, AddressOf rbn2_6_CheckedChanged
    End Sub

    Private Sub Frmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        glngIni担当者 = ModMT2421_Main.glngIni担当者
        ' mintSYSDATE must already hold a valid yyyymmdd value, or ParseExact throws.
        Dim datSys As Date = Date.ParseExact(CStr(gobjCommDB.mintSYSDATE), "yyyyMMdd", Nothing)

        For i As Integer = 1 To 23
            With gudt項目Data(i)
                ' Item 16 (品番) is text, so it takes string defaults instead of numeric ones.
                If i = 16 Then
                    mtxtFrom(i).Text = .mstrInitFrom
                    mtxtTo(i).Text = .mstrInitTo
                ElseIf .mintNoteFlag = 2 Then
                    ' Date items default to the system date. A note of 年月 gives yyyy/MM; any other
                    ' note gives yyyy/MM/dd.
                    mtxtFrom(i).Text = datSys.ToString(If(.mstrNoteContents.Trim = "年月", "yyyy/MM", "yyyy/MM/dd"))
                    mtxtTo(i).Text = mtxtFrom(i).Text
                Else
                    mtxtFrom(i).Text = CStr(.mlngInitFrom)
                    mtxtTo(i).Text = CStr(.mlngInitTo)
                End If
                ' Date items get no byte limit; numeric and text items use the defined maximum.
                If .mintNoteFlag <> 2 Then
                    mtxtFrom(i).MaxByte = .mintNnsMaxByte
                    mtxtTo(i).MaxByte = .mintNnsMaxByte
                End If
                ' Width is nine pixels per character plus 12. For example, maximum 5 bytes with
                ' default text "1" gives 5 × 9 + 12 = 57.
                mtxtFrom(i).Width = Math.Max(mtxtFrom(i).Text.Length, .mintNnsMaxByte) * 9 + 12
                mtxtTo(i).Width = mtxtFrom(i).Width
                mlbl項目(i).Text = Replace(.mstrName, "*", "").Trim
                mlbl項目(i).Location = New Point(.mintPosX, .mintPosY + 3)
                mtxtFrom(i).Location = New Point(.mintPosX + 110, .mintPosY)
                mlblKara(i).Location = New Point(mtxtFrom(i).Right + 4, .mintPosY + 3)
                ' The To box sits 24 pixels right of From, with the "～" label in the gap.
                mtxtTo(i).Location = New Point(mtxtFrom(i).Right + 24, .mintPosY)
                mlbl項目(i).Visible = .mintFlag <> 0
                ' Items with a selection form show the button at the From box's position instead
                ' of the box.
                mtxtFrom(i).Visible = .mintFlag <> 0 And fnc選択画面(i) Is Nothing
                mbtn選択(i).Location = mtxtFrom(i).Location
                mbtn選択(i).Visible = .mintFlag <> 0 And fnc選択画面(i) IsNot Nothing
                ' The "～" label and the To box appear only for visible items with mintToTxtFlag 1.
                mlblKara(i).Visible = .mintFlag <> 0 And .mintToTxtFlag = 1
                mtxtTo(i).Visible = mlblKara(i).Visible
            End With
        Next

        For intG As Integer = 1 To 5
            ' Groups 1 and 2 take checkbox data 1 and 2; groups 3 to 5 take radio data 1 to 3.
            Dim udtBox As ボックス項目Data = If(intG <= 2, gudtチェックボックス項目Data(intG), gudtラジオボックス項目Data(intG - 2))
            ' Boxed so that CallByName can read the numbered fields by name at run time.
            Dim objBox As Object = udtBox
            mgbxBox(intG).Visible = udtBox.mintFlag = 1
            mgbxBox(intG).Text = udtBox.mstrGbxNm
            mgbxBox(intG).Bounds = New Rectangle(udtBox.mintLocationX, udtBox.mintLocationY, udtBox.mintSizeWidth, udtBox.mintSizeHeight)
            For k As Integer = 1 To 6
                ' Child controls keep their insertion order, so index k-1 is the kth box created
                ' in the constructor.
                Dim ctl As Control = mgbxBox(intG).Controls(k - 1)
                ctl.Visible = CallByName(objBox, "mblnchkNm" & k & "Flag", CallType.Get)
                ctl.Location = New Point(CallByName(objBox, "mintchkNm" & k & "_X", CallType.Get), CallByName(objBox, "mintchkNm" & k & "_Y", CallType.Get))
                ctl.Text = CallByName(objBox, "mstrchkNm" & k, CallType.Get)
                ' Sets Checked by name, which works for both CheckBox and RadioButton.
                CallByName(ctl, "Checked", CallType.Let, CallByName(objBox, "mblnchkNm" & k & "_Chk", CallType.Get))
            Next
        Next
        ' Applies the date To visibility for the initial radio state before the first check runs.
        rbn2_6_CheckedChanged(Nothing, Nothing)

        ' Unless the configured store is 99999, the store From is fixed to that store and locked.
        If gintIni処理店舗 <> 99999 Then
            txt店舗From.Text = CStr(gintIni処理店舗)
            txt店舗From.Enabled = False
        End If
        ' Sets mblnERR_On for the initial values.
        Call fnc入力チェック()
    End Sub

    Private Sub Frmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        For i As Integer = 1 To 23
            ' Focuses the first visible, enabled From box in item order.
            If mtxtFrom(i).Visible And mtxtFrom(i).Enabled Then
                mtxtFrom(i).Focus()
                Exit For
            End If
        Next
        RaiseEvent Frmプリント範囲_ShownGo()
    End Sub

    ''' <summary>定義フラグ 10/11 の項目で入力欄の代わりに開く選択画面。それ以外は Nothing。</summary>
    Private Function fnc選択画面(ByVal i As Integer) As Frm選択
        ' Only flags 10 and 11 use a form, and only items 1, 6, 7, 8 and 19 have one; other items
        ' return Nothing even with those flags.
        If gudt項目Data(i).mintFlag <> 10 And gudt項目Data(i).mintFlag <> 11 Then Return Nothing
        Select Case i
            Case 1 : Return gFrm店舗選択
            Case 6 : Return gFrm部門選択
            Case 7 : Return gFrm仕入選択
            Case 8 : Return gFrmメーカー選択
            Case 19 : Return gFrm季節選択
        End Select
        Return Nothing
    End Function

    ''' <summary>期間指定の時だけ日付の To を出す。</summary>
    Private Sub rbn2_6_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Item 3 shows its To part only while rbn2_6 is checked and the item is defined.
        ' Validation runs again because a hidden To is compared as equal to From.
        mlblKara(3).Visible = rbn2_6.Checked And gudt項目Data(3).mintFlag <> 0
        txt日付To.Visible = mlblKara(3).Visible
        Call fnc入力チェック()
    End Sub

    ''' <summary>
    ''' Mono では主画面をこの画面のループの中で閉じると終了通知がこのループで消え、Application.Run が
    ''' 戻らない。主画面の後始末（gFrmプリント範囲 = Nothing）が済んでいれば、ループに戻ってから終える。
    ''' </summary>
    Private Sub Frmプリント範囲_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        Dim tmr As New Timer With {.Interval = 1}
        AddHandler tmr.Tick, Sub()
                                 ' Stops on the first tick, so the check runs once, after the
                                 ' message loop resumes.
                                 tmr.Stop()
                                 If gFrmプリント範囲 Is Nothing Then End
                             End Sub
        tmr.Start()
    End Sub

    Public Sub subFkey_Function()
        For i As Integer = 1 To 24
            ' Copies the enable flags to the bar, then redraws its buttons.
            CntFP.mcntFPintF_FUNC(i) = Fkey(i)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub

    Private Sub Frmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
            e.Handled = True
            ' Shift moves F-keys to 13 to 24. For example, Shift+F3 gives 3 + 12 = 15.
            Call subKey_処理(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
        End If
    End Sub

    Private Sub CntFP_FP_Click(ByVal intKey As Integer) Handles CntFP.FP_Click
        Call subKey_処理(intKey)
    End Sub

    Private Sub subKey_処理(ByVal intKey As Integer)
        If Fkey(intKey) = False Then Return
        If intKey = 13 Then
            ' Key 13 asks for a staff code here. Empty or non-numeric input keeps the current
            ' code.
            Dim strTanto As String = InputBox("担当者コードを入力してください。", "担当者", Format(glngIni担当者, "00000"))
            If strTanto <> "" And IsNumeric(strTanto) Then
                glngIni担当者 = CLng(strTanto)
                ' Header slot 8 shows the staff code as five digits.
                CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                CntHP.mcntHP_Disp()
            End If
        Else
            RaiseEvent Frmプリント範囲_Out(intKey)
        End If
    End Sub

    Private Sub txt_Enter(ByVal sender As Object, ByVal e As EventArgs)
        ' The item number in the box's Tag selects which memo text to show.
        CntFP.mcntFPstrMsg = gudt項目Data(CInt(CType(sender, Control).Tag)).mstrMemo1.Trim
        CntFP.cntsubFP_Disp(5)
    End Sub

    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Skips events raised before the item definitions are assigned.
        If gudt項目Data Is Nothing Then Return
        If fnc入力チェック() = False And CType(sender, Control).Focused Then
            ' Message 17 replaces the memo only while the edited box has focus and some input is
            ' invalid. A valid edit restores the memo.
            If gobjCommDB.FncGET_MSG(17, 17) Then CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
            CntFP.cntsubFP_Disp(5)
        ElseIf CType(sender, Control).Focused Then
            Call txt_Enter(sender, e)
        End If
    End Sub

    ''' <summary>表示中の入力欄を調べ、mblnERR_On を立てる。誤りが無ければ True。</summary>
    Private Function fnc入力チェック() As Boolean
        ' Rechecks every visible item from scratch, so one remaining error keeps the flag set.
        mblnERR_On = False
        For i As Integer = 1 To 23
            If mtxtFrom(i).Visible Then
                Dim objFrom As Object = fnc値取得(i, mtxtFrom(i).Text)
                ' A hidden To is replaced by From, so such an item only needs From to parse.
                Dim objTo As Object = If(mtxtTo(i).Visible, fnc値取得(i, mtxtTo(i).Text), objFrom)
                ' An unparsable value or From greater than To marks an error. Both values are
                ' Long, Date or, for item 16, String.
                If objFrom Is Nothing OrElse objTo Is Nothing OrElse objFrom > objTo Then mblnERR_On = True
            End If
        Next
        Return Not mblnERR_On
    End Function

    ''' <summary>比べる値。数値でも日付でもない時は Nothing。品番は文字のまま。</summary>
    Private Function fnc値取得(ByVal i As Integer, ByVal strText As String) As Object
        Dim lngValue As Long
        Dim datValue As Date
        If i = 16 Then Return strText
        If gudt項目Data(i).mintNoteFlag = 2 Then
            ' Either format is accepted whatever the item's note, using the current culture.
            If Date.TryParseExact(strText, {"yyyy/MM", "yyyy/MM/dd"}, Nothing, Globalization.DateTimeStyles.None, datValue) Then Return datValue
            Return Nothing
        End If
        ' NumberStyles.None accepts digits only, so "-1", " 5" and an empty box all fail.
        If Long.TryParse(strText, Globalization.NumberStyles.None, Nothing, lngValue) Then Return lngValue
        Return Nothing
    End Function

End Class
