' Converts documents from a source database into the destination schema, using two open OleDb
' connections. Once a department is chosen, it copies user names from the source activity log when
' the destination has fewer than three users. It then reads each source document together with its
' delivery, note, location and fee data. Each document's raw values are gathered as DirtyFieldData
' and cleaned by DocumentTextCleaner. DataController then stores a document, an event log entry
' and an instrument link, and, when fees exist, a receipt with one item and two balancing
' transactions. New row IDs are read back with IDENT_CURRENT on the destination connection, so
' each store must finish before the records that point to it are built.
Imports ConversionStorage
Imports ConversionStorage.Domain
Imports System.Text.RegularExpressions

Partial Public Class frmMain
    Inherits Form

#Region " Main process "

    ''' <summary>
    ''' Reads on conSrc and writes on conDest. The only early exit is an empty department box, which
    ''' converts nothing.
    ''' </summary>
    Public Sub ConvertDocs(ByVal conSrc As OleDb.OleDbConnection, ByVal conDest As OleDb.OleDbConnection)
        Dim ValDate As Date?
        Dim drCursor As OleDb.OleDbDataReader
        Dim comSelect As New OleDb.OleDbCommand
        Dim comInsert As New OleDb.OleDbCommand
        Dim daAdapter As New OleDb.OleDbDataAdapter
        Dim dtTarget As New DataTable


        Dim strData As String

        ' Reads and lookups use separate connections, so the source reader stays open while
        ' IDENT_CURRENT queries and inserts run through comInsert on conDest.
        comSelect.Connection = conSrc
        comInsert.Connection = conDest

        ' This path is the only one that sets mWarning to True, and it does so only when no
        ' department was chosen.
        mWarning = False
        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True

        Else
            Dim DepartmentName As String = cboDepartments.Text
            ' The department ID is looked up once by the selected name and then stamped on every
            ' converted document.
            Dim deptID As Integer = GetDepartmentID(conDest, DepartmentName)

            ' Users are copied only while the destination holds fewer than three. A run against a
            ' destination that already has users skips this step.
            If GetUserCount(conDest) < 3 Then

                ' This query runs against the source through comSelect. DISTINCT returns each
                ' matching user name once across the listed module and activity ranges.
                strData = _
                "SELECT DISTINCT " & _
                    "UserName " & _
                "FROM dbo.WorkhorseActivityLog wal " & _
                "WHERE (wal.moduleid = 500 AND wal.activityid >= 107 AND wal.activityid <= 109) OR (wal.moduleid = 500 AND wal.activityid = 111) OR (wal.moduleid = 500 and wal.activityid >= 117 and wal.activityid <= 119)"
                comSelect.CommandText = strData
                drCursor = comSelect.ExecuteReader

                While drCursor.Read
                    Dim UserName As String = String.Empty
                    ' Concatenating String.Empty turns a DBNull name into an empty string rather
                    ' than failing.
                    UserName = drCursor("UserName") & String.Empty
                    ' A 25-character name keeps its first 20 characters. The log entry records the
                    ' full name before it is cut.
                    If UserName.Length > 20 Then
                        WriteLogEntry("Truncating user name :" & UserName)
                        UserName = UserName.Substring(0, 20)
                    End If
                    UpdateStatus("Converting users " & UserName, False)
                    ' The user name also fills FullName. Each user gets a blank password, cash
                    ' drawer 1 and the active flag.
                    strData = "INSERT INTO Users " & _
                    "([UserName], [FullName], [Password], [CashdrawerID], [Active])" & _
                    " VALUES (?, ?, '', 1, 1)"
                    comInsert.CommandText = strData
                    comInsert.Parameters.Clear()
                    comInsert.Parameters.AddWithValue("@UserName", UserName)
                    comInsert.Parameters.AddWithValue("@FullName", UserName)

                    ' A failed insert for one name is logged, and the loop goes on to the next
                    ' name.
                    Try
                        comInsert.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLogEntry("Exception occurred writing user " & UserName)
                    End Try
                End While

                drCursor.Close()
                ' comInsert is reused below for parameterless statements, so its parameters are
                ' cleared here.
                comInsert.Parameters.Clear()

            End If

            ' Each DOC row is joined to its delivery, note and location rows. Because these are
            ' left joins, a document with several DELIVER, NOTES or Location rows comes back once
            ' per combination, and only its first row is converted. The fee subquery sums DOCFEES
            ' per document and keeps only positive totals, so a document with no fees, or a zero or
            ' negative sum, reads DocFee as DBNull.
            strData = _
                "SELECT " & _
                "dbo.DOC.*,DocFee, " & _
                "dbo.DELIVER.Last_name, " & _
                "dbo.DELIVER.address_1, " & _
                "dbo.DELIVER.address_2 , " & _
                "dbo.DELIVER.city, " & _
                "dbo.DELIVER.state, " & _
                "dbo.DELIVER.zip_zone , " & _
                "dbo.DELIVER.date_delivered, " & _
                "dbo.NOTES.notes AS doc_notes , " & _
                "dbo.Location.book, " & _
                "dbo.location.page " & _
                "FROM dbo.DOC " & _
                "LEFT JOIN dbo.DELIVER ON dbo.DOC.doc_no = dbo.DELIVER.doc_no " & _
                "LEFT JOIN dbo.NOTES ON dbo.DOC.doc_no = dbo.NOTES.doc_no " & _
                "LEFT JOIN dbo.Location ON dbo.DOC.doc_no = dbo.Location.doc_no " & _
                "LEFT JOIN (SELECT SUM([fee]) AS DocFee, doc_no FROM dbo.DOCFEES GROUP BY doc_no HAVING SUM([fee]) > 0) AS FeeTable ON DOC.doc_no = FeeTable.doc_no"
            comSelect.CommandText = strData
            drCursor = comSelect.ExecuteReader
            ' The joins can return a document several times. This set holds the doc_no values
            ' already handled, so only the first row for each document is converted.
            Dim convertedDocs As New HashSet(Of String)

            While drCursor.Read
                ' HashSet.Add returns False for a doc_no already seen, which skips the row. A null
                ' doc_no reads as an empty string, so all such rows share one key.
                If Not convertedDocs.Add(drCursor("doc_no") & String.Empty) Then Continue While
                ' Raw values are collected here under the FieldName keys used by
                ' DocumentTextCleaner.Clean, and the cleaned results are read back from
                ' CleanedUpDocument.
                Dim dDoc As New List(Of DirtyFieldData)
                Dim strCurrentField As String

                strCurrentField = "user_doc_no"
                Dim strDocNumber As String = String.Empty
                ' Null source values become empty strings; any other value is trimmed.
                If Not IsDBNull(drCursor(strCurrentField)) Then strDocNumber = Trim(drCursor(strCurrentField))
                Dim pDocNumber As New DirtyFieldData
                pDocNumber.DataType = ConvertedDataType.String
                pDocNumber.FieldName = "DocNumber"
                pDocNumber.SingleValue = strDocNumber
                dDoc.Add(pDocNumber)

                strCurrentField = "doc_date"
                Dim strDocDate As String = String.Empty
                If Not IsDBNull(drCursor(strCurrentField)) Then strDocDate = Trim(drCursor(strCurrentField))
                Dim pDocDate As New DirtyFieldData
                pDocDate.DataType = ConvertedDataType.Date
                pDocDate.FieldName = "DocumentDate"
                pDocDate.SingleValue = strDocDate
                dDoc.Add(pDocDate)

                Dim strRecordDateSource As String = "recorded_date"
                Dim strRecordTimeSource As String = "recorded_time"
                ' These defaults apply when the source has no recorded date.
                Dim strRecordDateDefault As String = "1/1/1900"
                Dim strRecordTimeDefault As String = "12:00:00 AM"
                Dim strRecordDate As String = String.Empty
                If Not IsDBNull(drCursor(strRecordDateSource)) Then
                    ' DateValue keeps only the date part. Assigning it to a String formats it in
                    ' the current culture.
                    strRecordDate = DateValue(Trim(drCursor(strRecordDateSource)))
                Else
                    strRecordDate = DateValue(strRecordDateDefault)
                End If
                Dim strRecordTime As String = String.Empty
                ' A non-empty recorded time is appended after a space, so the record date string
                ' carries both the date and the time of day.
                If Not IsDBNull(drCursor(strRecordTimeSource)) Then strRecordTime = drCursor(strRecordTimeSource)
                If Not String.IsNullOrEmpty(strRecordTime) Then strRecordDate = strRecordDate + " " + strRecordTime

                Dim pRecordDate As New DirtyFieldData
                pRecordDate.DataType = ConvertedDataType.Date
                pRecordDate.FieldName = "RecordDate"
                pRecordDate.SingleValue = strRecordDate
                dDoc.Add(pRecordDate)

                Dim strReturnTo As String = String.Empty
                strCurrentField = "last_name"
                ' The column name is a literal, so this guard always passes. Blanking a name in
                ' this pattern drops that source column and leaves the value empty.
                If Not String.IsNullOrEmpty(strCurrentField) Then
                    If Not IsDBNull(drCursor(strCurrentField)) Then strReturnTo = Trim(drCursor(strCurrentField))
                End If
                Dim pReturnTo As New DirtyFieldData
                pReturnTo.DataType = ConvertedDataType.String
                pReturnTo.FieldName = "ReturnTo"
                pReturnTo.SingleValue = strReturnTo
                dDoc.Add(pReturnTo)

                Dim strReturnAdd1 As String = String.Empty
                strCurrentField = "address_1"
                If Not String.IsNullOrEmpty(strCurrentField) Then
                    If Not IsDBNull(drCursor(strCurrentField)) Then strReturnAdd1 = Trim(drCursor(strCurrentField))
                End If
                Dim pReturnAdd1 As New DirtyFieldData
                pReturnAdd1.DataType = ConvertedDataType.String
                pReturnAdd1.FieldName = "ReturnAdd1"
                pReturnAdd1.SingleValue = strReturnAdd1
                dDoc.Add(pReturnAdd1)

                Dim strAddress2 As String = String.Empty
                Dim strAdd2Source As String = "address_2"
                Dim strReturnAdd2 As String = String.Empty
                If Not String.IsNullOrEmpty(strAdd2Source) Then
                    If Not IsDBNull(drCursor(strAdd2Source)) Then strReturnAdd2 = Trim(drCursor(strAdd2Source))
                    strReturnAdd2 = strReturnAdd2 & strAddress2
                End If
                Dim pReturnAdd2 As New DirtyFieldData
                pReturnAdd2.DataType = ConvertedDataType.String
                pReturnAdd2.FieldName = "ReturnAdd2"
                pReturnAdd2.SingleValue = strReturnAdd2
                dDoc.Add(pReturnAdd2)

                Dim strReturnCity As String = String.Empty
                strCurrentField = "city"
                If Not String.IsNullOrEmpty(strCurrentField) Then
                    If Not IsDBNull(drCursor(strCurrentField)) Then strReturnCity = Trim(drCursor(strCurrentField))
                End If
                Dim pReturnCity As New DirtyFieldData
                pReturnCity.DataType = ConvertedDataType.String
                pReturnCity.FieldName = "ReturnCity"
                pReturnCity.SingleValue = strReturnCity
                dDoc.Add(pReturnCity)

                Dim strReturnState As String = String.Empty
                strCurrentField = "state"
                If Not String.IsNullOrEmpty(strCurrentField) Then
                    If Not IsDBNull(drCursor(strCurrentField)) Then strReturnState = Trim(drCursor(strCurrentField))
                End If
                Dim pReturnState As New DirtyFieldData
                pReturnState.DataType = ConvertedDataType.String
                pReturnState.FieldName = "ReturnState"
                pReturnState.SingleValue = strReturnState
                dDoc.Add(pReturnState)

                Dim strReturnZip As String = String.Empty
                strCurrentField = "zip_zone"
                If Not String.IsNullOrEmpty(strCurrentField) Then
                    If Not IsDBNull(drCursor(strCurrentField)) Then strReturnZip = Trim(drCursor(strCurrentField))
                End If
                Dim pReturnZip As New DirtyFieldData
                pReturnZip.DataType = ConvertedDataType.String
                pReturnZip.FieldName = "ReturnZip"
                pReturnZip.SingleValue = strReturnZip
                dDoc.Add(pReturnZip)

                Dim strUserSource As String = String.Empty
                Dim strUserSourceToUse As String = String.Empty
                Dim intUserID As Integer

                ' With no source column named, every document takes the else branch, which gives
                ' it UserID 1. A column name here would look up the user by that column's value,
                ' using "docupro" when the value is null.
                strUserSourceToUse = ""
                strUserSource = String.Empty
                If Not String.IsNullOrEmpty(strUserSourceToUse) Then
                    If Not IsDBNull(drCursor(strUserSourceToUse)) Then
                        strUserSource = drCursor(strUserSourceToUse) & ""
                    Else
                        strUserSource = "docupro"
                    End If
                    intUserID = GetUserID(conDest, strUserSource)
                Else
                    strUserSource = "docupro"
                    intUserID = 1
                End If
                Dim pUserID As New DirtyFieldData
                pUserID.DataType = ConvertedDataType.Numeric
                pUserID.FieldName = "UserID"
                pUserID.SingleValue = intUserID
                dDoc.Add(pUserID)

                Dim strInstCode As String = String.Empty
                Dim intInstID As Integer
                strCurrentField = "doc_type"
                If Not String.IsNullOrEmpty(strCurrentField) Then
                    ' A null doc_type leaves the code empty and intInstID at 0. The instrument is
                    ' resolved again after the document is stored.
                    If Not IsDBNull(drCursor(strCurrentField)) Then
                        strInstCode = Trim(drCursor(strCurrentField))
                        intInstID = GetInstIDByCode(conDest, strInstCode)
                    End If
                    Dim pInstrument As New DirtyFieldData
                    pInstrument.DataType = ConvertedDataType.Numeric
                    pInstrument.FieldName = "InstrumentCode"
                    pInstrument.SingleValue = strInstCode
                    dDoc.Add(pInstrument)
                End If

                Dim strInstName As String = String.Empty
                ' The name column is blank, so no InstrumentName field is added to the list.
                strCurrentField = ""
                If Not String.IsNullOrEmpty(strCurrentField) Then
                    If Not IsDBNull(drCursor(strCurrentField)) Then strInstName = Trim(drCursor(strCurrentField))
                    Dim pInstrumentName As New DirtyFieldData
                    pInstrumentName.DataType = ConvertedDataType.String
                    pInstrumentName.FieldName = "InstrumentName"
                    pInstrumentName.SingleValue = strInstName
                    dDoc.Add(pInstrumentName)
                End If

                Dim strFileNumber As String = String.Empty
                strCurrentField = "refno"
                If Not String.IsNullOrEmpty(strCurrentField) Then
                    ' The File number comes from refno, read directly by name.
                    If Not IsDBNull(drCursor("refno")) Then strFileNumber = Trim(drCursor("refno"))
                    Dim pFileNumber As New DirtyFieldData
                    pFileNumber.DataType = ConvertedDataType.String
                    pFileNumber.FieldName = "FileNumber"
                    pFileNumber.SingleValue = strFileNumber
                    dDoc.Add(pFileNumber)
                End If

                Dim strConsideration As String = String.Empty
                Dim decConsideration As Decimal = 0
                strCurrentField = "consider_amt"
                If Not String.IsNullOrEmpty(strCurrentField) Then
                    If Not IsDBNull(drCursor(strCurrentField)) Then
                        strConsideration = Trim(drCursor(strCurrentField))
                        ' Val reads the leading number and stops at the first character it cannot
                        ' parse: "12500.00" gives 12500, and text that does not start with a digit
                        ' gives 0.
                        decConsideration = Val(strConsideration)
                    End If
                    Dim pConsideration As New DirtyFieldData
                    pConsideration.DataType = ConvertedDataType.Numeric
                    pConsideration.FieldName = "Consideration"
                    pConsideration.SingleValue = decConsideration
                    dDoc.Add(pConsideration)
                End If

                Dim strNotes As String = String.Empty
                strCurrentField = "doc_notes"
                If Not String.IsNullOrEmpty(strCurrentField) Then
                    If Not IsDBNull(drCursor(strCurrentField)) Then strNotes = Trim(drCursor(strCurrentField))
                End If
                Dim pNotes As New DirtyFieldData
                pNotes.DataType = ConvertedDataType.String
                pNotes.FieldName = "Notes"
                pNotes.SingleValue = strNotes
                dDoc.Add(pNotes)

                ' A document with no page count is stored as one page.
                Dim intNumberOfPages As Integer = 1
                strCurrentField = "doc_pages"
                If Not String.IsNullOrEmpty(strCurrentField) Then
                    ' Val returns a Double, which becomes an Integer on assignment: "3" gives 3.
                    If Not IsDBNull(drCursor(strCurrentField)) Then intNumberOfPages = Val(drCursor(strCurrentField) & "")
                End If

                Dim strReturnDate As String = String.Empty
                Dim dtReturnDate As Date? = Nothing

                strCurrentField = "date_delivered"
                If Not String.IsNullOrEmpty(strCurrentField) Then
                    If Not IsDBNull(drCursor(strCurrentField)) Then
                        ' A delivered date is used only if IsDate accepts it. The time part is
                        ' dropped, and anything unreadable leaves ReturnDate empty.
                        If IsDate(drCursor(strCurrentField)) Then strReturnDate = DateValue(drCursor(strCurrentField))
                    End If
                End If
                Dim pReturnDate As New DirtyFieldData
                pReturnDate.DataType = ConvertedDataType.Date
                pReturnDate.FieldName = "ReturnDate"
                pReturnDate.SingleValue = strReturnDate
                dDoc.Add(pReturnDate)

                Dim decAmountPaid As Decimal = 0
                ' DocFee is null unless the fee total is positive, so only documents with fees
                ' produce the receipt records below.
                If Not IsDBNull(drCursor("DocFee")) Then decAmountPaid = Val(drCursor("DocFee") & "")
                ' The receipt ID stays 0 when no receipt is written, and it is stored on the
                ' document as 0.
                Dim intReceiptID As Integer = 0

                'clean the dirty data
                Dim cleanedDoc As CleanedUpDocument = DocumentTextCleaner.Clean(dDoc)
                'write the receipt
                UpdateStatus("Converting doc " & strDocNumber, False)
                Dim strReceiptNumber As String = String.Empty
                If decAmountPaid > 0 Then
                    ' The receipt number is built from the destination's receipt count plus one. A
                    ' count of 41 gives "CO000042".
                    Dim rcptCount As Integer = GetReceiptCount(conDest) + 1
                    strReceiptNumber = "CO" & rcptCount.ToString.PadLeft(6, "0"c)

                    Dim rcpt As New Receipt()
                    rcpt.ReceiptNumber = strReceiptNumber
                    ' The receipt is dated with the cleaned record date and time, not the
                    ' conversion time.
                    rcpt.ReceiptDateTime = cleanedDoc.RecordDateTime
                    rcpt.Memo = String.Empty
                    rcpt.CustomerID = 0
                    rcpt.CustomerName = String.Empty
                    rcpt.Amount = decAmountPaid
                    DataController.Receipt.StoreReceipt(rcpt)

                    strData = "SELECT IDENT_CURRENT('Receipts')"
                    comInsert.CommandText = strData
                    ' IDENT_CURRENT returns the last identity created for Receipts in any session.
                    ' This value is the new receipt only if nothing else inserted into Receipts
                    ' after StoreReceipt and StoreReceipt wrote to the database conDest reaches.
                    intReceiptID = comInsert.ExecuteScalar()

                End If

                'add a doc record
                Dim dtDateCreated As Date = Now.Date + Now.TimeOfDay
                ' Creation and modification times are both the moment of conversion.
                Dim dtDateModified As Date = Now.Date + Now.TimeOfDay
                Dim intCreatorID As Integer = 0
                Dim doc As New Document()
                doc.DocNum = cleanedDoc.DocNumber
                doc.DocDate = cleanedDoc.DocDate
                doc.RecDateTime = cleanedDoc.RecordDateTime
                doc.DeptID = deptID
                doc.Consideration = cleanedDoc.Consideration
                doc.Notes = cleanedDoc.Notes
                doc.CreatorID = cleanedDoc.UserID
                doc.DateCreated = dtDateCreated
                doc.DateModified = dtDateModified
                doc.DateReturned = cleanedDoc.ReturnDate
                ' ValDate is never assigned, so DateValidated receives an empty Nullable.
                doc.DateValidated = ValDate
                doc.Pages = intNumberOfPages
                doc.CustID = 0
                doc.UCCDesc = String.Empty
                doc.ReturnTo = cleanedDoc.ReturnTo
                doc.ReturnAddress1 = cleanedDoc.ReturnAdd1
                doc.ReturnAddress2 = cleanedDoc.ReturnAdd2
                doc.ReturnCity = cleanedDoc.ReturnCity
                doc.ReturnState = cleanedDoc.ReturnState
                doc.ReturnZip = cleanedDoc.ReturnZip
                doc.FileNumber = cleanedDoc.FileNumber
                doc.OldDocNumber = String.Empty
                doc.Paid = 0
                doc.eVendorID = 0
                doc.ReceivedFrom = String.Empty
                doc.TitleNumber = String.Empty
                doc.ReleasedBy = String.Empty
                ' The document points to the receipt written above, or to 0 when the document has
                ' no fee.
                doc.ReceiptID = intReceiptID
                DataController.Documents.StoreDocument(doc)

                strData = "SELECT IDENT_CURRENT('Documents')"
                comInsert.CommandText = strData
                ' This ID links the event log, the instrument link and the receipt item to the new
                ' document, with the same IDENT_CURRENT reliance as the receipt ID.
                Dim intCreatedDocumentID As Integer = comInsert.ExecuteScalar()

                Dim lstEvents As New List(Of EventLog)
                Dim evtlog As New EventLog

                With evtlog
                    .Title = "Converted"
                    .Details = "Document " & strDocNumber & " was converted into Document Pro."
                    .ItemType = ItemType.Document
                    ' Now is formatted as long time plus short date and parsed back with CDate,
                    ' which drops fractional seconds and depends on the current culture parsing
                    ' its own formats.
                    .EventDateTime = CDate(Now.ToLongTimeString & " " & Now.ToShortDateString)
                    ' Every conversion event is logged under UserID 1, whatever UserID the
                    ' document received.
                    .UserID = 1
                    .ItemID = intCreatedDocumentID
                    .WorkStation = GetMachineName()
                End With
                lstEvents.Add(evtlog)
                DataController.EventLogProvider.StoreEventLogs(lstEvents)

                ' The lookup is repeated because the earlier one is skipped when doc_type is null.
                intInstID = GetInstIDByCode(conDest, strInstCode)
                If intInstID = 0 Then
                    'add an instrument record
                    Dim inst As New Instrument
                    ' An unknown code becomes a new instrument whose name and code are both that
                    ' code. An empty code likewise creates one instrument with an empty code,
                    ' which later documents then reuse.
                    inst.Name = strInstCode
                    inst.Code = strInstCode
                    inst.BookTypeID = 0
                    inst.Party1 = String.Empty
                    inst.Party2 = String.Empty
                    DataController.Instruments.StoreInstrument(inst)
                    ' The new instrument's ID is read back through the same code lookup.
                    intInstID = GetInstIDByCode(conDest, strInstCode)
                    WriteLogEntry(strDocNumber & "> Instrument not found. Added new instrument using code " & strInstCode & " for the name and code fields.")
                End If

                Dim strBook As String = String.Empty
                Dim strPage As String = String.Empty

                ' Book and page come from the Location join. The reader finds "Book" and "Page"
                ' despite the lower-case names in the query.
                If Not IsDBNull(drCursor("Book")) Then strBook = Trim(drCursor("Book"))
                If Not IsDBNull(drCursor("Page")) Then strPage = Trim(drCursor("Page"))

                'add a link record
                Dim di As New DocumentInstrument
                With di
                    .DocumentId = intCreatedDocumentID
                    .InstrumentId = intInstID
                    .Book = strBook
                    .Page = strPage
                End With
                ' The link ties the new document to its instrument with the source book and page.
                DataController.DocumentInstruments.StoreDocumentInstrument(di)


                ' DoEvents lets the form repaint and show status updates during a long conversion
                ' loop.
                Application.DoEvents()

                'Yes, we actually need to do custom stuff like this.
                If decAmountPaid > 0 Then
                    'add receipt item record
                    Dim rctItms As New List(Of ReceiptItem)
                    Dim ritm As New ReceiptItem
                    ritm.ReceiptID = intReceiptID
                    ritm.DocID = intCreatedDocumentID
                    ritm.InstrumentID = intInstID
                    ritm.ChargeTotal = decAmountPaid
                    rctItms.Add(ritm)
                    DataController.ReceiptItem.StoreReceiptItems(rctItms)

                    strData = "SELECT IDENT_CURRENT('ReceiptItems')"
                    comInsert.CommandText = strData
                    ' The receipt item ID is read the same way as the other IDs, so
                    ' StoreReceiptItems must have completed first.
                    Dim rctItmID As Integer = comInsert.ExecuteScalar()

                    Dim trans As New List(Of Transaction)
                    Dim tran As New Transaction
                    tran.ReceiptID = intReceiptID
                    tran.ReceiptItemID = rctItmID
                    tran.DocID = intCreatedDocumentID
                    ' The charge line goes to account 1 as a negative amount. A fee of 25 gives
                    ' -25 here.
                    tran.AccountID = 1
                    tran.Amount = decAmountPaid * -1
                    tran.PaymentType = "Charge"
                    trans.Add(tran)

                    tran = New Transaction
                    tran.ReceiptID = intReceiptID
                    tran.ReceiptItemID = rctItmID
                    tran.DocID = intCreatedDocumentID
                    ' The cash line goes to account 0 as a positive amount, so the pair nets to
                    ' zero: -25 plus 25.
                    tran.AccountID = 0
                    tran.Amount = decAmountPaid
                    tran.PaymentType = "Cash"
                    trans.Add(tran)
                    DataController.Transaction.StoreTransactions(trans)


                End If

            End While

            ' The reader is closed before the commands are disposed. The department-less path
            ' returns without reaching these lines.
            drCursor.Close()
            comSelect.Dispose()
            comInsert.Dispose()
        End If
    End Sub

#End Region


End Class
