''' <summary>マスタ検索画面。この帳票では接続を受け取るだけで開かれない。</summary>
Public Class FrmMs_Get
    Inherits Form
    ''' <summary>
    ''' Only the connection is held here.
    ''' </summary>
    Public mcnnMate As Npgsql.NpgsqlConnection
End Class
