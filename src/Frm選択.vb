''' <summary>
''' 自由選択画面の共通部分。マスタのコードと名称をチェック付きの一覧に出し、
''' ＯＫでチェックを mudtSEL に残す。
''' </summary>
Public Class Frm選択
    Inherits Form

    Public Structure 選択SET
        Public blnSEL As Boolean
        Public intCd As Integer
    End Structure

    ''' <summary>
    ''' Starts empty and is replaced on each OK, so readers see nothing until the first OK.
    ''' </summary>
    Public mudtSEL() As 選択SET = {}
    ''' <summary>
    ''' Used as both the table name and the code column name in the query.
    ''' </summary>
    Private mstrTable As String
    Private mclbList As New CheckedListBox With {.Location = New Point(8, 8), .Size = New Size(300, 340), .CheckOnClick = True}
    Private WithEvents btnOK As New Button With {.Text = "ＯＫ", .Location = New Point(228, 356), .Size = New Size(80, 30)}

    Public Sub New(ByVal strTable As String)
        mstrTable = strTable
        Me.ClientSize = New Size(316, 394)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Controls.AddRange(New Control() {mclbList, btnOK})
        Me.AcceptButton = btnOK
    End Sub

    ''' <summary>初めて開く時にマスタを読む。二度目からは前のチェックのまま。</summary>
    Private Sub Frm選択_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The list is loaded only once, so reopening keeps the earlier checks even if the master
        ' data has changed.
        If mclbList.Items.Count > 0 Then Return
        ' ORDER BY 1 sorts by code. Uses gobjCommDB's connection, which must be open, filtered by
        ' gintIni会社.
        Using cmd As New Npgsql.NpgsqlCommand("SELECT " & mstrTable & ", NAME FROM " & mstrTable & " WHERE KAISYA = @KAISYA ORDER BY 1", gobjCommDB.mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", gintIni会社)
            Using dr As Npgsql.NpgsqlDataReader = cmd.ExecuteReader
                Do While dr.Read
                    ' Each code is formatted as five digits followed by two spaces. btnOK_Click
                    ' reads it back by splitting on a space, so "00012  名称" gives 12.
                    mclbList.Items.Add(Format(dr(0), "00000") & "  " & CStr(dr(1)))
                Loop
            End Using
        End Using
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Rebuilt with one entry per list row, checked or not. Closing the form another way keeps
        ' the previous array.
        ReDim mudtSEL(mclbList.Items.Count - 1)
        For i As Integer = 0 To mclbList.Items.Count - 1
            ' The code is the text before the first space of the list row.
            mudtSEL(i).intCd = CInt(Split(CStr(mclbList.Items(i)), " ")(0))
            mudtSEL(i).blnSEL = mclbList.GetItemChecked(i)
        Next
        Me.Close()
    End Sub
End Class

Public Class Frm店舗選択
    Inherits Frm選択
    Public Structure TENPO_SET
        Public blnTSEL As Boolean
        Public intCd As Integer
    End Structure
    Public Sub New()
        MyBase.New("TENPO")
        Me.Text = "店舗選択"
    End Sub
    Public ReadOnly Property mintTenpo_Max As Integer
        Get
            ' This is the number of rows at the last OK, not the number checked.
            Return mudtSEL.Length
        End Get
    End Property
    Public ReadOnly Property mudtTENPO_SET As TENPO_SET()
        Get
            ' Builds a new array on each read, so changes to it do not reach mudtSEL.
            Return mudtSEL.Select(Function(u) New TENPO_SET With {.blnTSEL = u.blnSEL, .intCd = u.intCd}).ToArray
        End Get
    End Property
End Class

Public Class Frm部門選択
    Inherits Frm選択
    Public Structure BUMON_SET
        Public blnBSEL As Boolean
        Public intCd As Integer
    End Structure
    Public Sub New()
        MyBase.New("BUMON")
        Me.Text = "部門選択"
    End Sub
    Public ReadOnly Property mintBumon_Max As Integer
        Get
            Return mudtSEL.Length
        End Get
    End Property
    Public ReadOnly Property mudtBUMON_SET As BUMON_SET()
        Get
            Return mudtSEL.Select(Function(u) New BUMON_SET With {.blnBSEL = u.blnSEL, .intCd = u.intCd}).ToArray
        End Get
    End Property
End Class

Public Class Frm仕入選択
    Inherits Frm選択
    Public Sub New()
        MyBase.New("SIIRE")
        Me.Text = "仕入先選択"
    End Sub
    Public ReadOnly Property mintSiire_Max As Integer
        Get
            Return mudtSEL.Length
        End Get
    End Property
    Public ReadOnly Property mudtSiire_SET As 選択SET()
        Get
            ' Returns the array itself, so changes by the caller are visible in mudtSEL.
            Return mudtSEL
        End Get
    End Property
End Class

Public Class Frmメーカー選択
    Inherits Frm選択
    Public Sub New()
        MyBase.New("MAKER")
        Me.Text = "メーカー選択"
    End Sub
    Public ReadOnly Property mintmaker_Max As Integer
        Get
            Return mudtSEL.Length
        End Get
    End Property
    Public ReadOnly Property mudtmaker_SET As 選択SET()
        Get
            Return mudtSEL
        End Get
    End Property
End Class

Public Class Frm季節選択
    Inherits Frm選択
    Public Sub New()
        MyBase.New("KISETU")
        Me.Text = "季節選択"
    End Sub
    Public ReadOnly Property mintKisetu_Max As Integer
        Get
            Return mudtSEL.Length
        End Get
    End Property
    Public ReadOnly Property mudtKISETU_SET As 選択SET()
        Get
            Return mudtSEL
        End Get
    End Property
End Class
