' Copies three kinds of records from a source OLE DB database into the destination: subdivision
' codes with their block and lot units, customers with contact details, and document parties. Each
' routine reads source rows with a data reader, null-guards and trims every column, and shapes the
' values. It then hands them to a store call or a parameterized INSERT. A write that throws is
' logged and the loop moves on to the next row. Units need subdivision IDs already in conDest, and
' parties are stored only when GetDocID returns a positive ID for their document number.
Imports System.Data.OleDb
Imports System.IO
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports ConversionStorage.MNGrantIndex
Imports DocuPro.LegalUtil

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works in two passes over one source command. SUBDCODE rows become Subdivision records, then
    ''' SUBDBLOCKS rows become one SubdivisionUnits row per lot. The passes must stay in this order
    ''' because the second pass resolves codes to IDs in conDest. ExecuteReader needs conSrc already
    ''' open, unlike Fill.
    ''' </summary>
    Public Sub ConvertSubdivisions(conSrc As OleDbConnection, conDest As OleDbConnection)
        Dim cmdSrc As New OleDbCommand()
        Dim cmdDest As New OleDbCommand()
        Dim adSrc As New OleDbDataAdapter()
        Dim rdrSrc As OleDbDataReader
        Dim dtSubdivisions As New DataTable()
        ' Util supplies the lot-range check and expansion used in the second pass.
        Dim objUtil As New Util()
        Dim sSQL As String

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        sSQL = "SELECT * FROM SUBDCODE"

        cmdSrc.CommandText = sSQL
        adSrc.SelectCommand = cmdSrc
        adSrc.Fill(dtSubdivisions)

        ' Retrieve the records from dbo.SUBDCODE
        ' and INSERT INTO Subdivision

        rdrSrc = cmdSrc.ExecuteReader()

        While rdrSrc.Read()

            Dim sSubCode As String = String.Empty
            Dim sSubName As String = String.Empty

            ' Null columns stay empty strings, and Trim drops padding so the length limits below
            ' measure the real text.
            If Not IsDBNull(rdrSrc("subd_code")) Then sSubCode = Trim(rdrSrc("subd_code"))
            If Not IsDBNull(rdrSrc("subd_name")) Then sSubName = Trim(rdrSrc("subd_name"))

            ' Names are cut to 70 characters and codes to 10, each with a log entry. The name is
            ' cut first, so the code's log message shows the shortened name.
            If sSubName.Length > 70 Then
                WriteLogEntry("Truncating subdivision " + sSubName)
                sSubName = sSubName.Substring(0, 70)
            End If

            If sSubCode.Length > 10 Then
                WriteLogEntry("Truncating code " + sSubCode + " for subdivsion " + sSubName)
                sSubCode = sSubCode.Substring(0, 10)
            End If

            UpdateStatus("Converting subdivision " + sSubName, False)

            ' Only the code and name come from the source. City, jurisdiction, condo flag,
            ' description and the township, range and section fields are set to zero, False or
            ' empty.
            Dim newSub As Subdivision = New Subdivision() With {
                .CityID = 0,
                .Code = sSubCode,
                .Name = sSubName,
                .Condo = False,
                .Description = String.Empty,
                .JurisdictionID = 0,
                .Rge = String.Empty,
                .Twp = String.Empty,
                .Sec = String.Empty
                }

            ' A failed store is logged by code and the loop continues with the next subdivision.
            Try
                Subdivisions.StoreSubdivision(newSub)
            Catch ex As Exception
                WriteLogEntry(sSubCode + "> exception occurred writing Subdivision record")
            End Try

        End While

        ' The reader must be closed before the command is reused, because an OleDb connection
        ' supports one open data reader at a time.
        rdrSrc.Close()

        sSQL = "SELECT * FROM SUBDBLOCKS"

        cmdSrc.CommandText = sSQL
        rdrSrc = cmdSrc.ExecuteReader()

        While rdrSrc.Read()

            Dim arrLots As List(Of String) = New List(Of String)
            Dim sSubCode As String = String.Empty
            Dim sBlock As String = String.Empty
            Dim sMinLot As String = String.Empty
            Dim sMaxLot As String = String.Empty
            Dim intSubID As Integer

            If Not IsDBNull(rdrSrc("subd_code")) Then sSubCode = Trim(rdrSrc("subd_code"))
            ' Codes are looked up as the first pass stored them, cut to 10 characters.
            If sSubCode.Length > 10 Then sSubCode = sSubCode.Substring(0, 10)
            ' Every lot produced from this block row is inserted under this one destination ID.
            intSubID = GetSubIDByCode(conDest, sSubCode)

            If Not IsDBNull(rdrSrc("block")) Then sBlock = Trim(rdrSrc("block"))

            ' Outlot bounds take precedence over lot bounds at each end separately. A row can
            ' therefore pair an outlot minimum with a lot maximum when only max_outlot is null.
            If Not IsDBNull(rdrSrc("min_outlot")) Then
                sMinLot = Trim(rdrSrc("min_outlot"))
            ElseIf Not IsDBNull(rdrSrc("min_lot")) Then
                sMinLot = Trim(rdrSrc("min_lot"))
            End If

            If Not IsDBNull(rdrSrc("max_outlot")) Then
                sMaxLot = Trim(rdrSrc("max_outlot"))
            ElseIf Not IsDBNull(rdrSrc("max_lot")) Then
                sMaxLot = Trim(rdrSrc("max_lot"))
            End If

            ' A range is expanded only when a maximum exists and RangeIsValid accepts it.
            ' Otherwise the row yields one lot: the minimum, or an empty lot when neither bound is
            ' present, so each block row produces at least one unit. Example: min "3" with an
            ' empty or rejected max gives a single unit with lot "3", and both empty gives one
            ' unit with lot "".
            If Not String.IsNullOrEmpty(sMaxLot) AndAlso objUtil.RangeIsValid(sMinLot, sMaxLot) Then
                arrLots = objUtil.GetLotRange(sMinLot, sMaxLot)
            Else
                If Not String.IsNullOrEmpty(sMinLot) Then
                    arrLots.Add(sMinLot)
                Else
                    arrLots.Add("")
                End If

            End If

            UpdateStatus("Converting subdivision units for subdivision " + sSubCode, False)

            For Each sLot As String In arrLots

                ' OleDb binds ? placeholders by position, not by name, so the three AddWithValue
                ' calls must stay in column order. Notes is always written as an empty literal.
                sSQL = "INSERT INTO SubdivisionUnits ([SubdivisionID], [Block], [Lot], [Notes]) VALUES (?, ?, ?, '')"

                cmdDest.CommandText = sSQL
                ' Clearing is needed because the same command is reused for every lot of every
                ' row.
                cmdDest.Parameters.Clear()
                cmdDest.Parameters.AddWithValue("@SubdivisionID", intSubID)
                cmdDest.Parameters.AddWithValue("@Block", sBlock)
                cmdDest.Parameters.AddWithValue("@Lot", sLot)

                ' A failed insert is logged with the subdivision code, and the remaining lots of
                ' the row are still attempted.
                Try
                    cmdDest.ExecuteNonQuery()

                Catch ex As Exception
                    WriteLogEntry(sSubCode + "> exception occurred writing SubdivisionUnits record")
                End Try

            Next


        End While

        rdrSrc.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

    ''' <summary>
    ''' Gathers every column of a customer into a list of named DirtyFieldData entries and passes
    ''' the list to CustomerTextCleaner. A Customer is then stored from the cleaned values. Because
    ''' of the LEFT JOIN, a customer with no CONTACT_INFO row still converts with empty contact
    ''' fields. A customer with several contact rows is read, and stored, once per contact row.
    ''' </summary>
    Public Sub ConvertCustomers(conSrc As OleDbConnection, conDest As OleDbConnection)

        Dim cmdSrc As New OleDbCommand()
        Dim cmdDest As New OleDbCommand()
        Dim adSrc As New OleDbDataAdapter()
        Dim rdrSrc As OleDbDataReader
        Dim dtCustomers As New DataTable()
        Dim sSQL As String

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        sSQL = "SELECT dbo.CUSTOMER.*, CONTACT, TITLE, PHONE, FAX, EMAIL FROM dbo.CUSTOMER LEFT JOIN dbo.CONTACT_INFO ON dbo.CUSTOMER.cust_no = dbo.CONTACT_INFO.CUST_NO"

        cmdSrc.CommandText = sSQL
        adSrc.SelectCommand = cmdSrc
        adSrc.Fill(dtCustomers)

        ' Retrieve the records from dbo.CUSTOMER
        ' and INSERT INTO Customer

        rdrSrc = cmdSrc.ExecuteReader()

        While rdrSrc.Read()

            Dim listDirtyFieldData As List(Of DirtyFieldData) = New List(Of DirtyFieldData)
            Dim sName As String
            Dim sAddress1, sAddress2, sCity, sState, sZip, sContact, sTitle, sPhone, sFax, sEmail, sExternalID As String
            Dim sSourceCol As String

            sSourceCol = "last_name"
            sName = String.Empty

            ' This check always passes because sSourceCol was set to a literal just above. Each
            ' field block below therefore adds its entry to the list even when the value is empty.
            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then sName = Trim(rdrSrc(sSourceCol))

                Dim strFirstName As String = String.Empty
                Dim strMiddleName As String = String.Empty
                Dim strSuffix As String = String.Empty

                If Not IsDBNull(rdrSrc("first_name")) Then strFirstName = Trim(rdrSrc("first_name"))
                If Not IsDBNull(rdrSrc("middle_name")) Then strMiddleName = Trim(rdrSrc("middle_name"))
                If Not IsDBNull(rdrSrc("name_suffix")) Then strSuffix = Trim(rdrSrc("name_suffix"))

                ' Middle is prefixed before first, so the result reads first, middle, last, then
                ' suffix. For first "JOHN", middle "Q", last "SMITH" and suffix "JR" the name is
                ' "JOHN Q SMITH JR". Empty parts add no extra spaces.
                If Not String.IsNullOrEmpty(strMiddleName) Then sName = strMiddleName + " " + sName
                If Not String.IsNullOrEmpty(strFirstName) Then sName = strFirstName + " " + sName
                If Not String.IsNullOrEmpty(strSuffix) Then sName = sName + " " + strSuffix

                Dim dirty As New DirtyFieldData()
                dirty.DataType = ConvertedDataType.String
                dirty.FieldName = "CustomerName"
                dirty.SingleValue = sName
                listDirtyFieldData.Add(dirty)
            End If

            sSourceCol = "address_1"
            sAddress1 = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then sAddress1 = Trim(rdrSrc(sSourceCol))

                Dim dirty As New DirtyFieldData()
                dirty.DataType = ConvertedDataType.String
                dirty.FieldName = "Address1"
                dirty.SingleValue = sAddress1
                listDirtyFieldData.Add(dirty)
            End If

            sSourceCol = "address_2"
            sAddress2 = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then sAddress2 = Trim(rdrSrc(sSourceCol))

                Dim dirty As New DirtyFieldData()
                dirty.DataType = ConvertedDataType.String
                dirty.FieldName = "Address2"
                dirty.SingleValue = sAddress2
                listDirtyFieldData.Add(dirty)
            End If

            sSourceCol = "city"
            sCity = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then sCity = Trim(rdrSrc(sSourceCol))

                Dim dirty As New DirtyFieldData()
                dirty.DataType = ConvertedDataType.String
                dirty.FieldName = "City"
                dirty.SingleValue = sCity
                listDirtyFieldData.Add(dirty)
            End If

            sSourceCol = "state"
            sState = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then sState = Trim(rdrSrc(sSourceCol))

                Dim dirty As New DirtyFieldData()
                dirty.DataType = ConvertedDataType.String
                dirty.FieldName = "State"
                dirty.SingleValue = sState
                listDirtyFieldData.Add(dirty)
            End If

            sSourceCol = "zip_zone"
            sZip = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then sZip = Trim(rdrSrc(sSourceCol))

                Dim dirty As New DirtyFieldData()
                dirty.DataType = ConvertedDataType.String
                dirty.FieldName = "Zip"
                dirty.SingleValue = sZip
                listDirtyFieldData.Add(dirty)
            End If

            sSourceCol = "CONTACT"
            sContact = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then sContact = Trim(rdrSrc(sSourceCol))

                Dim dirty As New DirtyFieldData()
                dirty.DataType = ConvertedDataType.String
                dirty.FieldName = "Contact"
                dirty.SingleValue = sContact
                listDirtyFieldData.Add(dirty)
            End If

            sSourceCol = "TITLE"
            sTitle = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then sTitle = Trim(rdrSrc(sSourceCol))

                Dim dirty As New DirtyFieldData()
                dirty.DataType = ConvertedDataType.String
                ' The contact's TITLE column is carried under the Notes field name and ends up in
                ' Customer.Notes.
                dirty.FieldName = "Notes"
                dirty.SingleValue = sTitle
                listDirtyFieldData.Add(dirty)
            End If

            sSourceCol = "PHONE"
            sPhone = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then sPhone = Trim(rdrSrc(sSourceCol))

                Dim dirty As New DirtyFieldData()
                dirty.DataType = ConvertedDataType.String
                dirty.FieldName = "Phone"
                dirty.SingleValue = sPhone
                listDirtyFieldData.Add(dirty)
            End If

            sSourceCol = "FAX"
            sFax = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then sFax = Trim(rdrSrc(sSourceCol))

                Dim dirty As New DirtyFieldData()
                dirty.DataType = ConvertedDataType.String
                dirty.FieldName = "Fax"
                dirty.SingleValue = sFax
                listDirtyFieldData.Add(dirty)
            End If

            sSourceCol = "EMAIL"
            sEmail = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then sEmail = Trim(rdrSrc(sSourceCol))

                Dim dirty As New DirtyFieldData()
                dirty.DataType = ConvertedDataType.String
                dirty.FieldName = "Email"
                dirty.SingleValue = sEmail
                listDirtyFieldData.Add(dirty)
            End If

            sSourceCol = "cust_no"
            sExternalID = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                ' The source cust_no is carried as ExternalID on the new customer.
                If Not IsDBNull(rdrSrc(sSourceCol)) Then sExternalID = Trim(rdrSrc(sSourceCol))

                Dim dirty As New DirtyFieldData()
                dirty.DataType = ConvertedDataType.String
                dirty.FieldName = "ExternalID"
                dirty.SingleValue = sExternalID
                listDirtyFieldData.Add(dirty)
            End If

            ' The Customer is built only from the cleaner's output. Any change to a stored value
            ' has to go through the DirtyFieldData list above.
            Dim customerCleaned As CleanedUpCustomer = CustomerTextCleaner.Clean(listDirtyFieldData)

            Dim newCustomer As Customer = New Customer() With {
                .CustName = customerCleaned.CustName,
                .CustAddress1 = customerCleaned.Address1,
                .CustAddress2 = customerCleaned.Address2,
                .CustCity = customerCleaned.City,
                .CustState = customerCleaned.State,
                .CustZip = customerCleaned.Zip,
                .CustPhone = customerCleaned.Phone,
                .CustFax = customerCleaned.Fax,
                .CustEmail = customerCleaned.Email,
                .Contact = customerCleaned.Contact,
                .Notes = customerCleaned.Notes,
                .ExternalID = customerCleaned.ExternalID
            }
            ' Failures are logged under the cleaned name, and conversion continues with the next
            ' row.
            Try
                Customers.StoreCustomer(newCustomer)
            Catch ex As Exception
                WriteLogEntry(customerCleaned.CustName + "> exception occurred writing Customer record")
            End Try

        End While

        rdrSrc.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

    ''' <summary>
    ''' Reads parties in document, section and sequence order and builds each name as "Last, First
    ''' Middle Suffix  Attribute". Each section is mapped to a party type from 0 to 2. Parties are
    ''' numbered within each run of the same document and type, then cleaned by PartyTextCleaner and
    ''' stored when their document resolves.
    ''' </summary>
    Public Sub ConvertParties(conSrc As OleDbConnection, conDest As OleDbConnection)

        Dim cmdSrc As New OleDbCommand()
        Dim cmdDest As New OleDbCommand()
        Dim adSrc As New OleDbDataAdapter()
        Dim rdrSrc As OleDbDataReader
        Dim dtParties As New DataTable()
        Dim sSQL As String
        Dim listAllParties As New List(Of Party)
        Dim listDirectParties As New List(Of Party)
        Dim listReverseParties As New List(Of Party)
        Dim intTotal As Integer
        Dim intPreviousPartyType As Integer

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        ' The ORDER BY is required by the sort-order logic below, which compares each row only
        ' with the row before it. The LEFT JOIN keeps parties with no DOC row, whose user_doc_no
        ' then arrives as null.
        sSQL = "SELECT PARTY.*, user_doc_no FROM dbo.PARTY LEFT JOIN dbo.DOC ON dbo.PARTY.doc_no = dbo.DOC.doc_no ORDER BY dbo.PARTY.doc_no, dbo.PARTY.section, dbo.PARTY.seq_no"

        cmdSrc.CommandText = sSQL
        adSrc.SelectCommand = cmdSrc
        adSrc.Fill(dtParties)
        intTotal = dtParties.Rows.Count

        ' Run the SELECT statement against the source database
        ' This will retrieve the SQL Server IDs
        ' so they are paired up with the string IDs

        rdrSrc = cmdSrc.ExecuteReader()
        ' The first row is compared with party type 0.
        intPreviousPartyType = 0

        While rdrSrc.Read()

            Dim listDirtyFieldData As List(Of DirtyFieldData) = New List(Of DirtyFieldData)
            ' intSortOrder and sPreviousDocNumber are declared inside the loop without
            ' initializers. Visual Basic keeps such locals' values from one iteration to the next,
            ' which is how the counter and the previous document number carry over between rows.
            Dim intSortOrder As Integer
            Dim intPartyType As Integer
            Dim strDocNumber As String
            Dim sSourceCol, sPreviousDocNumber As String
            Dim intDocID As Integer

            sSourceCol = "user_doc_no"
            strDocNumber = String.Empty

            If Not IsDBNull(rdrSrc(sSourceCol)) Then strDocNumber = Trim(rdrSrc(sSourceCol))
            ' A null user_doc_no reaches GetDocID as an empty string.
            intDocID = GetDocID(conDest, strDocNumber)

            Dim docDirty As New DirtyFieldData()
            docDirty.DataType = ConvertedDataType.String
            docDirty.FieldName = "DocNumber"
            docDirty.SingleValue = strDocNumber
            listDirtyFieldData.Add(docDirty)

            sSourceCol = "last_name"
            Dim partyName As String = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then partyName = Trim(rdrSrc(sSourceCol))
            End If

            sSourceCol = "first_name"
            Dim strFirstName As String = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then strFirstName = Trim(rdrSrc(sSourceCol))
            End If

            sSourceCol = "middle_name"
            Dim strMiddleName As String = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then strMiddleName = Trim(rdrSrc(sSourceCol))
            End If

            sSourceCol = "name_suffix"
            Dim strSuffix As String = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then strSuffix = Trim(rdrSrc(sSourceCol))
            End If

            sSourceCol = "attribute"
            Dim strAttribute As String = String.Empty

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then strAttribute = Trim(rdrSrc(sSourceCol))
            End If

            ' Given names, suffix and attribute are appended only when at least one of first,
            ' middle or suffix is present. An attribute alone is dropped and the last name stands
            ' by itself. Example: last "SMITH", first "JOHN", suffix "JR" and attribute "TRUSTEE"
            ' give "SMITH, JOHN JR  TRUSTEE", with two spaces before the attribute.
            If Not String.IsNullOrEmpty(strFirstName) Or Not String.IsNullOrEmpty(strMiddleName) Or Not String.IsNullOrEmpty(strSuffix) Then

                Dim completeName As String = String.Empty

                If Not String.IsNullOrEmpty(strFirstName) Then completeName += strFirstName
                If Not String.IsNullOrEmpty(strMiddleName) Then
                    If Not String.IsNullOrEmpty(completeName) Then
                        completeName += " " + strMiddleName
                    Else
                        completeName += strMiddleName
                    End If
                End If
                If Not String.IsNullOrEmpty(strSuffix) Then
                    If Not String.IsNullOrEmpty(completeName) Then
                        completeName += " " + strSuffix
                    Else
                        completeName += strSuffix
                    End If
                End If
                If Not String.IsNullOrEmpty(strAttribute) Then completeName += "  " + strAttribute

                If Not String.IsNullOrEmpty(completeName) Then partyName = partyName + ", " + completeName

            End If

            Dim dirty As New DirtyFieldData()
            dirty.DataType = ConvertedDataType.String
            dirty.FieldName = "PartyName"
            dirty.SingleValue = partyName
            listDirtyFieldData.Add(dirty)

            sSourceCol = "section"
            intPartyType = 0

            If Not String.IsNullOrEmpty(sSourceCol) Then
                If Not IsDBNull(rdrSrc(sSourceCol)) Then
                    ' Val reads the leading number of the section text, so non-numeric text gives
                    ' 0, and a null section stays 0. Sections above 2 are folded into type 2, so
                    ' section "3" becomes 2.
                    intPartyType = Val(rdrSrc(sSourceCol) & String.Empty)
                    If intPartyType > 2 Then intPartyType = 2
                End If
            End If

            dirty = New DirtyFieldData()
            dirty.DataType = ConvertedDataType.Numeric
            dirty.FieldName = "PartyType"
            dirty.SingleValue = CStr(intPartyType)
            listDirtyFieldData.Add(dirty)

            ' The counter restarts when the document number or the clamped party type differs from
            ' the previous row, then is incremented, so each run starts at 1. Example: rows (A,
            ' section 0), (A, 0), (A, 2), (A, 3), (B, 3) get 1, 2, 1, 2, 1. Section 3 continues
            ' section 2's numbering because both clamp to type 2. On the first row the counter is
            ' still its default 0, so it starts at 1 either way.
            If strDocNumber <> sPreviousDocNumber Then
                intSortOrder = 0
            Else
                If intPartyType <> intPreviousPartyType Then
                    intSortOrder = 0
                End If
            End If

            intSortOrder += 1
            dirty = New DirtyFieldData()
            dirty.DataType = ConvertedDataType.Numeric
            dirty.FieldName = "SortOrder"
            dirty.SingleValue = CStr(intSortOrder)
            listDirtyFieldData.Add(dirty)

            Dim partyCleaned As CleanedUpParty = PartyTextCleaner.Clean(listDirtyFieldData)

            Dim newParty As Party = New Party() With {
                .DocumentID = intDocID,
                .PartyName = partyCleaned.PartyName,
                .PartyType = partyCleaned.PartyType,
                .SortOrder = partyCleaned.SortOrder
            }

            ' listAllParties receives every party built, whether or not it is stored below.
            listAllParties.Add(newParty)

            ' The status text shows the name as built above, before cleaning.
            UpdateStatus("Converting party " + partyName + " for doc " + strDocNumber, False)

            ' Only parties whose document resolved to a positive ID are stored. The others are
            ' logged by name but still count toward the sort order of later rows in the same
            ' document.
            If intDocID > 0 Then

                Try
                    Parties.StoreParty(newParty)
                Catch ex As Exception
                    WriteLogEntry(strDocNumber + "> exception occurred writing grantor record: " + newParty.PartyName)
                Finally
                    ' Flushing after each store attempt keeps the log current even when the store
                    ' throws. The no-document branch does not flush here.
                    mLogWriter.Flush()
                End Try

            Else
                WriteLogEntry("No document found for grantor " + newParty.PartyName)
            End If

            ' Saved for every row, stored or not, so the next row compares against this row's
            ' document number and clamped type.
            sPreviousDocNumber = strDocNumber
            intPreviousPartyType = intPartyType

        End While

        rdrSrc.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub
End Class
