' Replacement for the DataController of the ConversionStorage library, which no registry serves:
' each Store writes its record as one row (a list as one row per item) into the destination table
' that modConversion's lookups read back. Column names are those of stubs/DocumentPro.sql.
Imports System.Data.OleDb

Namespace Global.ConversionStorage

    Public Class DataController
        ''' <summary>
        ''' The open destination connection, set by the Convert button before a run.
        ''' </summary>
        Public Shared Connection As OleDbConnection

        Private Shared Sub Insert(ByVal table As String, ByVal columns As String, ByVal ParamArray values() As Object)
            Dim cmd As New OleDbCommand
            cmd.Connection = Connection
            cmd.CommandText = "INSERT INTO " & table & " (" & columns & ") VALUES (" & String.Join(", ", values.Select(Function(v) "?")) & ")"
            For Each value As Object In values
                cmd.Parameters.AddWithValue(String.Empty, value)
            Next
            cmd.ExecuteNonQuery()
            cmd.Dispose()
        End Sub

        Public Class Receipt
            Public Shared Sub StoreReceipt(ByVal r As Domain.Receipt)
                Insert("Receipts", "ReceiptNumber, ReceiptDateTime, Memo, CustomerID, CustomerName, Amount",
                       r.ReceiptNumber, r.ReceiptDateTime, r.Memo, r.CustomerID, r.CustomerName, r.Amount)
            End Sub
        End Class

        Public Class Documents
            Public Shared Sub StoreDocument(ByVal d As Domain.Document)
                Insert("Documents", "DocNumber, DocDate, RecordDateTime, DepartmentID, Consideration, Notes, CreatorID, DateCreated, DateModified, " &
                       "DateReturned, DateValidated, Pages, CustomerID, UCCDesc, ReturnTo, ReturnAddress1, ReturnAddress2, ReturnCity, ReturnState, " &
                       "ReturnZip, FileNumber, OldDocNumber, Paid, eVendorID, ReceivedFrom, TitleNumber, ReleasedBy, ReceiptID",
                       d.DocNum, d.DocDate, d.RecDateTime, d.DeptID, d.Consideration, d.Notes, d.CreatorID, d.DateCreated, d.DateModified,
                       d.DateReturned, d.DateValidated, d.Pages, d.CustID, d.UCCDesc, d.ReturnTo, d.ReturnAddress1, d.ReturnAddress2, d.ReturnCity, d.ReturnState,
                       d.ReturnZip, d.FileNumber, d.OldDocNumber, d.Paid, d.eVendorID, d.ReceivedFrom, d.TitleNumber, d.ReleasedBy, d.ReceiptID)
            End Sub
        End Class

        Public Class EventLogProvider
            Public Shared Sub StoreEventLogs(ByVal logs As List(Of Domain.EventLog))
                For Each e As Domain.EventLog In logs
                    Insert("EventLogs", "Title, Details, ItemType, EventDateTime, UserID, ItemID, WorkStation",
                           e.Title, e.Details, CInt(e.ItemType), e.EventDateTime, e.UserID, e.ItemID, e.WorkStation)
                Next
            End Sub
        End Class

        Public Class Instruments
            Public Shared Sub StoreInstrument(ByVal i As Domain.Instrument)
                Insert("Instruments", "Name, Code, BookTypeID, Party1, Party2", i.Name, i.Code, i.BookTypeID, i.Party1, i.Party2)
            End Sub
        End Class

        Public Class DocumentInstruments
            Public Shared Sub StoreDocumentInstrument(ByVal di As Domain.DocumentInstrument)
                Insert("DocInstruments", "DocID, InstrumentID, Book, Page", di.DocumentId, di.InstrumentId, di.Book, di.Page)
            End Sub
        End Class

        Public Class ReceiptItem
            Public Shared Sub StoreReceiptItems(ByVal items As List(Of Domain.ReceiptItem))
                For Each ri As Domain.ReceiptItem In items
                    Insert("ReceiptItems", "ReceiptID, DocID, InstrumentID, ChargeTotal", ri.ReceiptID, ri.DocID, ri.InstrumentID, ri.ChargeTotal)
                Next
            End Sub
        End Class

        Public Class Transaction
            Public Shared Sub StoreTransactions(ByVal transactions As List(Of Domain.Transaction))
                For Each t As Domain.Transaction In transactions
                    Insert("Transactions", "ReceiptID, ReceiptItemID, DocID, AccountID, Amount, PaymentType",
                           t.ReceiptID, t.ReceiptItemID, t.DocID, t.AccountID, t.Amount, t.PaymentType)
                Next
            End Sub
        End Class

        Public Class Legals
            Public Shared Sub StoreLegal(ByVal l As Domain.Legal)
                Insert("Legals", "DocID, CityID, SubdivisionID, Lot, Block, Twp, Rge, Sec, Legal, Notes, Custom1, Custom2, Custom3, Sort, " &
                       "SurveyName, AbstractNumber, Page, LegalCompare",
                       l.DocID, l.CityID, l.SubdivisionID, l.Lot, l.Block, l.Twp, l.Rge, l.Sec, l.Legal, l.Notes, l.Custom1, l.Custom2, l.Custom3, l.LegalSort,
                       l.SurveyName, l.AbstractNumber, l.Page, l.LegalCompare)
            End Sub
        End Class

        Public Class Subdivisions
            Public Shared Sub StoreSubdivision(ByVal s As Domain.Subdivision)
                Insert("Subdivisions", "SubdivisionName, SubCode, CityID, Condo, Description, JurisdictionID, Rge, Twp, Sec",
                       s.Name, s.Code, s.CityID, s.Condo, s.Description, s.JurisdictionID, s.Rge, s.Twp, s.Sec)
            End Sub
        End Class

        Public Class Customers
            Public Shared Sub StoreCustomer(ByVal c As Domain.Customer)
                Insert("Customers", "Name, Address1, Address2, City, State, Zip, Phone, Fax, Email, Contact, Notes, ExternalID",
                       c.CustName, c.CustAddress1, c.CustAddress2, c.CustCity, c.CustState, c.CustZip, c.CustPhone, c.CustFax, c.CustEmail,
                       c.Contact, c.Notes, c.ExternalID)
            End Sub
        End Class

        Public Class Parties
            Public Shared Sub StoreParty(ByVal p As Domain.Party)
                Insert("Parties", "DocID, PartyName, PartyType, SortOrder", p.DocumentID, p.PartyName, p.PartyType, p.SortOrder)
            End Sub
        End Class

        Public Class Images
            Public Shared Sub StoreImage(ByVal i As Domain.Image)
                Insert("Images", "DocID, RelativePath, FileName, PageNumber", i.DocID, i.RelativePath, i.FileName, i.PageNumber)
            End Sub
        End Class
    End Class
End Namespace
