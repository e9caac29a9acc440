' Runs the conversion window. It restores and saves the connection and folder settings, fills the
' department list from the destination database, and runs a conversion when Convert is clicked.
' btnConvert_Click opens Conversion.log and both connections, then calls the area conversions in a
' fixed order. The form state mLogWriter carries log lines, and mWarning, which the image methods
' set when no department is chosen, stops the areas after it. The image step finds each source
' page's TIF on disk, places it under the destination image root by department and record date,
' and stores an Image row for it.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb

Imports ConversionStorage
Imports ConversionStorage.DataController
Imports ConversionStorage.EnumCollection
Imports ConversionStorage.Domain
Imports ConversionStorage.Repositories

Imports DocuPro.LegalUtil

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reloads the department list each time the database box loses focus. Any failure, such as an
    ''' unreachable server or a wrong database name, is swallowed so the user can go on editing.
    ''' </summary>
    Private Sub txtDestDatabase_Leave(sender As Object, e As System.EventArgs) Handles txtDestDatabase.Leave
        Try
            LoadDepartments()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The browse handlers share dlgFolder. A cancelled dialog leaves the text box unchanged.
    ''' </summary>
    Private Sub btnImageBrowse_Click(sender As System.Object, e As System.EventArgs) Handles btnImageBrowse.Click
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtSrcImages.Text = dlgFolder.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' txtSrcData is used twice: as the database name in the source connection string and as the
    ''' text appended to TEXT_CONSTR for the party-address connection.
    ''' </summary>
    Private Sub btnSrcBrowse_Click(sender As System.Object, e As System.EventArgs) Handles btnSrcBrowse.Click
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtSrcData.Text = dlgFolder.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' A run appends Conversion.log in this folder. An empty box makes Path.Combine give a bare
    ''' "Conversion.log", relative to the current directory.
    ''' </summary>
    Private Sub btnLog_Click(sender As System.Object, e As System.EventArgs) Handles btnLog.Click
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtLog.Text = dlgFolder.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Shows the values last stored by linkSaveSettings_LinkClicked, and the assembly version.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        txtSrcServer.Text = My.Settings.SourceServer
        txtSrcData.Text = My.Settings.SourceData
        txtSrcImages.Text = My.Settings.SourceImages
        txtLog.Text = My.Settings.LogFolder
        txtDestSql.Text = My.Settings.DestServer
        txtDestDatabase.Text = My.Settings.DestDatabase
        lblVersion.Text = "Version " & My.Application.Info.Version.ToString
    End Sub

    ''' <summary>
    ''' The run reads the text boxes directly, so a conversion can use values that were never saved
    ''' here.
    ''' </summary>
    Private Sub linkSaveSettings_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkSaveSettings.LinkClicked
        My.Settings.SourceServer = txtSrcServer.Text
        My.Settings.SourceData = txtSrcData.Text
        My.Settings.SourceImages = txtSrcImages.Text
        My.Settings.LogFolder = txtLog.Text
        My.Settings.DestServer = txtDestSql.Text
        My.Settings.DestDatabase = txtDestDatabase.Text
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' SQL_CONSTR with its [server] and [database] tokens filled in.
    ''' </summary>
    Private Function ConnectionString(ByVal server As String, ByVal database As String) As String
        ' Replace swaps every occurrence of each token. For example, ConnectionString("srv", "db")
        ' puts srv at each [server] and db at each [database]. A token missing from the template
        ' means its argument is ignored.
        Return SQL_CONSTR.Replace("[server]", server).Replace("[database]", database)
    End Function

    ''' <summary>
    ''' Fills the department list with every department of the destination database.
    ''' </summary>
    Private Sub LoadDepartments()
        ' Uses its own connection, separate from the connections of a run.
        Dim conDest As New OleDbConnection(ConnectionString(txtDestSql.Text, txtDestDatabase.Text))
        Dim cmd As New OleDbCommand
        conDest.Open()
        cmd.Connection = conDest
        cmd.CommandText = "SELECT DeptName FROM Departments"
        Dim rdr As OleDbDataReader = cmd.ExecuteReader
        ' The list is cleared only after the reader has opened, so a failed query leaves the
        ' earlier entries in place.
        cboDepartments.Items.Clear()
        While rdr.Read
            ' VB concatenation treats DBNull as an empty string, so a null DeptName becomes an
            ' empty entry instead of an error.
            cboDepartments.Items.Add(rdr("DeptName") & String.Empty)
        End While
        rdr.Close()
        cmd.Dispose()
        conDest.Close()
    End Sub

    ''' <summary>
    ''' Writes one line, the time and the entry, to the log of the running conversion. Outside a
    ''' run no log is open and nothing is written.
    ''' </summary>
    Public Sub WriteLogEntry(ByVal entry As String)
        ' StreamWriter buffers these lines. They reach the file when btnConvert_Click closes the
        ' writer.
        If mLogWriter IsNot Nothing Then mLogWriter.WriteLine(Now.ToString & " " & entry)
    End Sub

    ''' <summary>
    ''' Shows the message in lblStatus and paints it at once, as the conversion loops are long. When
    ''' writeToLog is True the message is also written to the log.
    ''' </summary>
    Public Sub UpdateStatus(ByVal message As String, ByVal writeToLog As Boolean)
        lblStatus.Text = message
        lblStatus.Refresh()
        If writeToLog Then WriteLogEntry(message)
    End Sub

    ''' <summary>
    ''' Runs each ticked area against the source and destination databases, in the order that their
    ''' lookups need, writing Conversion.log in the log folder. The run stops after an area that
    ''' finds no department chosen (mWarning) and ends on the first exception.
    ''' </summary>
    Private Sub btnConvert_Click(sender As System.Object, e As System.EventArgs) Handles btnConvert.Click
        Dim conSrc As OleDbConnection = Nothing
        Dim conDest As OleDbConnection = Nothing

        ' The start time gives the elapsed time shown when the run finishes.
        mStartTime = Now
        ' Cleared so that a warning from an earlier run does not block the areas of this one.
        mWarning = False
        Try
            ' FileMode.Append creates the file if it is missing, so runs add to one log. If
            ' opening fails, the Catch below still has a null mLogWriter, so the message only
            ' reaches lblStatus.
            mLogFile = New FileStream(Path.Combine(txtLog.Text, "Conversion.log"), FileMode.Append)
            mLogWriter = New StreamWriter(mLogFile)
            conSrc = New OleDbConnection(ConnectionString(txtSrcServer.Text, txtSrcData.Text))
            conSrc.Open()
            conDest = New OleDbConnection(ConnectionString(txtDestSql.Text, txtDestDatabase.Text))
            conDest.Open()
            ' DataController gets the same open destination connection. The Finally block closes
            ' it along with conSrc.
            DataController.Connection = conDest

            ' Subdivisions, customers and documents run without checking mWarning. For example, if
            ' ConvertDocs sets mWarning, every later area, images included, is skipped, yet the
            ' finish message is still written.
            If chkSubdiv.Checked Then ConvertSubdivisions(conSrc, conDest)
            If chkCust.Checked Then ConvertCustomers(conSrc, conDest)
            If chkDocs.Checked Then ConvertDocs(conSrc, conDest)
            If Not mWarning AndAlso chkEvents.Checked Then ConvertEventLogs(conSrc, conDest)
            If Not mWarning AndAlso chkLegal.Checked Then ConvertLegals(conSrc, conDest)
            If Not mWarning AndAlso chkGovtLots.Checked Then ConvertGovtLots(conSrc, conDest)
            If Not mWarning AndAlso chkNames.Checked Then ConvertParties(conSrc, conDest)
            If Not mWarning AndAlso chkPartyAddress.Checked Then
                ' Party addresses are read through ODBC over a text source built from TEXT_CONSTR
                ' and the source data folder, not through conSrc.
                Dim conText As New OdbcConnection(TEXT_CONSTR & txtSrcData.Text)
                conText.Open()
                ConvertPartyAddresses(conText, conDest)
                conText.Close()
            End If
            If Not mWarning AndAlso chkRelated.Checked Then ConvertRelatedDocs(conSrc, conDest)
            If Not mWarning AndAlso chkParcel.Checked Then ConvertAssessorNumbers(conSrc, conDest)
            ' Images run only when an image folder is given.
            If Not mWarning AndAlso txtSrcImages.Text <> String.Empty Then ConvertImagesRalvonix(conSrc, conDest)

            ' The "hh" specifier shows only the hours part of the TimeSpan. A run of 1 day 2 h 3
            ' min 4 s shows as 02:03:04.
            UpdateStatus("Conversion finished in " & Now.Subtract(mStartTime).ToString("hh\:mm\:ss"), True)
        Catch ex As Exception
            ' The first exception ends the run at the area that threw it. Its message goes to the
            ' status and the log.
            UpdateStatus(ex.Message, True)
        Finally
            ' Closing the writer also closes mLogFile beneath it. With mLogWriter set to Nothing,
            ' WriteLogEntry writes nothing until the next run.
            If mLogWriter IsNot Nothing Then mLogWriter.Close()
            mLogWriter = Nothing
            If conSrc IsNot Nothing Then conSrc.Close()
            If conDest IsNot Nothing Then conDest.Close()
        End Try
    End Sub

    Private Sub RadioButton1_CheckedChanged(sender As System.Object, e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Reads each source image row for its document's active revision and finds the row's TIF in
    ''' its revision folder. The file is copied or moved to
    ''' &lt;root&gt;\&lt;dept&gt;\yyyy\MMM\dd\&lt;number&gt;-&lt;page&gt;.tif and an Image row is
    ''' stored. With no department chosen, it sets mWarning and does nothing more.
    ''' </summary>
    Public Sub ConvertImagesRalvonix(ByVal conSrc As OleDbConnection, ByVal conDest As OleDbConnection)
        Dim cmdSelect As New OleDbCommand
        Dim cmdTarget As New OleDbCommand
        Dim daSource As New OleDbDataAdapter
        Dim dtSourceBatch As New DataTable
        Dim drSearch As OleDbDataReader = Nothing

        Dim strName As String
        Dim deptID As Integer
        Dim docID As Integer
        Dim sql As String
        Dim path As String
        Dim baseDirectory As String
        Dim archiveNumber As String
        Dim departmentName As String
        Dim documentFolder As String
        Dim revisionFolder As String
        Dim paddedPageNumber As String
        Dim imgSearch As String
        Dim pageNumber As Integer
        Dim retDirectory As DirectoryInfo
        Dim created As DateTime
        Dim imgDirectory As String
        Dim revLocation As String
        Dim fileName As String
        Dim dest As String
        Dim relPath As String
        Dim imgFile As FileInfo
        Dim files() As FileInfo

        cmdSelect.Connection = conSrc
        cmdTarget.Connection = conDest

        ' Reset on entry, so only a missing department in this call sets it.
        mWarning = False

        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        cmdTarget.CommandText = sql
        ' The destination's resource_path option plus \Images\ forms the root of every target
        ' path. A null scalar concatenates as empty and gives "\Images\".
        path = cmdTarget.ExecuteScalar() & "\Images\"
        departmentName = cboDepartments.Text & ""

        If String.IsNullOrEmpty(departmentName) Then
            MessageBox.Show("Please select a department from the list.")
            mWarning = True
        Else
            deptID = GetDepartmentID(conDest, departmentName)

            ' The join keeps only images whose RevNo equals the document's ActRevision. The
            ' ordering handles each document's pages together and in page order.
            sql = "SELECT FD_BEE5029A, DocGUID, ActRevision, StorageRevLocationSubID,StorageRev, SourceFileName, PageNo, dbo.FD_Images.CreatedOn FROM dbo.FD_Documents INNER JOIN dbo.FD_Images ON dbo.FD_Documents.GUID = dbo.FD_Images.DocGUID AND dbo.FD_Documents.ActRevision = dbo.FD_Images.RevNo ORDER BY FD_BEE5029A, SourceFileName, PageNo"

            cmdSelect.CommandText = sql

            drSearch = cmdSelect.ExecuteReader
            While drSearch.Read

                baseDirectory = txtSrcImages.Text
                If Not baseDirectory.EndsWith("\") Then
                    baseDirectory += "\"
                End If
                revLocation = String.Empty
                documentFolder = String.Empty
                revisionFolder = String.Empty
                fileName = String.Empty
                paddedPageNumber = String.Empty
                pageNumber = 0
                ' PageNo 7 gives pageNumber 7 and paddedPageNumber "0007". A null PageNo leaves 0 and
                ' an empty string.
                If Not IsDBNull(drSearch.Item("PageNo")) Then
                    paddedPageNumber = drSearch.Item("PageNo").ToString
                    pageNumber = Val(paddedPageNumber)
                    paddedPageNumber = paddedPageNumber.PadLeft(4, "0")
                End If

                archiveNumber = String.Empty
                If Not IsDBNull(drSearch.Item("FD_BEE5029A")) Then
                    archiveNumber = Trim(drSearch.Item("FD_BEE5029A"))
                End If
                If Not IsDBNull(drSearch.Item("SourceFileName")) Then
                    fileName = Trim(drSearch.Item("SourceFileName"))
                End If
                ' Example: StorageRevLocationSubID 12 gives "00000012". A null gives "00000000",
                ' since DBNull.ToString is empty.
                revLocation = drSearch.Item("StorageRevLocationSubID").ToString
                revLocation = revLocation.PadLeft(8, "0")

                ' The join matches DocGUID to the non-null Documents.GUID, so this column is never
                ' null here.
                documentFolder = Trim(drSearch.Item("DocGUID")) & ".FDD"

                revisionFolder = drSearch.Item("StorageRev").ToString()

                ' Example: StorageRev 3 gives "00000003.REV".
                revisionFolder = revisionFolder.PadLeft(8, "0") & ".REV"

                ' A row without a document number gets docID 0. The branch below then logs a
                ' second entry for it, and no file is placed.
                If Not String.IsNullOrEmpty(archiveNumber) Then
                    docID = GetDocID(conDest, archiveNumber, deptID)
                Else
                    docID = 0
                    relPath = departmentName & "\Exceptions"
                    WriteLogEntry("No Document number accompanying SourceFileName " & drSearch.Item("SourceFileName") & " PageNo " & drSearch.Item("PageNo"))
                End If

                ' Path: <base>\<rev location>\<document guid>.FDD\<revision>.REV\Files\
                imgDirectory = baseDirectory & revLocation & "\" & documentFolder & "\" & revisionFolder & "\Files\"
                If docID > 0 Then
                    ' A document without a record date has its images under <dept>\0001\Jan\01.
                    created = GetRecordDate(conDest, docID).GetValueOrDefault()
                    ' Each doubled backslash gives a literal backslash, for example "2015\Mar\07".
                    ' The month abbreviation follows the current culture. relPath is relative to
                    ' the image root and is what the Image row stores.
                    relPath = departmentName & "\" & Format(created, "yyyy\\MMM\\dd")
                    dest = path & relPath
                    ' When the revision folder is missing, the row produces no copy, no Image row
                    ' and no log entry.
                    retDirectory = New DirectoryInfo(imgDirectory)
                    UpdateStatus("Converting images for doc " & archiveNumber, False)
                    If retDirectory.Exists Then
                        ' Only top-level *.TIF files are searched. The loop takes the first whose
                        ' name equals SourceFileName with an exact, case-sensitive comparison. If
                        ' none matches, nothing is stored or logged.
                        files = retDirectory.GetFiles("*.TIF", SearchOption.TopDirectoryOnly)
                        For Each imgFile In files
                            ' Created before any name is matched, so the dated folder can exist
                            ' even when no file matches.
                            If Not Directory.Exists(dest) Then
                                Directory.CreateDirectory(dest)
                            End If
                            ' Example: number "2015-123" with page 7 gives "2015-123-0007.tif". A
                            ' null PageNo gives "2015-123-.tif".
                            strName = archiveNumber & "-" & paddedPageNumber & ".tif"
                            If imgFile.Name = fileName Then
                                If File.Exists(imgFile.FullName) Then
                                    ' radCopy overwrites the target, radCopySkip keeps an existing
                                    ' target, and otherwise the file is moved. File.Move throws
                                    ' when the target exists, so the source stays where it is and
                                    ' the clash is logged.
                                    If radCopy.Checked = True Then
                                        If File.Exists(dest & "\" & strName) Then
                                            Try
                                                File.Copy(imgFile.FullName, dest & "\" & strName, True)
                                            Catch ex As Exception
                                                WriteLogEntry("Overwriting file " & strName)
                                            End Try

                                        Else
                                            File.Copy(imgFile.FullName, dest & "\" & strName, True)
                                        End If
                                    ElseIf radCopySkip.Checked = True Then
                                        Try
                                            File.Copy(imgFile.FullName, dest & "\" & strName)
                                        Catch ex As Exception
                                            WriteLogEntry(strName & " image file already exists")
                                        End Try
                                    Else
                                        Try
                                            File.Move(imgFile.FullName, dest & "\" & strName)
                                        Catch ex As Exception
                                            WriteLogEntry(strName & " image file already exists")
                                        End Try

                                    End If

                                Else
                                    WriteLogEntry(archiveNumber & "> File not found: " & imgFile.FullName)
                                End If

                                ' The Image row is stored whenever the name matched, whether or
                                ' not the copy or move succeeded. A failure in StoreImage is
                                ' logged and the loop goes on.
                                Try
                                    Dim NewImage As New ConversionStorage.Domain.Image

                                    NewImage.DocID = docID
                                    NewImage.RelativePath = relPath
                                    NewImage.FileName = strName
                                    NewImage.PageNumber = pageNumber
                                    ConversionStorage.DataController.Images.StoreImage(NewImage)
                                Catch ex As Exception
                                    WriteLogEntry(strName & " exception occurred working with image: " & ex.Message)
                                End Try
                                Exit For
                            End If
                        Next
                    End If
                Else
                    ' Reached when docID is not positive, either because the row had no document
                    ' number or because GetDocID returned no match.
                    WriteLogEntry(archiveNumber & " no document found for image file " & drSearch.Item("SourceFileName") & " PageNo " & drSearch.Item("PageNo"))
                End If

            End While

            If chkSearch.Checked = True Then
                imgSearch = 1
            Else
                imgSearch = 0
            End If
            cmdSelect.Dispose()
            cmdTarget.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Takes every file in the image folder, including subfolders when chkSearch is ticked. Each
    ''' file gets the chosen copy, skip or move mode and then an Image row. Unlike
    ''' ConvertImagesRalvonix it reads no source rows. An empty department choice sets mWarning and
    ''' ends the call.
    ''' </summary>
    Public Sub ConvertImages(ByVal conSrc As OdbcConnection, ByVal conDest As OleDbConnection)
        Dim cmdSelect As New OdbcCommand
        Dim cmdTarget As New OleDbCommand
        Dim daSource As New OdbcDataAdapter
        Dim dtSourceBatch As New DataTable
        Dim deptID As Integer
        Dim docID As Integer
        Dim sql As String
        Dim path As String
        Dim archiveNumber As String
        Dim departmentName As String
        Dim imageFile As String
        Dim imgSearch As String
        Dim pageNumber As Integer
        Dim fileName As String
        Dim dest As String
        Dim relPath As String
        Dim imgFile As FileInfo
        Dim files() As FileInfo

        cmdSelect.Connection = conSrc
        cmdTarget.Connection = conDest

        mWarning = False

        Dim imgDir As String
        Dim appDirectory As DirectoryInfo
        imgDir = txtSrcImages.Text
        ' The trailing backslash keeps the folder path consistent with ConvertImagesRalvonix.
        If Not imgDir.EndsWith("\") Then imgDir += "\"

        'Get department

        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        cmdTarget.CommandText = sql
        path = cmdTarget.ExecuteScalar() & "\Images\"
        departmentName = cboDepartments.Text & ""

        If String.IsNullOrEmpty(departmentName) Then
            MessageBox.Show("Please select a department from the list.")
            mWarning = True
        Else
            deptID = GetDepartmentID(conDest, departmentName)
            appDirectory = New DirectoryInfo(imgDir)
            If chkSearch.Checked = True Then
                imgSearch = 1
            Else
                imgSearch = 0
            End If
            ' The string "1" or "0" converts to SearchOption.AllDirectories or TopDirectoryOnly. A
            ' ticked chkSearch therefore includes subfolders.
            files = appDirectory.GetFiles("*.*", imgSearch)

            For Each imgFile In files
                ' Uses the same three modes, and the same logging on failure, as
                ' ConvertImagesRalvonix.
                If File.Exists(imgFile.FullName) Then
                    If radCopy.Checked = True Then
                        If File.Exists(dest & "\" & imageFile) Then
                            Try
                                File.Copy(imgFile.FullName, dest & "\" & imageFile, True)
                            Catch ex As Exception
                                WriteLogEntry("Overwriting file " & imageFile)
                            End Try

                        Else
                            File.Copy(imgFile.FullName, dest & "\" & imageFile, True)
                        End If
                    ElseIf radCopySkip.Checked = True Then
                        Try
                            File.Copy(imgFile.FullName, dest & "\" & imageFile)
                        Catch ex As Exception
                            WriteLogEntry(imageFile & " image file already exists")
                        End Try
                    Else
                        Try
                            File.Move(imgFile.FullName, dest & "\" & imageFile)
                        Catch ex As Exception
                            WriteLogEntry(imageFile & " image file already exists")
                        End Try

                    End If

                Else
                    WriteLogEntry(archiveNumber & "> File not found: " & imgFile.FullName)
                End If

                ' One Image row is attempted per file found, whatever the outcome of the copy or
                ' move. A store failure is logged and the next file follows.
                Try
                    Dim NewImage As New ConversionStorage.Domain.Image

                    NewImage.DocID = docID
                    NewImage.RelativePath = relPath
                    NewImage.FileName = fileName
                    NewImage.PageNumber = pageNumber
                    ConversionStorage.DataController.Images.StoreImage(NewImage)
                Catch ex As Exception
                    WriteLogEntry(fileName & " exception occurred working with image: " & ex.Message)
                End Try
            Next
            cmdSelect.Dispose()
            cmdTarget.Dispose()
        End If
    End Sub


End Class
