Imports System.Data.SqlClient
Imports System.IO
Imports Docupro.Core.Storage
Imports DocuPro.LegalUtil.ACCESSCommands

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents grpSource As System.Windows.Forms.GroupBox
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents txtSrcData As System.Windows.Forms.TextBox
    Friend WithEvents btnLog As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSrcBrowse As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents grpDest As System.Windows.Forms.GroupBox
    Friend WithEvents txtDestDatabase As System.Windows.Forms.TextBox
    Friend WithEvents cboDepartments As System.Windows.Forms.ComboBox
    Friend WithEvents txtDestSql As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents linkSaveSettings As System.Windows.Forms.LinkLabel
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
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents txtSrcImages As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnImageBrowse As System.Windows.Forms.Button
    Friend WithEvents chkSearch As System.Windows.Forms.CheckBox
    Friend WithEvents gbImageOptions As System.Windows.Forms.GroupBox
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
    Const VFP_OLEDB_CONSTR As String = "Provider=vfpoledb;Data Source=C:\MyDataDirectory\;Collating Sequence=general;"

    '----------------------------------------------------------------------------------------------------
    ';Hold state in the form
    Dim mLogFile As FileStream
    ''' <summary>
    ''' Writes through mLogFile, so it must be flushed or closed before that stream is closed.
    ''' </summary>
    Dim mLogWriter As StreamWriter
    Dim mWarning As Boolean

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base form is disposed even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
