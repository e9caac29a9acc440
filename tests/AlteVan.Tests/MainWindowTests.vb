Imports System.Reflection

''' <summary>
''' The main window as the program starts it: its controls, departments, folders, settings, and a
''' run that fails.
''' </summary>
Public Class MainWindowTests

    <Fact>
    Public Sub StartShowsTheMainWindowWithEveryControlAndTheVersion()
        Dim app As New Global.AlteVan.My.MyApplication()
        ' OnCreateMainForm is non-public, so reflection runs the program's own start step; it sets
        ' the base class's non-public MainForm, which the next line reads back.
        GetType(Global.AlteVan.My.MyApplication).GetMethod("OnCreateMainForm", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(app, Nothing)
        Dim form As frmMain = GetType(Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase).GetProperty("MainForm", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(app)
        ' The started window must be the default instance, the same one that PrepareForm fills in
        ' for the other tests.
        Assert.Same(Global.AlteVan.My.MyProject.Forms.frmMain, form)

        form.Show()
        ' Each declared control property of frmMain must resolve to a control sited in this
        ' window, so a control left outside the form fails here.
        For Each declared As PropertyInfo In GetType(frmMain).GetProperties(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If GetType(Control).IsAssignableFrom(declared.PropertyType) Then
                Assert.Same(form, DirectCast(declared.GetValue(form), Control).TopLevelControl)
            End If
        Next
        Assert.Same(form.grpSource, form.btnSrcBrowse.Parent)
        Assert.Same(form.grpDest, form.cboDepartments.Parent)
        Assert.Equal(ComboBoxStyle.DropDownList, form.cboDepartments.DropDownStyle)
        ' PrepareForm casts every control in grpAreas to CheckBox, so all 13 are expected to be
        ' area boxes.
        Assert.Equal(13, form.grpAreas.Controls.Count)
        Assert.Same(form.gbImageOptions, form.radMove.Parent)
        Assert.Equal("Convert", form.btnConvert.Text)
        Assert.Contains(GetType(frmMain).Assembly.GetName().Version.ToString(), form.lblVersion.Text)
    End Sub

    <Fact>
    Public Sub LeavingTheDatabaseFieldListsTheDepartments()
        Dim folder As String = NewFolder()
        MakeDestination(folder, "INSERT INTO Departments (DeptName) VALUES ('Vital Records');")
        Dim form As frmMain = PrepareForm(folder)
        ' With the list emptied, any department seen afterwards can only come from the destination
        ' database.
        form.cboDepartments.Items.Clear()

        ' Moving the active control on to another field takes focus off the database field, as a
        ' user tabbing out would.
        form.ActiveControl = form.txtDestDatabase
        form.ActiveControl = form.txtLog

        ' Recorder comes first because MakeDestination inserts it ahead of the given row.
        Assert.Equal({Department, "Vital Records"}, form.cboDepartments.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub BrowseButtonsPutTheChosenFolderInTheirFields()
        Dim folder As String = NewFolder()
        Dim form As frmMain = PrepareForm(folder)
        Dim choices As New Dictionary(Of Button, TextBox) From {
            {form.btnSrcBrowse, form.txtSrcData}, {form.btnImageBrowse, form.txtSrcImages}, {form.btnLog, form.txtLog}}

        For Each choice In choices
            ' Each text box gets its own subfolder, named after the box, so the three expected
            ' paths differ.
            Dim chosen As String = Directory.CreateDirectory(Path.Combine(folder, choice.Value.Name)).FullName
            form.dlgFolder.SelectedPath = chosen
            ' Once the folder dialog shows, the user presses its OK on the folder already selected.
            Dim accept As New Timer With {.Interval = 200}
            AddHandler accept.Tick, Sub()
                                        ' The timer stops itself first, so it presses OK only
                                        ' once; the last open form is the dialog on top.
                                        accept.Stop()
                                        Application.OpenForms(Application.OpenForms.Count - 1).AcceptButton.PerformClick()
                                    End Sub
            accept.Start()
            ' PerformClick returns only after the dialog has closed, so the field is already set
            ' when it is checked.
            choice.Key.PerformClick()
            Assert.Equal(chosen, choice.Value.Text)
        Next
    End Sub

    <Fact>
    Public Sub SaveSettingsKeepsTheFieldsForTheNextStart()
        Dim folder As String = NewFolder()
        Dim form As frmMain = PrepareForm(folder)
        form.txtSrcImages.Text = Path.Combine(folder, "images")

        ' LinkLabel has no public way to raise LinkClicked, so its protected handler is invoked
        ' with the first link.
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(
            form.linkSaveSettings, {New LinkLabelLinkClickedEventArgs(form.linkSaveSettings.Links(0))})
        ' Reload drops the in-memory values and rereads the stored ones, so the next window reads
        ' only what was saved.
        Global.AlteVan.My.MySettings.Default.Reload()

        Using nextStart As New frmMain()
            nextStart.Show()
            Assert.Equal({folder, "Legacy", Path.Combine(folder, "images"), folder, folder, "DocPro"},
                         {nextStart.txtSrcServer.Text, nextStart.txtSrcData.Text, nextStart.txtSrcImages.Text,
                          nextStart.txtLog.Text, nextStart.txtDestSql.Text, nextStart.txtDestDatabase.Text})
        End Using
    End Sub

    <Fact>
    Public Sub ARunThatFailsShowsAndLogsWhy()
        Dim folder As String = NewFolder()
        MakeDestination(folder)
        Dim form As frmMain = PrepareForm(folder)
        ' No Legacy.db was made in the folder, so a run with documents ticked must fail opening
        ' its source.
        form.chkDocs.Checked = True

        Dim log As String = Convert(form)

        Assert.Contains("Legacy.db", form.lblStatus.Text)
        ' The status shown to the user must also appear in the log.
        Assert.Contains(form.lblStatus.Text, log)
        Assert.Empty(Rows(folder, "SELECT DocID FROM Documents"))
    End Sub
End Class
