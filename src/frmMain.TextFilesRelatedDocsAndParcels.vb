Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.IO
Imports ConversionStorage
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private mStartTime As Date

#Region "Customer Conversion"

    ''' <summary>
    ''' Each rcabr.txt row becomes one Customers row and one PartyLookup row, inserted in that
    ''' order. Credit and Debit start at 0, and Active and PrintReturnLabels at 1.
    ''' </summary>
    Public Sub ConvertCustomers_deprecated(ByVal conSrc As OdbcConnection, ByVal conDest As OleDbConnection)
        Dim cmdSource As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        cmdSource.Connection = conSrc
        cmdDest.Connection = conDest

        'Query source data
        Dim SQL As String = "SELECT * FROM rcabr.txt"
        cmdSource.CommandText = SQL
        Dim dtrSource As OdbcDataReader = cmdSource.ExecuteReader()

        Do While dtrSource.Read()
            Dim cust_code As String
            Dim name As String
            Dim addr1 As String
            Dim addr2 As String
            Dim city As String
            Dim state As String
            Dim zip As String

            'Get values
            name = dtrSource("CustName") & ""
            addr1 = dtrSource("Address1") & ""
            addr2 = dtrSource("Address2") & ""
            city = dtrSource("City") & ""
            state = dtrSource("State") & ""

            '--Format zip
            If dtrSource("Zip") IsNot DBNull.Value Then
                ' Trimmed first so padding in the source does not change the length checks below.
                zip = Trim(dtrSource("Zip"))
            Else
                zip = ""
            End If
            If zip.Length > 5 Then
                If zip.Length = 9 Then
                    ' A 9-digit zip gets a dash, so "123456789" becomes "12345-6789". Other
                    ' lengths above 5 are logged and stored unchanged, and 5 or fewer pass
                    ' through.
                    zip = zip.Substring(0, 5) & "-" & Microsoft.VisualBasic.Right(zip, 4)
                Else
                    WriteLogEntry("Invalid zip code " & zip & " for " & name)
                End If
            End If

            cust_code = Trim(dtrSource("CustCode"))

            UpdateStatus("Converting customer " & name, False)

            'Insert into destination DocuPro db's Customers table
            SQL = "INSERT INTO Customers ([Name], [Address1], [Address2], [City], [State], [Zip], [Credit], [Debit], [Active], [PrintReturnLabels], [ExternalID] ) " _
                & "VALUES ('" & SqlSafe(name) & "', " _
                & "'" & SqlSafe(addr1) & "', " _
                & "'" & SqlSafe(addr2) & "', " _
                & "'" & SqlSafe(city) & "', " _
                & "'" & SqlSafe(state) & "', " _
                & "'" & SqlSafe(zip) & "', " _
                & 0 & ", " _
                & 0 & ", " _
                & 1 & ", " _
                & 1 & ", " _
                & "'" & SqlSafe(cust_code) & "')"
            cmdDest.CommandText = SQL
            cmdDest.ExecuteNonQuery()

            'Add an entry for each customer in PartyLookup to support the PartyCode feature
            'Truncate party code to 6 characters, if applicable (this is only significant here if you're going to
            '   insert into PartyLookup).
            If cust_code.Length > 6 Then
                WriteLogEntry("Truncated PartyCode " & cust_code & " for " & name & " to six characters")
                cust_code = cust_code.Substring(0, 6)
            End If
            ' Customers has already received the full code as ExternalID; only PartyLookup gets
            ' the 6-character code.
            SQL = "INSERT INTO PartyLookup ([PartyName], [Address1], [Address2], [City], [State], [Zip], [PartyCode] ) " _
                & "VALUES ('" & SqlSafe(name) & "', " _
                & "'" & SqlSafe(addr1) & "', " _
                & "'" & SqlSafe(addr2) & "', " _
                & "'" & SqlSafe(city) & "', " _
                & "'" & SqlSafe(state) & "', " _
                & "'" & SqlSafe(zip) & "', " _
                & "'" & SqlSafe(cust_code) & "')"
            cmdDest.CommandText = SQL
            cmdDest.ExecuteNonQuery()

        Loop
        dtrSource.Close()

        cmdSource.Dispose()
        cmdDest.Dispose()
    End Sub

