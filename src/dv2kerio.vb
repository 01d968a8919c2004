' Declares a main window class that holds its controls, two background workers and the shared
' state used while scanning and migrating. The form carries the state as fields: public DataTables
' and flags that other code can read, and private configuration strings, tables and DataSets. It
' also imports Windows INI-file functions and two DvApi32 exports for writing items to files. The
' constructor must run InitializeComponent before any control is used, and Dispose releases the
' designer's component container before handing off to the base form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class dv2kerio
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each WithEvents field wires its Handles-clause event handlers when it is assigned, so these
    ''' controls raise nothing until InitializeComponent has set them.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox202 As System.Windows.Forms.GroupBox
    Friend WithEvents Label222 As System.Windows.Forms.Label
    Friend WithEvents Label221 As System.Windows.Forms.Label
    Friend WithEvents TextBox222 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox201 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox215 As System.Windows.Forms.TextBox
    Friend WithEvents Label211 As System.Windows.Forms.Label
    Friend WithEvents TextBox214 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox213 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox212 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox211 As System.Windows.Forms.TextBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Button202 As System.Windows.Forms.Button
    Friend WithEvents Button103 As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Button201 As System.Windows.Forms.Button
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents Button101 As System.Windows.Forms.Button
    Friend WithEvents Label113 As System.Windows.Forms.Label
    Friend WithEvents Label112 As System.Windows.Forms.Label
    Friend WithEvents Label111 As System.Windows.Forms.Label
    Friend WithEvents Label501 As System.Windows.Forms.Label
    Friend WithEvents RichTextBox501 As System.Windows.Forms.RichTextBox
    Friend WithEvents CheckBox231 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox232 As System.Windows.Forms.CheckBox
    Friend WithEvents Button502 As System.Windows.Forms.Button
    Friend WithEvents Button104 As System.Windows.Forms.Button
    Friend WithEvents DataGridView301 As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Button403 As System.Windows.Forms.Button
    Friend WithEvents Button402 As System.Windows.Forms.Button
    Friend WithEvents Button401 As System.Windows.Forms.Button
    Friend WithEvents Button404 As System.Windows.Forms.Button
    Friend WithEvents DataGridView401 As System.Windows.Forms.DataGridView
    Friend WithEvents Button304 As System.Windows.Forms.Button
    Friend WithEvents ComboBox302 As System.Windows.Forms.ComboBox
    Friend WithEvents Label301 As System.Windows.Forms.Label
    Friend WithEvents Button303 As System.Windows.Forms.Button
    Friend WithEvents Button302 As System.Windows.Forms.Button
    Friend WithEvents Button301 As System.Windows.Forms.Button
    Friend WithEvents Label223 As System.Windows.Forms.Label
    Friend WithEvents TextBox221 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox233 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Within this class, an expression naming DataSet means this field. A type context such as As
    ''' New DataSet still resolves to System.Data.DataSet.
    ''' </summary>
    Friend WithEvents DataSet As System.Data.DataSet
    Friend WithEvents GroupBox204 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox242 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox241 As System.Windows.Forms.CheckBox
    Friend WithEvents Button102 As System.Windows.Forms.Button
    Friend WithEvents Label502 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar501 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label503 As System.Windows.Forms.Label
    Friend WithEvents Label212 As System.Windows.Forms.Label
    Friend WithEvents GroupBox203 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CheckBox234 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox235 As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Button501 As System.Windows.Forms.Button
    Friend WithEvents ComboBox221 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox301 As System.Windows.Forms.ComboBox
    Friend WithEvents Label401 As System.Windows.Forms.Label
    Friend WithEvents Label114 As System.Windows.Forms.Label
    Friend WithEvents CheckBox236 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Grid column fields: checkbox columns hold Boolean cell values, and the button column raises
    ''' the grid's CellContentClick event rather than a Click of its own.
    ''' </summary>
    Friend WithEvents Nr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents User As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UserID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Inbox As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Out As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Contact As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Calendar As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Tasks As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Drafts As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents UserDef As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Zuordnen As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents CheckBox237 As System.Windows.Forms.CheckBox
    Friend WithEvents Button203 As System.Windows.Forms.Button
    Friend WithEvents Archive As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Showname As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Import As System.Windows.Forms.DataGridViewCheckBoxColumn
    ''' <summary>
    ''' Both workers are created when the field initializers run, before the constructor body. Their
    ''' WithEvents handlers are therefore attached before any RunWorkerAsync call can happen.
    ''' </summary>
    Private WithEvents bgwScan As New System.ComponentModel.BackgroundWorker
    Private WithEvents bgwMigrate As New System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Public so other forms and modules can read or set them. The integers start at 0 and the
    ''' strings start at Nothing.
    ''' </summary>
    Public dvAuthStr As String
    Public dvUsername As String
    Public dvPassword As String
    Public GesamtUser As Integer
    Public GesamtUserDel As Integer
    Public GesamtObj As Integer
    Public NextGen As Boolean = False
    Public Tester As Boolean = False
    Public Click_n_Run As Boolean = False
    Public ReadManual As Boolean = False
    Public Debug As Boolean = False
    ''' <summary>
    ''' The name passed to each DataTable constructor becomes its TableName. It must be unique
    ''' within any DataSet the table joins, and it is the element name used when the table is
    ''' written as XML.
    ''' </summary>
    Public dtUser As New DataTable("User")
    Public dtDomain As New DataTable("Domain")
    Public dtKerioUser As New DataTable("KerioUser")
    Public dtTemplates As New DataTable("Templates")
    Public dsFooterCfg As New DataSet
    Public dtDomFooter As New DataTable("DomFooter")
    Public dtUserVars As New DataTable("UserVars")
    Public dtFooter As New DataTable("Footer")
    ''' <summary>
    ''' Class-level Dim makes these Private. All eight strings start as Nothing, so code reading
    ''' them must handle that before a value is loaded.
    ''' </summary>
    Dim INIFile, DvRoot, KerioPrg, KerioMail, KerioDomain, Scanwahl, FehlerInfo, FilterInfo As String
    Dim ClientAuth As Boolean = True
    Dim GlobalPublic As Boolean = False
    Dim CfgInStore As Boolean = False
    Dim Filter As Boolean = True
    Dim iCal As Boolean = False
    ''' <summary>
    ''' One License instance is created per form instance, as a field initializer.
    ''' </summary>
    Dim LicActivate As New License
    Dim dsDvCfg As New DataSet
    Dim dtGrab As New DataTable("Grab")
    Dim dtAlias As New DataTable("Alias")
    Dim dtVerteil As New DataTable("Verteil")
    Dim dtSMTPRelay As New DataTable("SMTPRelay")
    Dim dtSMTPSender As New DataTable("SMTPSender")
    Dim dtScanjob As New DataTable("Scanjob")
    Dim dtArchive As New DataTable("Archive")
    Dim dtFolder As New DataTable("dvFolder")
    Dim dtMigrate As New DataTable("Migration")
    Dim dtMailTemp As New DataTable("TempMail")
    ''' <summary>
    ''' Win32 ANSI call. lpReturnedString must already hold at least nSize characters, for example
    ''' Space(255) with nSize 255. The result is the number of characters copied, not counting the
    ''' terminator, so the caller trims the buffer to that length. lpDefault is copied when the key
    ''' is absent.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Returns nonzero on success. Passing Nothing as lpString deletes the key, and Nothing as
    ''' lpKeyName deletes the whole section.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Passes a DvApi32 mail item and a target file name to the native library and returns its Long
    ''' result unchanged.
    ''' </summary>
    Private Declare Function DVEmlFromMailItem Lib "DvApi32" (ByVal oMailItem As DvApi32.MailItem, _
      ByVal strFileName As String) As Long
    ''' <summary>
    ''' Same calling pattern as the export above, taking the item and a target path.
    ''' </summary>
    Private Declare Function DVVCalendarFromCalendarItem Lib "DvApi32" (ByVal oMailItem As DvApi32.MailItem, _
       ByVal Path As String) As Long

    ''' <summary>
    ''' InitializeComponent has to come first. Until it runs, every control field above is Nothing
    ''' and its event handlers are not attached.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes base disposal run even if releasing the component container
        ' throws.
        Try
            ' Managed components are released only when called through Dispose. On the finalizer
            ' path (disposing False) they are left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
