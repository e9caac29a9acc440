' Stand-in for the OLE DB data adapter of SQL Server (see OleDbConnection.vb): Fill appends the rows
' of SelectCommand to the table through Mono.Data.Sqlite's adapter.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbDataAdapter
        Public SelectCommand As OleDbCommand

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Using adapter As New SqliteDataAdapter(SelectCommand.ToSqlite())
                Return adapter.Fill(dataTable)
            End Using
        End Function
    End Class
End Namespace
