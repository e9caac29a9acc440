''' <summary>
''' Holds one party name for the document named by DocNumber.
''' </summary>
Public Class CleanedUpParty
    Public DocNumber As String = String.Empty
    Public PartyName As String = String.Empty
    Public PartyType As Integer
    Public SortOrder As Integer
End Class
