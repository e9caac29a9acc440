' Looks up database IDs and single field values from names, codes or numbers, and also reformats a
' few legal-description and date strings. Each query helper runs on a connection the caller has
' already opened: an OleDbConnection for most of them, and an ODBC connection for the city-name
' lookup. It builds its SQL text, passes any quoted text value through SqlSafe, reads the result
' with ExecuteScalar or a reader, and disposes its command before returning. No helper opens or
' closes the connection. Integer lookups return 0 when no row or a NULL comes back, and most text
' lookups return an empty string in that case.
Imports System.Data.OleDb
Imports DocuPro.LegalUtil.DateUtils
Imports DocuPro.LegalUtil
Imports System.Data.Odbc

Module modConversion
    ''' <summary>
    ''' Returns True when the information_schema.tables view lists a table with exactly this name,
    ''' so it needs a server that exposes that view.
    ''' </summary>
    Public Function HasTable(con As OleDbConnection, ByVal table As String) As Boolean
        Dim ret As Boolean
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim strSQL As String = "SELECT table_name 'TableName' FROM information_schema.tables WHERE table_name = '" & SqlSafe(table) & "'"
        cmd.CommandText = strSQL
        ' ExecuteScalar returns Nothing when no row matches, and concatenating it with
        ' String.Empty turns Nothing or DBNull into "", so one emptiness test covers both cases.
        Dim sname As String = cmd.ExecuteScalar & String.Empty
        If Not String.IsNullOrEmpty(sname) Then ret = True Else ret = False
        cmd.Dispose()
        Return ret
    End Function

    ''' <summary>
    ''' Appends a suffix to each compass piece based on its length: one character gets "2" and any
    ''' other length gets "4". For example, "N NE" becomes "N2NE4" and "NESW" becomes "NE4SW4".
    ''' </summary>
    Public Function FormatQuarters(ByVal lglPart As String) As String
        Dim retPart As String = String.Empty
        Dim sTemp1 As String = String.Empty
        Dim sTemp2 As String = String.Empty

        ' The first space splits the text into two pieces. The second piece keeps everything after
        ' that space.
        If Trim(lglPart).Contains(" ") Then
            sTemp1 = lglPart.Substring(0, lglPart.IndexOf(" "))
            sTemp2 = lglPart.Substring((lglPart.IndexOf(" ") + 1), (lglPart.Length - (lglPart.IndexOf(" ") + 1)))
            If sTemp1.Length = 1 Then
                sTemp1 = sTemp1 & "2"
            Else
                sTemp1 = sTemp1 & "4"
            End If
            If sTemp2.Length = 1 Then
                sTemp2 = sTemp2 & "2"
            Else
                sTemp2 = sTemp2 & "4"
            End If
            retPart = sTemp1 & sTemp2
        Else
            ' Without a space, only lengths 1, 2 and 4 are handled. A length-4 value is treated as
            ' two 2-character pieces. Any other length, including an empty string, returns "".
            If lglPart.Length = 1 Then
                lglPart = lglPart & "2"
                retPart = lglPart
            ElseIf lglPart.Length = 2 Then
                lglPart = lglPart & "4"
                retPart = lglPart
            ElseIf lglPart.Length = 4 Then
                sTemp1 = lglPart.Substring(0, 2) & "4"
                sTemp2 = lglPart.Substring(2, 2) & "4"
                retPart = sTemp1 & sTemp2
            End If
        End If

        Return retPart
    End Function

    ''' <summary>
    ''' Runs exactly the same steps as FormatQuarters, so both functions give identical output for
    ''' any input. For example, "S NW" becomes "S2NW4".
    ''' </summary>
    Public Function FormatQQQ(ByVal lglPart As String) As String
        Dim retPart As String = String.Empty
        Dim sTemp1 As String = String.Empty
        Dim sTemp2 As String = String.Empty
        Dim sTemp3 As String = String.Empty

        If Trim(lglPart).Contains(" ") Then
            sTemp1 = lglPart.Substring(0, lglPart.IndexOf(" "))
            sTemp2 = lglPart.Substring((lglPart.IndexOf(" ") + 1), (lglPart.Length - (lglPart.IndexOf(" ") + 1)))
            If sTemp1.Length = 1 Then
                sTemp1 = sTemp1 & "2"
            Else
                sTemp1 = sTemp1 & "4"
            End If
            If sTemp2.Length = 1 Then
                sTemp2 = sTemp2 & "2"
            Else
                sTemp2 = sTemp2 & "4"
            End If
            retPart = sTemp1 & sTemp2
        Else
            If lglPart.Length = 1 Then
                lglPart = lglPart & "2"
                retPart = lglPart
            ElseIf lglPart.Length = 2 Then
                lglPart = lglPart & "4"
                retPart = lglPart
            ElseIf lglPart.Length = 4 Then
                sTemp1 = lglPart.Substring(0, 2) & "4"
                sTemp2 = lglPart.Substring(2, 2) & "4"
                retPart = sTemp1 & sTemp2
            End If
        End If

        Return retPart
    End Function

    ''' <summary>
    ''' Expects at least eight characters laid out year-month-day, and reorders the fixed slices
    ''' into month/day/year with slashes. It does no validation. Shorter input throws
    ''' ArgumentOutOfRangeException from Substring.
    ''' </summary>
    Public Function FormatDateString(ByVal d As String) As String
        Dim retDate As String = String.Empty
        Dim sYear As String = d.Substring(0, 4)
        Dim sMonth As String = d.Substring(4, 2)
        Dim sDay As String = d.Substring(6, 2)

        retDate = sMonth & "/" & sDay & "/" & sYear

        Return retDate
    End Function

    ''' <summary>
    ''' Val on the concatenated scalar turns a missing row ("") into 0, so 0 means the document
    ''' number was not found. When several rows share the number, ExecuteScalar keeps only the first
    ''' row the server returns.
    ''' </summary>
    Public Function GetDocID(con As OleDbConnection, ByVal DocNum As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con

        Dim ID As Integer
        Dim strSQL As String = "SELECT DocID FROM Documents WHERE DocNumber = '" & SqlSafe(DocNum) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function
    ''' <summary>
    ''' Like the one-argument overload, but only counts a document as a match when its DepartmentID
    ''' equals dept. The number is placed straight into the SQL text.
    ''' </summary>
    Public Function GetDocID(con As OleDbConnection, ByVal DocNum As String, ByVal dept As Integer) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con

        Dim ID As Integer
        Dim strSQL As String = "SELECT DocID FROM Documents WHERE DocNumber = '" & SqlSafe(DocNum) & "' AND DepartmentID = " & dept
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function
    ''' <summary>
    ''' Returns the DocNumber for the given DocID, or "" when no row matches or the column is NULL.
    ''' </summary>
    Public Function GetDocNumber(con As OleDbConnection, ByVal id As Integer, ByVal dept As Integer) As String
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ret As String
        Dim strSQL As String = "SELECT DocNumber FROM Documents WHERE DocID = " & id
        cmd.CommandText = strSQL
        ret = cmd.ExecuteScalar & String.Empty
        cmd.Dispose()
        Return ret
    End Function

    ''' <summary>
    ''' Matches the receipt number as quoted text and returns 0 when it is not found.
    ''' </summary>
    Public Function GetReceiptID(con As OleDbConnection, ByVal RecNum As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT ReceiptID FROM Receipts WHERE ReceiptNumber = '" & SqlSafe(RecNum) & "' "
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Looks the license up by its number in MarriageLicenses and returns its LicenseID, or 0 when
    ''' it is not found.
    ''' </summary>
    Public Function GetLicenceID(con As OleDbConnection, ByVal num As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT LicenseID FROM MarriageLicenses WHERE LicenseNumber = '" & SqlSafe(num) & "' "
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Uses the same lookup as GetLicenceID but returns the DocID stored on the license row. The
    ''' result is 0 when there is no row or the DocID is NULL.
    ''' </summary>
    Public Function GetMLDocID(con As OleDbConnection, ByVal num As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con

        Dim ID As Integer
        Dim strSQL As String = "SELECT DocID FROM MarriageLicenses WHERE LicenseNumber = '" & SqlSafe(num) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Filters on both the license ID and the numeric Type value. It returns the first matching
    ''' party, or 0.
    ''' </summary>
    Public Function GetMarrigePartyID(con As OleDbConnection, ByVal lic As Integer, ByVal type As Integer) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT PartyID FROM MarriageParties WHERE LicenseId = " & lic & " AND Type = " & type
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Reads the ReceiptID stored on the document row. A NULL or a missing document both give 0.
    ''' </summary>
    Public Function GetReceiptIdFromDocument(con As OleDbConnection, ByVal docid As Integer) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con

        Dim ID As Integer
        Dim strSQL As String = "SELECT ReceiptID FROM Documents WHERE DocID = " & docid
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' When no document matches, or its RecordDateTime is NULL, the result has no value.
    ''' </summary>
    Public Function GetRecordDate(con As OleDbConnection, ByVal docid As Integer) As Nullable(Of Date)

        Dim cmd As New OleDbCommand
        cmd.Connection = con

        Dim recDate As Nullable(Of Date)
        Dim strSQL As String = "SELECT RecordDateTime FROM Documents WHERE DocID = " & docid
        cmd.CommandText = strSQL
        Dim value As Object = cmd.ExecuteScalar
        ' The DBNull check matters because a NULL column arrives as DBNull, which cannot be
        ' assigned to a Nullable(Of Date). A missing row arrives as Nothing, which passes the
        ' check and leaves recDate without a value.
        If Not IsDBNull(value) Then recDate = value

        cmd.Dispose()
        If recDate.HasValue Then
            Return recDate
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' When a receipt has several items, only the first row the server returns is used.
    ''' </summary>
    Public Function GetReceiptItemID(con As OleDbConnection, ByVal rcpt As Integer) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT ReceiptItemID FROM ReceiptItems WHERE ReceiptID = " & rcpt
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    Public Function GetFileNumber(con As OleDbConnection, ByVal docID As Integer) As String
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ret As String
        Dim strSQL As String = "SELECT FileNumber FROM Documents WHERE DocID = " & docID
        cmd.CommandText = strSQL
        ret = cmd.ExecuteScalar & String.Empty
        cmd.Dispose()
        Return ret
    End Function

    Public Function GetUCCDesc(con As OleDbConnection, ByVal docID As Integer) As String
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ret As String
        Dim strSQL As String = "SELECT UCCDesc FROM Documents WHERE DocID = " & docID
        cmd.CommandText = strSQL
        ret = cmd.ExecuteScalar & String.Empty
        cmd.Dispose()
        Return ret
    End Function

    ''' <summary>
    ''' Val reads only leading numeric text with a period as the decimal point. For example,
    ''' "1234.50" gives 1234.5 and a NULL gives 0. The Double result is then widened into the
    ''' Decimal return value.
    ''' </summary>
    Public Function GetConsideration(con As OleDbConnection, ByVal docID As Integer) As Decimal
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ret As Decimal
        Dim strSQL As String = "SELECT Consideration FROM Documents WHERE DocID = " & docID
        cmd.CommandText = strSQL
        ret = Val(cmd.ExecuteScalar & String.Empty)
        cmd.Dispose()
        Return ret
    End Function

    ''' <summary>
    ''' Township, range and section are compared as quoted text, so "01" and "1" are different keys.
    ''' All three must match for a TRSID to be returned.
    ''' </summary>
    Public Function GetTRSID(con As OleDbConnection, ByVal twp As String, ByVal rge As String, ByVal sec As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con

        Dim ID As Integer
        Dim strSQL As String = "SELECT TRSID FROM TRS WHERE township = '" & SqlSafe(twp) & "' AND range = '" & SqlSafe(rge) & "' AND section = '" & SqlSafe(sec) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Matches on the instrument's Code column. GetInstID does the same lookup by Name.
    ''' </summary>
    Public Function GetInstIDByCode(con As OleDbConnection, ByVal Inst As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT InstrumentID FROM Instruments WHERE Code = '" & SqlSafe(Inst) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    Public Function GetInstID(con As OleDbConnection, ByVal Inst As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT InstrumentID FROM Instruments WHERE Name = '" & SqlSafe(Inst) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Returns the first instrument linked to the document in DocInstruments, or 0 when none is
    ''' linked.
    ''' </summary>
    Public Function GetInstIDFromDoc(con As OleDbConnection, ByVal doc As Integer) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT InstrumentID FROM DocInstruments WHERE DocID = " & doc
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Returns True as soon as the reader finds any row whose Doc_type equals the code, so only one
    ''' row is ever read.
    ''' </summary>
    Public Function GeteRecInst(con As OleDbConnection, ByVal code As String) As Boolean
        Dim cmd As New OleDbCommand, ret As Boolean = False
        cmd.Connection = con
        Dim rdr As OleDbDataReader
        Dim strSQL As String = "SELECT * FROM dbo.IDOC_ER_SS2DOCTYPE WHERE Doc_type = '" & SqlSafe(code) & "'"
        cmd.CommandText = strSQL
        rdr = cmd.ExecuteReader
        If rdr.Read Then
            ret = True
        End If
        ' Closing the reader before disposing the command frees the connection for the caller's
        ' next command.
        rdr.Close()
        cmd.Dispose()
        Return ret
    End Function

    ''' <summary>
    ''' Tries the exact name first. Only when that gives 0 does it fall back to the first instrument
    ''' whose name starts with MARR, so the exact match wins whenever both exist.
    ''' </summary>
    Public Function GetMarrigeLicInstrument(con As OleDbConnection) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT InstrumentID FROM Instruments WHERE Name = 'MAR LIC'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        If ID = 0 Then
            strSQL = "SELECT InstrumentID FROM Instruments WHERE Name LIKE 'MARR%'"
            cmd.CommandText = strSQL
            ID = Val(cmd.ExecuteScalar & String.Empty)
        End If
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Matches the department by its exact name and returns 0 when there is no match.
    ''' </summary>
    Public Function GetDepartmentID(con As OleDbConnection, ByVal Dept As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT DeptID FROM Departments WHERE DeptName = '" & SqlSafe(Dept) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Matches the user by UserName as quoted text and returns 0 when the user is unknown.
    ''' </summary>
    Public Function GetUserID(con As OleDbConnection, ByVal user As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT UserID FROM Users WHERE UserName = '" & SqlSafe(user) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function


    ''' <summary>
    ''' Returns the CreatorID stored on the document, or 0 when the document or the value is
    ''' missing.
    ''' </summary>
    Public Function GetCreatorID(con As OleDbConnection, ByVal docid As Integer) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT CreatorID FROM Documents WHERE DocID = " & docid
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' COUNT(ReceiptID) counts only rows whose ReceiptID is not NULL. An empty table gives 0.
    ''' </summary>
    Public Function GetReceiptCount(con As OleDbConnection) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim Count As Integer
        Dim strSQL As String = "SELECT COUNT(ReceiptID) FROM Receipts"
        cmd.CommandText = strSQL
        Count = Val(cmd.ExecuteScalar & String.Empty)
        cmd.Dispose()
        Return Count
    End Function

    ''' <summary>
    ''' MAX returns NULL when the document has no legal rows, and Val turns that into 0. So a
    ''' document without legals gives the same result as one whose highest Sort is 0.
    ''' </summary>
    Public Function GetLegalSort(con As OleDbConnection, ByVal docid As Integer) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim sort As Integer
        Dim strSQL As String = "SELECT MAX([Sort]) FROM Legals WHERE DocID = " & docid
        cmd.CommandText = strSQL
        sort = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return sort
    End Function

    ''' <summary>
    ''' Returns the TaskID for an exact task name, or 0.
    ''' </summary>
    Public Function GetWorkflowTaskID(con As OleDbConnection, ByVal sTask As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT TaskID FROM WorkflowTasks WHERE TaskName = '" & SqlSafe(sTask) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' COUNT(*) counts every row in Users, whatever their column values.
    ''' </summary>
    Public Function GetUserCount(con As OleDbConnection) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim Count As Integer
        Dim strSQL As String = "SELECT COUNT(*) FROM Users"
        cmd.CommandText = strSQL
        Count = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return Count
    End Function

    Public Function GetCustomerID(con As OleDbConnection, ByVal customer As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT CustomerID FROM Customers WHERE [Name] = '" & SqlSafe(customer) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Loads the whole text-file table through ODBC into a DataTable and scans it for the first row
    ''' whose municipality code equals code. SqlSafe has no quotes to double in this statement, so
    ''' the SQL runs as written. The result is Nothing when the table has no rows and "" when rows
    ''' exist but none match.
    ''' </summary>
    Public Function GetCityName(con As Odbc.OdbcConnection, ByVal code As String) As String
        Dim ret As String = Nothing
        Dim scmd As New OdbcCommand
        Dim daCP As New OdbcDataAdapter
        Dim dtCP As New DataTable
        scmd.Connection = con
        Dim strSQL As String = "SELECT * FROM CCAXREP.txt"
        scmd.CommandText = SqlSafe(strSQL)
        daCP.SelectCommand = scmd
        daCP.Fill(dtCP)
        For Each drCP As DataRow In dtCP.Rows
            If drCP.Item("Municipality Code") = code Then
                ' The description is concatenated with "" so a NULL description comes back as "".
                ret = drCP.Item("Municipality Description") & ""
                Exit For
            End If
            ret = ""
        Next
        scmd.Dispose()
        Return ret
    End Function

    ''' <summary>
    ''' Matches the city by its full name. GetCityIDByCode does the same lookup by CityCode.
    ''' </summary>
    Public Function GetCityID(con As OleDbConnection, ByVal City As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT CityID FROM Cities WHERE CityName = '" & SqlSafe(City) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    Public Function GetCityIDByCode(con As OleDbConnection, ByVal code As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim id As Integer
        Dim strSQL As String = "SELECT CityID FROM Cities WHERE CityCode = '" & SqlSafe(code) & "'"
        cmd.CommandText = strSQL
        id = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return id
    End Function

    ''' <summary>
    ''' Matches the subdivision by its full name. GetSubIDByCode does the same lookup by SubCode.
    ''' </summary>
    Public Function GetSubID(con As OleDbConnection, ByVal sSub As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT SubdivisionID FROM Subdivisions WHERE SubdivisionName = '" & SqlSafe(sSub) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    Public Function GetSubIDByCode(con As OleDbConnection, ByVal code As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT SubdivisionID FROM Subdivisions WHERE SubCode = '" & SqlSafe(code) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Only rows with PartyType 2 at the given SortOrder on the document count. It returns 0 when
    ''' there is no such party.
    ''' </summary>
    Public Function GetPartyID(con As OleDbConnection, ByVal doc As Integer, ByVal sort As Integer) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT PartyID FROM Parties WHERE DocID = " & doc & " AND SortOrder = " & sort & " AND PartyType = 2"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    Public Function GetStateID(con As OleDbConnection, ByVal st As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String
        ' A value of exactly two characters is treated as an abbreviation and anything else as a
        ' full name. So "TX" searches Abbreviation and "Texas" searches Name. Input is not
        ' trimmed, so " TX" is searched by name, and a Nothing value throws on Length.
        If st.Length = 2 Then
            strSQL = "SELECT StateID FROM States WHERE [Abbreviation] = '" & SqlSafe(st) & "'"
        Else
            strSQL = "SELECT StateID FROM States WHERE [Name] = '" & SqlSafe(st) & "'"
        End If
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Looks up the race ID by an exact Race text match, and returns 0 when none matches.
    ''' </summary>
    Public Function GetRaceID(con As OleDbConnection, ByVal race As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT RaceID FROM MarriageRaces WHERE [Race] = '" & SqlSafe(race) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' Looks up the end-reason ID by an exact Reason text match, and returns 0 when none matches.
    ''' </summary>
    Public Function GetEndReasonID(con As OleDbConnection, ByVal status As String) As Integer
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ID As Integer
        Dim strSQL As String = "SELECT ReasonID FROM MarriageEndReasons WHERE [Reason] = '" & SqlSafe(status) & "'"
        cmd.CommandText = strSQL
        ID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
        Return ID
    End Function

    ''' <summary>
    ''' The ZIP is compared as text, so it must be formatted exactly as stored, for example with or
    ''' without a +4 suffix. A miss returns "".
    ''' </summary>
    Public Function GetStateFromZip(con As OleDbConnection, ByVal zip As String) As String
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim st As String
        Dim strSQL As String = "SELECT State FROM ZipCodes WHERE Zip = '" & SqlSafe(zip) & "'"
        cmd.CommandText = strSQL
        st = cmd.ExecuteScalar & String.Empty
        cmd.Dispose()
        Return st
    End Function

    ''' <summary>
    ''' Uses the same exact text match on Zip as GetStateFromZip but returns the City column, or ""
    ''' when nothing matches.
    ''' </summary>
    Public Function GetCityFromZip(con As OleDbConnection, ByVal zip As String) As String
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim city As String
        Dim strSQL As String = "SELECT City FROM ZipCodes WHERE Zip = '" & SqlSafe(zip) & "'"
        cmd.CommandText = strSQL
        city = cmd.ExecuteScalar & String.Empty
        cmd.Dispose()
        Return city
    End Function

    ''' <summary>
    ''' Returns the document's Notes text, or "" when the document is missing or the notes are NULL.
    ''' </summary>
    Public Function GetDocNotes(con As OleDbConnection, ByVal docID As Integer) As String
        Dim cmd As New OleDbCommand
        cmd.Connection = con
        Dim ret As String
        Dim strSQL As String = "SELECT Notes FROM Documents WHERE DocID = " & docID
        cmd.CommandText = strSQL
        ret = cmd.ExecuteScalar & String.Empty
        cmd.Dispose()
        Return ret
    End Function

    ''' <summary>
    ''' Only the first two characters, uppercased, are compared. So "Jr." and "III" both return
    ''' True. Input shorter than two characters throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Function IsSuffix(ByVal str As String) As Boolean
        Dim ret As Boolean = False
        Dim s As String = str.Substring(0, 2).ToUpper
        Select Case s
            Case "JR"
                ret = True
            Case "SR"
                ret = True
            Case "II"
                ret = True
            Case "IV"
                ret = True
            Case Else
                ret = False
        End Select
        Return ret
    End Function

    Public Function GetMachineName() As String
        Dim ret As String
        Try
            ' CLIENTNAME is read first. A missing variable yields Nothing, and Nothing compares
            ' equal to "" in VB, so the fallback below still runs.
            ret = Environment.GetEnvironmentVariable("CLIENTNAME")
            If ret = "Console" Then ret = ""
        Catch ex As Exception
            ret = ""
        End Try
        ' An empty result, whether from a missing variable, the value "Console" or an exception,
        ' falls back to the local machine name.
        If ret = "" Then ret = Environment.MachineName
        Return ret
    End Function

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal; for example,
    ''' O'Brien becomes O''Brien. Concatenating with "" first turns Nothing into an empty string
    ''' rather than throwing.
    ''' </summary>
    Public Function SqlSafe(ByVal o As Object) As String
        Dim s As String = o & ""
        Return s.Replace("'", "''")
    End Function

End Module
