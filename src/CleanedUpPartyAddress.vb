''' <summary>
''' Declares no members, so an instance carries no data.
''' </summary>
Public Class CleanedUpPartyAddress
End Class
