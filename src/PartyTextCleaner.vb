''' <summary>
''' Copies DocNumber, PartyName, PartyType and SortOrder from the raw fields into a CleanedUpParty,
''' then cuts names longer than 70 characters once all fields are read. Because the check runs after
''' the loop, its log entry can use the document number and party type whatever order the fields
''' came in.
''' </summary>
Public Class PartyTextCleaner
    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpParty
        Dim party As New CleanedUpParty
        Dim docnumber As String

        For Each dfd In dirtyFields
            Select Case dfd.FieldName
                Case "DocNumber"
                    docnumber = dfd.SingleValue
                    party.DocNumber = docnumber

                Case "PartyName"
                    Dim newPartyName As String = dfd.SingleValue
                    party.PartyName = newPartyName

                Case "PartyType"
                    Dim newPartyType As Integer = dfd.SingleValue
                    party.PartyType = newPartyType

                Case "SortOrder"
                    Dim newSortOrder As Integer = dfd.SingleValue
                    party.SortOrder = newSortOrder
            End Select
        Next

        If party.PartyName.Length > 70 Then
            Dim computedPartyType As String = String.Empty
            ' Type 1 is logged as grantor and type 2 as grantee; any other type leaves the word
            ' out of the message.
            If party.PartyType = 1 Then
                computedPartyType = "grantor"
            ElseIf party.PartyType = 2 Then
                computedPartyType = "grantee"
            End If

            frmMain.WriteLogEntry(String.Concat(party.DocNumber, "> truncating ", computedPartyType, " party name ", party.PartyName))
            party.PartyName = party.PartyName.Substring(0, 70)
        End If

        Return party
    End Function
End Class