#End Region

#Region "Party Address Conversion"

    ''' <summary>
    ''' Attaches each rcgrna.txt address to a party in the destination. Rows for which no party is
    ''' found get no address.
    ''' </summary>
    Public Sub ConvertPartyAddresses(ByVal conSrc As OdbcConnection, ByVal conDest As OleDbConnection)
        Dim cmdSource As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim adaSource As New OdbcDataAdapter
        Dim dtSource As New DataTable

        cmdSource.Connection = conSrc
        cmdDest.Connection = conDest

        'Query source data
        Dim SQL As String = "SELECT * FROM rcgrna.txt"
        cmdSource.CommandText = SQL
        Dim dtrSource As OdbcDataReader = cmdSource.ExecuteReader()

        Do While dtrSource.Read()
            Dim docid As Integer
            Dim partyid As Integer

            Dim docno As String
            Dim grec_type, gflag_code As Integer
            Dim addr1, addr2, city, state, zip As String

            'Get values
            'PartyAddresses table in TAA doesn't currently have a Lot field, so we don't convert this field
            docno = dtrSource("DocNumber") & ""
            ' Numeric document numbers pass through Double to drop leading zeros, e.g.
            ' "0002008000036" becomes "2008000036", so they match the destination numbering.
            If IsNumeric(docno) Then
                docno = Val(docno).ToString
            End If
            docid = GetDocID(conDest, docno)

            'in PartyAddresses table:
            '   Phone = party phone, party name bulk info line start col 90 end 112
            '   Fax, email = ??
            gflag_code = Val(dtrSource("GFlag") & "")
            grec_type = Val(dtrSource("GRec") & "")

            ' The party is found by document and GRec type, so every address row for the same
            ' document and type attaches to the same party.
            partyid = GetPartyID(conDest, docid, grec_type)

            If dtrSource("Addr1") IsNot DBNull.Value Then
                addr1 = Trim(dtrSource("Addr1"))
            Else
                addr1 = ""
            End If
            If dtrSource("Addr2") IsNot DBNull.Value Then
                addr2 = Trim(dtrSource("Addr2"))
            Else
                addr2 = ""
            End If
            If dtrSource("City") IsNot DBNull.Value Then
                city = Trim(dtrSource("City"))
            Else
                city = ""
            End If
            If dtrSource("State") IsNot DBNull.Value Then
                state = Trim(dtrSource("State"))
            Else
                state = ""
            End If
            If dtrSource("Zip") IsNot DBNull.Value Then
                zip = Trim(dtrSource("Zip"))
            Else
                zip = ""
            End If
            If zip.Length > 5 Then
                If zip.Length = 9 Then
                    ' Same 9-digit formatting as for customers. Other lengths are stored unchanged
                    ' and are not logged.
                    zip = zip.Substring(0, 5) & "-" & Microsoft.VisualBasic.Right(zip, 4)
                End If
            End If

            UpdateStatus("Converting party addresses for doc " & docno, False)

            'Do not insert addresses for Departed/End Books, Instruments from Others, Resident Born Elsewhere, Non-Resident Born Elsewhere  
            If partyid <> 0 Then
                ' Rows with Address1, Address2, City and State all empty are skipped.
                If addr1 & addr2 & city & state <> "" And (zip <> "" Or zip <> "00000-0000") Then
                    'Insert into destination table
                    SQL = "INSERT INTO PartyAddresses ([PartyID], [Address1], [Address2], [City], [State], [Zip]) " _
                        & "VALUES (" & partyid & ", " _
                        & "'" & SqlSafe(addr1) & "', " _
                        & "'" & SqlSafe(addr2) & "', " _
                        & "'" & SqlSafe(city) & "', " _
                        & "'" & SqlSafe(state) & "', " _
                        & "'" & SqlSafe(zip) & "')"
                    cmdDest.CommandText = SQL
                    ' A failed insert is logged, and the loop moves on to the next row.
                    Try
                        cmdDest.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLogEntry("Document " & docno & " address " & addr1 & " not written: " & ex.Message)
                    End Try
                End If
            Else
                WriteLogEntry("Document " & docno & " had no grantee in Document Pro.")
            End If
        Loop
        dtrSource.Close()

        cmdSource.Dispose()
        cmdDest.Dispose()
    End Sub

