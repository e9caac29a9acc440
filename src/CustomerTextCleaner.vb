''' <summary>
''' Builds one CleanedUpCustomer by walking the list of raw values once, in order. Each SingleValue
''' is copied into the field that its FieldName selects, and "CustomerName" fills CustName. DataType
''' is never consulted. When a name appears twice the later value wins, so "City" as Ames and then
''' "City" as Boone leaves Boone. An empty list returns a customer whose fields are all empty
''' strings.
''' </summary>
Public Class CustomerTextCleaner
    ''' <summary>
    ''' Maps each field by FieldName onto a CleanedUpCustomer. Unknown names are ignored.
    ''' </summary>
    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpCustomer
        Dim customer As New CleanedUpCustomer

        For Each dfd In dirtyFields
            Select Case dfd.FieldName
                Case "CustomerName"
                    customer.CustName = dfd.SingleValue
                Case "Address1"
                    customer.Address1 = dfd.SingleValue
                Case "Address2"
                    customer.Address2 = dfd.SingleValue
                Case "City"
                    customer.City = dfd.SingleValue
                Case "State"
                    customer.State = dfd.SingleValue
                Case "Zip"
                    customer.Zip = dfd.SingleValue
                Case "Contact"
                    customer.Contact = dfd.SingleValue
                Case "Notes"
                    customer.Notes = dfd.SingleValue
                Case "Phone"
                    customer.Phone = dfd.SingleValue
                Case "Fax"
                    customer.Fax = dfd.SingleValue
                Case "Email"
                    customer.Email = dfd.SingleValue
                Case "ExternalID"
                    customer.ExternalID = dfd.SingleValue
            End Select
        Next

        Return customer
    End Function
End Class
