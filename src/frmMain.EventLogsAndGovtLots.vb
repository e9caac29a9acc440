' Copies two kinds of legacy source data into the destination database, each by walking a
' forward-only reader over the source connection and looking up the matching destination IDs row
' by row. For event logs, activity-log rows joined to their activity descriptions are resolved to
' destination document and user IDs. Six descriptions are mapped to event titles, and each
' resulting event is handed to EventLogProvider. For government lots, a GovernmentLots table is
' created if it is missing, every quarter row of each distinct township/range/section/lot is
' folded into one comma-separated string, and one row is inserted with that string's numeric
' compare value. Progress goes to UpdateStatus throughout.
Imports System.Data.OleDb
Imports ConversionStorage
Imports ConversionStorage.DataController
Imports DocuPro.LegalUtil

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Needs a department chosen in cboDepartments, because document numbers are resolved to
    ''' destination IDs within that department. With no selection it only shows a message and sets
    ''' mWarning to True. Otherwise each source row whose activity description is one of six known
    ''' values becomes one document event stored through EventLogProvider.
    ''' </summary>
    Public Sub ConvertEventLogs(ByVal conSrc As OleDb.OleDbConnection, ByVal conDest As OleDb.OleDbConnection)
        Dim cmdSource As New OleDbCommand
        Dim cmdDest As New OleDbCommand
        Dim dad As New OleDbDataAdapter
        Dim objReader As OleDbDataReader
        Dim dtbLogs As New DataTable

        cmdSource.Connection = conSrc
        cmdDest.Connection = conDest

        ' Cleared on entry so the flag reflects only this run; it ends up True only when the
        ' department check below stops the conversion.
        mWarning = False

        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
        Else

            Dim strDepartment As String = cboDepartments.Text
            ' Resolved once before the loop, since every GetDocID lookup below uses the same
            ' department.
            Dim lngDepartmentID As Integer = GetDepartmentID(conDest, strDepartment)
            ' The filter keeps only module 500 rows with activity IDs 107 to 109, 111 or 117 to
            ' 119. Ordering by PrimaryKeyString then TimeDate makes each document's events arrive
            ' together and in time order.
            Dim strSQL As String = "SELECT activitydesc, [TimeDate], [UserName], [StationName], [PrimaryKeyString], [DataObjectString1], [DataObjectString2], [Reason], [LogID] " &
                "FROM dbo.WorkhorseActivityLog wal " &
                "INNER JOIN dbo.WorkhorseActivity wa ON wal.ActivityID = wa.ActivityID and wal.ModuleID = wa.ModuleID " &
                "WHERE (wal.moduleid = 500 AND wal.activityid >= 107 AND wal.activityid <=109) OR (wal.moduleid = 500 and wal.activityid = 111) OR (wal.moduleid = 500 AND wal.activityid >= 117 AND wal.activityid <= 119) " &
                "ORDER BY PrimaryKeyString, TimeDate"
            Dim lngDocID As Integer
            Dim lngUserID As Integer
            Dim strDocNumber As String = String.Empty
            Dim strTime As String = String.Empty
            Dim strTitle As String = String.Empty
            Dim strActivity As String = String.Empty
            Dim strDetails As String = String.Empty
            Dim strWorkstation As String = String.Empty
            Dim strUser As String = String.Empty

            cmdSource.CommandText = strSQL
            objReader = cmdSource.ExecuteReader
            ' One destination event at most per source row; no rows are grouped or merged.
            While objReader.Read
                strDocNumber = String.Empty
                If Not IsDBNull(objReader("PrimaryKeyString")) Then
                    strDocNumber = Trim(objReader("PrimaryKeyString"))
                    lngDocID = GetDocID(conDest, strDocNumber, lngDepartmentID)
                End If

                ' User fields are reset each row so a null UserName yields an empty name and user
                ' ID 0 instead of the previous row's values.
                strUser = String.Empty
                lngUserID = 0
                If Not IsDBNull(objReader("UserName")) Then
                    strUser = Trim(objReader("UserName"))
                    lngUserID = GetUserID(conDest, strUser)
                End If

                strWorkstation = String.Empty
                If Not IsDBNull(objReader("StationName")) Then
                    strWorkstation = Trim(objReader("StationName"))
                End If

                strTime = String.Empty
                ' TimeDate is read as text and trimmed before the parse check below.
                If Not IsDBNull(objReader("TimeDate")) Then
                    strTime = Trim(objReader("TimeDate"))
                End If
                If Not String.IsNullOrEmpty(strTime) Then
                    ' Only text that Date.TryParse accepts is rebuilt as short date plus long time
                    ' in the current culture. Text it rejects is passed on unchanged to CDate in
                    ' the cases below.
                    If Date.TryParse(strTime, Nothing) Then
                        strTime = DateValue(strTime).ToShortDateString & " " & TimeValue(strTime).ToLongTimeString
                    End If
                End If


                strActivity = String.Empty
                strTitle = String.Empty
                strDetails = String.Empty
                If Not IsDBNull(objReader("activitydesc")) Then
                    strActivity = Trim(objReader("activitydesc"))
                End If

                ' A fresh list per row, so each StoreEventLogs call gets either this row's single
                ' event or nothing.
                Dim lstEventLogs As New List(Of ConversionStorage.Domain.EventLog)
                UpdateStatus("Converting event logs for doc " & strDocNumber, False)
                'Now begin converting the event logs
                If Not String.IsNullOrEmpty(strActivity) Then
                    ' Matching is exact and case-sensitive on the trimmed description. Any other
                    ' description adds no event, but StoreEventLogs is still called with the empty
                    ' list. All six cases differ only in Title and Details; every event is typed
                    ' as a Document and carries the row's user, time, document ID and workstation.
                    Select Case strActivity
                        Case "ADD DOCUMENT"
                            strTitle = "Created"
                            strDetails = "Document " & strDocNumber & " was created."

                            lstEventLogs.Add(New ConversionStorage.Domain.EventLog With _
                                         {.Title = strTitle,
                                          .Details = strDetails,
                                          .UserID = lngUserID,
                                          .EventDateTime = CDate(strTime),
                                          .ItemType = ConversionStorage.Domain.ItemType.Document,
                                          .ItemID = lngDocID,
                                          .WorkStation = strWorkstation
                                         })
                        Case "DELETE DOCUMENT"
                            strTitle = "Deleted"
                            strDetails = "Document " & strDocNumber & " was deleted by user."

                            lstEventLogs.Add(New ConversionStorage.Domain.EventLog With _
                                         {.Title = strTitle,
                                          .Details = strDetails,
                                          .UserID = lngUserID,
                                          .EventDateTime = CDate(strTime),
                                          .ItemType = ConversionStorage.Domain.ItemType.Document,
                                          .ItemID = lngDocID,
                                          .WorkStation = strWorkstation
                                         })
                        Case "EDIT DOCUMENT"
                            strTitle = "Modified"
                            strDetails = "Document " & strDocNumber & " was modified by user."

                            lstEventLogs.Add(New ConversionStorage.Domain.EventLog With _
                                         {.Title = strTitle,
                                          .Details = strDetails,
                                          .UserID = lngUserID,
                                          .EventDateTime = CDate(strTime),
                                          .ItemType = ConversionStorage.Domain.ItemType.Document,
                                          .ItemID = lngDocID,
                                          .WorkStation = strWorkstation
                                         })
                        Case "ALTER DOCUMENT STATE"
                            strTitle = "Document State Altered"
                            strDetails = "Document " & strDocNumber & " was altered by user."

                            lstEventLogs.Add(New ConversionStorage.Domain.EventLog With _
                                         {.Title = strTitle,
                                          .Details = strDetails,
                                          .UserID = lngUserID,
                                          .EventDateTime = CDate(strTime),
                                          .ItemType = ConversionStorage.Domain.ItemType.Document,
                                          .ItemID = lngDocID,
                                          .WorkStation = strWorkstation
                                         })
                        Case "BACK INDEX DOCUMENT"
                            strTitle = "Back Indexed"
                            strDetails = "Document " & strDocNumber & " was back indexed by user."

                            lstEventLogs.Add(New ConversionStorage.Domain.EventLog With _
                                         {.Title = strTitle,
                                          .Details = strDetails,
                                          .UserID = lngUserID,
                                          .EventDateTime = CDate(strTime),
                                          .ItemType = ConversionStorage.Domain.ItemType.Document,
                                          .ItemID = lngDocID,
                                          .WorkStation = strWorkstation
                                         })
                        ' Unlike the other cases, the details text for this case does not include
                        ' the document number.
                        Case "INDEX DOCUMENT"
                            strTitle = "Indexed"
                            strDetails = "Document marked indexed by user."

                            lstEventLogs.Add(New ConversionStorage.Domain.EventLog With _
                                         {.Title = strTitle,
                                          .Details = strDetails,
                                          .UserID = lngUserID,
                                          .EventDateTime = CDate(strTime),
                                          .ItemType = ConversionStorage.Domain.ItemType.Document,
                                          .ItemID = lngDocID,
                                          .WorkStation = strWorkstation
                                         })
                    End Select
                End If

                ' Called once per source row, inside the loop, rather than once with all events at
                ' the end.
                EventLogProvider.StoreEventLogs(lstEventLogs)
            End While

            ' The reader is closed before the commands are disposed; the connections are left open
            ' for the caller.
            objReader.Close()
            cmdSource.Dispose()
            cmdDest.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Reads lot rows from GOVTLOTIDX on the source connection and writes one GovernmentLots row
    ''' per distinct township/range/section/lot. Each row links to the destination TRS record and
    ''' holds a LegalCompare value built from all of that lot's quarter rows.
    ''' </summary>
    Public Sub ConvertGovtLots(ByVal conSrc As OleDb.OleDbConnection, ByVal conDest As OleDb.OleDbConnection)
        Dim cmdSource As New OleDbCommand
        Dim cmdGovtLot As New OleDbCommand
        Dim cmdDest As New OleDbCommand
        Dim dad As New OleDbDataAdapter
        Dim objReader As OleDbDataReader
        Dim dtbGovtLots As New DataTable
        Dim strSQL As String

        cmdSource.Connection = conSrc
        cmdGovtLot.Connection = conSrc
        cmdDest.Connection = conDest

        ' The table is created only when HasTable reports it missing, so a second run adds rows to
        ' the existing table. ID is an identity column, so the insert below supplies only TRSID,
        ' Lot and LegalCompare.
        If HasTable(conDest, "GovernmentLots") = False Then
            strSQL = "CREATE TABLE [GovernmentLots] " &
                "([ID] int IDENTITY(1,1) NOT NULL, " &
                "[TRSID] int NOT NULL, " &
                "[Lot] varchar(50) NULL, " &
                "[LegalCompare] bigint NULL, " &
                "CONSTRAINT [PK_GovernmentLots] PRIMARY KEY CLUSTERED ([ID] Asc))"
            cmdDest.CommandText = strSQL
            cmdDest.ExecuteNonQuery()
        End If

        strSQL = "SELECT DISTINCT [township], [range], [section], [govtlot] " &
            "FROM dbo.GOVTLOTIDX ORDER BY township, range, section, govtlot"
        cmdSource.CommandText = strSQL
        dad.SelectCommand = cmdSource
        dad.Fill(dtbGovtLots)
        ' The loop is driven by this reader, one pass per distinct township/range/section/lot
        ' combination, in the order given by the query.
        objReader = cmdSource.ExecuteReader

        Dim drowGovtLot As DataRow
        Dim strTownship As String = String.Empty
        Dim strRange As String = String.Empty
        Dim strSection As String = String.Empty
        Dim strLot As String = String.Empty
        Dim intTRSID As Integer = 0
        Dim strQ As String
        Dim strQQ As String
        Dim strQQQ As String

        Dim lngCompareValue As Long = 0

        While objReader.Read
            ' All per-lot values are reset each pass so a null source column yields an empty
            ' string instead of the previous lot's value.
            strTownship = String.Empty
            strRange = String.Empty
            strSection = String.Empty
            strLot = String.Empty
            intTRSID = 0
            lngCompareValue = 0
            ' A new table each pass matters because Fill adds rows to whatever the table already
            ' holds, so reusing one table would mix earlier lots' quarter rows into this lot.
            Dim dtbTRS As New DataTable

            If Not IsDBNull(objReader("township")) Then
                strTownship = Trim(objReader("township"))
            End If

            If Not IsDBNull(objReader("range")) Then
                strRange = Trim(objReader("range"))
            End If

            If Not IsDBNull(objReader("section")) Then
                strSection = Trim(objReader("section"))
            End If

            If Not IsDBNull(objReader("govtlot")) Then
                strLot = Trim(objReader("govtlot"))
            End If

            ' Resolved in the destination from the trimmed township, range and section text.
            intTRSID = GetTRSID(conDest, strTownship, strRange, strSection)

            'Retrieve the quarter-quarter information for the particular gov lot
            strSQL = "SELECT [q], [qq], [qqq] FROM dbo.GOVTLOTIDX WHERE township = ? AND range = ? AND section = ? AND govtlot = ?"
            ' OleDb parameters are positional, so the four AddWithValue calls must stay in the
            ' same order as the ? markers in this SQL.
            cmdGovtLot.CommandText = strSQL
            ' The command is reused for every lot, so the previous lot's parameters are cleared
            ' before new ones are added.
            cmdGovtLot.Parameters.Clear()
            cmdGovtLot.Parameters.AddWithValue("township", strTownship)
            cmdGovtLot.Parameters.AddWithValue("range", strRange)
            cmdGovtLot.Parameters.AddWithValue("section", strSection)
            cmdGovtLot.Parameters.AddWithValue("govtlot", strLot)
            dad.SelectCommand = cmdGovtLot
            dad.Fill(dtbTRS)
            Dim strQuarters As String = String.Empty
            ' Every quarter row of the lot contributes one segment to strQuarters.
            For Each drowGovtLot In dtbTRS.Rows
                strQ = String.Empty
                strQQ = String.Empty
                strQQQ = String.Empty
                If Not IsDBNull(drowGovtLot("q")) Then
                    strQ = Trim(drowGovtLot("q"))
                    If Not String.IsNullOrEmpty(strQ) Then
                        ' Each non-empty part gets a one-character suffix: a two-character value
                        ' gets "4", any other length gets "2". For example, a q of "AB" becomes
                        ' "AB4" and a qq of "C" becomes "C2", while empty or null parts stay
                        ' empty.
                        If strQ.Length = 2 Then
                            strQ = strQ & "4"
                        Else
                            strQ = strQ & "2"
                        End If
                    End If
                End If

                If Not IsDBNull(drowGovtLot("qq")) Then
                    strQQ = Trim(drowGovtLot("qq"))
                    If Not String.IsNullOrEmpty(strQQ) Then
                        If strQQ.Length = 2 Then
                            strQQ = strQQ & "4"
                        Else
                            strQQ = strQQ & "2"
                        End If
                    End If
                End If

                If Not IsDBNull(drowGovtLot("qqq")) Then
                    strQQQ = Trim(drowGovtLot("qqq"))
                    If Not String.IsNullOrEmpty(strQQQ) Then
                        If strQQQ.Length = 2 Then
                            strQQQ = strQQQ & "4"
                        Else
                            strQQQ = strQQQ & "2"
                        End If
                    End If
                End If

                ' The parts are joined as qqq, then qq, then q, with commas between rows. For
                ' example, a first row with qq "C", q "AB" and no qqq gives "C2AB4". A second row
                ' with only q "D" then gives "C2AB4,D2".
                If Not String.IsNullOrEmpty(strQuarters) Then
                    strQuarters = strQuarters & "," & strQQQ & strQQ & strQ
                Else
                    strQuarters = strQQQ & strQQ & strQ
                End If
            Next

            ' The pattern is built even when no quarter rows were found, in which case strQuarters
            ' is still empty.
            Dim objPattern As New PatternProvider(ResolutionModes.Medium)
            ' The pattern built from the combined quarter string is converted to a 64-bit value,
            ' which fits the bigint LegalCompare column.
            lngCompareValue = objPattern.GetPattern(strQuarters).ToInt64

            UpdateStatus("Converting government lots for township " & strTownship & " range " & strRange & " section " & strSection, False)
            ' TRSID and the compare value are numeric and written as bare literals. Only the lot
            ' text goes inside quotes, after passing through SqlSafe.
            strSQL = "INSERT INTO GovernmentLots ([TRSID], [Lot], [LegalCompare]) VALUES (" & intTRSID & ", '" & SqlSafe(strLot) & "', " & lngCompareValue & ")"
            cmdDest.CommandText = strSQL
            cmdDest.ExecuteNonQuery()
        End While

        ' Closing the reader ends the loop's hold on the source command; all three commands are
        ' disposed, and the connections are left to the caller.
        objReader.Close()
        cmdSource.Dispose()
        cmdGovtLot.Dispose()
        cmdDest.Dispose()

    End Sub

End Class