#End Region

#Region "Related Document Conversion"

    ''' <summary>
    ''' Handles requirement UDRD1
    ''' </summary>
    ''' <param name="conSrc"></param>
    ''' <param name="conDest"></param>
    ''' <remarks></remarks>
    Public Sub ConvertRelatedDocs(ByVal conSrc As OleDbConnection, ByVal conDest As OleDbConnection)
        ' Each ASSOCDOC row whose document exists in the destination becomes one RelatedDocs row,
        ' with all release flags starting at 0.
        Dim cmdSource As New OleDbCommand
        Dim cmdSource2 As New OleDbCommand
        Dim cmdDest As New OleDbCommand
        Dim adaSource As New OleDbDataAdapter
        Dim dtSource As New DataTable

        cmdSource.Connection = conSrc
        cmdSource2.Connection = conSrc
        cmdDest.Connection = conDest

        'Query source data from ASSOCDOC
        'doc_no...user_doc_no assoc_doc_no
        '2008000036  2008000768  2008000765
        'We need to look up what record (doc_no) assoc_doc_no entry references to get its user_doc_no, then insert user_doc_nos into RelatedDocs. So actually, we want SQL like this:
        Dim sql As String = "SELECT dbo.ASSOCDOC.*, dbo.DOC.user_doc_no FROM dbo.ASSOCDOC INNER JOIN dbo.DOC ON dbo.ASSOCDOC.doc_no = dbo.DOC.doc_no ORDER BY dbo.ASSOCDOC.doc_no"

        cmdSource.CommandText = sql
        adaSource.SelectCommand = cmdSource
        adaSource.Fill(dtSource)
        Dim dtrSource As OleDbDataReader = cmdSource.ExecuteReader()

        Do While dtrSource.Read()
            Dim relateddocid As Integer
            Dim docid As Integer
            Dim relateddocno, docno As String
            docno = Trim(dtrSource("user_doc_no"))

            If dtrSource("assoc_doc_no") IsNot DBNull.Value Then
                relateddocno = Trim(dtrSource("assoc_doc_no"))
            Else
                relateddocno = ""
            End If

            docid = GetDocID(conDest, docno)
            relateddocid = GetDocID(conDest, relateddocno)
            ' A related number that resolves to a document ID is stored by ID only. The number
            ' text is kept only when no ID greater than zero was found.
            If relateddocid > 0 Then relateddocno = ""

            UpdateStatus("Converting related docs " & docno, False)
            ' Rows whose own document is missing from the destination are logged and skipped.
            If docid > 0 Then
                'Insert into destination DB
                sql = "INSERT INTO RelatedDocs ([RelatedDocID], [DocID], [RelatedDocNumber], [PartialRelease], [FullRelease], [Released])" _
                    & "VALUES (" & relateddocid & ", " & docid & ", " _
                    & "'" & SqlSafe(relateddocno) & "', " _
                    & 0 & ", " _
                    & 0 & ", " _
                    & 0 & ")"
                cmdDest.CommandText = sql
                cmdDest.ExecuteNonQuery()
            Else
                WriteLogEntry("DocNumber " & docno & " no document found for related doc " & relateddocno & ".")
            End If
        Loop
        dtrSource.Close()

        cmdDest.Dispose()
        cmdSource.Dispose()
    End Sub

#End Region

