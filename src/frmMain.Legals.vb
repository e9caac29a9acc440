' Converts legal descriptions from a source database into Legal records in the destination
' storage, in two passes: tract-index rows first (reported as unplatted), then subdivision-index
' rows (reported as platted). Each source row is read through an OleDbDataReader, and its columns
' are gathered into a list of DirtyFieldData entries named after destination fields. That list
' goes through LegalTextCleaner.Clean, and the cleaned values are packaged into a
' ConversionStorage.Domain.Legal that DataController.Legals.StoreLegal writes. Both passes resolve
' the destination document by its user document number through GetDocID, and both append a common
' property address built in SQL to the notes. A per-document sort counter numbers the legals and
' carries across the two passes, so the tract pass must run before the subdivision pass.
Imports System.Data.OleDb
Imports System.IO
Imports ConversionStorage
Imports ConversionStorage.Domain
Imports DocuPro.LegalUtil

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Private variables"

#End Region

#Region "Legals"

    ''' <summary>
    ''' Reads through conSrc and uses conDest only for ID and sort lookups (GetDocID, GetLegalSort,
    ''' GetCityID, GetSubIDByCode); records are written through DataController.Legals. A failed
    ''' store is logged and the row is skipped, so the loop carries on, but a failure in a query or
    ''' a read is not caught here and ends the method.
    ''' </summary>
    Public Sub ConvertLegals(conSrc As OleDbConnection, conDest As OleDbConnection)

        ' iCount and strLastDocNumber are shared by both passes. When the platted pass starts,
        ' strLastDocNumber still holds the last unplatted document number and iCount its last
        ' position.
        Dim iCount As Integer
        ' Starts as Nothing. In Visual Basic, a string comparison treats Nothing as equal to an
        ' empty string, so the first row only resets the counter when its document number is not
        ' empty; the counter is already 0 at that point either way.
        Dim strLastDocNumber As String

        Dim cmdExisting As New OleDbCommand
        Dim cmdChecks As New OleDbCommand
        Dim cmdDest As New OleDbCommand
        Dim daDFX As New OleDbDataAdapter
        Dim drExisting As OleDbDataReader
        Dim dtDFX As New DataTable
        Dim strSQL As String

        cmdExisting.Connection = conSrc
        cmdChecks.Connection = conSrc
        cmdDest.Connection = conDest

#Region "Build and execute main select statement"

        ' Returns every TRACTIDX row that has a matching DOC row; the inner join drops tract rows
        ' without one. The left join keeps rows that have no COMNADDR match, and AddrDesc is NULL
        ' for those. Each address part that is present is followed by one space, and any
        ' house_fraction other than 0 adds "1/2". For example, house_no ' 12 ', fraction 0,
        ' street_dir 'N', street 'MAIN ST' and NULL city, state and zip give "12 N MAIN ST ",
        ' which is trimmed later. Ordering by doc_no, then seq_no keeps each document's rows
        ' together, and the sort counter depends on that.
        strSQL = "SELECT dbo.TRACTIDX.*, AddrDesc, dbo.DOC.user_doc_no " & _
            "FROM dbo.TRACTIDX " & _
            "INNER JOIN dbo.DOC ON dbo.TRACTIDX.doc_no = dbo.DOC.doc_no " & _
            "LEFT JOIN (SELECT doc_no, seq_no, CASE WHEN house_no IS NULL THEN '' ELSE LTRIM(RTRIM(house_no)) + ' ' END + " & _
            "CASE WHEN house_fraction = 0 THEN '' ELSE '1/2' + ' ' END + " & _
            "CASE WHEN street_dir IS NULL THEN '' ELSE street_dir + ' ' END + " & _
            "CASE WHEN street IS NULL THEN '' ELSE LTRIM(RTRIM(street)) + ' ' END + " & _
            "CASE WHEN apt_lot_box_no IS NULL THEN '' ELSE 'UNIT ' + apt_lot_box_no + ' ' END + " & _
            "CASE WHEN city IS NULL THEN '' ELSE LTRIM(RTRIM(city)) + ' ' END + " & _
            "CASE WHEN state IS NULL THEN '' ELSE state + ' ' END + " & _
            "CASE WHEN zip_zone IS NULL THEN '' ELSE zip_zone + ' ' END AS AddrDesc " & _
            "FROM dbo.COMNADDR) AS Addresses ON dbo.TRACTIDX.doc_no = Addresses.doc_no AND dbo.TRACTIDX.seq_no = Addresses.seq_no " & _
            "ORDER BY dbo.TRACTIDX.doc_no, dbo.TRACTIDX.seq_no"

        cmdExisting.CommandText = strSQL
        daDFX.SelectCommand = cmdExisting
        daDFX.Fill(dtDFX)
        ' The reader holds the source connection until it is closed after the loop.
        drExisting = cmdExisting.ExecuteReader()

#End Region

        ' Each row yields one Legal record. All working variables are declared inside the loop, so
        ' no row's values leak into the next apart from the counter and the last document number.
        While drExisting.Read

            Dim strNotes As String
            Dim strLot As String
            Dim strLotField As String
            Dim strBlock As String
            Dim strBlockField As String
            Dim strDocNumber As String
            Dim strDocField As String
            Dim strGovtLot As String
            Dim strGovtLotField As String
            Dim strCustom2 As String
            Dim strCustom2Field As String
            Dim strCustom3 As String
            Dim strCustom3Field As String
            Dim strAddrDesc As String = String.Empty
            Dim strSubdivision As String
            Dim strSubdivision2 As String
            Dim strConcat As String
            Dim strConcat2 As String
            Dim strSection As String
            Dim strSection2 As String
            Dim strTownship As String
            Dim strTownship2 As String
            Dim strTownshipDir As String
            Dim strTownshipDir2 As String
            Dim strRange As String
            Dim strRange2 As String
            Dim strRangeDir As String
            Dim strRangeDir2 As String
            Dim strTemp As String
            Dim oExistingLegal As CleanedUpLegal
            Dim oDirtyFields As DirtyFieldData
            Dim oDirtyFieldsCollection As List(Of DirtyFieldData)
            Dim iCityID As Integer
            Dim iDocID As Integer
            Dim iSubID As Integer

            'Create a place to hold the the unplatted legal data read from the source database
            oDirtyFieldsCollection = New List(Of DirtyFieldData)

            ' Every field below follows the same pattern: a variable holds the source column name,
            ' and an empty name skips the read so the value stays empty. A DBNull column also
            ' leaves the value empty; otherwise the column value is trimmed.
            strDocField = "user_doc_no"
            strDocNumber = String.Empty

            If Not String.IsNullOrEmpty(strDocField) Then
                If Not IsDBNull(drExisting.Item(strDocField)) Then
                    strDocNumber = Trim(drExisting.Item(strDocField))
                End If
            End If

            'Determine the DocumentID for the legal record
            oDirtyFields = New DirtyFieldData
            ' Each entry pairs a destination field name with its raw value. The cleaner receives
            ' these entries in the order they are added.
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "DocNumber"
            oDirtyFields.SingleValue = strDocNumber
            oDirtyFieldsCollection.Add(oDirtyFields)

            'Get the DocID
            iDocID = GetDocID(conDest, strDocNumber)

            ' Restarts numbering when the document changes. Example: rows for documents A, A, B
            ' get LegalSort values 1, 2, 1.
            If strDocNumber <> strLastDocNumber Then
                iCount = 0
            End If
            iCount = iCount + 1

            ' The unplatted pass has no subdivision column, so this entry is added with an empty
            ' value. CityID and SubdivisionID stay 0 for these rows.
            strSubdivision = ""
            strSubdivision2 = String.Empty
            If Not String.IsNullOrEmpty(strSubdivision) Then
                If Not IsDBNull(drExisting.Item(strSubdivision)) Then
                    strSubdivision2 = Trim(drExisting.Item(strSubdivision))
                End If
            End If

            'Determine the SubdivisionID for the legal record
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Subdivision"
            oDirtyFields.SingleValue = strSubdivision2
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' Block and Lot have no source columns in this pass, so both entries are empty
            ' strings.
            strBlockField = ""
            strBlock = String.Empty
            If Not String.IsNullOrEmpty(strBlockField) Then
                If Not IsDBNull(drExisting.Item(strBlockField)) Then
                    strBlock = Trim(drExisting.Item(strBlockField))
                End If
            End If

            'Store the Block
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Block"
            oDirtyFields.SingleValue = strBlock
            oDirtyFieldsCollection.Add(oDirtyFields)

            strLotField = ""
            strLot = String.Empty
            If Not String.IsNullOrEmpty(strLotField) Then
                If Not IsDBNull(drExisting.Item(strLotField)) Then
                    strLot = Trim(drExisting.Item(strLotField))
                End If
            End If

            'Store the Lot
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Lot"
            oDirtyFields.SingleValue = strLot
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' The strConcat variable is reused here and below only to hold a column name.
            strConcat = "notes"
            strNotes = String.Empty
            If Not String.IsNullOrEmpty(strConcat) Then
                If Not IsDBNull(drExisting.Item(strConcat)) Then
                    strNotes = Trim(drExisting.Item(strConcat))
                End If
            End If

            strTemp = "AddrDesc"
            strAddrDesc = String.Empty
            If Not String.IsNullOrEmpty(strTemp) Then
                If Not IsDBNull(drExisting.Item(strTemp)) Then
                    strAddrDesc = Trim(drExisting.Item(strTemp))
                End If
            End If
            ' Labels the address only when one was built, so a row without a COMNADDR match adds
            ' no label.
            If Not String.IsNullOrEmpty(strAddrDesc) Then
                strAddrDesc = "Common property address: " & strAddrDesc
            End If

            ' The address reaches the notes only when the row already has notes; a row that has an
            ' address but no notes ends up with empty Notes. In the Else branch the address is
            ' empty, so the notes are left unchanged.
            If Not String.IsNullOrEmpty(strNotes) Then
                If Not String.IsNullOrEmpty(strAddrDesc) Then
                    strNotes = strNotes & Environment.NewLine & strAddrDesc
                Else
                    strNotes = strNotes & strAddrDesc
                End If
            End If

            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Notes"
            oDirtyFields.SingleValue = strNotes
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' The GovtLot column value is carried in the Custom1 field.
            strGovtLotField = "GovtLot"
            strGovtLot = String.Empty
            If Not String.IsNullOrEmpty(strGovtLotField) Then
                If Not IsDBNull(drExisting.Item(strGovtLotField)) Then
                    strGovtLot = Trim(drExisting.Item(strGovtLotField))
                End If
            End If

            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Custom1"
            oDirtyFields.SingleValue = strGovtLot
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' Custom2 has no source column in this pass and stays empty.
            strCustom2Field = ""
            strCustom2 = String.Empty
            If Not String.IsNullOrEmpty(strCustom2Field) Then
                If Not IsDBNull(drExisting.Item(strCustom2Field)) Then
                    strCustom2 = Trim(drExisting.Item(strCustom2Field))
                End If
            End If

            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Custom2"
            oDirtyFields.SingleValue = strCustom2
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' Custom3 also has no source column name here, so nothing is read and the Custom3
            ' entry added below is empty.
            strCustom3Field = ""
            strCustom3 = String.Empty
            If Not String.IsNullOrEmpty(strCustom3Field) Then
                If Not IsDBNull(drExisting.Item(strCustom3Field)) Then
                    strCustom2 = Trim(drExisting.Item(strCustom3Field))
                End If
            End If

            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Custom3"
            oDirtyFields.SingleValue = strCustom3
            oDirtyFieldsCollection.Add(oDirtyFields)

            iCityID = 0
            iSubID = 0

            ' The section column is read directly; a NULL value leaves Sec empty.
            strSection = "section"
            strSection2 = String.Empty
            If Not IsDBNull(drExisting.Item(strSection)) _
            Then 'If field exists in source database, convert
                If Not IsDBNull(drExisting.Item(strSection)) Then
                    strSection2 = Trim(drExisting.Item(strSection))
                End If
            End If

            'Store the section information
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Sec"
            oDirtyFields.SingleValue = strSection2
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' The township number and its direction are read separately, then joined with no
            ' separator.
            strTownship = "township"
            strTownship2 = String.Empty
            If Not String.IsNullOrEmpty(strTownship) _
            Then
                If Not IsDBNull(drExisting.Item(strTownship)) Then
                    strTownship2 = Trim(drExisting.Item(strTownship))
                End If
            End If

            strTownshipDir = "township_dir"
            strTownshipDir2 = String.Empty
            If Not String.IsNullOrEmpty(strTownshipDir) _
            Then
                If Not IsDBNull(drExisting.Item(strTownshipDir)) Then
                    strTownshipDir2 = Trim(drExisting.Item(strTownshipDir))
                End If
            End If
            ' The direction is appended only when a township number exists, so a direction on its
            ' own is dropped. Example: "12" and "N" give "12N".
            If Not String.IsNullOrEmpty(strTownship2) _
            Then
                strTownship2 = strTownship2 & strTownshipDir2
            End If

            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Twp"
            oDirtyFields.SingleValue = strTownship2
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' Range follows the same pattern as township; for example, "5" and "W" give "5W".
            strRange = "range"
            strRange2 = String.Empty
            If Not String.IsNullOrEmpty(strRange) _
            Then
                If Not IsDBNull(drExisting.Item(strRange)) Then
                    strRange2 = Trim(drExisting.Item(strRange))
                End If
            End If

            strRangeDir = "range_dir"
            strRangeDir2 = String.Empty
            If Not String.IsNullOrEmpty(strRangeDir) _
            Then
                If Not IsDBNull(drExisting.Item(strRangeDir)) Then
                    strRangeDir2 = Trim(drExisting.Item(strRangeDir))
                End If
            End If

            ' As with township, a range direction without a range number is discarded.
            If Not String.IsNullOrEmpty(strRange2) _
            Then
                strRange2 = strRange2 & strRangeDir2
            End If

            'Store Range information
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Rge"
            oDirtyFields.SingleValue = strRange2
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' The qqq, qq and q columns map one-to-one to QtrQtrQtr, QtrQtr and Qtr, and their
            ' values are passed through without concatenation.
            strConcat = "qqq"
            strConcat2 = String.Empty
            If Not String.IsNullOrEmpty(strConcat) Then
                If Not IsDBNull(drExisting.Item(strConcat)) Then
                    strConcat2 = Trim(drExisting.Item(strConcat))
                End If
            End If

            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "QtrQtrQtr"
            oDirtyFields.SingleValue = strConcat2
            oDirtyFieldsCollection.Add(oDirtyFields)

            strConcat = "qq"
            strConcat2 = String.Empty
            If Not String.IsNullOrEmpty(strConcat) Then
                If Not IsDBNull(drExisting.Item(strConcat)) Then
                    strConcat2 = Trim(drExisting.Item(strConcat))
                End If
            End If

            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "QtrQtr"
            oDirtyFields.SingleValue = strConcat2
            oDirtyFieldsCollection.Add(oDirtyFields)

            strConcat = "q"
            strConcat2 = String.Empty
            If Not String.IsNullOrEmpty(strConcat) Then
                If Not IsDBNull(drExisting.Item(strConcat)) Then
                    strConcat2 = Trim(drExisting.Item(strConcat))
                End If
            End If

            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Qtr"
            oDirtyFields.SingleValue = strConcat2
            oDirtyFieldsCollection.Add(oDirtyFields)

            'Call the text cleaning method in the module to clean the dirty legal data
            oExistingLegal = LegalTextCleaner.Clean(oDirtyFieldsCollection)

            ' A compare value is computed from the cleaned legal text only in this pass. The
            ' platted pass stores 0 instead.
            Dim oPatternProvider As PatternProvider
            Dim lngCompareValue As Long

            ' GetPattern is applied to the cleaned Legal text, and the result is converted to a
            ' 64-bit value for LegalCompare.
            oPatternProvider = New PatternProvider(ResolutionModes.Intellegent)
            lngCompareValue = oPatternProvider.GetPattern(oExistingLegal.Legal).ToInt64

            ' The status line shows the position of this legal within its document.
            UpdateStatus("Converting unplatted legal " & iCount & " for doc " & strDocNumber, False)

            ' Unplatted records carry 0 for CityID and SubdivisionID, an empty SurveyName, and 0
            ' for AbstractNumber and Page. LegalSort takes the running per-document counter.
            Dim oLegal As New ConversionStorage.Domain.Legal With _
            {.DocID = iDocID, _
             .CityID = iCityID, _
             .SubdivisionID = iSubID, _
             .Lot = oExistingLegal.Lot, _
             .Block = oExistingLegal.Block, _
             .Twp = oExistingLegal.Twp, _
             .Rge = oExistingLegal.Rge, _
             .Sec = oExistingLegal.Sec, _
               .Legal = oExistingLegal.Legal, _
               .Notes = oExistingLegal.Notes, _
             .Custom1 = oExistingLegal.Custom1, .Custom2 = oExistingLegal.Custom2, .Custom3 = oExistingLegal.Custom3, _
                .LegalSort = iCount, .SurveyName = String.Empty, .AbstractNumber = 0, .Page = 0, _
                .LegalCompare = lngCompareValue}

            ' A DocID that is not positive is treated as "no document found", and the row is
            ' logged without being stored. A store exception is logged with the document number
            ' and does not stop the loop. The Finally block flushes the log writer after each
            ' store attempt, whether it succeeded or failed.
            If iDocID > 0 Then
                Try
                    ConversionStorage.DataController.Legals.StoreLegal(oLegal)
                Catch ex As Exception
                    WriteLogEntry(strDocNumber & "> exception occurred writing legal record: " & ex.Message)
                Finally
                    mLogWriter.Flush()
                End Try
            Else
                WriteLogEntry("No document found for legal entry")
            End If

            ' Recorded after storing, so the next row can tell whether it belongs to the same
            ' document. After the loop, this value seeds the platted pass.
            strLastDocNumber = strDocNumber

        End While

        ' The reader must be closed before the command runs again, because an OleDb connection
        ' generally allows only one open reader unless multiple active result sets are enabled.
        drExisting.Close()

#Region "Subdivided Unplatted"

        ' Same shape as the tract query, but over SUBDIDX, and it uses the same address expression
        ' joined on doc_no and seq_no. Rows without a DOC match are dropped, and the order again
        ' groups each document's rows together.
        strSQL = "SELECT dbo.SUBDIDX.*, AddrDesc, dbo.DOC.user_doc_no " & _
            "FROM dbo.SUBDIDX " & _
            "INNER JOIN dbo.DOC ON dbo.SUBDIDX.doc_no = dbo.DOC.doc_no " & _
            "LEFT JOIN (SELECT doc_no, seq_no, CASE WHEN house_no IS NULL THEN '' ELSE LTRIM(RTRIM(house_no)) + ' ' END + " & _
            "CASE WHEN house_fraction = 0 THEN '' ELSE '1/2 ' END + " & _
            "CASE WHEN street_dir IS NULL THEN '' ELSE street_dir + ' ' END + " & _
            "CASE WHEN street IS NULL THEN '' ELSE LTRIM(RTRIM(street)) + ' ' END + " & _
            "CASE WHEN apt_lot_box_no IS NULL THEN '' ELSE 'UNIT ' + apt_lot_box_no + ' ' END + " & _
            "CASE WHEN city IS NULL THEN '' ELSE LTRIM(RTRIM(city)) + ' ' END + " & _
            "CASE WHEN state IS NULL THEN '' ELSE state + ' ' END + " & _
            "CASE WHEN zip_zone IS NULL THEN '' ELSE zip_zone + ' ' END AS AddrDesc " & _
            "FROM dbo.COMNADDR) AS Addresses ON dbo.SUBDIDX.doc_no = Addresses.doc_no AND dbo.SUBDIDX.seq_no = Addresses.seq_no " & _
            "ORDER BY dbo.SUBDIDX.doc_no, dbo.SUBDIDX.seq_no"

        ' The same command object is reused with the new SQL on the source connection.
        cmdExisting.CommandText = strSQL
        daDFX.SelectCommand = cmdExisting
        daDFX.Fill(dtDFX)
        drExisting = cmdExisting.ExecuteReader()

        ' The platted pass reads block, lot, subdivision code, portion, outlot and extra info. It
        ' also resolves city and subdivision IDs after cleaning.
        While drExisting.Read
            Dim oExistingLegal As CleanedUpLegal
            Dim oDirtyFields As DirtyFieldData
            Dim oDirtyFieldsCollection As List(Of DirtyFieldData)
            Dim iDocID As Integer
            Dim iCounter As Integer
            Dim iCityID As Integer
            Dim iSubID As Integer
            Dim strDocNumber As String
            Dim strDocField As String
            Dim strAddrDesc As String
            Dim strSubdivision As String
            Dim strSubdivision2 As String
            Dim strBlock As String
            Dim strBlockField As String
            Dim strLot As String
            Dim strLotField As String
            Dim strConcat As String
            Dim strConcat2 As String
            Dim strConcat3 As String
            Dim strConcat4 As String
            Dim strNotes As String
            Dim strPortion As String
            Dim strTemp As String
            Dim strCustom1 As String
            Dim strCustom1Field As String
            Dim strSection As String
            Dim strSection2 As String
            Dim strTownship As String
            Dim strTownship2 As String
            Dim strTownshipDir As String
            Dim strTownshipDir2 As String
            Dim strRange As String
            Dim strRange2 As String
            Dim strRangeDir As String
            Dim strRangeDir2 As String
            Dim strLegal As String

            iCounter = 0

            'Create a place to hold the the platted legal data read from the source database
            oDirtyFieldsCollection = New List(Of DirtyFieldData)

            strDocField = "user_doc_no"
            strDocNumber = String.Empty

            If Not String.IsNullOrEmpty(strDocField) Then
                If Not IsDBNull(drExisting.Item(strDocField)) Then
                    strDocNumber = Trim(drExisting.Item(strDocField))
                End If
            End If

            'Determine the DocumentID for the legal record
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "DocNumber"
            oDirtyFields.SingleValue = strDocNumber
            oDirtyFieldsCollection.Add(oDirtyFields)

            'Get the DocID
            iDocID = GetDocID(conDest, strDocNumber)

            ' On a new document, the counter is seeded from GetLegalSort for that DocID instead of
            ' 0; for example, if it returns 2, that document's rows get 3, 4 and so on. If the
            ' first platted row has the same document number as the last unplatted row, no lookup
            ' happens, and numbering continues from where the unplatted pass stopped.
            If strDocNumber <> strLastDocNumber Then
                iCount = GetLegalSort(conDest, iDocID)
            End If
            iCount = iCount + 1

            ' The raw subdivision code is cleaned and then looked up by code through
            ' GetSubIDByCode to get the SubdivisionID.
            strSubdivision = "subd_code"
            strSubdivision2 = String.Empty
            If Not String.IsNullOrEmpty(strSubdivision) Then
                If Not IsDBNull(drExisting.Item(strSubdivision)) Then
                    strSubdivision2 = Trim(drExisting.Item(strSubdivision))
                End If
            End If

            'Determine the SubdivisionID for the legal record
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Subdivision"
            oDirtyFields.SingleValue = strSubdivision2
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' The block and lot columns feed the Block and Lot entries directly.
            strBlockField = "block"
            strBlock = String.Empty
            If Not String.IsNullOrEmpty(strBlockField) Then
                If Not IsDBNull(drExisting.Item(strBlockField)) Then
                    strBlock = Trim(drExisting.Item(strBlockField))
                End If
            End If

            'Store the Block
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Block"
            oDirtyFields.SingleValue = strBlock
            oDirtyFieldsCollection.Add(oDirtyFields)

            strLotField = "lot"
            strLot = String.Empty
            If Not String.IsNullOrEmpty(strLotField) Then
                If Not IsDBNull(drExisting.Item(strLotField)) Then
                    strLot = Trim(drExisting.Item(strLotField))
                End If
            End If

            'Store the Lot
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Lot"
            oDirtyFields.SingleValue = strLot
            oDirtyFieldsCollection.Add(oDirtyFields)

            'Get the notes field from the source database
            strConcat = "notes"
            strNotes = String.Empty
            If Not String.IsNullOrEmpty(strConcat) Then
                If Not IsDBNull(drExisting.Item(strConcat)) Then
                    strNotes = Trim(drExisting.Item(strConcat))
                End If
            End If

            ' Portion text is labelled and joined to the notes before the address is handled.
            ' Example: notes "EASEMENT" and portion "N 1/2" give "EASEMENT", a newline, then
            ' "Portion: N 1/2".
            strConcat = "portion"
            strPortion = String.Empty
            If Not String.IsNullOrEmpty(strConcat) Then
                If Not IsDBNull(drExisting.Item(strConcat)) Then
                    strPortion = Trim(drExisting.Item(strConcat))
                End If
            End If
            ' A row that has a portion but no notes gets the portion as its notes. That makes the
            ' notes non-empty, so the address below can then be appended as well.
            If Not String.IsNullOrEmpty(strPortion) Then 'If string is not empty
                strPortion = "Portion: " & strPortion
                If Not String.IsNullOrEmpty(strNotes) Then 'If there is data in the notes field
                    strNotes = strNotes & Environment.NewLine & strPortion
                Else
                    strNotes = strNotes & strPortion
                End If
            End If

            'Add AddrDesc
            strTemp = "AddrDesc"
            strAddrDesc = String.Empty
            If Not String.IsNullOrEmpty(strTemp) Then
                If Not IsDBNull(drExisting.Item(strTemp)) Then
                    strAddrDesc = Trim(drExisting.Item(strTemp))
                End If
            End If
            If Not String.IsNullOrEmpty(strAddrDesc) Then
                strAddrDesc = "Common property address: " & strAddrDesc
            End If

            ' As in the unplatted pass, the address is added only when the notes are not empty at
            ' this point.
            If Not String.IsNullOrEmpty(strNotes) Then
                If Not String.IsNullOrEmpty(strAddrDesc) Then
                    strNotes = strNotes & Environment.NewLine & strAddrDesc
                Else
                    strNotes = strNotes & strAddrDesc
                End If
            End If

            'Store the Notes information
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Notes"
            oDirtyFields.SingleValue = strNotes
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' Custom1 has no source column in this pass and stays empty.
            strCustom1Field = ""
            strCustom1 = String.Empty
            If Not String.IsNullOrEmpty(strCustom1Field) Then
                If Not IsDBNull(drExisting.Item(strCustom1Field)) Then
                    strCustom1 = Trim(drExisting.Item(strCustom1Field))
                End If
            End If

            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Custom1"
            oDirtyFields.SingleValue = strCustom1
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' The strLot variable is reused for outlot and then XtraInfo. This does not affect the
            ' Lot field, because that entry already holds its own value.
            strConcat = "outlot"
            strLot = String.Empty
            If Not String.IsNullOrEmpty(strConcat) Then
                If Not IsDBNull(drExisting.Item(strConcat)) Then
                    strLot = Trim(drExisting.Item(strConcat))
                End If
            End If

            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Custom2"
            oDirtyFields.SingleValue = strLot
            oDirtyFieldsCollection.Add(oDirtyFields)

            strConcat = "XtraInfo"
            strLot = String.Empty
            If Not String.IsNullOrEmpty(strConcat) Then
                If Not IsDBNull(drExisting.Item(strConcat)) Then
                    strLot = Trim(drExisting.Item(strConcat))
                End If
            End If

            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Custom3"
            oDirtyFields.SingleValue = strLot
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' Section, township, range and their directions have no source columns in this pass,
            ' so Sec, Twp and Rge are passed as empty strings.
            strSection = ""
            strSection2 = String.Empty
            If Not String.IsNullOrEmpty(strSection) _
            Then 'If field exists in source database, convert
                If Not IsDBNull(drExisting.Item(strSection)) Then
                    If Not IsDBNull(drExisting.Item(strSection)) Then
                        strSection2 = Trim(drExisting.Item(strSection))
                    End If
                End If
            End If

            'Store the section information
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Sec"
            oDirtyFields.SingleValue = strSection2
            oDirtyFieldsCollection.Add(oDirtyFields)

            strTownship = ""
            strTownship2 = String.Empty
            If Not String.IsNullOrEmpty(strTownship) _
            Then 'If field exists in source database, convert
                If Not IsDBNull(drExisting.Item(strTownship)) Then
                    strTownship2 = Trim(drExisting.Item(strTownship))
                End If
            End If

            strTownshipDir = ""
            strTownshipDir2 = String.Empty
            If Not String.IsNullOrEmpty(strTownshipDir) _
            Then
                If Not IsDBNull(drExisting.Item(strTownshipDir2)) Then
                    strTownshipDir2 = Trim(drExisting.Item(strTownshipDir))
                End If
            End If
            If Not String.IsNullOrEmpty(strTownship2) Then
                strTownship2 = strTownship2 & strTownshipDir2
            End If

            'Store Town information
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Twp"
            oDirtyFields.SingleValue = strTownship2
            oDirtyFieldsCollection.Add(oDirtyFields)

            strRange = ""
            strRange2 = String.Empty
            If Not String.IsNullOrEmpty(strRange) Then
                If Not IsDBNull(drExisting.Item(strRange)) Then
                    strRange2 = Trim(drExisting.Item(strRange))
                End If
            End If

            strRangeDir = ""
            strRangeDir2 = String.Empty
            If Not String.IsNullOrEmpty(strRangeDir) Then
                If Not IsDBNull(drExisting.Item(strRangeDir)) Then
                    strRangeDir2 = Trim(drExisting.Item(strRangeDir))
                End If
            End If

            If Not String.IsNullOrEmpty(strRange2) _
            Then
                strRange2 = strRange2 & strRangeDir2
            End If

            'Store Range information
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Rge"
            oDirtyFields.SingleValue = strRange2
            oDirtyFieldsCollection.Add(oDirtyFields)

            ' All three legal text parts have empty column names, so each one stays empty.
            strConcat = ""
            strConcat2 = String.Empty
            If Not String.IsNullOrEmpty(strConcat) Then
                If Not IsDBNull(drExisting.Item(strConcat)) Then
                    strConcat2 = Trim(drExisting.Item(strConcat))
                End If
            End If

            strConcat = ""
            strConcat3 = String.Empty
            If Not String.IsNullOrEmpty(strConcat) Then
                If Not IsDBNull(drExisting.Item(strConcat)) Then
                    strConcat3 = Trim(drExisting.Item(strConcat))
                End If
            End If

            strConcat = ""
            strConcat4 = String.Empty
            If Not String.IsNullOrEmpty(strConcat) Then
                If Not IsDBNull(drExisting.Item(strConcat)) Then
                    strConcat4 = Trim(drExisting.Item(strConcat))
                End If
            End If

            ' The parts are joined in reverse order with no separator, so with the names above the
            ' Legal entry is an empty string.
            strLegal = strConcat4 & strConcat3 & strConcat2

            'Store the legal information
            oDirtyFields = New DirtyFieldData
            oDirtyFields.DataType = ConvertedDataType.String
            oDirtyFields.FieldName = "Legal"
            oDirtyFields.SingleValue = strLegal
            oDirtyFieldsCollection.Add(oDirtyFields)

            'Call the text cleaning method in the module to clean the dirty legal data
            oExistingLegal = LegalTextCleaner.Clean(oDirtyFieldsCollection)

            'Get the ID of the city
            iCityID = GetCityID(conDest, oExistingLegal.CityName)

            'Get the ID of the subdivision using the subdivision code (not CONCAT subcode)
            iSubID = GetSubIDByCode(conDest, oExistingLegal.SubdivisionName)

            ' City and subdivision IDs were resolved above from the cleaned CityName and
            ' SubdivisionName before this status update.
            UpdateStatus("Converting platted legal " & iCount & " for doc " & strDocNumber, False)

            'Package the clean legal data and write the legal to the destination database
            Dim oLegal As New ConversionStorage.Domain.Legal With _
            {.DocID = iDocID, .CityID = iCityID, .SubdivisionID = iSubID, .Lot = oExistingLegal.Lot, .Block = oExistingLegal.Block, _
             .Twp = oExistingLegal.Twp, .Rge = oExistingLegal.Rge, .Sec = If(oExistingLegal.Sec = "00", String.Empty, oExistingLegal.Sec), .Legal = oExistingLegal.Legal, .Notes = oExistingLegal.Notes, _
             .Custom1 = oExistingLegal.Custom1, .Custom2 = oExistingLegal.Custom2, .Custom3 = oExistingLegal.Custom3, .LegalSort = iCount, _
             .SurveyName = String.Empty, .AbstractNumber = 0, .Page = 0, .LegalCompare = 0L}


            ' The record built above turns a cleaned section of "00" into an empty string and
            ' stores 0 as LegalCompare. As in the first pass, it is stored only when DocID is
            ' positive, and store failures are logged per row.
            If iDocID > 0 Then
                Try
                    ConversionStorage.DataController.Legals.StoreLegal(oLegal)
                Catch ex As Exception
                    WriteLogEntry(strDocNumber & "> exception occurred writing legal record: " & ex.Message)
                Finally
                    mLogWriter.Flush()
                End Try
            Else
                WriteLogEntry("No document found for legal entry")
            End If

            ' Tracks the document number so the GetLegalSort lookup runs only once per run of
            ' consecutive rows for the same document.
            strLastDocNumber = strDocNumber

        End While

        ' Closing this reader ends the use of the source connection by this method.
        drExisting.Close()

#End Region

        ' Only the command objects are disposed here. The connections are passed in by the caller
        ' and are left open.
        cmdExisting.Dispose()
        cmdChecks.Dispose()
        cmdDest.Dispose()

    End Sub

#End Region

End Class
