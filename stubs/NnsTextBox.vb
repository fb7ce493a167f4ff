' Stand-in for the maker's NnsTextBox control library, which no registry serves:
' a TextBox whose MaxByte limits the Shift_JIS byte length of its text.
Namespace Global.NnsTextBox

    Public Class NnsTextBox
        Inherits System.Windows.Forms.TextBox

        Private Shared ReadOnly mencSJIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        ''' <summary>Shift_JIS で数えた最大バイト数。0 は制限なし。</summary>
        Public Property MaxByte As Integer

        Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
            If MaxByte > 0 AndAlso mencSJIS.GetByteCount(Text) > MaxByte Then
                Dim intPos As Integer = SelectionStart
                Dim strText As String = Text
                Do While mencSJIS.GetByteCount(strText) > MaxByte
                    strText = strText.Substring(0, strText.Length - 1)
                Loop
                Text = strText
                SelectionStart = Math.Min(intPos, strText.Length)
                Return
            End If
            MyBase.OnTextChanged(e)
        End Sub
    End Class

End Namespace
