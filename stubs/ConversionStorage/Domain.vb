' Replacement for the Domain classes of the ConversionStorage library, which no registry serves: the
' records that the conversions fill and hand to DataController, with just the members they set.
Namespace Global.ConversionStorage.Domain

    Public Enum ItemType
        Document = 2
    End Enum

    Public Class Receipt
        Public ReceiptNumber As String
        Public ReceiptDateTime As Date?
        Public Memo As String
        Public CustomerID As Integer
        Public CustomerName As String
        Public Amount As Decimal
    End Class

    Public Class Document
        Public DocNum As String
        Public DocDate As Date?
        Public RecDateTime As Date?
        Public DeptID As Integer
        Public Consideration As Decimal
        Public Notes As String
        Public CreatorID As Integer
        Public DateCreated As Date
        Public DateModified As Date
        Public DateReturned As Date?
        Public DateValidated As Date?
        Public Pages As Integer
        Public CustID As Integer
        Public UCCDesc As String
        Public ReturnTo As String
        Public ReturnAddress1 As String
        Public ReturnAddress2 As String
        Public ReturnCity As String
        Public ReturnState As String
        Public ReturnZip As String
        Public FileNumber As String
        Public OldDocNumber As String
        Public Paid As Integer
        Public eVendorID As Integer
        Public ReceivedFrom As String
        Public TitleNumber As String
        Public ReleasedBy As String
        Public ReceiptID As Integer
    End Class

    Public Class EventLog
        Public Title As String
        Public Details As String
        Public ItemType As ItemType
        Public EventDateTime As Date
        Public UserID As Integer
        Public ItemID As Integer
        Public WorkStation As String
    End Class

    Public Class Instrument
        Public Name As String
        Public Code As String
        Public BookTypeID As Integer
        Public Party1 As String
        Public Party2 As String
    End Class

    Public Class DocumentInstrument
        Public DocumentId As Integer
        Public InstrumentId As Integer
        Public Book As String
        Public Page As String
    End Class

    Public Class ReceiptItem
        Public ReceiptID As Integer
        Public DocID As Integer
        Public InstrumentID As Integer
        Public ChargeTotal As Decimal
    End Class

    Public Class Transaction
        Public ReceiptID As Integer
        Public ReceiptItemID As Integer
        Public DocID As Integer
        Public AccountID As Integer
        Public Amount As Decimal
        Public PaymentType As String
    End Class

    Public Class Legal
        Public DocID As Integer
        Public CityID As Integer
        Public SubdivisionID As Integer
        Public Lot As String
        Public Block As String
        Public Twp As String
        Public Rge As String
        Public Sec As String
        Public Legal As String
        Public Notes As String
        Public Custom1 As String
        Public Custom2 As String
        Public Custom3 As String
        Public LegalSort As Integer
        Public SurveyName As String
        Public AbstractNumber As Integer
        Public Page As Integer
        Public LegalCompare As Long
    End Class

    Public Class Subdivision
        Public CityID As Integer
        Public Code As String
        Public Name As String
        Public Condo As Boolean
        Public Description As String
        Public JurisdictionID As Integer
        Public Rge As String
        Public Twp As String
        Public Sec As String
    End Class

    Public Class Customer
        Public CustName As String
        Public CustAddress1 As String
        Public CustAddress2 As String
        Public CustCity As String
        Public CustState As String
        Public CustZip As String
        Public CustPhone As String
        Public CustFax As String
        Public CustEmail As String
        Public Contact As String
        Public Notes As String
        Public ExternalID As String
    End Class

    Public Class Party
        Public DocumentID As Integer
        Public PartyName As String
        Public PartyType As Integer
        Public SortOrder As Integer
    End Class

    Public Class Image
        Public DocID As Integer
        Public RelativePath As String
        Public FileName As String
        Public PageNumber As Integer
    End Class
End Namespace
