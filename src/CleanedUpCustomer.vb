''' <summary>
''' Holds one customer's cleaned text fields. Each starts as an empty string, so a field that
''' CustomerTextCleaner.Clean never sets reads as empty rather than Nothing.
''' </summary>
Public Class CleanedUpCustomer
    Public CustName As String = String.Empty
    Public Address1 As String = String.Empty
    Public Address2 As String = String.Empty
    Public City As String = String.Empty
    Public State As String = String.Empty
    Public Zip As String = String.Empty
    Public Phone As String = String.Empty
    Public Fax As String = String.Empty
    Public Email As String = String.Empty
    Public Contact As String = String.Empty
    Public Notes As String = String.Empty
    Public ExternalID As String = String.Empty
End Class
