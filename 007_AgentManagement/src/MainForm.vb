' Holds the declarations for a Windows Forms main window that implements IMainView. It declares
' the designer controls for several areas: network scan ranges and options, troubleshooting of
' logs, queue and archive, the language menu, communication and proxy settings, and SNMPv3
' credentials. It also declares private state fields that the rest of the partial class uses.
' Because the controls are declared WithEvents, any Handles clause elsewhere in the class stays
' bound to whichever control instance is currently stored in the field. Two progress fields are
' Shared, so every instance of the form sees one copy of them.
Imports DalmeBex.DCA
Imports DalmeBex.DCA.Common
Imports DalmeBex.DCA.GUI
Imports DalmeBex.DCA.GUI.GUIImages
Imports DalmeBex.Common.Windows.Controls
Imports DalmeBex.Common
Imports DalmeBex.Common.Net
Imports DalmeBex.DCA.Helpers
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainForm
#Region "Declarations"
    Inherits Form
    Implements IMainView
    ''' <summary>
    ''' Reassigning a WithEvents field detaches Handles-bound handlers from the old control and
    ''' attaches them to the new one, so replacing a control keeps its handlers wired.
    ''' </summary>
    Friend WithEvents pnlNetwork As System.Windows.Forms.Panel
    Friend WithEvents gbNetworkTransmissionOptions As System.Windows.Forms.GroupBox
    Friend WithEvents gbNetworkScanOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkNetworkNetworkScan As System.Windows.Forms.CheckBox
    Friend WithEvents chkNetworkLocalScan As System.Windows.Forms.CheckBox
    Friend WithEvents chkNetworkRapidScan As System.Windows.Forms.CheckBox
    Friend WithEvents chkNetworkBroadcast As System.Windows.Forms.CheckBox
    Friend WithEvents gbNetworkRange As System.Windows.Forms.GroupBox
    Friend WithEvents bNetworkClear As System.Windows.Forms.Button
    Friend WithEvents rdoNetworkDefault As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rdoNetworkIPRange As System.Windows.Forms.RadioButton
    Friend WithEvents txtNetworkIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents bNetworkExportList As System.Windows.Forms.Button
    Friend WithEvents rdoNetworkHostname As System.Windows.Forms.RadioButton
    Friend WithEvents rdoNetworkIPAddress As System.Windows.Forms.RadioButton
    Friend WithEvents lstNetworkIPRanges As System.Windows.Forms.ListBox
    Friend WithEvents txtNetworkFirstIP As System.Windows.Forms.TextBox
    Friend WithEvents ToLabel As System.Windows.Forms.Label
    Friend WithEvents bNetworkImportList As System.Windows.Forms.Button
    Friend WithEvents txtNetworkSecondIP As System.Windows.Forms.TextBox
    Friend WithEvents txtNetworkHostname As System.Windows.Forms.TextBox
    Friend WithEvents bNetworkAdd As System.Windows.Forms.Button
    Friend WithEvents lblNetworkScanList As System.Windows.Forms.Label
    Friend WithEvents bNetworkExclude As System.Windows.Forms.Button
    Friend WithEvents bNetworkRemoveIP As System.Windows.Forms.Button
    Friend WithEvents tpTroubleshooting As System.Windows.Forms.TabPage
    Friend WithEvents pnlTroubleshooting As System.Windows.Forms.Panel
    Friend WithEvents bTroubleshootingOpenLogFolder As System.Windows.Forms.Button
    Friend WithEvents dtpTroubleshootingOpenLogDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblTroubleshootingOpenLogDate As System.Windows.Forms.Label
    Friend WithEvents lblTroubleshootingFilesInQueue As System.Windows.Forms.Label
    Friend WithEvents lblTroubleshootingFilesInArchive As System.Windows.Forms.Label
    Friend WithEvents bTroubleshootingOpenQueue As System.Windows.Forms.Button
    Friend WithEvents bTroubleshootingOpenArchiveFolder As System.Windows.Forms.Button
    Friend WithEvents lblTroubleshootingFilesInArchiveTitle As System.Windows.Forms.Label
    Friend WithEvents lblTroubleshootingFilesInQueueTitle As System.Windows.Forms.Label
    Friend WithEvents mnuOptionsLanguage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLanguageWindowsDefault As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDummyLang As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tscbLanguage As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents networkTransmissionControl As NetworkScanControl
    Friend WithEvents cboNetworkDevice As System.Windows.Forms.ComboBox
    Friend WithEvents chkCommunicationSemaphore As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents pxyMain As ProxySettingsControl
    Friend WithEvents lblCommunicationUsingURL As System.Windows.Forms.Label
    Friend WithEvents lblCommunicationWSDiscoveryTimeout As System.Windows.Forms.Label
    Friend WithEvents lblCommunicationWSDiscoveryMilliseconds As System.Windows.Forms.Label
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal that the control keeps between its Minimum and Maximum, so
    ''' code that reads it needs a conversion wherever an integer timeout is expected.
    ''' </summary>
    Friend WithEvents nudCommunicationWSDiscoveryTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents fvTroubleshooting As FileViewer
    Friend WithEvents pnlPushCredentials As System.Windows.Forms.Panel
    Friend WithEvents lblAdvancedRecomThreadsVal As System.Windows.Forms.Label
    Friend WithEvents lblAdvancedRecomThreads As System.Windows.Forms.Label
    ''' <summary>
    ''' This is also a Decimal-valued NumericUpDown. Any integer day count taken from it must be
    ''' converted explicitly.
    ''' </summary>
    Friend WithEvents nudTroubleshootingArchiveKeep As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTroubleshootingArchiveDays As System.Windows.Forms.Label
    Friend WithEvents lblTroubleshootingArchiveKeep As System.Windows.Forms.Label
    Friend WithEvents lblTroubleshootingForever As System.Windows.Forms.Label
    Friend WithEvents nudTroubleshootingLogKeep As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTroubleshootingLogDays As System.Windows.Forms.Label
    Friend WithEvents lblTroubleshootingLogKeep As System.Windows.Forms.Label
    Friend WithEvents chkNetworkPJL As System.Windows.Forms.CheckBox
    Friend WithEvents mnuHelpEULA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlAdvancedCommunityWarn As System.Windows.Forms.Panel
    Friend WithEvents lblAdvancedCommunityWarn As System.Windows.Forms.Label
    Friend WithEvents lnkAdvancedCommunityFix As System.Windows.Forms.LinkLabel
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler can update controls such
    ''' as lblTransProgress directly without marshalling.
    ''' </summary>
    Friend WithEvents tmrTransmissionWatcher As System.Windows.Forms.Timer
    Friend WithEvents lblTransProgress As System.Windows.Forms.Label
    Friend WithEvents chkCommunicationRemoteConfig As System.Windows.Forms.CheckBox
    Friend WithEvents gbAdvancedSNMP3 As System.Windows.Forms.GroupBox
    Friend WithEvents cboAdvancedSNMP3PrivProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents cboAdvancedSNMP3AuthProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents txtAdvancedSNMP3PrivPass As System.Windows.Forms.TextBox
    Friend WithEvents txtAdvancedSNMP3AuthUser As System.Windows.Forms.TextBox
    Friend WithEvents lblAdvancedSNMP3PrivPass As System.Windows.Forms.Label
    Friend WithEvents lblAdvancedSNMP3AuthUser As System.Windows.Forms.Label
    Friend WithEvents lblAdvancedSNMP3PrivProtocol As System.Windows.Forms.Label
    Friend WithEvents lblAdvancedSNMP3AuthProtocol As System.Windows.Forms.Label
    Friend WithEvents chkAdvancedSNMP3Enabled As System.Windows.Forms.CheckBox
    Friend WithEvents txtAdvancedSNMP3AuthPass As System.Windows.Forms.TextBox
    Friend WithEvents lblAdvancedSNMP3AuthPass As System.Windows.Forms.Label
    Friend WithEvents txtAdvancedSNMP3Context As System.Windows.Forms.TextBox
    Friend WithEvents lblAdvancedSNMP3Context As System.Windows.Forms.Label
    ''' <summary>
    ''' Dictionary.Add throws ArgumentException on a duplicate key, so filling this map twice with
    ''' the same keys fails unless it is cleared or recreated first.
    ''' </summary>
    Private _cultureNames As Dictionary(Of String, String)
    ''' <summary>
    ''' Control does not override Equals, so this dictionary matches keys by reference. Each control
    ''' instance gets exactly one entry, even when two controls share a name or text.
    ''' </summary>
    Private _toolTipTexts As Dictionary(Of Control, String)
    Private _stringList As List(Of String)
    Private _titleText As String
    Private _serviceMenu As ContextMenuStrip
    Private _contextMenuSecond As ContextMenuStrip
    Private _contextMenuThird As ContextMenuStrip
    ''' <summary>
    ''' A BackgroundWorker runs DoWork on a thread-pool thread. When RunWorkerAsync is called from
    ''' the UI thread, ProgressChanged and RunWorkerCompleted come back on that thread, so control
    ''' updates belong in those handlers rather than in DoWork.
    ''' </summary>
    Private _backgroundWorker As BackgroundWorker
    ''' <summary>
    ''' Color is a structure, so until it is assigned this field holds Color.Empty and IsEmpty
    ''' returns True.
    ''' </summary>
    Private _fadeColor As Color
    ''' <summary>
    ''' Because this field is Shared, it outlives any single form instance, and every instance reads
    ''' and writes the same value. It can also be reached from Shared members that have no form
    ''' reference.
    ''' </summary>
    Private Shared _progressValue As Decimal
    Private Shared _progressText As String
    ''' <summary>
    ''' This flag and the two flags after it start as False, because Boolean fields default to False
    ''' in Visual Basic.
    ''' </summary>
    Private _scanActive As Boolean
    Private _isLoading As Boolean
    Private _followLogDate As Boolean
    Private _toolTip As ToolTip
    ''' <summary>
    ''' ServiceControllerStatus defines Stopped as 1, so this field's default value of 0 matches no
    ''' named status until something assigns it.
    ''' </summary>
    Private _serviceStatus As System.ServiceProcess.ServiceControllerStatus
#End Region

End Class
