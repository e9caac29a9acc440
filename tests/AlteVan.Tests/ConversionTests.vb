''' <summary>
''' Each area ticked in the main window and converted with the Convert button, from a source
''' database made here into a destination made from stubs/DocumentPro.sql; each checks the rows
''' that land, read back with the program's own lookups where it has them.
''' </summary>
Public Class ConversionTests

    ''' <summary>
    ''' Two destination documents in department 1, expected to take DocIDs 1 and 2 in an otherwise
    ''' empty Documents table, so source rows tied to 2020-001 and 2020-002 have somewhere to
    ''' attach.
    ''' </summary>
    Private Const TwoDocuments As String =
        "INSERT INTO Documents (DocNumber, DepartmentID, RecordDateTime) VALUES ('2020-001', 1, '2020-01-05 00:00:00'), ('2020-002', 1, '2020-01-06 00:00:00');"

    ''' <summary>
    ''' Document 1 carries fees 10 and 15 and so a receipt. Document 2 has a single zero fee, an
    ''' instrument code the destination lacks and a document date of 1700. The destination already
    ''' holds 1999-001, so the converted documents' IDs are looked up rather than assumed.
    ''' </summary>
    <Fact>
    Public Sub DocumentsLandWithReceiptsInstrumentsLinksAndUsers()
        Dim folder As String = NewFolder()
        MakeSource(folder,
            "INSERT INTO DOC VALUES (1, '2020-001', '2020-01-02', '2020-01-05', '10:15:00 AM', 'WD', 'F-1', '150000', 3);" &
            "INSERT INTO DOC VALUES (2, '2020-002', '1700-01-03', '2020-01-06', NULL, 'ZZNEW', NULL, NULL, NULL);" &
            "INSERT INTO DOCFEES VALUES (1, 10), (1, 15), (2, 0);" &
            "INSERT INTO Location VALUES (1, 'B12', 'P34');" &
            "INSERT INTO DELIVER VALUES (1, 'SMITH TITLE', '1 MAIN ST', NULL, 'AMES', 'IA', '50010', '2020-01-10');" &
            "INSERT INTO NOTES VALUES (2, 'REFILED'), (1, 'FIRST'), (1, 'SECOND');" &
            "INSERT INTO WorkhorseActivityLog (LogID, ModuleID, ActivityID, UserName) VALUES " &
            "(1, 500, 107, 'CLERK1'), (2, 500, 118, 'CLERK2'), (3, 500, 109, 'CLERK1'), (4, 500, 200, 'OTHER');")
        MakeDestination(folder, "INSERT INTO Instruments (Name, Code) VALUES ('WARRANTY DEED', 'WD');" &
                                "INSERT INTO Documents (DocNumber, DepartmentID) VALUES ('1999-001', 1);")
        Dim form As frmMain = PrepareForm(folder)
        form.chkDocs.Checked = True

        Dim log As String = Convert(form)

        Dim con As Object = OpenDestination(folder)
        Dim paid As Integer = GetDocID(con, "2020-001")
        Dim unpaid As Integer = GetDocID(con, "2020-002", 1)
        ' Only one receipt, CO000001, is made: the paid document's fees are summed, and the
        ' zero-fee document gets none, reading back as receipt 0.
        Dim receipt As Integer = GetReceiptID(con, "CO000001")
        Assert.NotEqual(0, receipt)
        Assert.Equal(1, GetReceiptCount(con))
        Assert.Equal(receipt, GetReceiptIdFromDocument(con, paid))
        Assert.Equal(0, GetReceiptIdFromDocument(con, unpaid))
        ' The record date 2020-01-05 and the separate time 10:15:00 AM are combined into one
        ' value.
        Assert.Equal(#1/5/2020 10:15:00 AM#, GetRecordDate(con, paid).Value)
        ' The document that was already in the destination is left without a record date.
        Assert.False(GetRecordDate(con, GetDocID(con, "1999-001")).HasValue)
        Assert.Equal(150000D, GetConsideration(con, paid))
        Assert.Equal("F-1", GetFileNumber(con, paid))
        Assert.Equal("REFILED", GetDocNotes(con, unpaid))
        Dim item As Integer = GetReceiptItemID(con, receipt)
        Assert.Equal(GetInstIDByCode(con, "WD"), GetInstIDFromDoc(con, paid))
        ' ZZNEW, absent from Instruments, is expected to be added rather than dropped, and the log
        ' names the document it was missing for.
        Dim added As Integer = GetInstIDByCode(con, "ZZNEW")
        Assert.NotEqual(0, added)
        Assert.Equal(added, GetInstIDFromDoc(con, unpaid))
        ' Only the user names on activities 107, 118 and 109 become users. CLERK1 appears twice
        ' but is added once, and OTHER, on activity 200, is not added at all, giving two users.
        Assert.NotEqual(0, GetUserID(con, "CLERK1"))
        Assert.NotEqual(0, GetUserID(con, "CLERK2"))
        Assert.Equal(2, GetUserCount(con))
        con.Close()

        Assert.Contains("2020-002> Instrument not found", log)
        Assert.Equal({"B12|P34"}, Rows(folder, "SELECT Book, Page FROM DocInstruments WHERE DocID = " & paid))
        ' The receipt item holds 10 + 15 = 25. The transactions balance it with a charge of -25 on
        ' account 1 and cash of 25 on account 0, both pointing at the item and the paid document.
        Assert.Equal({paid & "|25"}, Rows(folder, "SELECT DocID, ChargeTotal FROM ReceiptItems"))
        Assert.Equal({"Charge|1|-25|" & item & "|" & paid, "Cash|0|25|" & item & "|" & paid},
                     Rows(folder, "SELECT PaymentType, AccountID, Amount, ReceiptItemID, DocID FROM Transactions ORDER BY TransactionID"))
        ' One Converted event per converted document, ItemType 2 being the document item type.
        Assert.Equal(2, Rows(folder, "SELECT ItemID FROM EventLogs WHERE Title = 'Converted' AND ItemType = 2").Count)
        ' The 1700 document date is rejected, and the stored DocDate equals the document's record
        ' date of 2020-01-06.
        Assert.Equal({"01/06/2020 00:00:00"}, Rows(folder, "SELECT DocDate FROM Documents WHERE DocID = " & unpaid))
        Assert.StartsWith("Conversion finished", form.lblStatus.Text)
    End Sub

    ''' <summary>
    ''' Activities 107 and 108 become Created and Modified events, and activity 300, PRINT, yields
    ''' no event at all. The fourth row has no user name and is still logged, with UserID 0 and its
    ''' own workstation.
    ''' </summary>
    <Fact>
    Public Sub EventLogsGetTheirTitleFromTheActivity()
        Dim folder As String = NewFolder()
        MakeSource(folder,
            "INSERT INTO WorkhorseActivity VALUES (500, 107, 'ADD DOCUMENT'), (500, 108, 'EDIT DOCUMENT'), (500, 300, 'PRINT');" &
            "INSERT INTO WorkhorseActivityLog (LogID, ModuleID, ActivityID, UserName, TimeDate, StationName, PrimaryKeyString) VALUES " &
            "(1, 500, 107, 'CLERK1', '2020-01-05 10:00:00', 'WS1', '2020-001'), (2, 500, 108, 'CLERK1', '2020-01-06 11:30:00', 'WS1', '2020-001'), " &
            "(3, 500, 300, 'CLERK1', '2020-01-07 09:00:00', 'WS1', '2020-001'), (4, 500, 108, NULL, '2020-01-08 09:00:00', 'WS2', '2020-001');")
        MakeDestination(folder, TwoDocuments & "INSERT INTO Users (UserName) VALUES ('CLERK1');")
        Dim form As frmMain = PrepareForm(folder)
        form.chkEvents.Checked = True

        Convert(form)

        ' ItemID 1 is 2020-001 from TwoDocuments, and UserID 1 is the CLERK1 row made beforehand;
        ' rows come out in source order by EventLogID.
        Assert.Equal({"Created|Document 2020-001 was created.|2|1|1|WS1|01/05/2020 10:00:00",
                      "Modified|Document 2020-001 was modified by user.|2|1|1|WS1|01/06/2020 11:30:00",
                      "Modified|Document 2020-001 was modified by user.|2|1|0|WS2|01/08/2020 09:00:00"},
                     Rows(folder, "SELECT Title, Details, ItemType, ItemID, UserID, WorkStation, EventDateTime FROM EventLogs ORDER BY EventLogID"))
    End Sub

    ''' <summary>
    ''' HasTable confirms that the conversion creates GovernmentLots itself, and the lots are
    ''' matched to TRSID 1 through township 12, range 5 and section 05.
    ''' </summary>
    <Fact>
    Public Sub GovernmentLotsCreateTheirTableWithTheQuartersAsLegalCompare()
        Dim folder As String = NewFolder()
        ' Lot 1 comes twice, with NE and SW then NE and SE, and lands as a single row whose cells
        ' add to 64 + 128 = 192. Lot 2's four cells give 1 + 2 + 16 + 32 = 51. The second quarter
        ' column is the smaller part and is written first.
        MakeSource(folder, "INSERT INTO GOVTLOTIDX VALUES ('12', '5', '05', '1', 'NE', 'SW', NULL), ('12', '5', '05', '1', 'NE', 'SE', NULL), ('12', '5', '05', '2', 'NW', NULL, NULL);")
        MakeDestination(folder, "INSERT INTO TRS (township, range, section) VALUES ('12', '5', '05');")
        Dim form As frmMain = PrepareForm(folder)
        form.chkGovtLots.Checked = True

        Convert(form)

        Dim con As Object = OpenDestination(folder)
        Assert.True(HasTable(con, "GovernmentLots"))
        con.Close()
        ' On the 4 by 4 grid, SW4NE4 and SE4NE4 are cells 6 and 7; NW4 is cells 0, 1, 4 and 5.
        Assert.Equal({"1|1|192", "1|2|51"}, Rows(folder, "SELECT TRSID, Lot, LegalCompare FROM GovernmentLots ORDER BY Lot"))
    End Sub

    ''' <summary>
    ''' Sort restarts at 1 for each document: document 1's two tracts take 1 and 2 before its
    ''' subdivision takes 3.
    ''' </summary>
    <Fact>
    Public Sub LegalsConvertTractsThenSubdivisionsNumberedPerDocument()
        Dim folder As String = NewFolder()
        ' Tract 1's township 12 with N, range 5 and section 005 land as 12N, 5 and 05. Tract 2's
        ' all-zero township and section turn empty, and its range 7 with W becomes 7W. SW4NE4 sums
        ' to 2^20 + 2^21 + 2^28 + 2^29 = 808452096, and N2 to 2^32 - 1 = 4294967295.
        MakeSource(folder,
            "INSERT INTO DOC (doc_no, user_doc_no) VALUES (1, '2020-001'), (2, '2020-002');" &
            "INSERT INTO TRACTIDX VALUES (1, 1, '5', '12', 'N', '005', NULL, NULL, 'SW', 'NE', '3', 'CORNER'), " &
            "(1, 2, '00', '000', NULL, '7', 'W', NULL, NULL, 'N', 'LOT 3 OF THE GOVERNMENT SURVEY', NULL);" &
            "INSERT INTO SUBDIDX VALUES (1, 1, 'OAK', 'A 1', '7', NULL, 'N 10 FT', 'X', NULL), (2, 1, 'OAK', '2', '8', 'OL1', NULL, NULL, 'SHARED DRIVE');" &
            "INSERT INTO COMNADDR VALUES (1, 1, '12', 0, 'N', 'MAIN', NULL, 'AMES', 'IA', '50010'), (2, 1, '40', 1, NULL, 'ELM', '3', 'AMES', 'IA', NULL);")
        MakeDestination(folder, TwoDocuments & "INSERT INTO Subdivisions (SubdivisionName, SubCode) VALUES ('OAKWOOD', 'OAK');")
        Dim form As frmMain = PrepareForm(folder)
        form.chkLegal.Checked = True

        Dim log As String = Convert(form)

        ' A document's common property address follows Notes after a newline, yet document 1's
        ' second tract carries none. 12, 0 and N give 12 N MAIN, 40 with 1 gives 40 1/2, unit 3
        ' gives UNIT 3, and a NULL zip is left out.
        Dim address As String = Environment.NewLine & "Common property address: "
        ' SW4NE4 covers cells 20, 21, 28 and 29 of the 8 by 8 grid; N2 covers cells 0 to 31.
        Assert.Equal({"1|1|12N|5|05|SW4NE4|808452096|3|||0|||CORNER" & address & "12 N MAIN AMES IA 50010",
                      "1|2||7W||N2|4294967295|LOT 3 OF THE GOVERNM|||0|||",
                      "1|3|||||0|||X|1|A1|7|Portion: N 10 FT" & address & "12 N MAIN AMES IA 50010",
                      "2|1|||||0||OL1||1|2|8|SHARED DRIVE" & address & "40 1/2 ELM UNIT 3 AMES IA"},
                     Rows(folder, "SELECT DocID, Sort, Twp, Rge, Sec, Legal, LegalCompare, Custom1, Custom2, Custom3, SubdivisionID, Block, Lot, Notes FROM Legals ORDER BY LegalID"))
        ' Custom 1 is cut to 20 characters and the cut is logged, as is the space removed from
        ' block A 1. X and OL1 fill Custom2 and Custom3, and the portion N 10 FT goes to Notes
        ' behind Portion: .
        Assert.Contains("2020-001> truncating Custom 1 LOT 3 OF THE GOVERNMENT SURVEY", log)
        Assert.Contains("2020-001> removing space from block A 1", log)
    End Sub

    ''' <summary>
    ''' OAK's block 1 spans lots 1 to 3 and gets three units. ELM's block 2 has both a number range
    ''' 5 to 9 and a letter range A to B, and only the letters are expected; its block 3 runs from 9
    ''' down to 2, so only lot 9 is kept. OAKWOODHILLS is cut to ten characters, OAKWOODHIL, and its
    ''' block 4, with no upper lot, gets one unit.
    ''' </summary>
    <Fact>
    Public Sub SubdivisionsGetAUnitForEachLotOfTheirRange()
        Dim folder As String = NewFolder()
        MakeSource(folder,
            "INSERT INTO SUBDCODE VALUES ('OAK', 'OAKWOOD'), ('ELM', 'ELM PARK'), ('OAKWOODHILLS', 'OAKWOOD HILLS'), ('DUP', 'DUPLICATE');" &
            "INSERT INTO SUBDBLOCKS VALUES ('OAK', '1', '1', '3', NULL, NULL), ('ELM', '2', '5', '9', 'A', 'B'), ('ELM', '3', '9', '2', NULL, NULL), " &
            "('OAKWOODHILLS', '4', '1', NULL, NULL, NULL);")
        ' The unique index on SubCode makes the insert of DUP, already present, fail; the test
        ' expects that failure to be logged and the other subdivisions still converted.
        MakeDestination(folder, "CREATE UNIQUE INDEX SubCodes ON Subdivisions (SubCode); INSERT INTO Subdivisions (SubCode) VALUES ('DUP');")
        Dim form As frmMain = PrepareForm(folder)
        form.chkSubdiv.Checked = True

        Dim log As String = Convert(form)

        Dim con As Object = OpenDestination(folder)
        Dim oak As Integer = GetSubIDByCode(con, "OAK")
        Dim elm As Integer = GetSubIDByCode(con, "ELM")
        Dim hills As Integer = GetSubIDByCode(con, "OAKWOODHIL")
        ' The subdivision name ELM PARK finds the same ID as its code.
        Assert.Equal(elm, GetSubID(con, "ELM PARK"))
        con.Close()
        Assert.Equal({oak & "|1|1", oak & "|1|2", oak & "|1|3", elm & "|2|A", elm & "|2|B", elm & "|3|9", hills & "|4|1"},
                     Rows(folder, "SELECT SubdivisionID, Block, Lot FROM SubdivisionUnits ORDER BY SubdivisionUnitID"))
        Assert.Contains("DUP> exception occurred writing Subdivision record", log)
    End Sub

    <Fact>
    Public Sub CustomersGetTheirNameBuiltFromItsParts()
        Dim folder As String = NewFolder()
        MakeSource(folder,
            "INSERT INTO CUSTOMER VALUES (1, 'DOE', 'JANE', 'Q', 'JR', '1 ELM ST', NULL, 'AMES', 'IA', '50010'), (2, 'ACME TITLE', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL), " &
            "(3, 'OLD CO', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL);" &
            "INSERT INTO CONTACT_INFO VALUES (1, 'BOB', 'MANAGER', '555-1234', '555-9999', 'bob@example.com');")
        ' Customer 3 collides with the existing unique ExternalID 3, and its failure is logged by
        ' customer name.
        MakeDestination(folder, "CREATE UNIQUE INDEX ExternalIDs ON Customers (ExternalID); INSERT INTO Customers (ExternalID) VALUES ('3');")
        Dim form As frmMain = PrepareForm(folder)
        form.chkCust.Checked = True

        Dim log As String = Convert(form)

        Dim con As Object = OpenDestination(folder)
        ' The name is built as first, middle, last, suffix: JANE, Q, DOE and JR give JANE Q DOE
        ' JR, while ACME TITLE, with no other parts, keeps its name alone.
        Dim jane As Integer = GetCustomerID(con, "JANE Q DOE JR")
        Assert.NotEqual(0, GetCustomerID(con, "ACME TITLE"))
        con.Close()
        ' Contact BOB's MANAGER lands in Notes, the source customer number 1 becomes ExternalID,
        ' and the NULL second address comes back empty.
        Assert.Equal({"1 ELM ST||AMES|IA|50010|BOB|MANAGER|555-1234|555-9999|bob@example.com|1"},
                     Rows(folder, "SELECT Address1, Address2, City, State, Zip, Contact, Notes, Phone, Fax, Email, ExternalID FROM Customers WHERE CustomerID = " & jane))
        Assert.Contains("OLD CO> exception occurred writing Customer record", log)
    End Sub

    <Fact>
    Public Sub PartiesAreNumberedPerDocumentAndType()
        Dim folder As String = NewFolder()
        MakeSource(folder,
            "INSERT INTO DOC (doc_no, user_doc_no) VALUES (1, '2020-001'), (99, '2020-099');" &
            "INSERT INTO PARTY VALUES (1, 1, 1, 'DOE', 'JANE', NULL, NULL, 'TRUSTEE'), (1, 1, 2, 'ROE', 'RICHARD', 'A', NULL, NULL), " &
            "(1, 2, 1, 'FIRST BANK', NULL, NULL, NULL, NULL), (1, 3, 1, 'CITY OF AMES', NULL, NULL, NULL, NULL), (99, 1, 1, 'NOBODY', NULL, NULL, NULL, NULL);")
        MakeDestination(folder, TwoDocuments)
        Dim form As frmMain = PrepareForm(folder)
        form.chkNames.Checked = True

        Dim log As String = Convert(form)

        ' Document 1's four source rows, whose second values are 1, 1, 2 and 3, become types 1, 1,
        ' 2 and 2 with sort orders 1, 2, 1 and 2, so CITY OF AMES follows FIRST BANK. DOE, JANE
        ' with no middle name or suffix leaves two spaces before TRUSTEE. Document 99 has no
        ' destination document, so its party is logged and skipped.
        Assert.Equal({"1|DOE, JANE  TRUSTEE|1|1", "2|ROE, RICHARD A|1|2", "3|FIRST BANK|2|1", "4|CITY OF AMES|2|2"},
                     Rows(folder, "SELECT PartyID, PartyName, PartyType, SortOrder FROM Parties WHERE DocID = 1 ORDER BY PartyID"))
        Dim con As Object = OpenDestination(folder)
        Assert.Equal(3, GetPartyID(con, 1, 1))
        con.Close()
        Assert.Contains("No document found for grantor NOBODY", log)
    End Sub

    <Fact>
    Public Sub PartyAddressesFromTheTextFileAttachToTheGrantee()
        Dim folder As String = NewFolder()
        MakeSource(folder, "")
        MakeDestination(folder, "INSERT INTO Documents (DocNumber, DepartmentID) VALUES ('2008000036', 1);" &
                                "INSERT INTO Parties (DocID, PartyName, PartyType, SortOrder) VALUES (1, 'DOE, JANE', 2, 1);")
        Dim textFolder As String = Directory.CreateDirectory(Path.Combine(folder, "Legacy")).FullName
        File.WriteAllText(Path.Combine(textFolder, "rcgrna.txt"),
            "DocNumber,GFlag,GRec,Addr1,Addr2,City,State,Zip" & vbCrLf &
            """0002008000036"",0,1,"" 1 MAIN ST, REAR "",,AMES,IA,500101234" & vbCrLf &
            "0002008000036,0,4,9 OAK,,AMES,IA,50010" & vbCrLf)
        Dim form As frmMain = PrepareForm(folder)
        form.txtSrcData.Text = textFolder
        form.chkPartyAddress.Checked = True

        Convert(form)

        ' The text file's number 0002008000036 still matches 2008000036 despite its leading zeros.
        ' The quoted address keeps its inner comma and loses its outer spaces, and the nine-digit
        ' 500101234 is written 50010-1234. The second line, GRec 4, adds no row.
        Assert.Equal({"1|1 MAIN ST, REAR||AMES|IA|50010-1234"}, Rows(folder, "SELECT PartyID, Address1, Address2, City, State, Zip FROM PartyAddresses"))
    End Sub

    <Fact>
    Public Sub RelatedDocumentsLinkByIdOrKeepTheNumber()
        Dim folder As String = NewFolder()
        MakeSource(folder,
            "INSERT INTO DOC (doc_no, user_doc_no) VALUES (1, '2020-001'), (2, '2020-002'), (3, '2020-003');" &
            "INSERT INTO ASSOCDOC VALUES (1, '2020-002'), (1, '1999-777'), (3, '1999-888');")
        MakeDestination(folder, TwoDocuments)
        Dim form As frmMain = PrepareForm(folder)
        form.chkRelated.Checked = True

        Dim log As String = Convert(form)

        ' 2020-002 exists in the destination, so it links by RelatedDocID 2 with no number.
        ' 1999-777 does not, so RelatedDocID is 0 and the number is kept. 2020-003 has no
        ' destination document, so its link is logged and skipped.
        Assert.Equal({"2|1|", "0|1|1999-777"}, Rows(folder, "SELECT RelatedDocID, DocID, RelatedDocNumber FROM RelatedDocs ORDER BY RelatedDocsID"))
        Assert.Contains("DocNumber 2020-003 no document found for related doc 1999-888.", log)
    End Sub

    <Fact>
    Public Sub AssessorNumbersSkipAZeroParcel()
        Dim folder As String = NewFolder()
        MakeSource(folder,
            "INSERT INTO DOC (doc_no, user_doc_no) VALUES (1, '2020-001'), (3, '2020-003');" &
            "INSERT INTO PARCEL VALUES (1, 1, '12-34-56'), (1, 2, '0'), (3, 1, '77');")
        MakeDestination(folder, TwoDocuments)
        Dim form As frmMain = PrepareForm(folder)
        form.chkParcel.Checked = True

        Dim log As String = Convert(form)

        ' Parcel 0 is skipped, leaving one row for document 1, marked as not from a receipt;
        ' document 3 has no destination document and is logged.
        Assert.Equal({"1|12-34-56|False"}, Rows(folder, "SELECT DocID, AssessorNumber, FromReceipt FROM AssessorNumbers"))
        Assert.Contains("DocNumber 2020-003 no document found for parcel 77.", log)
    End Sub

    <Fact>
    Public Sub ImagesAreCopiedIntoTheDepartmentAndDateFolderAndRegistered()
        Dim folder As String = NewFolder()
        Dim page As String = ImageSource(folder)
        Dim form As frmMain = PrepareForm(folder)
        form.txtSrcImages.Text = Path.Combine(folder, "images")

        Convert(form)

        Assert.True(File.Exists(page))
        Assert.True(File.Exists(ConvertedImage(folder)))
        ' Copy is the default, so the source page stays. The path runs department, year, month
        ' abbreviation and day, with the month built through Format with MMM. The file is named
        ' after the document number with the page number in four digits, and only the current
        ' revision's page is registered.
        Assert.Equal({"1|Recorder\2020\" & Format(#1/5/2020#, "MMM") & "\05|2020-001-0001.tif|1"},
                     Rows(folder, "SELECT DocID, RelativePath, FileName, PageNumber FROM Images"))
    End Sub

    <Fact>
    Public Sub ImagesMoveAndCopySkipLeaveAnExistingImage()
        Dim folder As String = NewFolder()
        Dim page As String = ImageSource(folder)
        Dim form As frmMain = PrepareForm(folder)
        form.txtSrcImages.Text = Path.Combine(folder, "images")
        form.radMove.Checked = True
        Convert(form)
        ' Move removes the source page. The second run rewrites the source as second, but with
        ' copy-skip it finds the converted image present: it leaves that image as first, keeps the
        ' source and logs the skip.
        Assert.False(File.Exists(page))
        Assert.Equal("first", File.ReadAllText(ConvertedImage(folder)))

        File.WriteAllText(page, "second")
        form.radCopySkip.Checked = True
        Dim log As String = Convert(form)

        Assert.True(File.Exists(page))
        Assert.Equal("first", File.ReadAllText(ConvertedImage(folder)))
        Assert.Contains("2020-001-0001.tif image file already exists", log)
    End Sub

    ''' <summary>
    ''' A document with one current page P1.TIF (holding "first") and one page of an older revision
    ''' in the images folder of the folder; returns the page's path.
    ''' </summary>
    Private Shared Function ImageSource(ByVal folder As String) As String
        ' The folder path repeats the values 42 and 3 of the FD_Images rows, padded to eight
        ' digits, and the G1 key; the older revision's page sits in the same folder.
        MakeSource(folder,
            "INSERT INTO FD_Documents VALUES ('G1', '2020-001', 2, '2020-01-05');" &
            "INSERT INTO FD_Images VALUES ('G1', 2, 42, 3, 'P1.TIF', 1, '2020-01-05'), ('G1', 1, 42, 3, 'OLD.TIF', 1, '2020-01-04');")
        ' The resource_path option points converted images at folder\res.
        MakeDestination(folder, TwoDocuments & "INSERT INTO Options VALUES ('resource_path', '" & Path.Combine(folder, "res") & "');")
        Dim files As String = Directory.CreateDirectory(Path.Combine(folder, "images", "00000042", "G1.FDD", "00000003.REV", "Files")).FullName
        File.WriteAllText(Path.Combine(files, "OLD.TIF"), "old")
        File.WriteAllText(Path.Combine(files, "P1.TIF"), "first")
        Return Path.Combine(files, "P1.TIF")
    End Function

    Private Shared Function ConvertedImage(ByVal folder As String) As String
        ' The expected location of the converted page under resource_path, in the same department,
        ' year, month and day folders that the Images row records.
        Return Path.Combine(folder, "res", "Images", Department, "2020", Format(#1/5/2020#, "MMM"), "05", "2020-001-0001.tif")
    End Function
End Class
