''' <summary>
''' Turns a list of named raw field values into one CleanedUpDocument. Each entry is matched by
''' name, and its value is copied, trimmed or checked before it is stored. Entries are handled in
''' list order, so a repeated name overwrites the earlier value, and unmatched names are ignored.
''' The document number, record date and rejected-date flag picked up along the way feed the
''' handling of later entries. Problems go to frmMain.WriteLogEntry, prefixed with the document
''' number seen so far.
''' </summary>
Public Class DocumentTextCleaner
    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpDocument
        Dim doc As New CleanedUpDocument
        ' Holds the RecordDate result for the date fallbacks, and stays Nothing until a RecordDate
        ' entry has been handled.
        Dim recordDateTime As Date?
        ' Set when a DocumentDate was rejected, so that a RecordDate arriving later can still fill
        ' DocDate.
        Dim docDateRejected As Boolean
        ' Used only as the log prefix; entries logged before DocNumber arrives get a bare ">"
        ' prefix, because VB string concatenation treats Nothing as empty.
        Dim docNumber As String

        For Each dfd In dirtyFields
            Select Case dfd.FieldName
                Case "DocNumber"
                    docNumber = dfd.SingleValue
                    doc.DocNumber = docNumber

                Case "InstrumentCode"
                    Dim newInstrumentCode As String = dfd.SingleValue
                    ' Adding String.Empty turns a Nothing code into an empty string.
                    doc.Instrument = newInstrumentCode + String.Empty

                Case "InstrumentName"
                    Dim newInstrumentName As String = dfd.SingleValue
                    doc.InstrumentName = newInstrumentName

                Case "DocumentDate"
                    ' A Nothing or empty DocumentDate leaves DocDate untouched. Only text that is
                    ' present but rejected is logged and replaced with the record date, also when
                    ' RecordDate comes later.
                    If Not dfd.SingleValue Is Nothing Then
                        Dim newDocumentDate As String = dfd.SingleValue.ToString
                        If Not String.IsNullOrEmpty(newDocumentDate) Then
                            ' IsDate keeps CDate from throwing, and the year test then refuses
                            ' early dates: "3/4/1700" is refused while "1/1/1756" passes.
                            If IsDate(newDocumentDate) AndAlso Year(CDate(newDocumentDate)) > 1755 Then
                                doc.DocDate = CDate(dfd.SingleValue)
                            Else
                                frmMain.WriteLogEntry(docNumber + "> Invalid document date " + newDocumentDate)
                                ' If no RecordDate has been handled yet, this stores Nothing for
                                ' now.
                                doc.DocDate = recordDateTime
                                docDateRejected = True
                            End If
                        End If
                    End If

                Case "RecordDate"
                    ' Appending String.Empty hands IsDate a string even for Nothing, which fails
                    ' the test and takes the fixed-date branch.
                    Dim newRecordDate As String = dfd.SingleValue & String.Empty
                    ' Unlike DocumentDate, a rejected or Nothing RecordDate always falls back to a
                    ' fixed date, so RecordDateTime is set whenever this field is present.
                    If IsDate(newRecordDate) AndAlso Year(CDate(newRecordDate)) > 1755 Then
                        doc.RecordDateTime = CDate(dfd.SingleValue)
                    Else
                        frmMain.WriteLogEntry(docNumber + "> Invalid record date " + newRecordDate + ". Defaulting to 1/1/1900.")
                        doc.RecordDateTime = DateValue("1/1/1900")
                    End If
                    ' Saving the date here lets the next line back-fill a DocDate rejected
                    ' earlier, and lets later DocumentDate and ReturnDate fallbacks use it.
                    recordDateTime = doc.RecordDateTime
                    If docDateRejected Then doc.DocDate = recordDateTime

                Case "ReturnTo"
                    Dim newReturnTo As String = dfd.SingleValue
                    ' The return name and address lines share a 50-character limit; a longer value
                    ' is logged in full, then cut to its first 50 characters.
                    If newReturnTo.Length > 50 Then
                        frmMain.WriteLogEntry(docNumber + "> truncating return name " + newReturnTo)
                        newReturnTo = newReturnTo.Substring(0, 50)
                    End If
                    doc.ReturnTo = newReturnTo

                Case "ReturnAdd1"
                    Dim newReturnAdd1 As String = dfd.SingleValue
                    If newReturnAdd1.Length > 50 Then
                        frmMain.WriteLogEntry(docNumber + "> truncating return address 1 " + newReturnAdd1)
                        newReturnAdd1 = newReturnAdd1.Substring(0, 50)
                    End If
                    doc.ReturnAdd1 = newReturnAdd1

                Case "ReturnAdd2"
                    Dim newReturnAdd2 As String = dfd.SingleValue
                    If newReturnAdd2.Length > 50 Then
                        frmMain.WriteLogEntry(docNumber + "> truncating retrun address 2 " + newReturnAdd2)
                        newReturnAdd2 = newReturnAdd2.Substring(0, 50)
                    End If

                    doc.ReturnAdd2 = newReturnAdd2

                Case "ReturnCity"
                    Dim newReturnCity As String = dfd.SingleValue
                    If newReturnCity.Length > 50 Then
                        frmMain.WriteLogEntry(docNumber + "> truncating return city " + newReturnCity)
                        newReturnCity = newReturnCity.Substring(0, 50)
                    End If
                    doc.ReturnCity = newReturnCity

                Case "ReturnState"
                    Dim newReturnState As String = dfd.SingleValue

                    ' A state longer than two characters is cleared rather than cut, so "TEXAS"
                    ' becomes empty while "TX" is kept.
                    If newReturnState.Length > 2 Then
                        frmMain.WriteLogEntry(docNumber + "> invalid return state " + newReturnState)
                        newReturnState = String.Empty
                    End If
                    doc.ReturnState = newReturnState

                Case "ReturnZip"
                    Dim newReturnZip As String = dfd.SingleValue

                    ' Zip text is likewise cleared, not cut, past 10 characters; "12345-6789" has
                    ' exactly 10 and is kept.
                    If newReturnZip.Length > 10 Then
                        frmMain.WriteLogEntry(docNumber + "> invalid return zip " + newReturnZip)
                        newReturnZip = String.Empty
                    End If

                    doc.ReturnZip = newReturnZip

                Case "FileNumber"
                    Dim newFileNumber As String = dfd.SingleValue

                    ' Nothing is stored as an empty string, and only text over 20 characters is
                    ' logged and truncated.
                    If String.IsNullOrEmpty(newFileNumber) Then
                        newFileNumber = String.Empty
                    ElseIf newFileNumber.Length > 20 Then
                        frmMain.WriteLogEntry(docNumber + "> truncating file number " + newFileNumber)
                        newFileNumber = newFileNumber.Substring(0, 20)
                    End If
                    doc.FileNumber = newFileNumber

                Case "Consideration"
                    ' CDec throws on text it cannot convert, which ends the whole Clean call with
                    ' no document returned.
                    doc.Consideration = CDec(dfd.SingleValue)

                Case "Notes"
                    doc.Notes = dfd.SingleValue

                Case "ReturnDate"
                    If Not dfd.SingleValue Is Nothing Then
                        Dim newReturnDate As String = dfd.SingleValue.ToString
                        If Not String.IsNullOrEmpty(newReturnDate) Then
                            ' Uses the same 1755 test as DocumentDate, but a rejection is not
                            ' logged, and a later RecordDate does not fill in the fallback.
                            If IsDate(newReturnDate) AndAlso Year(CDate(newReturnDate)) > 1755 Then
                                doc.ReturnDate = CDate(newReturnDate)
                            Else
                                doc.ReturnDate = recordDateTime
                            End If
                        End If
                    End If

                Case "UserID"
                    ' CInt rounds fractional text to the nearest integer, with halves going to the
                    ' even number, so "2.5" gives 2.
                    doc.UserID = CInt(dfd.SingleValue)

            End Select
        Next

        Return doc
    End Function

End Class
