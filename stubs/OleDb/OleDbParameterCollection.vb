' Stand-in for the OLE DB parameters of SQL Server (see OleDbConnection.vb): keeps the values in the
' order they are added, as OLE DB binds ? markers by position and ignores the names.
Namespace Global.System.Data.OleDb

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(If(value, DBNull.Value))
        End Sub

        Public Sub Clear()
            Values.Clear()
        End Sub
    End Class
End Namespace
