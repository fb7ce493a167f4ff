''' <summary>マスタクラスの共通部分。接続と共通ＤＢクラスだけを受け取る。</summary>
Public Class ClsMaster
    ''' <summary>
    ''' Must be assigned by the caller before any query. Nothing here opens it.
    ''' </summary>
    Public mcnnMate As Npgsql.NpgsqlConnection
    Public mobjcommDB As ClsCommDB

    ''' <summary>パラメータ付きの問合せを表で返す。</summary>
    Protected Function fncSelect(ByVal strSQL As String, ParamArray objPara() As Object) As DataTable
        ' Parameters are named by position: the first value binds to @p0, the second to @p1, and
        ' so on. Each SQL text must therefore use @p0, @p1… in the same order as the values
        ' passed.
        Dim dtb As New DataTable
        Using cmd As New Npgsql.NpgsqlCommand(strSQL, mcnnMate)
            For i As Integer = 0 To objPara.Length - 1
                cmd.Parameters.AddWithValue("p" & i, objPara(i))
            Next
            Using da As New Npgsql.NpgsqlDataAdapter(cmd)
                ' As a DataAdapter, Fill opens a closed connection itself for the duration of the
                ' call. An open connection is left open.
                da.Fill(dtb)
            End Using
        End Using
        Return dtb
    End Function
End Class

''' <summary>店舗マスタ。</summary>
Public Class ClsTenpo
    Inherits ClsMaster
    ''' <summary>
    ''' Company code for the TENPO query; it must be set before FncTENPO_DataTable_Get is called.
    ''' </summary>
    Public mintKAISYA As Integer

    ''' <summary>
    ''' 会社の店舗 From～To を一行ずつ（blnItem）、総計の 99999 行を（blnAll）dtb へ追加する。
    ''' 店舗が自由選択（定義フラグ 10/11）の時は選んだ店舗だけ。
    ''' </summary>
    Public Function FncTENPO_DataTable_Get(ByVal dtb As DataTable, ByVal blnItem As Boolean, ByVal blnAll As Boolean,
                                           ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        If blnItem Then
            ' The free-selection decision reads the global item definition for item 1 (店舗), not
            ' anything passed in.
            Dim blnFree As Boolean = gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11
            ' mudtSEL stays an empty array until OK is pressed on the store selection form. In
            ' free mode before that, no store passes the filter and no item rows are added.
            Dim udtSEL() As Frm選択.選択SET = gFrmプリント範囲.gFrm店舗選択.mudtSEL
            For Each dRow As DataRow In fncSelect("SELECT TENPO, NAME FROM TENPO WHERE KAISYA = @p0 AND TENPO BETWEEN @p1 AND @p2 ORDER BY TENPO",
                                                  mintKAISYA, intFrom, intTo).Rows
                ' A row is kept only if some entry with the same code is checked. Unchecked
                ' entries and codes missing from the selection are skipped.
                If blnFree AndAlso Not udtSEL.Any(Function(u) u.blnSEL And u.intCd = CInt(dRow("TENPO"))) Then Continue For
                Dim dRowAdd As DataRow = dtb.NewRow
                ' dtb must already define TENPO and NAME columns; only those two are filled.
                dRowAdd("TENPO") = dRow("TENPO")
                dRowAdd("NAME") = dRow("NAME")
                dtb.Rows.Add(dRowAdd)
            Next
        End If
        If blnAll Then
            Dim dRowAll As DataRow = dtb.NewRow
            ' The total row uses code 99999 and is appended after any item rows, whether or not
            ' blnItem is set.
            dRowAll("TENPO") = 99999
            dRowAll("NAME") = "店舗合計"
            dtb.Rows.Add(dRowAll)
        End If
        ' Returns True even when no rows were found. Database errors are not caught.
        Return True
    End Function
End Class

''' <summary>その他名称マスタ。</summary>
Public Class ClsSNAME
    Inherits ClsMaster
    ''' <summary>
    ''' A single-element buffer: the caller fills the key fields of element 0, calls fncその他名_get,
    ''' and reads the results from the same element.
    ''' </summary>
    Public mudtSNAME(0) As SNAMEData

    Public Structure SNAMEData
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mstrNAME As String
        Public mdecVALUE1 As Decimal
    End Structure

    Public Function fncその他名_get() As Boolean
        With mudtSNAME(0)
            ' With on an array element works on the element in place, so the NAME and VALUE1
            ' assignments below land in mudtSNAME(0) itself.
            Dim dtb As DataTable = fncSelect("SELECT NAME, VALUE1 FROM SNAME WHERE KAISYA = @p0 AND MAIN = @p1 AND SUB = @p2",
                                             .mintKAISYA, .mintMAIN, .mlngSUB)
            ' With no row it returns False and leaves the name and value from any previous lookup.
            ' With several rows only the first is used.
            If dtb.Rows.Count = 0 Then Return False
            .mstrNAME = CStr(dtb.Rows(0)("NAME"))
            .mdecVALUE1 = CDec(dtb.Rows(0)("VALUE1"))
        End With
        Return True
    End Function
End Class

''' <summary>システムマスタ（期首月・締日）。</summary>
Public Class ClsSystm
    Inherits ClsMaster
    Public mudtSYSTM(0) As SYSTMData

    Public Structure SYSTMData
        Public mintKAISYA As Integer
        Public mintHAJIME As Integer
        Public mintSIME As Integer
    End Structure

    Public Sub subシステム_Clear_All()
        ' Resets mintKAISYA as well as the results, so the company code must be set again before
        ' fncシステム_get.
        mudtSYSTM(0) = New SYSTMData
    End Sub

    Public Function fncシステム_get() As Boolean
        With mudtSYSTM(0)
            ' Only the first row for the company is read. With no row it returns False and the
            ' fields stay unchanged.
            Dim dtb As DataTable = fncSelect("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = @p0", .mintKAISYA)
            If dtb.Rows.Count = 0 Then Return False
            .mintHAJIME = CInt(dtb.Rows(0)("HAJIME"))
            .mintSIME = CInt(dtb.Rows(0)("SIME"))
        End With
        Return True
    End Function
End Class
