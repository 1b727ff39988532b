Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents tsMainUnlock As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuToolsReactivateDCA As ToolStripMenuItem

    Friend WithEvents tcScan As System.Windows.Forms.TabControl
    Friend WithEvents tpScanGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tpScanAdvanced As System.Windows.Forms.TabPage

    Friend WithEvents pnlAdvanced As System.Windows.Forms.Panel
    Friend WithEvents gbAdvancedMisc As System.Windows.Forms.GroupBox
    Friend WithEvents chkAdvancedHostMask As System.Windows.Forms.CheckBox
    Friend WithEvents chkAdvancedMsgSvr As System.Windows.Forms.CheckBox
    Friend WithEvents chkAdvancedPhoneMask As System.Windows.Forms.CheckBox
    Friend WithEvents chkAdvancedEnableSNMPTrap As System.Windows.Forms.CheckBox
    Friend WithEvents chkAdvancedMaskIP As System.Windows.Forms.CheckBox
    Friend WithEvents gbAdvancedFocusOptions As System.Windows.Forms.GroupBox
    Friend WithEvents pnlAdvancedFocusOptions As System.Windows.Forms.Panel
    Friend WithEvents txtAdvancedFocusInterval As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblAdvancedFullDiscoveryEvery As System.Windows.Forms.Label
    Friend WithEvents dudAdvancedFocusUnit As System.Windows.Forms.DomainUpDown
    Friend WithEvents chkAdvancedFocusScan As System.Windows.Forms.CheckBox
    Friend WithEvents gbAdvancedCommunityStrings As System.Windows.Forms.GroupBox
    Friend WithEvents bAdvancedDown As System.Windows.Forms.Button
    Friend WithEvents bAdvancedRemove As System.Windows.Forms.Button
    Friend WithEvents bAdvancedUp As System.Windows.Forms.Button
    Friend WithEvents bAdvancedAdd As System.Windows.Forms.Button
    Friend WithEvents txtAdvancedCommunityString As System.Windows.Forms.TextBox
    Friend WithEvents lstAdvancedCommunityStrings As System.Windows.Forms.ListBox
    Friend WithEvents gpAdvancedPrivacy As System.Windows.Forms.GroupBox
    Friend WithEvents pcScan As ProfileControl
    Friend WithEvents tpScanLocal As System.Windows.Forms.TabPage
    Friend WithEvents gbAdvancedLocalOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkAdvancedEnablePush As System.Windows.Forms.CheckBox
    Friend WithEvents drcLocalRepeat As DateRepeatControl
    Friend WithEvents bAdvancedCredChange As System.Windows.Forms.Button
    Friend WithEvents lblAdvancedCredTitle As System.Windows.Forms.Label
    Friend WithEvents lblAdvancedCredentials As System.Windows.Forms.Label
    Friend WithEvents bScanLocalClearCreds As System.Windows.Forms.Button
    Friend WithEvents nudAdvancedThreads As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblAdvancedThreads As System.Windows.Forms.Label
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents mnuFileConfiguration As ToolStripMenuItem
    Friend WithEvents mnuFileConfigBackup As ToolStripMenuItem
    Friend WithEvents mnuFileConfigLoadBackup As ToolStripMenuItem
    Friend WithEvents nudAdvancedWebTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblAdvancedWebTimeout As System.Windows.Forms.Label
    Friend WithEvents lblCommunicationUsingURLLabel As System.Windows.Forms.Label
    Friend WithEvents lblCommunicationServer As System.Windows.Forms.Label
    Friend WithEvents txtCommunicationServer As System.Windows.Forms.TextBox
End Class