#Region "Assessor Number Conversion"

    ''' <summary>
    ''' Each PARCEL row with a nonzero parcel number and a known document becomes one
    ''' AssessorNumbers row with FromReceipt set to 0.
    ''' </summary>
    Public Sub ConvertAssessorNumbers(ByVal conSrc As OleDbConnection, ByVal conDest As OleDbConnection)
        Dim cmdSource As New OleDbCommand
        Dim cmdSource2 As New OleDbCommand
        Dim cmdDest As New OleDbCommand
        Dim adaSource As New OleDbDataAdapter
        Dim dtSource As New DataTable

        cmdSource.Connection = conSrc
        cmdSource2.Connection = conSrc
        cmdDest.Connection = conDest

        'Query source data from PARCEL
        Dim SQL As String = "SELECT dbo.PARCEL.*, dbo.DOC.user_doc_no FROM dbo.PARCEL INNER JOIN dbo.DOC ON dbo.PARCEL.doc_no = dbo.DOC.doc_no ORDER BY dbo.PARCEL.doc_no, dbo.PARCEL.seq_no"
        ' Ordered by doc_no and seq_no so each document's parcels are inserted in their source
        ' sequence.
        cmdSource.CommandText = SQL

        Dim dtrSource As OleDbDataReader = cmdSource.ExecuteReader()

        Do While dtrSource.Read()
            Dim docid As Integer
            Dim assessorno As String

            Dim docno As String

            docno = Trim(dtrSource("user_doc_no"))
            assessorno = dtrSource("parcel_no") & ""
            docid = GetDocID(conDest, docno)

            UpdateStatus("Converting assessor numbers for doc " & docno, False)

            ' Val reads only the leading numeric part. Empty values, "0", "00-123" and "A12" all
            ' give 0 and are skipped without a log entry, while "12-34" gives 12 and is inserted.
            If Val(assessorno) = 0 Then  'ie None can be turned off
            ElseIf docid > 0 Then
                'Insert assessor number into AssessorNumbers
                SQL = "INSERT INTO AssessorNumbers (DocID, AssessorNumber, FromReceipt) " _
                    & "VALUES (" & docid & ", '" & SqlSafe(assessorno) & "', " _
                    & 0 & ")"
                cmdDest.CommandText = SQL
                cmdDest.ExecuteNonQuery()
            Else
                WriteLogEntry("DocNumber " & docno & " no document found for parcel " & assessorno & ".")
            End If
        Loop
        dtrSource.Close()

        cmdDest.Dispose()
        cmdSource.Dispose()
    End Sub

#End Region

