Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Security.Cryptography.MD5
Imports System.Net.Dns
Imports System.Net.Sockets
Imports System.Management
Imports Microsoft.Win32

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class QueryAnalytics
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent must run first, because every WithEvents control field stays Nothing
    ''' until it does.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base form is always disposed, even if disposing the component
        ' container throws.
        Try
            ' Components are released only on an explicit Dispose, never from a finalizer run.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents RichTextBox2 As System.Windows.Forms.RichTextBox
    Friend WithEvents CmdQAAll As System.Windows.Forms.Button
    Friend WithEvents CmdConnect As System.Windows.Forms.Button
    Friend WithEvents CboDatabase As System.Windows.Forms.ComboBox
    Friend WithEvents TxtLineNumber As System.Windows.Forms.TextBox
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents DG_TableNames As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents DG_Indexes As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents DG_Columns As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents DG_Variables As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents DG_Relations As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ChkboxRules As System.Windows.Forms.CheckBox
    Friend WithEvents ChkBoxPermissions As System.Windows.Forms.CheckBox
    Friend WithEvents ChkboxRelations As System.Windows.Forms.CheckBox
    Friend WithEvents ChkBoxScans As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ChkBoxUpdates As System.Windows.Forms.CheckBox
    Friend WithEvents CmdClearErrors As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CboServer As System.Windows.Forms.ComboBox
    Friend WithEvents cmdAddServer As System.Windows.Forms.Button
    Friend WithEvents CmdDropServer As System.Windows.Forms.Button

    Private cn As System.Data.SqlClient.SqlConnection
    ''' <summary>
    ''' VB array bounds are upper indexes, so this holds 251 rows (0 to 250) by 3 columns (0 to 2);
    ''' writing row 251 throws IndexOutOfRangeException.
    ''' </summary>
    Dim Table_Names_Array(250, 2) As String ' temp fix for servers with large databases
    Dim Table_Names_GridArray(50) As String  ' Array contains the list of tables in the data base for drop lists
    ''' <summary>
    ''' This holds 501 rows by 4 columns, indexes 0 to 500 and 0 to 3.
    ''' </summary>
    Dim Indexed_Columns_Array(500, 3) As String ' Array contains the columns that are indexed
    ' might need to increase this array for complicated joins
    Dim Columns_Array(5000, 3) As String ' temp fix for servers with large databases
    ''' <summary>
    ''' This holds 501 rows by 3 columns.
    ''' </summary>
    Dim Variable_Array(500, 2) As String  ' Array contains variables
    ''' <summary>
    ''' This holds 101 rows by 4 columns.
    ''' </summary>
    Dim TableScan_Array(100, 3) As String
    ''' <summary>
    ''' An Int16 counter tops out at 32767, and VB raises OverflowException past that.
    ''' </summary>
    Dim ScanCount As Int16
    Dim MarkedTextBox As String
    Dim ScanText As String
    Dim Cleantext As String ' this variable will hold the string minus all remarks and quotes
    Dim PlanCode As String
    ''' <summary>
    ''' With no As clause, each element is an Object rather than a String.
    ''' </summary>
    Dim Joined_Columns_Array(250, 2) ' Array contains the relationships between the joined tables 
    Dim RelationCount As Integer ' counter for number or relationships
    ''' <summary>
    ''' An Int16 can reach 32767, which covers every row index of the 5001-row column array.
    ''' </summary>
    Dim Colcnt As Int16 ' this is a counter for the columns array
    ''' <summary>
    ''' The rules, settings, scan and statement tables are Nothing until assigned. Only dtv and dtc
    ''' are created with the form.
    ''' </summary>
    Dim dtr As System.Data.DataTable ' this is the rules table
    Dim dt As System.Data.DataTable ' this is the server settings table
    Dim dtx As System.Data.DataTable ' this is the table scan table
    Dim dtTextBox As System.Data.DataTable  ' holds the whole statement with remarks and quotes 
    Dim ErrorCounter As Integer
    Dim rsv_Word_Offset As Integer
    Dim NoProcessFlag As Boolean
    Dim TableName As String
    Dim NewStart As Integer
    Dim CurrentText As String
    Dim VariableCnt As Int16
    Dim dtv As New System.Data.DataTable   'holds the variables
    Dim IdxRecCount As Integer
    Dim ColRecCount As Integer
    Dim dtc As New System.Data.DataTable   ' holds the columns
    Dim UsedTableListing As String
    Dim UsedIndexListing As String
    Dim prevgrid As String
    Dim SaveDeclares As String
    Dim DropDeadDate As Date
    Dim PrevLine As Integer
    Dim PrevIndex As Integer
    Dim blnStartServers As Boolean
    Private m_strComputerName As String
    Private m_strManufacturer As String
    Private m_StrModel As String
    Private m_strOSName As String
    Private m_strOSVersion As String
    Private m_strSystemType As String
    Private m_strTPM As String
    Private m_strWindowsDir As String
    Private m_strSer As String
    Private m_strCPUType As String
    Private m_strCPUCount As String
    Private m_strUserName As String
    Private m_strNumProcessors As String
    Private strUserkey As String
    Private strMastKey As String
    Private strKeyIntarray As String
    Private values As ArrayList

    Private KeyYear As String
    Private KeyMonth As String
    Private KeyDay As String
    Private KeyTime As String
End Class
