Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Makes the databases of one test in a folder of its own, and drives the program's started main
''' window (its default instance) against them as a user does.
''' </summary>
Module TestData
    Public Const Department As String = "Recorder"

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "altevan-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Sub Execute(ByVal dbFile As String, ByVal sql As String)
        Using con As New SqliteConnection("Data Source=" & dbFile)
            con.Open()
            Using cmd As SqliteCommand = con.CreateCommand()
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The rows of a query on the destination database of the folder, each as its values joined by
    ''' "|", written with the invariant culture; NULL is empty.
    ''' </summary>
    Public Function Rows(ByVal folder As String, ByVal sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using con As New SqliteConnection("Data Source=" & Path.Combine(folder, "DocPro.db"))
            con.Open()
            Using cmd As SqliteCommand = con.CreateCommand()
                cmd.CommandText = sql
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim values(reader.FieldCount - 1) As String
                        For i As Integer = 0 To reader.FieldCount - 1
                            values(i) = System.Convert.ToString(reader.GetValue(i), Globalization.CultureInfo.InvariantCulture)
                        Next
                        result.Add(String.Join("|", values))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' The destination DocPro.db, made from stubs/DocumentPro.sql, with the department Recorder
    ''' and the given rows.
    ''' </summary>
    Public Sub MakeDestination(ByVal folder As String, Optional ByVal rowsSql As String = "")
        Execute(Path.Combine(folder, "DocPro.db"), ReadScript("DocumentPro.sql") &
                "INSERT INTO Departments (DeptName) VALUES ('" & Department & "');" & rowsSql)
    End Sub

    ''' <summary>
    ''' The source Legacy.db, made from Legacy.sql, with the given rows.
    ''' </summary>
    Public Sub MakeSource(ByVal folder As String, ByVal rowsSql As String)
        Execute(Path.Combine(folder, "Legacy.db"), ReadScript("Legacy.sql") & rowsSql)
    End Sub

    Private Function ReadScript(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name))
    End Function

    ''' <summary>
    ''' The started main window, shown, with its fields on the folder's databases and log, the
    ''' department chosen, Copy picked and no area ticked.
    ''' </summary>
    Public Function PrepareForm(ByVal folder As String) As frmMain
        Dim form As frmMain = Global.AlteVan.My.MyProject.Forms.frmMain
        If Not form.Visible Then form.Show()
        form.txtSrcServer.Text = folder
        form.txtSrcData.Text = "Legacy"
        form.txtSrcImages.Text = String.Empty
        form.txtLog.Text = folder
        form.txtDestSql.Text = folder
        form.txtDestDatabase.Text = "DocPro"
        form.cboDepartments.Items.Clear()
        form.cboDepartments.Items.Add(Department)
        form.cboDepartments.SelectedIndex = 0
        For Each area As CheckBox In form.grpAreas.Controls
            area.Checked = False
        Next
        form.radCopy.Checked = True
        Return form
    End Function

    ''' <summary>
    ''' Presses Convert and returns the log that the run wrote.
    ''' </summary>
    Public Function Convert(ByVal form As frmMain) As String
        form.btnConvert.PerformClick()
        Return File.ReadAllText(Path.Combine(form.txtLog.Text, "Conversion.log"))
    End Function

    ''' <summary>
    ''' The program's own connection to the folder's destination database, open, for its lookups.
    ''' </summary>
    Public Function OpenDestination(ByVal folder As String) As Object
        Dim connectionType As Type = GetType(frmMain).Assembly.GetType("System.Data.OleDb.OleDbConnection")
        Dim con As Object = Activator.CreateInstance(connectionType, "Initial Catalog=DocPro;Data Source=" & folder)
        con.Open()
        Return con
    End Function
End Module
