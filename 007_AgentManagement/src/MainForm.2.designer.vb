Partial Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.tcMain = New System.Windows.Forms.TabControl
        Me.tpStatus = New System.Windows.Forms.TabPage
        Me.pnlStatus = New System.Windows.Forms.Panel
        Me.gbStatusServer = New System.Windows.Forms.GroupBox
        Me.pbStatusQueue = New System.Windows.Forms.PictureBox
        Me.lblStatusQueue = New System.Windows.Forms.Label
        Me.lblStatusServerComm = New System.Windows.Forms.Label
        Me.pbStatusServerComm = New System.Windows.Forms.PictureBox
        Me.gbStatusSummary = New System.Windows.Forms.GroupBox
        Me.tvStatusSummary = New System.Windows.Forms.TreeView
        Me.gbStatusService = New System.Windows.Forms.GroupBox
        Me.lblTransProgress = New System.Windows.Forms.Label
        Me.lblStatusScanProgress = New System.Windows.Forms.Label
        Me.pbStatusDCARunning = New System.Windows.Forms.PictureBox
        Me.pbStatusDCAInstalled = New System.Windows.Forms.PictureBox
        Me.lblStatusDCARunning = New System.Windows.Forms.Label
        Me.bDCAStatus = New System.Windows.Forms.Button
        Me.lblStatusDCAInstalled = New System.Windows.Forms.Label
        Me.lblDCAStatusDescr = New System.Windows.Forms.Label
        Me.tpCommunication = New System.Windows.Forms.TabPage
        Me.pnlCommunication = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.pxyMain = New ProxySettingsControl
        Me.gbCommunicationSettings = New System.Windows.Forms.GroupBox
        Me.lblCommunicationWSDiscoveryTimeout = New System.Windows.Forms.Label
        Me.lblCommunicationWSDiscoveryMilliseconds = New System.Windows.Forms.Label
        Me.nudCommunicationWSDiscoveryTimeout = New System.Windows.Forms.NumericUpDown
        Me.chkCommunicationSemaphore = New System.Windows.Forms.CheckBox
        Me.lblCommunicationWSTimeout = New System.Windows.Forms.Label
        Me.lblCommunicationWSSeconds = New System.Windows.Forms.Label
        Me.nudCommunicationWSTimeout = New System.Windows.Forms.NumericUpDown
        Me.gbCommunicationMethod = New System.Windows.Forms.GroupBox
        Me.txtCommunicationServer = New System.Windows.Forms.TextBox
        Me.lblCommunicationUsingURL = New System.Windows.Forms.Label
        Me.lblCommunicationUsingURLLabel = New System.Windows.Forms.Label
        Me.pbCommunicationStatus = New System.Windows.Forms.PictureBox
        Me.bCommunicationTest = New System.Windows.Forms.Button
        Me.lblCommunicationServer = New System.Windows.Forms.Label
        Me.tpScan = New System.Windows.Forms.TabPage
        Me.pcScan = New ProfileControl
        Me.tcScan = New System.Windows.Forms.TabControl
        Me.tpScanGeneral = New System.Windows.Forms.TabPage
        Me.pnlNetwork = New System.Windows.Forms.Panel
        Me.gbNetworkTransmissionOptions = New System.Windows.Forms.GroupBox
        Me.networkTransmissionControl = New NetworkScanControl
        Me.gbNetworkScanOptions = New System.Windows.Forms.GroupBox
        Me.chkNetworkPJL = New System.Windows.Forms.CheckBox
        Me.chkNetworkNetworkScan = New System.Windows.Forms.CheckBox
        Me.chkNetworkLocalScan = New System.Windows.Forms.CheckBox
        Me.chkNetworkRapidScan = New System.Windows.Forms.CheckBox
        Me.chkNetworkBroadcast = New System.Windows.Forms.CheckBox
        Me.gbNetworkRange = New System.Windows.Forms.GroupBox
        Me.cboNetworkDevice = New System.Windows.Forms.ComboBox
        Me.bNetworkClear = New System.Windows.Forms.Button
        Me.rdoNetworkDefault = New System.Windows.Forms.RadioButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.rdoNetworkIPRange = New System.Windows.Forms.RadioButton
        Me.txtNetworkIPAddress = New System.Windows.Forms.TextBox
        Me.bNetworkExportList = New System.Windows.Forms.Button
        Me.rdoNetworkHostname = New System.Windows.Forms.RadioButton
        Me.rdoNetworkIPAddress = New System.Windows.Forms.RadioButton
        Me.lstNetworkIPRanges = New System.Windows.Forms.ListBox
        Me.txtNetworkFirstIP = New System.Windows.Forms.TextBox
        Me.ToLabel = New System.Windows.Forms.Label
        Me.bNetworkImportList = New System.Windows.Forms.Button
        Me.txtNetworkSecondIP = New System.Windows.Forms.TextBox
        Me.txtNetworkHostname = New System.Windows.Forms.TextBox
        Me.bNetworkAdd = New System.Windows.Forms.Button
        Me.lblNetworkScanList = New System.Windows.Forms.Label
        Me.bNetworkExclude = New System.Windows.Forms.Button
        Me.bNetworkRemoveIP = New System.Windows.Forms.Button
        Me.tpScanAdvanced = New System.Windows.Forms.TabPage
        Me.pnlAdvanced = New System.Windows.Forms.Panel
        Me.gbAdvancedSNMP3 = New System.Windows.Forms.GroupBox
        Me.txtAdvancedSNMP3Context = New System.Windows.Forms.TextBox
        Me.lblAdvancedSNMP3Context = New System.Windows.Forms.Label
        Me.txtAdvancedSNMP3AuthPass = New System.Windows.Forms.TextBox
        Me.lblAdvancedSNMP3AuthPass = New System.Windows.Forms.Label
        Me.chkAdvancedSNMP3Enabled = New System.Windows.Forms.CheckBox
        Me.cboAdvancedSNMP3PrivProtocol = New System.Windows.Forms.ComboBox
        Me.cboAdvancedSNMP3AuthProtocol = New System.Windows.Forms.ComboBox
        Me.txtAdvancedSNMP3PrivPass = New System.Windows.Forms.TextBox
        Me.txtAdvancedSNMP3AuthUser = New System.Windows.Forms.TextBox
        Me.lblAdvancedSNMP3PrivPass = New System.Windows.Forms.Label
        Me.lblAdvancedSNMP3AuthUser = New System.Windows.Forms.Label
        Me.lblAdvancedSNMP3PrivProtocol = New System.Windows.Forms.Label
        Me.lblAdvancedSNMP3AuthProtocol = New System.Windows.Forms.Label
        Me.gpAdvancedPrivacy = New System.Windows.Forms.GroupBox
        Me.chkAdvancedHostMask = New System.Windows.Forms.CheckBox
        Me.chkAdvancedMaskIP = New System.Windows.Forms.CheckBox
        Me.chkAdvancedPhoneMask = New System.Windows.Forms.CheckBox
        Me.gbAdvancedMisc = New System.Windows.Forms.GroupBox
        Me.lblAdvancedRecomThreadsVal = New System.Windows.Forms.Label
        Me.lblAdvancedRecomThreads = New System.Windows.Forms.Label
        Me.nudAdvancedWebTimeout = New System.Windows.Forms.NumericUpDown
        Me.lblAdvancedWebTimeout = New System.Windows.Forms.Label
        Me.nudAdvancedThreads = New System.Windows.Forms.NumericUpDown
        Me.lblAdvancedThreads = New System.Windows.Forms.Label
        Me.chkAdvancedMsgSvr = New System.Windows.Forms.CheckBox
        Me.chkAdvancedEnableSNMPTrap = New System.Windows.Forms.CheckBox
        Me.gbAdvancedFocusOptions = New System.Windows.Forms.GroupBox
        Me.pnlAdvancedFocusOptions = New System.Windows.Forms.Panel
        Me.txtAdvancedFocusInterval = New System.Windows.Forms.MaskedTextBox
        Me.lblAdvancedFullDiscoveryEvery = New System.Windows.Forms.Label
        Me.dudAdvancedFocusUnit = New System.Windows.Forms.DomainUpDown
        Me.chkAdvancedFocusScan = New System.Windows.Forms.CheckBox
        Me.gbAdvancedCommunityStrings = New System.Windows.Forms.GroupBox
        Me.pnlAdvancedCommunityWarn = New System.Windows.Forms.Panel
        Me.lblAdvancedCommunityWarn = New System.Windows.Forms.Label
        Me.lnkAdvancedCommunityFix = New System.Windows.Forms.LinkLabel
        Me.bAdvancedDown = New System.Windows.Forms.Button
        Me.bAdvancedRemove = New System.Windows.Forms.Button
        Me.bAdvancedUp = New System.Windows.Forms.Button
        Me.bAdvancedAdd = New System.Windows.Forms.Button
        Me.txtAdvancedCommunityString = New System.Windows.Forms.TextBox
        Me.lstAdvancedCommunityStrings = New System.Windows.Forms.ListBox
        Me.tpScanLocal = New System.Windows.Forms.TabPage
        Me.gbAdvancedLocalOptions = New System.Windows.Forms.GroupBox
        Me.pnlPushCredentials = New System.Windows.Forms.Panel
        Me.bScanLocalClearCreds = New System.Windows.Forms.Button
        Me.lblAdvancedCredTitle = New System.Windows.Forms.Label
        Me.lblAdvancedCredentials = New System.Windows.Forms.Label
        Me.bAdvancedCredChange = New System.Windows.Forms.Button
        Me.chkAdvancedEnablePush = New System.Windows.Forms.CheckBox
        Me.drcLocalRepeat = New DateRepeatControl
        Me.tpTroubleshooting = New System.Windows.Forms.TabPage
        Me.pnlTroubleshooting = New System.Windows.Forms.Panel
        Me.lblTroubleshootingForever = New System.Windows.Forms.Label
        Me.nudTroubleshootingLogKeep = New System.Windows.Forms.NumericUpDown
        Me.lblTroubleshootingLogDays = New System.Windows.Forms.Label
        Me.lblTroubleshootingLogKeep = New System.Windows.Forms.Label
        Me.nudTroubleshootingArchiveKeep = New System.Windows.Forms.NumericUpDown
        Me.lblTroubleshootingArchiveDays = New System.Windows.Forms.Label
        Me.lblTroubleshootingArchiveKeep = New System.Windows.Forms.Label
        Me.fvTroubleshooting = New FileViewer
        Me.dtpTroubleshootingOpenLogDate = New System.Windows.Forms.DateTimePicker
        Me.lblTroubleshootingOpenLogDate = New System.Windows.Forms.Label
        Me.lblTroubleshootingFilesInQueue = New System.Windows.Forms.Label
        Me.lblTroubleshootingFilesInQueueTitle = New System.Windows.Forms.Label
        Me.bTroubleshootingOpenLogFolder = New System.Windows.Forms.Button
        Me.lblTroubleshootingFilesInArchiveTitle = New System.Windows.Forms.Label
        Me.lblTroubleshootingFilesInArchive = New System.Windows.Forms.Label
        Me.bTroubleshootingOpenArchiveFolder = New System.Windows.Forms.Button
        Me.bTroubleshootingOpenQueue = New System.Windows.Forms.Button
        Me.mnuMain = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileSave = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileConfiguration = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileConfigBackup = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileConfigLoadBackup = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFileDummy = New System.Windows.Forms.ToolStripSeparator
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuToolsLocalAgent = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuToolsReactivateDCA = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOptionsLanguage = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuLanguageWindowsDefault = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDummyLang = New System.Windows.Forms.ToolStripSeparator
        Me.tscbLanguage = New System.Windows.Forms.ToolStripComboBox
        Me.mnuOptionsReadOnlyDD = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOptionsReadOnly = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOptionsReadonlyPassword = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpEULA = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpUpdates = New System.Windows.Forms.ToolStripMenuItem
        Me.tsMain = New System.Windows.Forms.ToolStrip
        Me.tsMainMsg = New System.Windows.Forms.ToolStripLabel
        Me.tsMainForceScan = New System.Windows.Forms.ToolStripButton
        Me.tsMainSave = New System.Windows.Forms.ToolStripButton
        Me.tsMainUnlock = New System.Windows.Forms.ToolStripButton
        Me.pnlSeparatorTop = New System.Windows.Forms.Panel
        Me.tmrServiceCheck = New System.Windows.Forms.Timer(Me._components)
        Me.tmrLabelFade = New System.Windows.Forms.Timer(Me._components)
        Me.tmrScanWatcher = New System.Windows.Forms.Timer(Me._components)
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.tmrTransmissionWatcher = New System.Windows.Forms.Timer(Me._components)
        Me.tcMain.SuspendLayout()
        Me.tpStatus.SuspendLayout()
        Me.pnlStatus.SuspendLayout()
        Me.gbStatusServer.SuspendLayout()
        CType(Me.pbStatusQueue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbStatusServerComm, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbStatusSummary.SuspendLayout()
        Me.gbStatusService.SuspendLayout()
        CType(Me.pbStatusDCARunning, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbStatusDCAInstalled, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpCommunication.SuspendLayout()
        Me.pnlCommunication.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbCommunicationSettings.SuspendLayout()
        CType(Me.nudCommunicationWSDiscoveryTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCommunicationWSTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCommunicationMethod.SuspendLayout()
        CType(Me.pbCommunicationStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpScan.SuspendLayout()
        Me.tcScan.SuspendLayout()
        Me.tpScanGeneral.SuspendLayout()
        Me.pnlNetwork.SuspendLayout()
        Me.gbNetworkTransmissionOptions.SuspendLayout()
        Me.gbNetworkScanOptions.SuspendLayout()
        Me.gbNetworkRange.SuspendLayout()
        Me.tpScanAdvanced.SuspendLayout()
        Me.pnlAdvanced.SuspendLayout()
        Me.gbAdvancedSNMP3.SuspendLayout()
        Me.gpAdvancedPrivacy.SuspendLayout()
        Me.gbAdvancedMisc.SuspendLayout()
        CType(Me.nudAdvancedWebTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAdvancedThreads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbAdvancedFocusOptions.SuspendLayout()
        Me.pnlAdvancedFocusOptions.SuspendLayout()
        Me.gbAdvancedCommunityStrings.SuspendLayout()
        Me.pnlAdvancedCommunityWarn.SuspendLayout()
        Me.tpScanLocal.SuspendLayout()
        Me.gbAdvancedLocalOptions.SuspendLayout()
        Me.pnlPushCredentials.SuspendLayout()
        Me.tpTroubleshooting.SuspendLayout()
        Me.pnlTroubleshooting.SuspendLayout()
        CType(Me.nudTroubleshootingLogKeep, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTroubleshootingArchiveKeep, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuMain.SuspendLayout()
        Me.tsMain.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcMain
        '
        Me.tcMain.Controls.Add(Me.tpStatus)
        Me.tcMain.Controls.Add(Me.tpCommunication)
        Me.tcMain.Controls.Add(Me.tpScan)
        Me.tcMain.Controls.Add(Me.tpTroubleshooting)
        resources.ApplyResources(Me.tcMain, "tcMain")
        Me.tcMain.Name = "tcMain"
        Me.tcMain.SelectedIndex = 0
        '
        'tpStatus
        '
        Me.tpStatus.BackColor = System.Drawing.SystemColors.Control
        Me.tpStatus.Controls.Add(Me.pnlStatus)
        resources.ApplyResources(Me.tpStatus, "tpStatus")
        Me.tpStatus.Name = "tpStatus"
        '
        'pnlStatus
        '
        Me.pnlStatus.Controls.Add(Me.gbStatusServer)
        Me.pnlStatus.Controls.Add(Me.gbStatusSummary)
        Me.pnlStatus.Controls.Add(Me.gbStatusService)
        resources.ApplyResources(Me.pnlStatus, "pnlStatus")
        Me.pnlStatus.Name = "pnlStatus"
        '
        'gbStatusServer
        '
        Me.gbStatusServer.Controls.Add(Me.pbStatusQueue)
        Me.gbStatusServer.Controls.Add(Me.lblStatusQueue)
        Me.gbStatusServer.Controls.Add(Me.lblStatusServerComm)
        Me.gbStatusServer.Controls.Add(Me.pbStatusServerComm)
        resources.ApplyResources(Me.gbStatusServer, "gbStatusServer")
        Me.gbStatusServer.Name = "gbStatusServer"
        Me.gbStatusServer.TabStop = False
        '
        'pbStatusQueue
        '
        resources.ApplyResources(Me.pbStatusQueue, "pbStatusQueue")
        Me.pbStatusQueue.Name = "pbStatusQueue"
        Me.pbStatusQueue.TabStop = False
        '
        'lblStatusQueue
        '
        resources.ApplyResources(Me.lblStatusQueue, "lblStatusQueue")
        Me.lblStatusQueue.Name = "lblStatusQueue"
        '
        'lblStatusServerComm
        '
        resources.ApplyResources(Me.lblStatusServerComm, "lblStatusServerComm")
        Me.lblStatusServerComm.Name = "lblStatusServerComm"
        '
        'pbStatusServerComm
        '
        resources.ApplyResources(Me.pbStatusServerComm, "pbStatusServerComm")
        Me.pbStatusServerComm.Name = "pbStatusServerComm"
        Me.pbStatusServerComm.TabStop = False
        '
        'gbStatusSummary
        '
        Me.gbStatusSummary.Controls.Add(Me.tvStatusSummary)
        resources.ApplyResources(Me.gbStatusSummary, "gbStatusSummary")
        Me.gbStatusSummary.Name = "gbStatusSummary"
        Me.gbStatusSummary.TabStop = False
        '
        'tvStatusSummary
        '
        resources.ApplyResources(Me.tvStatusSummary, "tvStatusSummary")
        Me.tvStatusSummary.Name = "tvStatusSummary"
        '
        'gbStatusService
        '
        Me.gbStatusService.Controls.Add(Me.lblTransProgress)
        Me.gbStatusService.Controls.Add(Me.lblStatusScanProgress)
        Me.gbStatusService.Controls.Add(Me.pbStatusDCARunning)
        Me.gbStatusService.Controls.Add(Me.pbStatusDCAInstalled)
        Me.gbStatusService.Controls.Add(Me.lblStatusDCARunning)
        Me.gbStatusService.Controls.Add(Me.bDCAStatus)
        Me.gbStatusService.Controls.Add(Me.lblStatusDCAInstalled)
        Me.gbStatusService.Controls.Add(Me.lblDCAStatusDescr)
        resources.ApplyResources(Me.gbStatusService, "gbStatusService")
        Me.gbStatusService.Name = "gbStatusService"
        Me.gbStatusService.TabStop = False
        '
        'lblTransProgress
        '
        resources.ApplyResources(Me.lblTransProgress, "lblTransProgress")
        Me.lblTransProgress.Name = "lblTransProgress"
        '
        'lblStatusScanProgress
        '
        resources.ApplyResources(Me.lblStatusScanProgress, "lblStatusScanProgress")
        Me.lblStatusScanProgress.Name = "lblStatusScanProgress"
        '
        'pbStatusDCARunning
        '
        resources.ApplyResources(Me.pbStatusDCARunning, "pbStatusDCARunning")
        Me.pbStatusDCARunning.Name = "pbStatusDCARunning"
        Me.pbStatusDCARunning.TabStop = False
        '
        'pbStatusDCAInstalled
        '
        resources.ApplyResources(Me.pbStatusDCAInstalled, "pbStatusDCAInstalled")
        Me.pbStatusDCAInstalled.Name = "pbStatusDCAInstalled"
        Me.pbStatusDCAInstalled.TabStop = False
        '
        'lblStatusDCARunning
        '
        resources.ApplyResources(Me.lblStatusDCARunning, "lblStatusDCARunning")
        Me.lblStatusDCARunning.Name = "lblStatusDCARunning"
        '
        'bDCAStatus
        '
        Me.bDCAStatus.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.bDCAStatus.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ButtonShadow
        Me.bDCAStatus.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ControlDark
        resources.ApplyResources(Me.bDCAStatus, "bDCAStatus")
        Me.bDCAStatus.Name = "bDCAStatus"
        Me.bDCAStatus.UseVisualStyleBackColor = True
        '
        'lblStatusDCAInstalled
        '
        resources.ApplyResources(Me.lblStatusDCAInstalled, "lblStatusDCAInstalled")
        Me.lblStatusDCAInstalled.Name = "lblStatusDCAInstalled"
        '
        'lblDCAStatusDescr
        '
        resources.ApplyResources(Me.lblDCAStatusDescr, "lblDCAStatusDescr")
        Me.lblDCAStatusDescr.Name = "lblDCAStatusDescr"
        '
        'tpCommunication
        '
        Me.tpCommunication.BackColor = System.Drawing.SystemColors.Control
        Me.tpCommunication.Controls.Add(Me.pnlCommunication)
        resources.ApplyResources(Me.tpCommunication, "tpCommunication")
        Me.tpCommunication.Name = "tpCommunication"
        '
        'pnlCommunication
        '
        Me.pnlCommunication.Controls.Add(Me.GroupBox1)
        Me.pnlCommunication.Controls.Add(Me.gbCommunicationSettings)
        Me.pnlCommunication.Controls.Add(Me.gbCommunicationMethod)
        resources.ApplyResources(Me.pnlCommunication, "pnlCommunication")
        Me.pnlCommunication.Name = "pnlCommunication"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.pxyMain)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'pxyMain
        '
        resources.ApplyResources(Me.pxyMain, "pxyMain")
        Me.pxyMain.Name = "pxyMain"
        '
        'gbCommunicationSettings
        '
        Me.gbCommunicationSettings.Controls.Add(Me.lblCommunicationWSDiscoveryTimeout)
        Me.gbCommunicationSettings.Controls.Add(Me.lblCommunicationWSDiscoveryMilliseconds)
        Me.gbCommunicationSettings.Controls.Add(Me.nudCommunicationWSDiscoveryTimeout)
        Me.gbCommunicationSettings.Controls.Add(Me.chkCommunicationSemaphore)
        Me.gbCommunicationSettings.Controls.Add(Me.lblCommunicationWSTimeout)
        Me.gbCommunicationSettings.Controls.Add(Me.lblCommunicationWSSeconds)
        Me.gbCommunicationSettings.Controls.Add(Me.nudCommunicationWSTimeout)
        resources.ApplyResources(Me.gbCommunicationSettings, "gbCommunicationSettings")
        Me.gbCommunicationSettings.Name = "gbCommunicationSettings"
        Me.gbCommunicationSettings.TabStop = False
        '
        'lblCommunicationWSDiscoveryTimeout
        '
        resources.ApplyResources(Me.lblCommunicationWSDiscoveryTimeout, "lblCommunicationWSDiscoveryTimeout")
        Me.lblCommunicationWSDiscoveryTimeout.Name = "lblCommunicationWSDiscoveryTimeout"
        '
        'lblCommunicationWSDiscoveryMilliseconds
        '
        resources.ApplyResources(Me.lblCommunicationWSDiscoveryMilliseconds, "lblCommunicationWSDiscoveryMilliseconds")
        Me.lblCommunicationWSDiscoveryMilliseconds.Name = "lblCommunicationWSDiscoveryMilliseconds"
        '
        'nudCommunicationWSDiscoveryTimeout
        '
        resources.ApplyResources(Me.nudCommunicationWSDiscoveryTimeout, "nudCommunicationWSDiscoveryTimeout")
        Me.nudCommunicationWSDiscoveryTimeout.Increment = New Decimal(New Integer() {250, 0, 0, 0})
        Me.nudCommunicationWSDiscoveryTimeout.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.nudCommunicationWSDiscoveryTimeout.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCommunicationWSDiscoveryTimeout.Name = "nudCommunicationWSDiscoveryTimeout"
        Me.nudCommunicationWSDiscoveryTimeout.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkCommunicationSemaphore
        '
        resources.ApplyResources(Me.chkCommunicationSemaphore, "chkCommunicationSemaphore")
        Me.chkCommunicationSemaphore.Name = "chkCommunicationSemaphore"
        Me.chkCommunicationSemaphore.UseVisualStyleBackColor = True
        '
        'lblCommunicationWSTimeout
        '
        resources.ApplyResources(Me.lblCommunicationWSTimeout, "lblCommunicationWSTimeout")
        Me.lblCommunicationWSTimeout.Name = "lblCommunicationWSTimeout"
        '
        'lblCommunicationWSSeconds
        '
        resources.ApplyResources(Me.lblCommunicationWSSeconds, "lblCommunicationWSSeconds")
        Me.lblCommunicationWSSeconds.Name = "lblCommunicationWSSeconds"
        '
        'nudCommunicationWSTimeout
        '
        resources.ApplyResources(Me.nudCommunicationWSTimeout, "nudCommunicationWSTimeout")
        Me.nudCommunicationWSTimeout.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.nudCommunicationWSTimeout.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCommunicationWSTimeout.Name = "nudCommunicationWSTimeout"
        Me.nudCommunicationWSTimeout.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'gbCommunicationMethod
        '
        Me.gbCommunicationMethod.Controls.Add(Me.txtCommunicationServer)
        Me.gbCommunicationMethod.Controls.Add(Me.lblCommunicationUsingURL)
        Me.gbCommunicationMethod.Controls.Add(Me.lblCommunicationUsingURLLabel)
        Me.gbCommunicationMethod.Controls.Add(Me.pbCommunicationStatus)
        Me.gbCommunicationMethod.Controls.Add(Me.bCommunicationTest)
        Me.gbCommunicationMethod.Controls.Add(Me.lblCommunicationServer)
        resources.ApplyResources(Me.gbCommunicationMethod, "gbCommunicationMethod")
        Me.gbCommunicationMethod.Name = "gbCommunicationMethod"
        Me.gbCommunicationMethod.TabStop = False
        '
        'txtCommunicationServer
        '
        resources.ApplyResources(Me.txtCommunicationServer, "txtCommunicationServer")
        Me.txtCommunicationServer.Name = "txtCommunicationServer"
        '
        'lblCommunicationUsingURL
        '
        resources.ApplyResources(Me.lblCommunicationUsingURL, "lblCommunicationUsingURL")
        Me.lblCommunicationUsingURL.Name = "lblCommunicationUsingURL"
        '
        'lblCommunicationUsingURLLabel
        '
        resources.ApplyResources(Me.lblCommunicationUsingURLLabel, "lblCommunicationUsingURLLabel")
        Me.lblCommunicationUsingURLLabel.Name = "lblCommunicationUsingURLLabel"
        '
        'pbCommunicationStatus
        '
        resources.ApplyResources(Me.pbCommunicationStatus, "pbCommunicationStatus")
        Me.pbCommunicationStatus.Name = "pbCommunicationStatus"
        Me.pbCommunicationStatus.TabStop = False
        '
        'bCommunicationTest
        '
        resources.ApplyResources(Me.bCommunicationTest, "bCommunicationTest")
        Me.bCommunicationTest.Name = "bCommunicationTest"
        Me.bCommunicationTest.UseVisualStyleBackColor = True
        '
        'lblCommunicationServer
        '
        resources.ApplyResources(Me.lblCommunicationServer, "lblCommunicationServer")
        Me.lblCommunicationServer.Name = "lblCommunicationServer"
        '
        'tpScan
        '
        Me.tpScan.BackColor = System.Drawing.SystemColors.Control
        Me.tpScan.Controls.Add(Me.pcScan)
        Me.tpScan.Controls.Add(Me.tcScan)
        resources.ApplyResources(Me.tpScan, "tpScan")
        Me.tpScan.Name = "tpScan"
        '
        'pcScan
        '
        Me.pcScan.SelectedProfile = Nothing
        resources.ApplyResources(Me.pcScan, "pcScan")
        Me.pcScan.Name = "pcScan"
        '
        'tcScan
        '
        Me.tcScan.Controls.Add(Me.tpScanGeneral)
        Me.tcScan.Controls.Add(Me.tpScanAdvanced)
        Me.tcScan.Controls.Add(Me.tpScanLocal)
        resources.ApplyResources(Me.tcScan, "tcScan")
        Me.tcScan.Name = "tcScan"
        Me.tcScan.SelectedIndex = 0
        '
        'tpScanGeneral
        '
        Me.tpScanGeneral.BackColor = System.Drawing.SystemColors.Control
        Me.tpScanGeneral.Controls.Add(Me.pnlNetwork)
        resources.ApplyResources(Me.tpScanGeneral, "tpScanGeneral")
        Me.tpScanGeneral.Name = "tpScanGeneral"
        '
        'pnlNetwork
        '
        Me.pnlNetwork.Controls.Add(Me.gbNetworkTransmissionOptions)
        Me.pnlNetwork.Controls.Add(Me.gbNetworkScanOptions)
        Me.pnlNetwork.Controls.Add(Me.gbNetworkRange)
        resources.ApplyResources(Me.pnlNetwork, "pnlNetwork")
        Me.pnlNetwork.Name = "pnlNetwork"
        '
        'gbNetworkTransmissionOptions
        '
        Me.gbNetworkTransmissionOptions.Controls.Add(Me.networkTransmissionControl)
        resources.ApplyResources(Me.gbNetworkTransmissionOptions, "gbNetworkTransmissionOptions")
        Me.gbNetworkTransmissionOptions.Name = "gbNetworkTransmissionOptions"
        Me.gbNetworkTransmissionOptions.TabStop = False
        '
        'networkTransmissionControl
        '
        Me.networkTransmissionControl.EstimateText = "Generating ranges..."
        Me.networkTransmissionControl.ReportEnabled = False
        Me.networkTransmissionControl.LocalTimeoutMs = 500
        resources.ApplyResources(Me.networkTransmissionControl, "networkTransmissionControl")
        Me.networkTransmissionControl.ScanMultiplier = 0.0
        Me.networkTransmissionControl.Name = "networkTransmissionControl"
        Me.networkTransmissionControl.UseLocalAgent = False
        Me.networkTransmissionControl.NetworkTimeoutMs = 1
        Me.networkTransmissionControl.ScanPeriod = 0L
        Me.networkTransmissionControl.AutoRefresh = False
        Me.networkTransmissionControl.ScanIntervalMinutes = 1
        Me.networkTransmissionControl.SnmpRetryCount = 0
        '
        'gbNetworkScanOptions
        '
        Me.gbNetworkScanOptions.Controls.Add(Me.chkNetworkPJL)
        Me.gbNetworkScanOptions.Controls.Add(Me.chkNetworkNetworkScan)
        Me.gbNetworkScanOptions.Controls.Add(Me.chkNetworkLocalScan)
        Me.gbNetworkScanOptions.Controls.Add(Me.chkNetworkRapidScan)
        Me.gbNetworkScanOptions.Controls.Add(Me.chkNetworkBroadcast)
        resources.ApplyResources(Me.gbNetworkScanOptions, "gbNetworkScanOptions")
        Me.gbNetworkScanOptions.Name = "gbNetworkScanOptions"
        Me.gbNetworkScanOptions.TabStop = False
        '
        'chkNetworkPJL
        '
        resources.ApplyResources(Me.chkNetworkPJL, "chkNetworkPJL")
        Me.chkNetworkPJL.Name = "chkNetworkPJL"
        Me.chkNetworkPJL.UseVisualStyleBackColor = True
        '
        'chkNetworkNetworkScan
        '
        resources.ApplyResources(Me.chkNetworkNetworkScan, "chkNetworkNetworkScan")
        Me.chkNetworkNetworkScan.Name = "chkNetworkNetworkScan"
        Me.chkNetworkNetworkScan.UseVisualStyleBackColor = True
        '
        'chkNetworkLocalScan
        '
        resources.ApplyResources(Me.chkNetworkLocalScan, "chkNetworkLocalScan")
        Me.chkNetworkLocalScan.Name = "chkNetworkLocalScan"
        Me.chkNetworkLocalScan.UseVisualStyleBackColor = True
        '
        'chkNetworkRapidScan
        '
        resources.ApplyResources(Me.chkNetworkRapidScan, "chkNetworkRapidScan")
        Me.chkNetworkRapidScan.Name = "chkNetworkRapidScan"
        Me.chkNetworkRapidScan.UseVisualStyleBackColor = True
        '
        'chkNetworkBroadcast
        '
        resources.ApplyResources(Me.chkNetworkBroadcast, "chkNetworkBroadcast")
        Me.chkNetworkBroadcast.Name = "chkNetworkBroadcast"
        Me.chkNetworkBroadcast.UseVisualStyleBackColor = True
        '
        'gbNetworkRange
        '
        Me.gbNetworkRange.Controls.Add(Me.cboNetworkDevice)
        Me.gbNetworkRange.Controls.Add(Me.bNetworkClear)
        Me.gbNetworkRange.Controls.Add(Me.rdoNetworkDefault)
        Me.gbNetworkRange.Controls.Add(Me.Panel1)
        Me.gbNetworkRange.Controls.Add(Me.rdoNetworkIPRange)
        Me.gbNetworkRange.Controls.Add(Me.txtNetworkIPAddress)
        Me.gbNetworkRange.Controls.Add(Me.bNetworkExportList)
        Me.gbNetworkRange.Controls.Add(Me.rdoNetworkHostname)
        Me.gbNetworkRange.Controls.Add(Me.rdoNetworkIPAddress)
        Me.gbNetworkRange.Controls.Add(Me.lstNetworkIPRanges)
        Me.gbNetworkRange.Controls.Add(Me.txtNetworkFirstIP)
        Me.gbNetworkRange.Controls.Add(Me.ToLabel)
        Me.gbNetworkRange.Controls.Add(Me.bNetworkImportList)
        Me.gbNetworkRange.Controls.Add(Me.txtNetworkSecondIP)
        Me.gbNetworkRange.Controls.Add(Me.txtNetworkHostname)
        Me.gbNetworkRange.Controls.Add(Me.bNetworkAdd)
        Me.gbNetworkRange.Controls.Add(Me.lblNetworkScanList)
        Me.gbNetworkRange.Controls.Add(Me.bNetworkExclude)
        Me.gbNetworkRange.Controls.Add(Me.bNetworkRemoveIP)
        resources.ApplyResources(Me.gbNetworkRange, "gbNetworkRange")
        Me.gbNetworkRange.Name = "gbNetworkRange"
        Me.gbNetworkRange.TabStop = False
        '
        'cboNetworkDevice
        '
        Me.cboNetworkDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNetworkDevice.FormattingEnabled = True
        resources.ApplyResources(Me.cboNetworkDevice, "cboNetworkDevice")
        Me.cboNetworkDevice.Name = "cboNetworkDevice"
        '
        'bNetworkClear
        '
        resources.ApplyResources(Me.bNetworkClear, "bNetworkClear")
        Me.bNetworkClear.Name = "bNetworkClear"
        Me.bNetworkClear.UseVisualStyleBackColor = True
        '
        'rdoNetworkDefault
        '
        resources.ApplyResources(Me.rdoNetworkDefault, "rdoNetworkDefault")
        Me.rdoNetworkDefault.Checked = True
        Me.rdoNetworkDefault.Name = "rdoNetworkDefault"
        Me.rdoNetworkDefault.TabStop = True
        Me.rdoNetworkDefault.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.ActiveCaption
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'rdoNetworkIPRange
        '
        resources.ApplyResources(Me.rdoNetworkIPRange, "rdoNetworkIPRange")
        Me.rdoNetworkIPRange.Name = "rdoNetworkIPRange"
        Me.rdoNetworkIPRange.UseVisualStyleBackColor = True
        '
        'txtNetworkIPAddress
        '
        resources.ApplyResources(Me.txtNetworkIPAddress, "txtNetworkIPAddress")
        Me.txtNetworkIPAddress.Name = "txtNetworkIPAddress"
        '
        'bNetworkExportList
        '
        resources.ApplyResources(Me.bNetworkExportList, "bNetworkExportList")
        Me.bNetworkExportList.Name = "bNetworkExportList"
        Me.bNetworkExportList.UseVisualStyleBackColor = True
        '
        'rdoNetworkHostname
        '
        resources.ApplyResources(Me.rdoNetworkHostname, "rdoNetworkHostname")
        Me.rdoNetworkHostname.Name = "rdoNetworkHostname"
        Me.rdoNetworkHostname.UseVisualStyleBackColor = True
        '
        'rdoNetworkIPAddress
        '
        resources.ApplyResources(Me.rdoNetworkIPAddress, "rdoNetworkIPAddress")
        Me.rdoNetworkIPAddress.Name = "rdoNetworkIPAddress"
        Me.rdoNetworkIPAddress.UseVisualStyleBackColor = True
        '
        'lstNetworkIPRanges
        '
        resources.ApplyResources(Me.lstNetworkIPRanges, "lstNetworkIPRanges")
        Me.lstNetworkIPRanges.FormattingEnabled = True
        Me.lstNetworkIPRanges.Items.AddRange(New Object() {resources.GetString("lstNetworkIPRanges.Items")})
        Me.lstNetworkIPRanges.Name = "lstNetworkIPRanges"
        '
        'txtNetworkFirstIP
        '
        resources.ApplyResources(Me.txtNetworkFirstIP, "txtNetworkFirstIP")
        Me.txtNetworkFirstIP.Name = "txtNetworkFirstIP"
        '
        'ToLabel
        '
        resources.ApplyResources(Me.ToLabel, "lblTo")
        Me.ToLabel.Name = "lblTo"
        '
        'bNetworkImportList
        '
        resources.ApplyResources(Me.bNetworkImportList, "bNetworkImportList")
        Me.bNetworkImportList.Name = "bNetworkImportList"
        Me.bNetworkImportList.UseVisualStyleBackColor = True
        '
        'txtNetworkSecondIP
        '
        resources.ApplyResources(Me.txtNetworkSecondIP, "txtNetworkSecondIP")
        Me.txtNetworkSecondIP.Name = "txtNetworkSecondIP"
        '
        'txtNetworkHostname
        '
        resources.ApplyResources(Me.txtNetworkHostname, "txtNetworkHostname")
        Me.txtNetworkHostname.Name = "txtNetworkHostname"
        '
        'bNetworkAdd
        '
        resources.ApplyResources(Me.bNetworkAdd, "bNetworkAdd")
        Me.bNetworkAdd.Name = "bNetworkAdd"
        Me.bNetworkAdd.UseVisualStyleBackColor = True
        '
        'lblNetworkScanList
        '
        resources.ApplyResources(Me.lblNetworkScanList, "lblNetworkScanList")
        Me.lblNetworkScanList.Name = "lblNetworkScanList"
        '
        'bNetworkExclude
        '
        resources.ApplyResources(Me.bNetworkExclude, "bNetworkExclude")
        Me.bNetworkExclude.Name = "bNetworkExclude"
        Me.bNetworkExclude.UseVisualStyleBackColor = True
        '
        'bNetworkRemoveIP
        '
        resources.ApplyResources(Me.bNetworkRemoveIP, "bNetworkRemoveIP")
        Me.bNetworkRemoveIP.Name = "bNetworkRemoveIP"
        Me.bNetworkRemoveIP.UseVisualStyleBackColor = True
        '
        'tpScanAdvanced
        '
        Me.tpScanAdvanced.BackColor = System.Drawing.SystemColors.Control
        Me.tpScanAdvanced.Controls.Add(Me.pnlAdvanced)
        resources.ApplyResources(Me.tpScanAdvanced, "tpScanAdvanced")
        Me.tpScanAdvanced.Name = "tpScanAdvanced"
        '
        'pnlAdvanced
        '
        Me.pnlAdvanced.Controls.Add(Me.gbAdvancedSNMP3)
        Me.pnlAdvanced.Controls.Add(Me.gpAdvancedPrivacy)
        Me.pnlAdvanced.Controls.Add(Me.gbAdvancedMisc)
        Me.pnlAdvanced.Controls.Add(Me.gbAdvancedFocusOptions)
        Me.pnlAdvanced.Controls.Add(Me.gbAdvancedCommunityStrings)
        resources.ApplyResources(Me.pnlAdvanced, "pnlAdvanced")
        Me.pnlAdvanced.Name = "pnlAdvanced"
        '
        'gbAdvancedSNMP3
        '
        Me.gbAdvancedSNMP3.Controls.Add(Me.txtAdvancedSNMP3Context)
        Me.gbAdvancedSNMP3.Controls.Add(Me.lblAdvancedSNMP3Context)
        Me.gbAdvancedSNMP3.Controls.Add(Me.txtAdvancedSNMP3AuthPass)
        Me.gbAdvancedSNMP3.Controls.Add(Me.lblAdvancedSNMP3AuthPass)
        Me.gbAdvancedSNMP3.Controls.Add(Me.chkAdvancedSNMP3Enabled)
        Me.gbAdvancedSNMP3.Controls.Add(Me.cboAdvancedSNMP3PrivProtocol)
        Me.gbAdvancedSNMP3.Controls.Add(Me.cboAdvancedSNMP3AuthProtocol)
        Me.gbAdvancedSNMP3.Controls.Add(Me.txtAdvancedSNMP3PrivPass)
        Me.gbAdvancedSNMP3.Controls.Add(Me.txtAdvancedSNMP3AuthUser)
        Me.gbAdvancedSNMP3.Controls.Add(Me.lblAdvancedSNMP3PrivPass)
        Me.gbAdvancedSNMP3.Controls.Add(Me.lblAdvancedSNMP3AuthUser)
        Me.gbAdvancedSNMP3.Controls.Add(Me.lblAdvancedSNMP3PrivProtocol)
        Me.gbAdvancedSNMP3.Controls.Add(Me.lblAdvancedSNMP3AuthProtocol)
        resources.ApplyResources(Me.gbAdvancedSNMP3, "gbAdvancedSNMP3")
        Me.gbAdvancedSNMP3.Name = "gbAdvancedSNMP3"
        Me.gbAdvancedSNMP3.TabStop = False
        '
        'txtAdvancedSNMP3Context
        '
        resources.ApplyResources(Me.txtAdvancedSNMP3Context, "txtAdvancedSNMP3Context")
        Me.txtAdvancedSNMP3Context.Name = "txtAdvancedSNMP3Context"
        '
        'lblAdvancedSNMP3Context
        '
        resources.ApplyResources(Me.lblAdvancedSNMP3Context, "lblAdvancedSNMP3Context")
        Me.lblAdvancedSNMP3Context.Name = "lblAdvancedSNMP3Context"
        '
        'txtAdvancedSNMP3AuthPass
        '
        resources.ApplyResources(Me.txtAdvancedSNMP3AuthPass, "txtAdvancedSNMP3AuthPass")
        Me.txtAdvancedSNMP3AuthPass.Name = "txtAdvancedSNMP3AuthPass"
        '
        'lblAdvancedSNMP3AuthPass
        '
        resources.ApplyResources(Me.lblAdvancedSNMP3AuthPass, "lblAdvancedSNMP3AuthPass")
        Me.lblAdvancedSNMP3AuthPass.Name = "lblAdvancedSNMP3AuthPass"
        '
        'chkAdvancedSNMP3Enabled
        '
        resources.ApplyResources(Me.chkAdvancedSNMP3Enabled, "chkAdvancedSNMP3Enabled")
        Me.chkAdvancedSNMP3Enabled.Name = "chkAdvancedSNMP3Enabled"
        Me.chkAdvancedSNMP3Enabled.UseVisualStyleBackColor = True
        '
        'cboAdvancedSNMP3PrivProtocol
        '
        Me.cboAdvancedSNMP3PrivProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAdvancedSNMP3PrivProtocol.FormattingEnabled = True
        Me.cboAdvancedSNMP3PrivProtocol.Items.AddRange(New Object() {resources.GetString("cboAdvancedSNMP3PrivProtocol.Items"), resources.GetString("cboAdvancedSNMP3PrivProtocol.Items1"), resources.GetString("cboAdvancedSNMP3PrivProtocol.Items2"), resources.GetString("cboAdvancedSNMP3PrivProtocol.Items3"), resources.GetString("cboAdvancedSNMP3PrivProtocol.Items4"), resources.GetString("cboAdvancedSNMP3PrivProtocol.Items5")})
        resources.ApplyResources(Me.cboAdvancedSNMP3PrivProtocol, "cboAdvancedSNMP3PrivProtocol")
        Me.cboAdvancedSNMP3PrivProtocol.Name = "cboAdvancedSNMP3PrivProtocol"
        '
        'cboAdvancedSNMP3AuthProtocol
        '
        Me.cboAdvancedSNMP3AuthProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAdvancedSNMP3AuthProtocol.FormattingEnabled = True
        Me.cboAdvancedSNMP3AuthProtocol.Items.AddRange(New Object() {resources.GetString("cboAdvancedSNMP3AuthProtocol.Items"), resources.GetString("cboAdvancedSNMP3AuthProtocol.Items1"), resources.GetString("cboAdvancedSNMP3AuthProtocol.Items2")})
        resources.ApplyResources(Me.cboAdvancedSNMP3AuthProtocol, "cboAdvancedSNMP3AuthProtocol")
        Me.cboAdvancedSNMP3AuthProtocol.Name = "cboAdvancedSNMP3AuthProtocol"
        '
        'txtAdvancedSNMP3PrivPass
        '
        resources.ApplyResources(Me.txtAdvancedSNMP3PrivPass, "txtAdvancedSNMP3PrivPass")
        Me.txtAdvancedSNMP3PrivPass.Name = "txtAdvancedSNMP3PrivPass"
        '
        'txtAdvancedSNMP3AuthUser
        '
        resources.ApplyResources(Me.txtAdvancedSNMP3AuthUser, "txtAdvancedSNMP3AuthUser")
        Me.txtAdvancedSNMP3AuthUser.Name = "txtAdvancedSNMP3AuthUser"
        '
        'lblAdvancedSNMP3PrivPass
        '
        resources.ApplyResources(Me.lblAdvancedSNMP3PrivPass, "lblAdvancedSNMP3PrivPass")
        Me.lblAdvancedSNMP3PrivPass.Name = "lblAdvancedSNMP3PrivPass"
        '
        'lblAdvancedSNMP3AuthUser
        '
        resources.ApplyResources(Me.lblAdvancedSNMP3AuthUser, "lblAdvancedSNMP3AuthUser")
        Me.lblAdvancedSNMP3AuthUser.Name = "lblAdvancedSNMP3AuthUser"
        '
        'lblAdvancedSNMP3PrivProtocol
        '
        resources.ApplyResources(Me.lblAdvancedSNMP3PrivProtocol, "lblAdvancedSNMP3PrivProtocol")
        Me.lblAdvancedSNMP3PrivProtocol.Name = "lblAdvancedSNMP3PrivProtocol"
        '
        'lblAdvancedSNMP3AuthProtocol
        '
        resources.ApplyResources(Me.lblAdvancedSNMP3AuthProtocol, "lblAdvancedSNMP3AuthProtocol")
        Me.lblAdvancedSNMP3AuthProtocol.Name = "lblAdvancedSNMP3AuthProtocol"
        '
        'gpAdvancedPrivacy
        '
        Me.gpAdvancedPrivacy.Controls.Add(Me.chkAdvancedHostMask)
        Me.gpAdvancedPrivacy.Controls.Add(Me.chkAdvancedMaskIP)
        Me.gpAdvancedPrivacy.Controls.Add(Me.chkAdvancedPhoneMask)
        resources.ApplyResources(Me.gpAdvancedPrivacy, "gpAdvancedPrivacy")
        Me.gpAdvancedPrivacy.Name = "gpAdvancedPrivacy"
        Me.gpAdvancedPrivacy.TabStop = False
        '
        'chkAdvancedHostMask
        '
        resources.ApplyResources(Me.chkAdvancedHostMask, "chkAdvancedHostMask")
        Me.chkAdvancedHostMask.Name = "chkAdvancedHostMask"
        Me.chkAdvancedHostMask.UseVisualStyleBackColor = True
        '
        'chkAdvancedMaskIP
        '
        resources.ApplyResources(Me.chkAdvancedMaskIP, "chkAdvancedMaskIP")
        Me.chkAdvancedMaskIP.Name = "chkAdvancedMaskIP"
        Me.chkAdvancedMaskIP.UseVisualStyleBackColor = True
        '
        'chkAdvancedPhoneMask
        '
        resources.ApplyResources(Me.chkAdvancedPhoneMask, "chkAdvancedPhoneMask")
        Me.chkAdvancedPhoneMask.Name = "chkAdvancedPhoneMask"
        Me.chkAdvancedPhoneMask.UseVisualStyleBackColor = True
        '
        'gbAdvancedMisc
        '
        Me.gbAdvancedMisc.Controls.Add(Me.lblAdvancedRecomThreadsVal)
        Me.gbAdvancedMisc.Controls.Add(Me.lblAdvancedRecomThreads)
        Me.gbAdvancedMisc.Controls.Add(Me.nudAdvancedWebTimeout)
        Me.gbAdvancedMisc.Controls.Add(Me.lblAdvancedWebTimeout)
        Me.gbAdvancedMisc.Controls.Add(Me.nudAdvancedThreads)
        Me.gbAdvancedMisc.Controls.Add(Me.lblAdvancedThreads)
        Me.gbAdvancedMisc.Controls.Add(Me.chkAdvancedMsgSvr)
        Me.gbAdvancedMisc.Controls.Add(Me.chkAdvancedEnableSNMPTrap)
        resources.ApplyResources(Me.gbAdvancedMisc, "gbAdvancedMisc")
        Me.gbAdvancedMisc.Name = "gbAdvancedMisc"
        Me.gbAdvancedMisc.TabStop = False
        '
        'lblAdvancedRecomThreadsVal
        '
        resources.ApplyResources(Me.lblAdvancedRecomThreadsVal, "lblAdvancedRecomThreadsVal")
        Me.lblAdvancedRecomThreadsVal.Name = "lblAdvancedRecomThreadsVal"
        '
        'lblAdvancedRecomThreads
        '
        resources.ApplyResources(Me.lblAdvancedRecomThreads, "lblAdvancedRecomThreads")
        Me.lblAdvancedRecomThreads.Name = "lblAdvancedRecomThreads"
        '
        'nudAdvancedWebTimeout
        '
        resources.ApplyResources(Me.nudAdvancedWebTimeout, "nudAdvancedWebTimeout")
        Me.nudAdvancedWebTimeout.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudAdvancedWebTimeout.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nudAdvancedWebTimeout.Minimum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.nudAdvancedWebTimeout.Name = "nudAdvancedWebTimeout"
        Me.nudAdvancedWebTimeout.Value = New Decimal(New Integer() {5000, 0, 0, 0})
        '
        'lblAdvancedWebTimeout
        '
        resources.ApplyResources(Me.lblAdvancedWebTimeout, "lblAdvancedWebTimeout")
        Me.lblAdvancedWebTimeout.Name = "lblAdvancedWebTimeout"
        '
        'nudAdvancedThreads
        '
        resources.ApplyResources(Me.nudAdvancedThreads, "nudAdvancedThreads")
        Me.nudAdvancedThreads.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nudAdvancedThreads.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudAdvancedThreads.Name = "nudAdvancedThreads"
        Me.nudAdvancedThreads.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblAdvancedThreads
        '
        resources.ApplyResources(Me.lblAdvancedThreads, "lblAdvancedThreads")
        Me.lblAdvancedThreads.Name = "lblAdvancedThreads"
        '
        'chkAdvancedMsgSvr
        '
        resources.ApplyResources(Me.chkAdvancedMsgSvr, "chkAdvancedMsgSvr")
        Me.chkAdvancedMsgSvr.Name = "chkAdvancedMsgSvr"
        Me.chkAdvancedMsgSvr.UseVisualStyleBackColor = True
        '
        'chkAdvancedEnableSNMPTrap
        '
        resources.ApplyResources(Me.chkAdvancedEnableSNMPTrap, "chkAdvancedEnableSNMPTrap")
        Me.chkAdvancedEnableSNMPTrap.Name = "chkAdvancedEnableSNMPTrap"
        Me.chkAdvancedEnableSNMPTrap.UseVisualStyleBackColor = True
        '
        'gbAdvancedFocusOptions
        '
        Me.gbAdvancedFocusOptions.Controls.Add(Me.pnlAdvancedFocusOptions)
        Me.gbAdvancedFocusOptions.Controls.Add(Me.chkAdvancedFocusScan)
        resources.ApplyResources(Me.gbAdvancedFocusOptions, "gbAdvancedFocusOptions")
        Me.gbAdvancedFocusOptions.Name = "gbAdvancedFocusOptions"
        Me.gbAdvancedFocusOptions.TabStop = False
        '
        'pnlAdvancedFocusOptions
        '
        Me.pnlAdvancedFocusOptions.Controls.Add(Me.txtAdvancedFocusInterval)
        Me.pnlAdvancedFocusOptions.Controls.Add(Me.lblAdvancedFullDiscoveryEvery)
        Me.pnlAdvancedFocusOptions.Controls.Add(Me.dudAdvancedFocusUnit)
        resources.ApplyResources(Me.pnlAdvancedFocusOptions, "pnlAdvancedFocusOptions")
        Me.pnlAdvancedFocusOptions.Name = "pnlAdvancedFocusOptions"
        '
        'txtAdvancedFocusInterval
        '
        resources.ApplyResources(Me.txtAdvancedFocusInterval, "txtAdvancedFocusInterval")
        Me.txtAdvancedFocusInterval.Name = "txtAdvancedFocusInterval"
        Me.txtAdvancedFocusInterval.TextMaskFormat = System.Windows.Forms.MaskFormat.IncludePromptAndLiterals
        '
        'lblAdvancedFullDiscoveryEvery
        '
        resources.ApplyResources(Me.lblAdvancedFullDiscoveryEvery, "lblAdvancedFullDiscoveryEvery")
        Me.lblAdvancedFullDiscoveryEvery.Name = "lblAdvancedFullDiscoveryEvery"
        '
        'dudAdvancedFocusUnit
        '
        Me.dudAdvancedFocusUnit.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.dudAdvancedFocusUnit, "dudAdvancedFocusUnit")
        Me.dudAdvancedFocusUnit.Name = "dudAdvancedFocusUnit"
        Me.dudAdvancedFocusUnit.ReadOnly = True
        '
        'chkAdvancedFocusScan
        '
        resources.ApplyResources(Me.chkAdvancedFocusScan, "chkAdvancedFocusScan")
        Me.chkAdvancedFocusScan.Name = "chkAdvancedFocusScan"
        Me.chkAdvancedFocusScan.UseVisualStyleBackColor = True
        '
        'gbAdvancedCommunityStrings
        '
        Me.gbAdvancedCommunityStrings.Controls.Add(Me.pnlAdvancedCommunityWarn)
        Me.gbAdvancedCommunityStrings.Controls.Add(Me.bAdvancedDown)
        Me.gbAdvancedCommunityStrings.Controls.Add(Me.bAdvancedRemove)
        Me.gbAdvancedCommunityStrings.Controls.Add(Me.bAdvancedUp)
        Me.gbAdvancedCommunityStrings.Controls.Add(Me.bAdvancedAdd)
        Me.gbAdvancedCommunityStrings.Controls.Add(Me.txtAdvancedCommunityString)
        Me.gbAdvancedCommunityStrings.Controls.Add(Me.lstAdvancedCommunityStrings)
        resources.ApplyResources(Me.gbAdvancedCommunityStrings, "gbAdvancedCommunityStrings")
        Me.gbAdvancedCommunityStrings.Name = "gbAdvancedCommunityStrings"
        Me.gbAdvancedCommunityStrings.TabStop = False
        '
        'pnlAdvancedCommunityWarn
        '
        Me.pnlAdvancedCommunityWarn.Controls.Add(Me.lblAdvancedCommunityWarn)
        Me.pnlAdvancedCommunityWarn.Controls.Add(Me.lnkAdvancedCommunityFix)
        resources.ApplyResources(Me.pnlAdvancedCommunityWarn, "pnlAdvancedCommunityWarn")
        Me.pnlAdvancedCommunityWarn.Name = "pnlAdvancedCommunityWarn"
        '
        'lblAdvancedCommunityWarn
        '
        resources.ApplyResources(Me.lblAdvancedCommunityWarn, "lblAdvancedCommunityWarn")
        Me.lblAdvancedCommunityWarn.Name = "lblAdvancedCommunityWarn"
        '
        'lnkAdvancedCommunityFix
        '
        resources.ApplyResources(Me.lnkAdvancedCommunityFix, "lnkAdvancedCommunityFix")
        Me.lnkAdvancedCommunityFix.Name = "lnkAdvancedCommunityFix"
        Me.lnkAdvancedCommunityFix.TabStop = True
        '
        'bAdvancedDown
        '
        resources.ApplyResources(Me.bAdvancedDown, "bAdvancedDown")
        Me.bAdvancedDown.Name = "bAdvancedDown"
        Me.bAdvancedDown.UseVisualStyleBackColor = True
        '
        'bAdvancedRemove
        '
        resources.ApplyResources(Me.bAdvancedRemove, "bAdvancedRemove")
        Me.bAdvancedRemove.Name = "bAdvancedRemove"
        Me.bAdvancedRemove.UseVisualStyleBackColor = True
        '
        'bAdvancedUp
        '
        resources.ApplyResources(Me.bAdvancedUp, "bAdvancedUp")
        Me.bAdvancedUp.Name = "bAdvancedUp"
        Me.bAdvancedUp.UseVisualStyleBackColor = True
        '
        'bAdvancedAdd
        '
        resources.ApplyResources(Me.bAdvancedAdd, "bAdvancedAdd")
        Me.bAdvancedAdd.Name = "bAdvancedAdd"
        Me.bAdvancedAdd.UseVisualStyleBackColor = True
        '
        'txtAdvancedCommunityString
        '
        resources.ApplyResources(Me.txtAdvancedCommunityString, "txtAdvancedCommunityString")
        Me.txtAdvancedCommunityString.Name = "txtAdvancedCommunityString"
        '
        'lstAdvancedCommunityStrings
        '
        resources.ApplyResources(Me.lstAdvancedCommunityStrings, "lstAdvancedCommunityStrings")
        Me.lstAdvancedCommunityStrings.FormattingEnabled = True
        Me.lstAdvancedCommunityStrings.Name = "lstAdvancedCommunityStrings"
        '
        'tpScanLocal
        '
        Me.tpScanLocal.BackColor = System.Drawing.SystemColors.Control
        Me.tpScanLocal.Controls.Add(Me.gbAdvancedLocalOptions)
        resources.ApplyResources(Me.tpScanLocal, "tpScanLocal")
        Me.tpScanLocal.Name = "tpScanLocal"
        '
        'gbAdvancedLocalOptions
        '
        Me.gbAdvancedLocalOptions.Controls.Add(Me.pnlPushCredentials)
        Me.gbAdvancedLocalOptions.Controls.Add(Me.chkAdvancedEnablePush)
        Me.gbAdvancedLocalOptions.Controls.Add(Me.drcLocalRepeat)
        resources.ApplyResources(Me.gbAdvancedLocalOptions, "gbAdvancedLocalOptions")
        Me.gbAdvancedLocalOptions.Name = "gbAdvancedLocalOptions"
        Me.gbAdvancedLocalOptions.TabStop = False
        Me.gbAdvancedLocalOptions.UseCompatibleTextRendering = True
        '
        'pnlPushCredentials
        '
        Me.pnlPushCredentials.Controls.Add(Me.bScanLocalClearCreds)
        Me.pnlPushCredentials.Controls.Add(Me.lblAdvancedCredTitle)
        Me.pnlPushCredentials.Controls.Add(Me.lblAdvancedCredentials)
        Me.pnlPushCredentials.Controls.Add(Me.bAdvancedCredChange)
        resources.ApplyResources(Me.pnlPushCredentials, "pnlPushCredentials")
        Me.pnlPushCredentials.Name = "pnlPushCredentials"
        '
        'bScanLocalClearCreds
        '
        resources.ApplyResources(Me.bScanLocalClearCreds, "bScanLocalClearCreds")
        Me.bScanLocalClearCreds.Name = "bScanLocalClearCreds"
        Me.bScanLocalClearCreds.UseVisualStyleBackColor = True
        '
        'lblAdvancedCredTitle
        '
        resources.ApplyResources(Me.lblAdvancedCredTitle, "lblAdvancedCredTitle")
        Me.lblAdvancedCredTitle.Name = "lblAdvancedCredTitle"
        '
        'lblAdvancedCredentials
        '
        resources.ApplyResources(Me.lblAdvancedCredentials, "lblAdvancedCredentials")
        Me.lblAdvancedCredentials.Name = "lblAdvancedCredentials"
        '
        'bAdvancedCredChange
        '
        resources.ApplyResources(Me.bAdvancedCredChange, "bAdvancedCredChange")
        Me.bAdvancedCredChange.Name = "bAdvancedCredChange"
        Me.bAdvancedCredChange.UseVisualStyleBackColor = True
        '
        'chkAdvancedEnablePush
        '
        resources.ApplyResources(Me.chkAdvancedEnablePush, "chkAdvancedEnablePush")
        Me.chkAdvancedEnablePush.Name = "chkAdvancedEnablePush"
        Me.chkAdvancedEnablePush.UseVisualStyleBackColor = True
        '
        'drcLocalRepeat
        '
        resources.ApplyResources(Me.drcLocalRepeat, "drcLocalRepeat")
        Me.drcLocalRepeat.Name = "drcLocalRepeat"
        Me.drcLocalRepeat.ShowNeverOption = False
        Me.drcLocalRepeat.StartDateTime = New Date(2009, 3, 27, 14, 53, 55, 583)
        '
        'tpTroubleshooting
        '
        Me.tpTroubleshooting.BackColor = System.Drawing.SystemColors.Control
        Me.tpTroubleshooting.Controls.Add(Me.pnlTroubleshooting)
        resources.ApplyResources(Me.tpTroubleshooting, "tpTroubleshooting")
        Me.tpTroubleshooting.Name = "tpTroubleshooting"
        '
        'pnlTroubleshooting
        '
        Me.pnlTroubleshooting.Controls.Add(Me.lblTroubleshootingForever)
        Me.pnlTroubleshooting.Controls.Add(Me.nudTroubleshootingLogKeep)
        Me.pnlTroubleshooting.Controls.Add(Me.lblTroubleshootingLogDays)
        Me.pnlTroubleshooting.Controls.Add(Me.lblTroubleshootingLogKeep)
        Me.pnlTroubleshooting.Controls.Add(Me.nudTroubleshootingArchiveKeep)
        Me.pnlTroubleshooting.Controls.Add(Me.lblTroubleshootingArchiveDays)
        Me.pnlTroubleshooting.Controls.Add(Me.lblTroubleshootingArchiveKeep)
        Me.pnlTroubleshooting.Controls.Add(Me.fvTroubleshooting)
        Me.pnlTroubleshooting.Controls.Add(Me.dtpTroubleshootingOpenLogDate)
        Me.pnlTroubleshooting.Controls.Add(Me.lblTroubleshootingOpenLogDate)
        Me.pnlTroubleshooting.Controls.Add(Me.lblTroubleshootingFilesInQueue)
        Me.pnlTroubleshooting.Controls.Add(Me.lblTroubleshootingFilesInQueueTitle)
        Me.pnlTroubleshooting.Controls.Add(Me.bTroubleshootingOpenLogFolder)
        Me.pnlTroubleshooting.Controls.Add(Me.lblTroubleshootingFilesInArchiveTitle)
        Me.pnlTroubleshooting.Controls.Add(Me.lblTroubleshootingFilesInArchive)
        Me.pnlTroubleshooting.Controls.Add(Me.bTroubleshootingOpenArchiveFolder)
        Me.pnlTroubleshooting.Controls.Add(Me.bTroubleshootingOpenQueue)
        resources.ApplyResources(Me.pnlTroubleshooting, "pnlTroubleshooting")
        Me.pnlTroubleshooting.Name = "pnlTroubleshooting"
        '
        'lblTroubleshootingForever
        '
        resources.ApplyResources(Me.lblTroubleshootingForever, "lblTroubleshootingForever")
        Me.lblTroubleshootingForever.Name = "lblTroubleshootingForever"
        '
        'nudTroubleshootingLogKeep
        '
        resources.ApplyResources(Me.nudTroubleshootingLogKeep, "nudTroubleshootingLogKeep")
        Me.nudTroubleshootingLogKeep.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudTroubleshootingLogKeep.Name = "nudTroubleshootingLogKeep"
        '
        'lblTroubleshootingLogDays
        '
        resources.ApplyResources(Me.lblTroubleshootingLogDays, "lblTroubleshootingLogDays")
        Me.lblTroubleshootingLogDays.Name = "lblTroubleshootingLogDays"
        '
        'lblTroubleshootingLogKeep
        '
        resources.ApplyResources(Me.lblTroubleshootingLogKeep, "lblTroubleshootingLogKeep")
        Me.lblTroubleshootingLogKeep.Name = "lblTroubleshootingLogKeep"
        '
        'nudTroubleshootingArchiveKeep
        '
        resources.ApplyResources(Me.nudTroubleshootingArchiveKeep, "nudTroubleshootingArchiveKeep")
        Me.nudTroubleshootingArchiveKeep.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudTroubleshootingArchiveKeep.Name = "nudTroubleshootingArchiveKeep"
        '
        'lblTroubleshootingArchiveDays
        '
        resources.ApplyResources(Me.lblTroubleshootingArchiveDays, "lblTroubleshootingArchiveDays")
        Me.lblTroubleshootingArchiveDays.Name = "lblTroubleshootingArchiveDays"
        '
        'lblTroubleshootingArchiveKeep
        '
        resources.ApplyResources(Me.lblTroubleshootingArchiveKeep, "lblTroubleshootingArchiveKeep")
        Me.lblTroubleshootingArchiveKeep.Name = "lblTroubleshootingArchiveKeep"
        '
        'fvTroubleshooting
        '
        Me.fvTroubleshooting.CsvTabTitle = "CSV"
        resources.ApplyResources(Me.fvTroubleshooting, "fvTroubleshooting")
        Me.fvTroubleshooting.Name = "fvTroubleshooting"
        Me.fvTroubleshooting.TextTabTitle = "Text"
        Me.fvTroubleshooting.WordWrapEnabled = True
        '
        'dtpTroubleshootingOpenLogDate
        '
        resources.ApplyResources(Me.dtpTroubleshootingOpenLogDate, "dtpTroubleshootingOpenLogDate")
        Me.dtpTroubleshootingOpenLogDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTroubleshootingOpenLogDate.Name = "dtpTroubleshootingOpenLogDate"
        Me.dtpTroubleshootingOpenLogDate.Value = New Date(1970, 1, 1, 0, 0, 0, 0)
        '
        'lblTroubleshootingOpenLogDate
        '
        resources.ApplyResources(Me.lblTroubleshootingOpenLogDate, "lblTroubleshootingOpenLogDate")
        Me.lblTroubleshootingOpenLogDate.Name = "lblTroubleshootingOpenLogDate"
        '
        'lblTroubleshootingFilesInQueue
        '
        resources.ApplyResources(Me.lblTroubleshootingFilesInQueue, "lblTroubleshootingFilesInQueue")
        Me.lblTroubleshootingFilesInQueue.Name = "lblTroubleshootingFilesInQueue"
        '
        'lblTroubleshootingFilesInQueueTitle
        '
        resources.ApplyResources(Me.lblTroubleshootingFilesInQueueTitle, "lblTroubleshootingFilesInQueueTitle")
        Me.lblTroubleshootingFilesInQueueTitle.Name = "lblTroubleshootingFilesInQueueTitle"
        '
        'bTroubleshootingOpenLogFolder
        '
        resources.ApplyResources(Me.bTroubleshootingOpenLogFolder, "bTroubleshootingOpenLogFolder")
        Me.bTroubleshootingOpenLogFolder.Name = "bTroubleshootingOpenLogFolder"
        Me.bTroubleshootingOpenLogFolder.UseVisualStyleBackColor = True
        '
        'lblTroubleshootingFilesInArchiveTitle
        '
        resources.ApplyResources(Me.lblTroubleshootingFilesInArchiveTitle, "lblTroubleshootingFilesInArchiveTitle")
        Me.lblTroubleshootingFilesInArchiveTitle.Name = "lblTroubleshootingFilesInArchiveTitle"
        '
        'lblTroubleshootingFilesInArchive
        '
        resources.ApplyResources(Me.lblTroubleshootingFilesInArchive, "lblTroubleshootingFilesInArchive")
        Me.lblTroubleshootingFilesInArchive.Name = "lblTroubleshootingFilesInArchive"
        '
        'bTroubleshootingOpenArchiveFolder
        '
        resources.ApplyResources(Me.bTroubleshootingOpenArchiveFolder, "bTroubleshootingOpenArchiveFolder")
        Me.bTroubleshootingOpenArchiveFolder.Name = "bTroubleshootingOpenArchiveFolder"
        Me.bTroubleshootingOpenArchiveFolder.UseVisualStyleBackColor = True
        '
        'bTroubleshootingOpenQueue
        '
        resources.ApplyResources(Me.bTroubleshootingOpenQueue, "bTroubleshootingOpenQueue")
        Me.bTroubleshootingOpenQueue.Name = "bTroubleshootingOpenQueue"
        Me.bTroubleshootingOpenQueue.UseVisualStyleBackColor = True
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuTools, Me.mnuOptions, Me.HelpMenu})
        resources.ApplyResources(Me.mnuMain, "mnuMain")
        Me.mnuMain.Name = "mnuMain"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileSave, Me.mnuFileConfiguration, Me.tsFileDummy, Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        resources.ApplyResources(Me.mnuFile, "mnuFile")
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Name = "mnuFileSave"
        resources.ApplyResources(Me.mnuFileSave, "mnuFileSave")
        '
        'mnuFileConfiguration
        '
        Me.mnuFileConfiguration.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileConfigBackup, Me.mnuFileConfigLoadBackup})
        Me.mnuFileConfiguration.Name = "mnuFileConfiguration"
        resources.ApplyResources(Me.mnuFileConfiguration, "mnuFileConfiguration")
        '
        'mnuFileConfigBackup
        '
        Me.mnuFileConfigBackup.Name = "mnuFileConfigBackup"
        resources.ApplyResources(Me.mnuFileConfigBackup, "mnuFileConfigBackup")
        '
        'mnuFileConfigLoadBackup
        '
        Me.mnuFileConfigLoadBackup.Name = "mnuFileConfigLoadBackup"
        resources.ApplyResources(Me.mnuFileConfigLoadBackup, "mnuFileConfigLoadBackup")
        '
        'tsFileDummy
        '
        Me.tsFileDummy.Name = "tsFileDummy"
        resources.ApplyResources(Me.tsFileDummy, "tsFileDummy")
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        resources.ApplyResources(Me.mnuFileExit, "mnuFileExit")
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsLocalAgent, Me.mnuToolsReactivateDCA})
        Me.mnuTools.Name = "mnuTools"
        resources.ApplyResources(Me.mnuTools, "mnuTools")
        '
        'mnuToolsLocalAgent
        '
        Me.mnuToolsLocalAgent.Name = "mnuToolsLocalAgent"
        resources.ApplyResources(Me.mnuToolsLocalAgent, "mnuToolsLocalAgent")
        '
        'mnuToolsReactivateDCA
        '
        Me.mnuToolsReactivateDCA.Name = "mnuToolsReactivateDCA"
        resources.ApplyResources(Me.mnuToolsReactivateDCA, "mnuToolsReactivateDCA")
        '
        'mnuOptions
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptionsLanguage, Me.mnuOptionsReadOnlyDD})
        Me.mnuOptions.Name = "mnuOptions"
        resources.ApplyResources(Me.mnuOptions, "mnuOptions")
        '
        'mnuOptionsLanguage
        '
        Me.mnuOptionsLanguage.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLanguageWindowsDefault, Me.mnuDummyLang, Me.tscbLanguage})
        Me.mnuOptionsLanguage.Name = "mnuOptionsLanguage"
        resources.ApplyResources(Me.mnuOptionsLanguage, "mnuOptionsLanguage")
        '
        'mnuLanguageWindowsDefault
        '
        Me.mnuLanguageWindowsDefault.Name = "mnuLanguageWindowsDefault"
        resources.ApplyResources(Me.mnuLanguageWindowsDefault, "mnuLanguageWindowsDefault")
        '
        'mnuDummyLang
        '
        Me.mnuDummyLang.Name = "mnuDummyLang"
        resources.ApplyResources(Me.mnuDummyLang, "mnuDummyLang")
        '
        'tscbLanguage
        '
        Me.tscbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscbLanguage.Name = "tscbLanguage"
        resources.ApplyResources(Me.tscbLanguage, "tscbLanguage")
        '
        'mnuOptionsReadOnlyDD
        '
        Me.mnuOptionsReadOnlyDD.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptionsReadOnly, Me.mnuOptionsReadonlyPassword})
        Me.mnuOptionsReadOnlyDD.Name = "mnuOptionsReadOnlyDD"
        resources.ApplyResources(Me.mnuOptionsReadOnlyDD, "mnuOptionsReadOnlyDD")
        '
        'mnuOptionsReadOnly
        '
        Me.mnuOptionsReadOnly.Name = "mnuOptionsReadOnly"
        resources.ApplyResources(Me.mnuOptionsReadOnly, "mnuOptionsReadOnly")
        '
        'mnuOptionsReadonlyPassword
        '
        Me.mnuOptionsReadonlyPassword.Name = "mnuOptionsReadonlyPassword"
        resources.ApplyResources(Me.mnuOptionsReadonlyPassword, "mnuOptionsReadonlyPassword")
        '
        'HelpMenu
        '
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpAbout, Me.mnuHelpEULA, Me.mnuHelpUpdates})
        Me.HelpMenu.Name = "mnuHelp"
        resources.ApplyResources(Me.HelpMenu, "mnuHelp")
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        resources.ApplyResources(Me.mnuHelpAbout, "mnuHelpAbout")
        '
        'mnuHelpEULA
        '
        Me.mnuHelpEULA.Name = "mnuHelpEULA"
        resources.ApplyResources(Me.mnuHelpEULA, "mnuHelpEULA")
        '
        'mnuHelpUpdates
        '
        Me.mnuHelpUpdates.Name = "mnuHelpUpdates"
        resources.ApplyResources(Me.mnuHelpUpdates, "mnuHelpUpdates")
        '
        'tsMain
        '
        resources.ApplyResources(Me.tsMain, "tsMain")
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsMainMsg, Me.tsMainForceScan, Me.tsMainSave, Me.tsMainUnlock})
        Me.tsMain.Name = "tsMain"
        '
        'tsMainMsg
        '
        resources.ApplyResources(Me.tsMainMsg, "tsMainMsg")
        Me.tsMainMsg.Name = "tsMainMsg"
        '
        'tsMainForceScan
        '
        Me.tsMainForceScan.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.tsMainForceScan, "tsMainForceScan")
        Me.tsMainForceScan.Name = "tsMainForceScan"
        '
        'tsMainSave
        '
        Me.tsMainSave.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.tsMainSave, "tsMainSave")
        Me.tsMainSave.Name = "tsMainSave"
        '
        'tsMainUnlock
        '
        Me.tsMainUnlock.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.tsMainUnlock, "tsMainUnlock")
        Me.tsMainUnlock.Name = "tsMainUnlock"
        '
        'pnlSeparatorTop
        '
        Me.pnlSeparatorTop.BackColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.pnlSeparatorTop, "pnlSeparatorTop")
        Me.pnlSeparatorTop.Name = "pnlSeparatorTop"
        '
        'tmrServiceCheck
        '
        Me.tmrServiceCheck.Interval = 1500
        '
        'tmrLabelFade
        '
        Me.tmrLabelFade.Interval = 10
        '
        'tmrScanWatcher
        '
        Me.tmrScanWatcher.Interval = 500
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TextBox1)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.AllowDrop = True
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.DataGridView1)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        resources.ApplyResources(Me.DataGridView1, "DataGridView1")
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.DataGridView1.RowHeadersVisible = False
        '
        'tmrTransmissionWatcher
        '
        Me.tmrTransmissionWatcher.Interval = 500
        '
        'MainForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.mnuMain)
        Me.Controls.Add(Me.tcMain)
        Me.Controls.Add(Me.pnlSeparatorTop)
        Me.Controls.Add(Me.tsMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MainMenuStrip = Me.mnuMain
        Me.MaximizeBox = False
        Me.Name = "frmDCAConfig"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.tcMain.ResumeLayout(False)
        Me.tpStatus.ResumeLayout(False)
        Me.pnlStatus.ResumeLayout(False)
        Me.gbStatusServer.ResumeLayout(False)
        Me.gbStatusServer.PerformLayout()
        CType(Me.pbStatusQueue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbStatusServerComm, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbStatusSummary.ResumeLayout(False)
        Me.gbStatusService.ResumeLayout(False)
        Me.gbStatusService.PerformLayout()
        CType(Me.pbStatusDCARunning, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbStatusDCAInstalled, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpCommunication.ResumeLayout(False)
        Me.pnlCommunication.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.gbCommunicationSettings.ResumeLayout(False)
        CType(Me.nudCommunicationWSDiscoveryTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCommunicationWSTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCommunicationMethod.ResumeLayout(False)
        Me.gbCommunicationMethod.PerformLayout()
        CType(Me.pbCommunicationStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpScan.ResumeLayout(False)
        Me.tcScan.ResumeLayout(False)
        Me.tpScanGeneral.ResumeLayout(False)
        Me.pnlNetwork.ResumeLayout(False)
        Me.gbNetworkTransmissionOptions.ResumeLayout(False)
        Me.gbNetworkScanOptions.ResumeLayout(False)
        Me.gbNetworkScanOptions.PerformLayout()
        Me.gbNetworkRange.ResumeLayout(False)
        Me.gbNetworkRange.PerformLayout()
        Me.tpScanAdvanced.ResumeLayout(False)
        Me.pnlAdvanced.ResumeLayout(False)
        Me.gbAdvancedSNMP3.ResumeLayout(False)
        Me.gbAdvancedSNMP3.PerformLayout()
        Me.gpAdvancedPrivacy.ResumeLayout(False)
        Me.gpAdvancedPrivacy.PerformLayout()
        Me.gbAdvancedMisc.ResumeLayout(False)
        Me.gbAdvancedMisc.PerformLayout()
        CType(Me.nudAdvancedWebTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAdvancedThreads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbAdvancedFocusOptions.ResumeLayout(False)
        Me.pnlAdvancedFocusOptions.ResumeLayout(False)
        Me.pnlAdvancedFocusOptions.PerformLayout()
        Me.gbAdvancedCommunityStrings.ResumeLayout(False)
        Me.gbAdvancedCommunityStrings.PerformLayout()
        Me.pnlAdvancedCommunityWarn.ResumeLayout(False)
        Me.pnlAdvancedCommunityWarn.PerformLayout()
        Me.tpScanLocal.ResumeLayout(False)
        Me.gbAdvancedLocalOptions.ResumeLayout(False)
        Me.gbAdvancedLocalOptions.PerformLayout()
        Me.pnlPushCredentials.ResumeLayout(False)
        Me.pnlPushCredentials.PerformLayout()
        Me.tpTroubleshooting.ResumeLayout(False)
        Me.pnlTroubleshooting.ResumeLayout(False)
        CType(Me.nudTroubleshootingLogKeep, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTroubleshootingArchiveKeep, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
