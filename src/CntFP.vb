''' <summary>
''' 画面下部のファンクションキーバー。キー 1～12 は F1～F12、13～24 は Shift＋F1～F12。
''' メッセージ行とプログレスバーも持つ。
''' </summary>
Public Class CntFP
    Inherits UserControl

    ''' <summary>
    ''' All five per-key arrays use indices 1 to 24, and index 0 is never read.
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String = ""
    ''' <summary>
    ''' Element 0 is the bar maximum and element 1 the current value; both take effect only on
    ''' cntsubFP_Disp(6).
    ''' </summary>
    Public mcntFPintPbar(1) As Integer

    ''' <summary>ボタンが押された。引数はキー番号。</summary>
    Public Event FP_Click(ByVal intKey As Integer)

    Private mbtnKey(24) As Button
    Private mlblMsg As New Label With {.Location = New Point(4, 4), .Size = New Size(600, 20), .ForeColor = Color.Blue, .Name = "lblMsg"}
    Private mpgbBar As New ProgressBar With {.Location = New Point(612, 4), .Size = New Size(200, 18)}

    Public Sub New()
        Me.Size = New Size(816, 104)
        Me.Controls.Add(mlblMsg)
        Me.Controls.Add(mpgbBar)
        For i As Integer = 1 To 24
            ' Twelve buttons per row: key 13 lands in column 0 of the second row, at x 4 and y 66.
            mbtnKey(i) = New Button With {.Size = New Size(66, 36), .Tag = i, .Visible = False,
                                          .Location = New Point(4 + ((i - 1) Mod 12) * 67, 28 + ((i - 1) \ 12) * 38)}
            ' The button's Tag holds its key number, which FP_Click passes on unchanged.
            AddHandler mbtnKey(i).Click, Sub(sender As Object, e As EventArgs) RaiseEvent FP_Click(CInt(CType(sender, Button).Tag))
            Me.Controls.Add(mbtnKey(i))
        Next
    End Sub

    Public Sub mcntFP_Init()
        ' ReDim clears every flag, caption and color. The caller must refill them and call
        ' cntsubFP_Disp(1) before the buttons change.
        ReDim mcntFPintF_FUNC(24), mcntFPstrL_NAME(24), mcntFPstrB_NAME(24), mcntFPcolBColor(24), mcntFPcolFColor(24)
        mcntFPstrMsg = ""
    End Sub

    ''' <summary>1 ボタン、5 メッセージ、6 プログレスバーを表示する。</summary>
    Public Sub cntsubFP_Disp(ByVal intType As Integer)
        Select Case intType
            Case 1
                For i As Integer = 1 To 24
                    ' A key is shown only when its lower caption is non-empty. Its enabled state
                    ' comes separately from mcntFPintF_FUNC.
                    mbtnKey(i).Visible = Len(mcntFPstrB_NAME(i)) > 0
                    mbtnKey(i).Text = If(i > 12, "S+", "") & Trim(mcntFPstrL_NAME(i)) & vbCrLf & mcntFPstrB_NAME(i)
                    mbtnKey(i).BackColor = mcntFPcolBColor(i)
                    mbtnKey(i).ForeColor = mcntFPcolFColor(i)
                    mbtnKey(i).Enabled = mcntFPintF_FUNC(i)
                Next
            Case 5
                mlblMsg.Text = mcntFPstrMsg
                mlblMsg.Refresh()
            Case 6
                ' The maximum is at least 1 and the value is clamped into 0 to maximum. For
                ' example, maximum 0 with value 5 displays as maximum 1 with value 1.
                mpgbBar.Maximum = Math.Max(mcntFPintPbar(0), 1)
                mpgbBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpgbBar.Maximum)
                mpgbBar.Refresh()
        End Select
    End Sub
End Class
