' Stand-in for the OLE DB data reader of SQL Server (see OleDbConnection.vb): columns are found by
' name whatever its case, and NULL reads as DBNull.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbDataReader
        Private ReadOnly mReader As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            mReader = reader
        End Sub

        Public Function Read() As Boolean
            Return mReader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                For i As Integer = 0 To mReader.FieldCount - 1
                    If String.Equals(mReader.GetName(i), name, StringComparison.OrdinalIgnoreCase) Then Return mReader.GetValue(i)
                Next
                Throw New IndexOutOfRangeException(name)
            End Get
        End Property

        Public Sub Close()
            mReader.Close()
        End Sub
    End Class
End Namespace
