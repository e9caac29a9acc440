''' <summary>
''' Returns a new, unfilled CleanedUpPartyAddress; every listed field name matches an empty Case, so
''' no input value is copied or checked.
''' </summary>
Public Class PartyAddressTextCleaner
    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpPartyAddress
        Dim address As New CleanedUpPartyAddress

        For Each dfd In dirtyFields
            Select Case dfd.FieldName
                Case "PartyID"
                Case "Address1"
                Case "Address2"
                Case "City"
                Case "State"
                Case "Zip"
                Case "CityStateZip"
            End Select
        Next

        Return address
    End Function
End Class
