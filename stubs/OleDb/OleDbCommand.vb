' Stand-in for the OLE DB command of SQL Server (see OleDbConnection.vb): turns the T-SQL that the
' program sends into SQLite's and runs it through Mono.Data.Sqlite, binding ? parameters by position.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Public Connection As OleDbConnection
        Public CommandText As String
        Public ReadOnly Parameters As New OleDbParameterCollection

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(ToSqlite().ExecuteReader())
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd As SqliteCommand = ToSqlite()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = ToSqlite()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' An empty body here, unlike OleDbCommand, whose Dispose releases its resources.
        ''' </summary>
        Public Sub Dispose()
        End Sub

        Friend Function ToSqlite() As SqliteCommand
            Dim cmd As SqliteCommand = Connection.Sqlite.CreateCommand()
            cmd.CommandText = Translate(CommandText)
            For Each value As Object In Parameters.Values
                cmd.Parameters.Add(New SqliteParameter() With {.Value = value})
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' The real OleDbCommand hands CommandText to the provider as written; here T-SQL forms are
        ''' rewritten for SQLite first.
        ''' </summary>
        Private Shared Function Translate(ByVal sql As String) As String
            Const Options As RegexOptions = RegexOptions.IgnoreCase
            sql = Regex.Replace(sql, "IDENT_CURRENT\('([^']*)'\)", "(SELECT seq FROM sqlite_sequence WHERE name = '$1')", Options)
            ' Only the text outside quoted literals is T-SQL; the values inside them stay as they are.
            Dim parts() As String = sql.Split("'"c)
            For i As Integer = 0 To parts.Length - 1 Step 2
                Dim part As String = Regex.Replace(parts(i), "\bdbo\.", "", Options)
                part = Regex.Replace(part, "\binformation_schema\.tables\b", "(SELECT name AS table_name FROM sqlite_master WHERE type IN ('table', 'view'))", Options)
                part = part.Replace(" + ", " || ")
                part = Regex.Replace(part, "\bint IDENTITY\(1,\s*1\)", "INTEGER PRIMARY KEY AUTOINCREMENT", Options)
                parts(i) = Regex.Replace(part, ",\s*CONSTRAINT\s+\S+\s+PRIMARY KEY CLUSTERED\s*\([^)]*\)", "", Options)
            Next
            Return String.Join("'", parts)
        End Function
    End Class
End Namespace
