' Stand-in for SQL Server and its OLE DB provider, which Mono does not implement: each database is
' the SQLite file <Initial Catalog>.db in the folder named by Data Source, opened through
' Mono.Data.Sqlite. Compiled into AlteVan only off Windows, where it takes the place of the
' framework's class of the same name.
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Sqlite As SqliteConnection
        Private ReadOnly mFile As String

        Public Sub New(ByVal connectionString As String)
            Dim builder As New Common.DbConnectionStringBuilder()
            builder.ConnectionString = connectionString
            mFile = Path.Combine(CStr(builder("Data Source")), CStr(builder("Initial Catalog")) & ".db")
            Sqlite = New SqliteConnection("Data Source=" & mFile)
        End Sub

        Public Sub Open()
            ' SQL Server refuses a database that does not exist, where SQLite would create the file.
            If Not File.Exists(mFile) Then Throw New IOException("Cannot open database " & mFile & ".")
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub

        Public Sub Dispose()
            Sqlite.Dispose()
        End Sub
    End Class
End Namespace
