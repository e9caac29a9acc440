Public Class ReceiptTextCleaner
    ''' <summary>
    ''' This is just a stub until we figure out what to do with these
    ''' </summary>
    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpReceipt
        Dim cleanedReceipt As New CleanedUpReceipt
        Dim notes As String = String.Empty

        ' Each listed name matches an empty case, as do unlisted names. The returned receipt
        ' therefore holds only the values set when it is constructed.
        For Each dfd In dirtyFields
            Select Case dfd.FieldName
                Case "ReceiptNumber"
                Case "DocNumber"
                Case "ReceiptDate"
                Case "ReceiptTime"
                Case "FileNo"
                Case "Instrument"
                Case "Creator"
                Case "CustomerName"
                Case "ReturnName"
                Case "Grantor"
                Case "Grantee"
            End Select

        Next

        Return cleanedReceipt
    End Function
End Class
