Imports System.Data.SqlClient
Imports System.IO
Imports Docupro.Core.Storage
Imports DocuPro.LegalUtil.ACCESSCommands

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The controls are declared WithEvents, so any handler with a Handles clause on one of them is
    ''' hooked up when InitializeComponent assigns the field, and unhooked if the field is later set
    ''' to Nothing.
    ''' </summary>
    Friend WithEvents grpSource As System.Windows.Forms.GroupBox
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents txtSrcData As System.Windows.Forms.TextBox
    Friend WithEvents btnLog As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSrcBrowse As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents grpDest As System.Windows.Forms.GroupBox
    Friend WithEvents txtDestDatabase As System.Windows.Forms.TextBox
    ''' <summary>
    ''' DropDownList style lets the user pick only from items already in the list; no free text can
    ''' be typed, so the selection is empty until the list is filled and an item chosen.
    ''' </summary>
    Friend WithEvents cboDepartments As System.Windows.Forms.ComboBox
    Friend WithEvents txtDestSql As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    ''' <summary>
    ''' A LinkLabel used as a button; its TabStop is set so it can be reached with the keyboard like
    ''' the other inputs.
    ''' </summary>
    Friend WithEvents linkSaveSettings As System.Windows.Forms.LinkLabel
    ''' <summary>
    ''' Each check box in this group is independent, so any combination of areas, including none,
    ''' can be selected at once.
    ''' </summary>
    Friend WithEvents grpAreas As System.Windows.Forms.GroupBox
    Friend WithEvents chkParcel As System.Windows.Forms.CheckBox
    Friend WithEvents chkRelated As System.Windows.Forms.CheckBox
    Friend WithEvents chkPartyAddress As System.Windows.Forms.CheckBox
    Friend WithEvents chkNames As System.Windows.Forms.CheckBox
    Friend WithEvents chkLegal As System.Windows.Forms.CheckBox
    Friend WithEvents chkDocs As System.Windows.Forms.CheckBox
    Friend WithEvents chkCust As System.Windows.Forms.CheckBox
    Friend WithEvents chkSubdiv As System.Windows.Forms.CheckBox
    Friend WithEvents chkInst As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Starts with empty text and a sunken Fixed3D border, so the status strip is visible even
    ''' before anything is written to it.
    ''' </summary>
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    ''' <summary>
    ''' FolderBrowserDialog is a component, not a control, so it is never added to any Controls
    ''' collection below.
    ''' </summary>
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents txtSrcImages As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnImageBrowse As System.Windows.Forms.Button
    ''' <summary>
    ''' Shares the Images group box with the radio buttons but, being a check box, is not part of
    ''' their exclusive choice.
    ''' </summary>
    Friend WithEvents chkSearch As System.Windows.Forms.CheckBox
    Friend WithEvents gbImageOptions As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' The three radio buttons share gbImageOptions as parent, so Windows Forms lets only one be
    ''' checked; radCopy is checked at design time, so a mode is selected from the start.
    ''' </summary>
    Friend WithEvents radMove As System.Windows.Forms.RadioButton
    Friend WithEvents radCopySkip As System.Windows.Forms.RadioButton
    Friend WithEvents radCopy As System.Windows.Forms.RadioButton
    Friend WithEvents txtSrcServer As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkUsers As System.Windows.Forms.CheckBox
    Friend WithEvents chkEvents As System.Windows.Forms.CheckBox
    Friend WithEvents chkQA As System.Windows.Forms.CheckBox
    Friend WithEvents chkGovtLots As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Template string; the [database] and [server] tokens have to be replaced before use. SSPI
    ''' signs in as the Windows account running the tool, so no password is stored here.
    ''' </summary>
    Const SQL_CONSTR As String = "Provider=SQLOLEDB.1;Persist Security Info=False;Integrated Security=SSPI;Initial Catalog=[database];Data Source=[server];"
    ''' <summary>
    ''' Jet 4.0 has only a 32-bit OLE DB provider, so the process must run as x86 for this string to
    ''' open.
    ''' </summary>
    Const JET_CONSTR As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=[FilePath]\[Database];"
    ''' <summary>
    ''' Ends at "dbq=" so the source folder can be appended. ODBC matches the driver name exactly
    ''' against the name registered on the machine, including its language.
    ''' </summary>
    Const TEXT_CONSTR As String = "Driver={Microsoft Text-Treiber (*.txt; *.csv)};dbq="
    ''' <summary>
    ''' Ends at "Dbq=" so the source folder can be appended.
    ''' </summary>
    Const VFP_CONSTR As String = "Driver={Microsoft dBASE Driver (*.dbf)};DriverID=277;Dbq="
    ''' <summary>
    ''' Unlike the strings above, this one has no placeholder token; its Data Source folder is
    ''' literal text, so pointing it elsewhere means replacing that path text itself.
    ''' </summary>
    Const VFP_OLEDB_CONSTR As String = "Provider=vfpoledb;Data Source=C:\MyDataDirectory\;Collating Sequence=general;"

    '----------------------------------------------------------------------------------------------------
    'Hold state in the form
    Dim mLogFile As FileStream
    ''' <summary>
    ''' Writes through mLogFile, so it must be flushed or closed before that stream is closed.
    ''' </summary>
    Dim mLogWriter As StreamWriter
    Dim mWarning As Boolean

    ''' <summary>
    ''' InitializeComponent must run first, because every control field is Nothing until it is
    ''' created there.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpSource = New System.Windows.Forms.GroupBox()
        Me.grpDest = New System.Windows.Forms.GroupBox()
        Me.grpAreas = New System.Windows.Forms.GroupBox()
        Me.gbImageOptions = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtSrcServer = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSrcData = New System.Windows.Forms.TextBox()
        Me.btnSrcBrowse = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtSrcImages = New System.Windows.Forms.TextBox()
        Me.btnImageBrowse = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.btnLog = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDestSql = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDestDatabase = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cboDepartments = New System.Windows.Forms.ComboBox()
        Me.linkSaveSettings = New System.Windows.Forms.LinkLabel()
        Me.chkDocs = New System.Windows.Forms.CheckBox()
        Me.chkUsers = New System.Windows.Forms.CheckBox()
        Me.chkInst = New System.Windows.Forms.CheckBox()
        Me.chkEvents = New System.Windows.Forms.CheckBox()
        Me.chkLegal = New System.Windows.Forms.CheckBox()
        Me.chkGovtLots = New System.Windows.Forms.CheckBox()
        Me.chkSubdiv = New System.Windows.Forms.CheckBox()
        Me.chkCust = New System.Windows.Forms.CheckBox()
        Me.chkNames = New System.Windows.Forms.CheckBox()
        Me.chkPartyAddress = New System.Windows.Forms.CheckBox()
        Me.chkRelated = New System.Windows.Forms.CheckBox()
        Me.chkParcel = New System.Windows.Forms.CheckBox()
        Me.chkQA = New System.Windows.Forms.CheckBox()
        Me.radCopy = New System.Windows.Forms.RadioButton()
        Me.radCopySkip = New System.Windows.Forms.RadioButton()
        Me.radMove = New System.Windows.Forms.RadioButton()
        Me.chkSearch = New System.Windows.Forms.CheckBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.btnConvert = New System.Windows.Forms.Button()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.grpSource.SuspendLayout()
        Me.grpDest.SuspendLayout()
        Me.grpAreas.SuspendLayout()
        Me.gbImageOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSource
        '
        Me.grpSource.Controls.Add(Me.Label7)
        Me.grpSource.Controls.Add(Me.txtSrcServer)
        Me.grpSource.Controls.Add(Me.Label1)
        Me.grpSource.Controls.Add(Me.txtSrcData)
        Me.grpSource.Controls.Add(Me.btnSrcBrowse)
        Me.grpSource.Controls.Add(Me.Label6)
        Me.grpSource.Controls.Add(Me.txtSrcImages)
        Me.grpSource.Controls.Add(Me.btnImageBrowse)
        Me.grpSource.Controls.Add(Me.Label2)
        Me.grpSource.Controls.Add(Me.txtLog)
        Me.grpSource.Controls.Add(Me.btnLog)
        Me.grpSource.Location = New System.Drawing.Point(12, 12)
        Me.grpSource.Name = "grpSource"
        Me.grpSource.Size = New System.Drawing.Size(600, 138)
        Me.grpSource.TabIndex = 0
        Me.grpSource.TabStop = False
        Me.grpSource.Text = "Source"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 27)
        Me.Label7.Name = "Label7"
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Source server"
        '
        'txtSrcServer
        '
        Me.txtSrcServer.Location = New System.Drawing.Point(110, 24)
        Me.txtSrcServer.Name = "txtSrcServer"
        Me.txtSrcServer.Size = New System.Drawing.Size(390, 20)
        Me.txtSrcServer.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 55)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Source data"
        '
        'txtSrcData
        '
        Me.txtSrcData.Location = New System.Drawing.Point(110, 52)
        Me.txtSrcData.Name = "txtSrcData"
        Me.txtSrcData.Size = New System.Drawing.Size(390, 20)
        Me.txtSrcData.TabIndex = 3
        '
        'btnSrcBrowse
        '
        Me.btnSrcBrowse.UseVisualStyleBackColor = True
        Me.btnSrcBrowse.Location = New System.Drawing.Point(508, 50)
        Me.btnSrcBrowse.Name = "btnSrcBrowse"
        Me.btnSrcBrowse.Size = New System.Drawing.Size(80, 23)
        Me.btnSrcBrowse.TabIndex = 4
        Me.btnSrcBrowse.Text = "Browse..."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 83)
        Me.Label6.Name = "Label6"
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Images folder"
        '
        'txtSrcImages
        '
        Me.txtSrcImages.Location = New System.Drawing.Point(110, 80)
        Me.txtSrcImages.Name = "txtSrcImages"
        Me.txtSrcImages.Size = New System.Drawing.Size(390, 20)
        Me.txtSrcImages.TabIndex = 6
        '
        'btnImageBrowse
        '
        Me.btnImageBrowse.UseVisualStyleBackColor = True
        Me.btnImageBrowse.Location = New System.Drawing.Point(508, 78)
        Me.btnImageBrowse.Name = "btnImageBrowse"
        Me.btnImageBrowse.Size = New System.Drawing.Size(80, 23)
        Me.btnImageBrowse.TabIndex = 7
        Me.btnImageBrowse.Text = "Browse..."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 111)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Log folder"
        '
        'txtLog
        '
        Me.txtLog.Location = New System.Drawing.Point(110, 108)
        Me.txtLog.Name = "txtLog"
        Me.txtLog.Size = New System.Drawing.Size(390, 20)
        Me.txtLog.TabIndex = 9
        '
        'btnLog
        '
        Me.btnLog.UseVisualStyleBackColor = True
        Me.btnLog.Location = New System.Drawing.Point(508, 106)
        Me.btnLog.Name = "btnLog"
        Me.btnLog.Size = New System.Drawing.Size(80, 23)
        Me.btnLog.TabIndex = 10
        Me.btnLog.Text = "Browse..."
        '
        'grpDest
        '
        Me.grpDest.Controls.Add(Me.Label3)
        Me.grpDest.Controls.Add(Me.txtDestSql)
        Me.grpDest.Controls.Add(Me.Label4)
        Me.grpDest.Controls.Add(Me.txtDestDatabase)
        Me.grpDest.Controls.Add(Me.Label5)
        Me.grpDest.Controls.Add(Me.cboDepartments)
        Me.grpDest.Controls.Add(Me.linkSaveSettings)
        Me.grpDest.Location = New System.Drawing.Point(12, 156)
        Me.grpDest.Name = "grpDest"
        Me.grpDest.Size = New System.Drawing.Size(600, 110)
        Me.grpDest.TabIndex = 1
        Me.grpDest.TabStop = False
        Me.grpDest.Text = "Destination"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Server"
        '
        'txtDestSql
        '
        Me.txtDestSql.Location = New System.Drawing.Point(110, 24)
        Me.txtDestSql.Name = "txtDestSql"
        Me.txtDestSql.Size = New System.Drawing.Size(390, 20)
        Me.txtDestSql.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 55)
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Database"
        '
        'txtDestDatabase
        '
        Me.txtDestDatabase.Location = New System.Drawing.Point(110, 52)
        Me.txtDestDatabase.Name = "txtDestDatabase"
        Me.txtDestDatabase.Size = New System.Drawing.Size(390, 20)
        Me.txtDestDatabase.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 83)
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Department"
        '
        'cboDepartments
        '
        Me.cboDepartments.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDepartments.FormattingEnabled = True
        Me.cboDepartments.Location = New System.Drawing.Point(110, 80)
        Me.cboDepartments.Name = "cboDepartments"
        Me.cboDepartments.Size = New System.Drawing.Size(250, 21)
        Me.cboDepartments.TabIndex = 5
        '
        'linkSaveSettings
        '
        Me.linkSaveSettings.AutoSize = True
        Me.linkSaveSettings.Location = New System.Drawing.Point(508, 83)
        Me.linkSaveSettings.Name = "linkSaveSettings"
        Me.linkSaveSettings.TabIndex = 6
        Me.linkSaveSettings.TabStop = True
        Me.linkSaveSettings.Text = "Save settings"
        '
        'grpAreas
        '
        Me.grpAreas.Controls.Add(Me.chkDocs)
        Me.grpAreas.Controls.Add(Me.chkUsers)
        Me.grpAreas.Controls.Add(Me.chkInst)
        Me.grpAreas.Controls.Add(Me.chkEvents)
        Me.grpAreas.Controls.Add(Me.chkLegal)
        Me.grpAreas.Controls.Add(Me.chkGovtLots)
        Me.grpAreas.Controls.Add(Me.chkSubdiv)
        Me.grpAreas.Controls.Add(Me.chkCust)
        Me.grpAreas.Controls.Add(Me.chkNames)
        Me.grpAreas.Controls.Add(Me.chkPartyAddress)
        Me.grpAreas.Controls.Add(Me.chkRelated)
        Me.grpAreas.Controls.Add(Me.chkParcel)
        Me.grpAreas.Controls.Add(Me.chkQA)
        Me.grpAreas.Location = New System.Drawing.Point(12, 272)
        Me.grpAreas.Name = "grpAreas"
        Me.grpAreas.Size = New System.Drawing.Size(400, 150)
        Me.grpAreas.TabIndex = 2
        Me.grpAreas.TabStop = False
        Me.grpAreas.Text = "Areas to convert"
        '
        'chkDocs
        '
        Me.chkDocs.UseVisualStyleBackColor = True
        Me.chkDocs.Location = New System.Drawing.Point(12, 22)
        Me.chkDocs.Name = "chkDocs"
        Me.chkDocs.Size = New System.Drawing.Size(124, 20)
        Me.chkDocs.TabIndex = 0
        Me.chkDocs.Text = "Documents"
        '
        'chkUsers
        '
        Me.chkUsers.UseVisualStyleBackColor = True
        Me.chkUsers.Location = New System.Drawing.Point(12, 46)
        Me.chkUsers.Name = "chkUsers"
        Me.chkUsers.Size = New System.Drawing.Size(124, 20)
        Me.chkUsers.TabIndex = 1
        Me.chkUsers.Text = "Users"
        '
        'chkInst
        '
        Me.chkInst.UseVisualStyleBackColor = True
        Me.chkInst.Location = New System.Drawing.Point(12, 70)
        Me.chkInst.Name = "chkInst"
        Me.chkInst.Size = New System.Drawing.Size(124, 20)
        Me.chkInst.TabIndex = 2
        Me.chkInst.Text = "Instruments"
        '
        'chkEvents
        '
        Me.chkEvents.UseVisualStyleBackColor = True
        Me.chkEvents.Location = New System.Drawing.Point(12, 94)
        Me.chkEvents.Name = "chkEvents"
        Me.chkEvents.Size = New System.Drawing.Size(124, 20)
        Me.chkEvents.TabIndex = 3
        Me.chkEvents.Text = "Event logs"
        '
        'chkLegal
        '
        Me.chkLegal.UseVisualStyleBackColor = True
        Me.chkLegal.Location = New System.Drawing.Point(12, 118)
        Me.chkLegal.Name = "chkLegal"
        Me.chkLegal.Size = New System.Drawing.Size(124, 20)
        Me.chkLegal.TabIndex = 4
        Me.chkLegal.Text = "Legals"
        '
        'chkGovtLots
        '
        Me.chkGovtLots.UseVisualStyleBackColor = True
        Me.chkGovtLots.Location = New System.Drawing.Point(140, 22)
        Me.chkGovtLots.Name = "chkGovtLots"
        Me.chkGovtLots.Size = New System.Drawing.Size(124, 20)
        Me.chkGovtLots.TabIndex = 5
        Me.chkGovtLots.Text = "Government lots"
        '
        'chkSubdiv
        '
        Me.chkSubdiv.UseVisualStyleBackColor = True
        Me.chkSubdiv.Location = New System.Drawing.Point(140, 46)
        Me.chkSubdiv.Name = "chkSubdiv"
        Me.chkSubdiv.Size = New System.Drawing.Size(124, 20)
        Me.chkSubdiv.TabIndex = 6
        Me.chkSubdiv.Text = "Subdivisions"
        '
        'chkCust
        '
        Me.chkCust.UseVisualStyleBackColor = True
        Me.chkCust.Location = New System.Drawing.Point(140, 70)
        Me.chkCust.Name = "chkCust"
        Me.chkCust.Size = New System.Drawing.Size(124, 20)
        Me.chkCust.TabIndex = 7
        Me.chkCust.Text = "Customers"
        '
        'chkNames
        '
        Me.chkNames.UseVisualStyleBackColor = True
        Me.chkNames.Location = New System.Drawing.Point(140, 94)
        Me.chkNames.Name = "chkNames"
        Me.chkNames.Size = New System.Drawing.Size(124, 20)
        Me.chkNames.TabIndex = 8
        Me.chkNames.Text = "Parties"
        '
        'chkPartyAddress
        '
        Me.chkPartyAddress.UseVisualStyleBackColor = True
        Me.chkPartyAddress.Location = New System.Drawing.Point(140, 118)
        Me.chkPartyAddress.Name = "chkPartyAddress"
        Me.chkPartyAddress.Size = New System.Drawing.Size(124, 20)
        Me.chkPartyAddress.TabIndex = 9
        Me.chkPartyAddress.Text = "Party addresses"
        '
        'chkRelated
        '
        Me.chkRelated.UseVisualStyleBackColor = True
        Me.chkRelated.Location = New System.Drawing.Point(268, 22)
        Me.chkRelated.Name = "chkRelated"
        Me.chkRelated.Size = New System.Drawing.Size(124, 20)
        Me.chkRelated.TabIndex = 10
        Me.chkRelated.Text = "Related documents"
        '
        'chkParcel
        '
        Me.chkParcel.UseVisualStyleBackColor = True
        Me.chkParcel.Location = New System.Drawing.Point(268, 46)
        Me.chkParcel.Name = "chkParcel"
        Me.chkParcel.Size = New System.Drawing.Size(124, 20)
        Me.chkParcel.TabIndex = 11
        Me.chkParcel.Text = "Assessor numbers"
        '
        'chkQA
        '
        Me.chkQA.UseVisualStyleBackColor = True
        Me.chkQA.Location = New System.Drawing.Point(268, 70)
        Me.chkQA.Name = "chkQA"
        Me.chkQA.Size = New System.Drawing.Size(124, 20)
        Me.chkQA.TabIndex = 12
        Me.chkQA.Text = "QA"
        '
        'gbImageOptions
        '
        Me.gbImageOptions.Controls.Add(Me.radCopy)
        Me.gbImageOptions.Controls.Add(Me.radCopySkip)
        Me.gbImageOptions.Controls.Add(Me.radMove)
        Me.gbImageOptions.Controls.Add(Me.chkSearch)
        Me.gbImageOptions.Location = New System.Drawing.Point(418, 272)
        Me.gbImageOptions.Name = "gbImageOptions"
        Me.gbImageOptions.Size = New System.Drawing.Size(194, 150)
        Me.gbImageOptions.TabIndex = 3
        Me.gbImageOptions.TabStop = False
        Me.gbImageOptions.Text = "Images"
        '
        'radCopy
        '
        Me.radCopy.Checked = True
        Me.radCopy.TabStop = True
        Me.radCopy.UseVisualStyleBackColor = True
        Me.radCopy.Location = New System.Drawing.Point(12, 22)
        Me.radCopy.Name = "radCopy"
        Me.radCopy.Size = New System.Drawing.Size(170, 20)
        Me.radCopy.TabIndex = 0
        Me.radCopy.Text = "Copy"
        '
        'radCopySkip
        '
        Me.radCopySkip.UseVisualStyleBackColor = True
        Me.radCopySkip.Location = New System.Drawing.Point(12, 46)
        Me.radCopySkip.Name = "radCopySkip"
        Me.radCopySkip.Size = New System.Drawing.Size(170, 20)
        Me.radCopySkip.TabIndex = 1
        Me.radCopySkip.Text = "Copy, skip existing"
        '
        'radMove
        '
        Me.radMove.UseVisualStyleBackColor = True
        Me.radMove.Location = New System.Drawing.Point(12, 70)
        Me.radMove.Name = "radMove"
        Me.radMove.Size = New System.Drawing.Size(170, 20)
        Me.radMove.TabIndex = 2
        Me.radMove.Text = "Move"
        '
        'chkSearch
        '
        Me.chkSearch.UseVisualStyleBackColor = True
        Me.chkSearch.Location = New System.Drawing.Point(12, 100)
        Me.chkSearch.Name = "chkSearch"
        Me.chkSearch.Size = New System.Drawing.Size(170, 20)
        Me.chkSearch.TabIndex = 3
        Me.chkSearch.Text = "Search subfolders"
        '
        'lblStatus
        '
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStatus.Location = New System.Drawing.Point(12, 430)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(600, 23)
        Me.lblStatus.TabIndex = 4
        Me.lblStatus.Text = ""
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(12, 470)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.TabIndex = 5
        Me.lblVersion.Text = "Version"
        '
        'btnConvert
        '
        Me.btnConvert.UseVisualStyleBackColor = True
        Me.btnConvert.Location = New System.Drawing.Point(512, 464)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(100, 28)
        Me.btnConvert.TabIndex = 6
        Me.btnConvert.Text = "Convert"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 504)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.gbImageOptions)
        Me.Controls.Add(Me.grpAreas)
        Me.Controls.Add(Me.grpDest)
        Me.Controls.Add(Me.grpSource)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AlteVan"
        Me.grpSource.ResumeLayout(False)
        Me.grpSource.PerformLayout()
        Me.grpDest.ResumeLayout(False)
        Me.grpDest.PerformLayout()
        Me.grpAreas.ResumeLayout(False)
        Me.grpAreas.PerformLayout()
        Me.gbImageOptions.ResumeLayout(False)
        Me.gbImageOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base form is disposed even if disposing the components throws.
        Try
            ' When disposing is False the call comes from the finalizer, and other managed objects
            ' must not be touched, so components is released only on the True path.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Form disposes the controls in its Controls collection, which reaches the
            ' group boxes and every control added to them.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
