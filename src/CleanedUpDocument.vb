''' <summary>
''' Holds one document's cleaned values, which ConvertDocs copies onto the stored document. The
''' three dates are nullable, so an unset date stays Nothing. Text fields start empty, and
''' Consideration and UserID start at zero.
''' </summary>
Public Class CleanedUpDocument
    Public DocNumber As String = String.Empty
    Public Instrument As String = String.Empty
    Public InstrumentName As String = String.Empty
    Public DocDate As Date?
    Public RecordDateTime As Date?
    Public ReturnDate As Date?
    Public ReturnTo As String = String.Empty
    Public ReturnAdd1 As String = String.Empty
    Public ReturnAdd2 As String = String.Empty
    Public ReturnCity As String = String.Empty
    Public ReturnState As String = String.Empty
    Public ReturnZip As String = String.Empty
    Public FileNumber As String = String.Empty
    Public Consideration As Decimal
    Public Notes As String = String.Empty
    Public UserID As Integer
End Class
