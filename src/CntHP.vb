''' <summary>画面上部のヘッダーバー。0 はタイトル、1～11 は名称・バージョン・店舗・端末・担当者・プリンター。</summary>
Public Class CntHP
    Inherits UserControl

    ''' <summary>
    ''' Index 0 is the title; elsewhere, 8 holds the staff code and 11 the printer name.
    ''' </summary>
    Public mcntHP_NAME(11) As String
    Private mlblTitle As New Label With {.Location = New Point(8, 4), .AutoSize = True, .Font = New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold)}
    Private mflpItem As New FlowLayoutPanel With {.Location = New Point(8, 36), .Size = New Size(800, 24)}

    Public Sub New()
        Me.Size = New Size(816, 64)
        Me.BackColor = Color.SteelBlue
        Me.ForeColor = Color.White
        Me.Controls.Add(mlblTitle)
        Me.Controls.Add(mflpItem)
    End Sub

    Public Sub mcntHP_Init()
        ReDim mcntHP_NAME(11)
    End Sub

    Public Sub mcntHP_Disp()
        mlblTitle.Text = mcntHP_NAME(0)
        ' Labels are rebuilt on each call, and empty entries are skipped, so the following items
        ' move left into their place.
        mflpItem.Controls.Clear()
        For i As Integer = 1 To 11
            If Len(mcntHP_NAME(i)) > 0 Then
                mflpItem.Controls.Add(New Label With {.Text = mcntHP_NAME(i), .AutoSize = True, .Name = "lblHP" & i})
            End If
        Next
    End Sub
End Class