#Region "Image Conversion"

    ''' <summary>
    ''' Converts document images.
    ''' </summary>
    ''' <param name="conSrc"></param>
    ''' <param name="conDest"></param>
    ''' <remarks>txtSrcImages should be set to the images share and then the folder the application user is given permission to</remarks>
    Public Sub ConvertImagesCyririoWY(ByVal conSrc As OdbcConnection, ByVal conDest As OleDbConnection)
        ' For every *.000 data file under the source folder, each row names one TIF page. That
        ' page is moved into a dated department folder and recorded as an Image.
        Dim cmdSource As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim dirImagesSource As DirectoryInfo
        Dim adaSource As New OdbcDataAdapter
        Dim dtSource As New DataTable

        cmdSource.Connection = conSrc
        cmdDest.Connection = conDest

        ' Cleared at the start so a warning left from an earlier run does not carry over.
        mWarning = False

        'if image source folder doesn't end in a backslash, add one
        Dim SourceBase As String = Me.txtSrcImages.Text
        If Not SourceBase.EndsWith("\") Then SourceBase = SourceBase & "\"

        'look up destination path in Options
        Dim SQL As String
        SQL = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        cmdDest.CommandText = SQL
        ' The stored path gets "\Images\" appended, so destRelPath can be added later without a
        ' separator.
        Dim destRoot As String = cmdDest.ExecuteScalar & "\Images\"

        'process by dept
        'The default dept should be Real Estate. User must select dept before continuing.
        Dim deptName As String = Me.cboDepartments.Text & String.Empty
        ' With no department chosen, nothing is read or moved, and mWarning tells the caller the
        ' run stopped.
        If String.IsNullOrEmpty(deptName) Then
            MessageBox.Show("Please select a department from the list.")
            mWarning = True
            Exit Sub
        Else
            Dim deptid As Integer = GetDepartmentID(conDest, deptName)

            'check source folder for subfolders with data files (*.000) and process those
            'the imaging software is configured to rename files per document number. this happens during the input on fileopennet, right before scanning the image. exact wording: "enter first file name to assign". the file name chosen is irrelevant, because the software will figure out what document number it belongs to.
            dirImagesSource = New DirectoryInfo(SourceBase)

            For Each flSource As FileInfo In dirImagesSource.GetFiles("*.000", SearchOption.AllDirectories)
                Dim dirCurrent As String = flSource.DirectoryName
                'Company       = Field1   char(12)
                'City_state    = Field2   char(30)
                'Doc_num       = DocNumber  char(14)
                'Block_group   = Field4   char(25)
                'Book          = Book  char(20)
                'Tract         = Field6   char(20)
                'Page          = Page  char(20)
                'Trans_id      = Field8   char(14)
                'Open_bat      = Field9   char(15)
                'Close_bat     = Field10  char(30)
                'Auto_id       = Field11  char(30)
                '64_bit_auto_id = Field12 char(30)
                'Web_Code      = Field13  char(30)
                'Gb_id         = Field14  char(30)
                'Page_no       = Field15  char(30)
                'File         = Field16  char(255)
                'Created       = Created CHAR(10)
                'FileName = FileName char(50)

                Dim sourceTableName As String = flSource.Name
                ' Keeps the name up to the first dot and swaps the extension, e.g. "batch01.000"
                ' becomes "batch01.txt", so the text driver can query the data file as a table.
                sourceTableName = Microsoft.VisualBasic.Left(sourceTableName, sourceTableName.IndexOf(".") + 1) & "txt"

                'schema.ini definition of the txt columns
                Dim schemaIni As String
                schemaIni = "[" & sourceTableName & "]" & vbNewLine
                schemaIni = schemaIni & "Format=Delimited(,)" & vbNewLine
                schemaIni = schemaIni & "TextDelimiter=""" & vbNewLine
                schemaIni = schemaIni & "ColNameHeader=False" & vbNewLine
                schemaIni = schemaIni & "Col1=Field1 Text" & vbNewLine
                schemaIni = schemaIni & "Col2=Field2 Text" & vbNewLine
                schemaIni = schemaIni & "Col3=DocNumber Text" & vbNewLine
                schemaIni = schemaIni & "Col4=Field4 Text" & vbNewLine
                schemaIni = schemaIni & "Col5=Book Text" & vbNewLine
                schemaIni = schemaIni & "Col6=Field6 Text" & vbNewLine
                schemaIni = schemaIni & "Col7=Page Text" & vbNewLine
                schemaIni = schemaIni & "Col8=Field8 Text" & vbNewLine
                schemaIni = schemaIni & "Col9=Field9 Text" & vbNewLine
                schemaIni = schemaIni & "Col10=Field10 Text" & vbNewLine
                schemaIni = schemaIni & "Col11=Field11 Text" & vbNewLine
                schemaIni = schemaIni & "Col12=Field12 Text" & vbNewLine
                schemaIni = schemaIni & "Col13=Field13 Text" & vbNewLine
                schemaIni = schemaIni & "Col14=Field14 Text" & vbNewLine
                schemaIni = schemaIni & "Col15=Field15 Text" & vbNewLine
                schemaIni = schemaIni & "Col16=Field16 Text" & vbNewLine
                schemaIni = schemaIni & "Col17=Created Text" & vbNewLine
                schemaIni = schemaIni & "Col18=FileName Text" & vbNewLine & vbNewLine
                File.WriteAllText(SourceBase & "schema.ini", schemaIni)
                ' The copy always lands in the source base folder, whichever subfolder the .000
                ' file came from. An existing .txt of the same name is left as it is.
                If Not File.Exists(SourceBase & "\" & sourceTableName) Then flSource.CopyTo(SourceBase & "\" & sourceTableName)

                'get filenames and document numbers from data file
                SQL = "SELECT * FROM " & sourceTableName
                cmdSource.CommandText = SQL
                adaSource.SelectCommand = cmdSource
                dtSource.Clear()
                adaSource.Fill(dtSource)

                Dim prevDocNo As String
                Dim pageNo As Integer
                For Each dr In dtSource.Rows
                    Dim filename As String
                    Dim DocNumber As String
                    filename = dr("FileName")
                    DocNumber = dr("DocNumber")

                    'increment page number for the document 
                    If DocNumber <> prevDocNo Then pageNo = 0
                    'get corresponding doc id for DocNumber
                    Dim docID As Integer = GetDocID(conDest, DocNumber)
                    ' Page numbers restart only when the document number differs from the previous
                    ' row, so a document's rows must be consecutive in the data file. Rows A, A, B
                    ' give A-0001, A-0002, B-0001, and an A row coming after B starts again at
                    ' 0001.
                    pageNo += 1
                    'rename page to "<doc>-<pageno>.tif"
                    Dim pageNoStr As String = pageNo.ToString.PadLeft(4, "0"c)
                    Dim newName As String = DocNumber & "-" & pageNoStr & ".tif"

                    'convert image(s) matching document 
                    Dim dirDocImages As New DirectoryInfo(dirCurrent)

                    'determine document's destination subfolder based on recording date (created)
                    Dim recdate As Date
                    Dim created As String = dr("Created") & String.Empty
                    ' A row whose Created is empty or not a date is logged and skipped.
                    Try
                        If Not String.IsNullOrEmpty(created) Then
                            ' Created is read as yyyymmdd, so "20080115" becomes "2008-01-15" for
                            ' DateValue.
                            created = Microsoft.VisualBasic.Left(created, 4) & "-" & created.Substring(4, 2) & "-" & Microsoft.VisualBasic.Right(created, 2) 'convert yyyymmdd to yyyy-mm-dd
                        End If

                        recdate = DateValue(created)
                    Catch ex As Exception
                        WriteLogEntry(newName & " invalid created date " & dr("Created") & String.Empty)
                        prevDocNo = DocNumber
                        Continue For
                    End Try
                    ' In the Format pattern "\\" is a literal backslash, so 15 Jan 2008 gives
                    ' "2008\Jan\15" and the path "<dept>\2008\Jan\15". MMM is the abbreviated
                    ' month name of the current culture, so folder names follow the machine's
                    ' regional settings.
                    Dim destRelPath As String = deptName & "\" & Format(recdate, "yyyy\\MMM\\dd")
                    Dim dirImagesDest As String = destRoot & destRelPath

                    If Not Directory.Exists(dirImagesDest) Then Directory.CreateDirectory(dirImagesDest)
                    ' Images are looked for only directly in the folder that held the data file.
                    For Each flImg As FileInfo In dirDocImages.GetFiles("*.TIF", SearchOption.TopDirectoryOnly)
                        UpdateStatus("Converting images for document " & DocNumber, False)
                        If flImg.Name = filename Then
                            Try
                                ' The move comes before the record is stored. A move that throws,
                                ' for example because the target name already exists, leaves the
                                ' file in place and stores no Image record.
                                File.Move(flImg.FullName, dirImagesDest & "\" & newName)
                                'must write record for every image processed, so the system can find it
                                Dim newImage As New ConversionStorage.Domain.Image
                                newImage.DocID = docID
                                newImage.RelativePath = destRelPath
                                newImage.FileName = newName
                                newImage.PageNumber = pageNo
                                DataController.Images.StoreImage(newImage)
                            Catch ex As Exception
                                WriteLogEntry(newName & " exception occurred working with image: " & ex.Message)
                            End Try
                            ' Only the first file whose name matches the row is taken.
                            Exit For
                        End If
                    Next
                    ' prevDocNo advances on every row, including rows whose image is never found,
                    ' so page numbers count data-file rows rather than moved files.
                    prevDocNo = DocNumber
                Next
            Next
        End If
    End Sub

#End Region

End Class
