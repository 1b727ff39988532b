Partial Class AgentManagementForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AgentManagementForm))
        Me.chkDoOSDetect = New System.Windows.Forms.CheckBox
        Me.tsTop = New System.Windows.Forms.ToolStrip
        Me.tsTopProfileLabel = New System.Windows.Forms.ToolStripLabel
        Me.cboProfiles = New System.Windows.Forms.ToolStripComboBox
        Me.tsTopSep1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsTopScanAll = New System.Windows.Forms.ToolStripButton
        Me.tsTopCancel = New System.Windows.Forms.ToolStripButton
        Me.tsTopSep2 = New System.Windows.Forms.ToolStripSeparator
        Me.tsTopUserLabel = New System.Windows.Forms.ToolStripLabel
        Me.tsTopUser = New System.Windows.Forms.ToolStripLabel
        Me.tsTopAuthentication = New System.Windows.Forms.ToolStripLabel
        Me.tsTopSpecify = New System.Windows.Forms.ToolStripButton
        Me.tsTopCurrentUser = New System.Windows.Forms.ToolStripButton
        Me.tsProgress = New System.Windows.Forms.StatusStrip
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.tsProgressBar = New System.Windows.Forms.ToolStripProgressBar
        Me.tsBottom = New System.Windows.Forms.ToolStrip
        Me.tsBottomPerform = New System.Windows.Forms.ToolStripLabel
        Me.tsBottomInstall = New System.Windows.Forms.ToolStripButton
        Me.tsBottomUninstall = New System.Windows.Forms.ToolStripButton
        Me.tsBottomGetData = New System.Windows.Forms.ToolStripButton
        Me.tsBottomRescan = New System.Windows.Forms.ToolStripButton
        Me.tsBottomSep1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsBottomCurrentMSILabel = New System.Windows.Forms.ToolStripLabel
        Me.tsBottomCurrentMSI = New System.Windows.Forms.ToolStripLabel
        Me.tsBottomSpecify = New System.Windows.Forms.ToolStripButton
        Me.tsBottomDefault = New System.Windows.Forms.ToolStripButton
        Me.tsSelect = New System.Windows.Forms.ToolStrip
        Me.tsCheckLabel = New System.Windows.Forms.ToolStripLabel
        Me.AllLinkLabel = New System.Windows.Forms.ToolStripLabel
        Me.NoneLinkLabel = New System.Windows.Forms.ToolStripLabel
        Me.InstalledLinkLabel = New System.Windows.Forms.ToolStripLabel
        Me.NotInstalledLinkLabel = New System.Windows.Forms.ToolStripLabel
        Me.lvData = New AgentListView
        Me.chIPAddress = New System.Windows.Forms.ColumnHeader
        Me.chStatus = New System.Windows.Forms.ColumnHeader
        Me.chMessages = New System.Windows.Forms.ColumnHeader
        Me.chHostname = New System.Windows.Forms.ColumnHeader
        Me.chDescription = New System.Windows.Forms.ColumnHeader
        Me.chFramework = New System.Windows.Forms.ColumnHeader
        Me.tsTop.SuspendLayout()
        Me.tsProgress.SuspendLayout()
        Me.tsBottom.SuspendLayout()
        Me.tsSelect.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkDoOSDetect
        '
        Me.chkDoOSDetect.AutoSize = True
        Me.chkDoOSDetect.Checked = True
        Me.chkDoOSDetect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDoOSDetect.Location = New System.Drawing.Point(526, 32)
        Me.chkDoOSDetect.Name = "chkDoOSDetect"
        Me.chkDoOSDetect.Size = New System.Drawing.Size(104, 17)
        Me.chkDoOSDetect.TabIndex = 20
        Me.chkDoOSDetect.Text = "Resolve OS Info"
        Me.chkDoOSDetect.UseVisualStyleBackColor = True
        Me.chkDoOSDetect.Visible = False
        '
        'tsTop
        '
        Me.tsTop.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsTopProfileLabel, Me.cboProfiles, Me.tsTopSep1, Me.tsTopScanAll, Me.tsTopCancel, Me.tsTopSep2, Me.tsTopUserLabel, Me.tsTopUser, Me.tsTopAuthentication, Me.tsTopSpecify, Me.tsTopCurrentUser})
        Me.tsTop.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.tsTop.Location = New System.Drawing.Point(0, 0)
        Me.tsTop.Name = "tsTop"
        Me.tsTop.Size = New System.Drawing.Size(884, 25)
        Me.tsTop.TabIndex = 26
        Me.tsTop.Text = "ToolStrip1"
        '
        'tsTopProfileLabel
        '
        Me.tsTopProfileLabel.Name = "tsTopProfileLabel"
        Me.tsTopProfileLabel.Size = New System.Drawing.Size(44, 22)
        Me.tsTopProfileLabel.Text = "Profile:"
        '
        'cboProfiles
        '
        Me.cboProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProfiles.Name = "cboProfiles"
        Me.cboProfiles.Size = New System.Drawing.Size(121, 25)
        '
        'tsTopSep1
        '
        Me.tsTopSep1.Name = "tsTopSep1"
        Me.tsTopSep1.Size = New System.Drawing.Size(6, 25)
        '
        'tsTopScanAll
        '
        Me.tsTopScanAll.Image = CType(resources.GetObject("tsTopScanAll.Image"), System.Drawing.Image)
        Me.tsTopScanAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsTopScanAll.Name = "tsTopScanAll"
        Me.tsTopScanAll.Size = New System.Drawing.Size(69, 22)
        Me.tsTopScanAll.Text = "Scan All"
        '
        'tsTopCancel
        '
        Me.tsTopCancel.Enabled = False
        Me.tsTopCancel.Image = CType(resources.GetObject("tsTopCancel.Image"), System.Drawing.Image)
        Me.tsTopCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsTopCancel.Name = "tsTopCancel"
        Me.tsTopCancel.Size = New System.Drawing.Size(63, 22)
        Me.tsTopCancel.Text = "Cancel"
        '
        'tsTopSep2
        '
        Me.tsTopSep2.Name = "tsTopSep2"
        Me.tsTopSep2.Size = New System.Drawing.Size(6, 25)
        '
        'tsTopUserLabel
        '
        Me.tsTopUserLabel.Name = "tsTopUserLabel"
        Me.tsTopUserLabel.Size = New System.Drawing.Size(33, 22)
        Me.tsTopUserLabel.Text = "User:"
        '
        'tsTopUser
        '
        Me.tsTopUser.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.tsTopUser.Name = "tsTopUser"
        Me.tsTopUser.Size = New System.Drawing.Size(79, 22)
        Me.tsTopUser.Text = "Current User"
        '
        'tsTopAuthentication
        '
        Me.tsTopAuthentication.Name = "tsTopAuthentication"
        Me.tsTopAuthentication.Padding = New System.Windows.Forms.Padding(15, 0, 15, 0)
        Me.tsTopAuthentication.Size = New System.Drawing.Size(30, 22)
        '
        'tsTopSpecify
        '
        Me.tsTopSpecify.Image = CType(resources.GetObject("tsTopSpecify.Image"), System.Drawing.Image)
        Me.tsTopSpecify.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsTopSpecify.Name = "tsTopSpecify"
        Me.tsTopSpecify.Size = New System.Drawing.Size(65, 22)
        Me.tsTopSpecify.Text = "Specify"
        '
        'tsTopCurrentUser
        '
        Me.tsTopCurrentUser.Image = CType(resources.GetObject("tsTopCurrentUser.Image"), System.Drawing.Image)
        Me.tsTopCurrentUser.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsTopCurrentUser.Name = "tsTopCurrentUser"
        Me.tsTopCurrentUser.Size = New System.Drawing.Size(93, 22)
        Me.tsTopCurrentUser.Text = "Current User"
        '
        'tsProgress
        '
        Me.tsProgress.AllowDrop = True
        Me.tsProgress.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus, Me.tsProgressBar})
        Me.tsProgress.Location = New System.Drawing.Point(0, 642)
        Me.tsProgress.Name = "tsProgress"
        Me.tsProgress.Size = New System.Drawing.Size(884, 22)
        Me.tsProgress.TabIndex = 32
        Me.tsProgress.Text = "StatusStrip1"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = False
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(250, 17)
        Me.lblStatus.Text = "Status"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tsProgressBar
        '
        Me.tsProgressBar.AutoSize = False
        Me.tsProgressBar.Name = "tsProgressBar"
        Me.tsProgressBar.Size = New System.Drawing.Size(100, 16)
        '
        'tsBottom
        '
        Me.tsBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tsBottom.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsBottomPerform, Me.tsBottomInstall, Me.tsBottomUninstall, Me.tsBottomGetData, Me.tsBottomRescan, Me.tsBottomSep1, Me.tsBottomCurrentMSILabel, Me.tsBottomCurrentMSI, Me.tsBottomSpecify, Me.tsBottomDefault})
        Me.tsBottom.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.tsBottom.Location = New System.Drawing.Point(0, 617)
        Me.tsBottom.Name = "tsBottom"
        Me.tsBottom.Size = New System.Drawing.Size(884, 25)
        Me.tsBottom.TabIndex = 33
        Me.tsBottom.Text = "ToolStrip1"
        '
        'tsBottomPerform
        '
        Me.tsBottomPerform.Name = "tsBottomPerform"
        Me.tsBottomPerform.Size = New System.Drawing.Size(128, 22)
        Me.tsBottomPerform.Text = "Perform with Checked:"
        '
        'tsBottomInstall
        '
        Me.tsBottomInstall.Enabled = False
        Me.tsBottomInstall.Image = CType(resources.GetObject("tsBottomInstall.Image"), System.Drawing.Image)
        Me.tsBottomInstall.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBottomInstall.Name = "tsBottomInstall"
        Me.tsBottomInstall.Size = New System.Drawing.Size(58, 22)
        Me.tsBottomInstall.Text = "Install"
        '
        'tsBottomUninstall
        '
        Me.tsBottomUninstall.Enabled = False
        Me.tsBottomUninstall.Image = CType(resources.GetObject("tsBottomUninstall.Image"), System.Drawing.Image)
        Me.tsBottomUninstall.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBottomUninstall.Name = "tsBottomUninstall"
        Me.tsBottomUninstall.Size = New System.Drawing.Size(73, 22)
        Me.tsBottomUninstall.Text = "Uninstall"
        '
        'tsBottomGetData
        '
        Me.tsBottomGetData.Enabled = False
        Me.tsBottomGetData.Image = CType(resources.GetObject("tsBottomGetData.Image"), System.Drawing.Image)
        Me.tsBottomGetData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBottomGetData.Name = "tsBottomGetData"
        Me.tsBottomGetData.Size = New System.Drawing.Size(72, 22)
        Me.tsBottomGetData.Text = "Get Data"
        '
        'tsBottomRescan
        '
        Me.tsBottomRescan.Enabled = False
        Me.tsBottomRescan.Image = CType(resources.GetObject("tsBottomRescan.Image"), System.Drawing.Image)
        Me.tsBottomRescan.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBottomRescan.Name = "tsBottomRescan"
        Me.tsBottomRescan.Size = New System.Drawing.Size(64, 22)
        Me.tsBottomRescan.Text = "Rescan"
        '
        'tsBottomSep1
        '
        Me.tsBottomSep1.Name = "tsBottomSep1"
        Me.tsBottomSep1.Size = New System.Drawing.Size(6, 25)
        '
        'tsBottomCurrentMSILabel
        '
        Me.tsBottomCurrentMSILabel.Name = "tsBottomCurrentMSILabel"
        Me.tsBottomCurrentMSILabel.Size = New System.Drawing.Size(164, 22)
        Me.tsBottomCurrentMSILabel.Text = "Local Agent Installer Package:"
        '
        'tsBottomCurrentMSI
        '
        Me.tsBottomCurrentMSI.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsBottomCurrentMSI.Name = "tsBottomCurrentMSI"
        Me.tsBottomCurrentMSI.Size = New System.Drawing.Size(75, 22)
        Me.tsBottomCurrentMSI.Text = "Current MSI"
        '
        'tsBottomSpecify
        '
        Me.tsBottomSpecify.Image = CType(resources.GetObject("tsBottomSpecify.Image"), System.Drawing.Image)
        Me.tsBottomSpecify.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBottomSpecify.Name = "tsBottomSpecify"
        Me.tsBottomSpecify.Size = New System.Drawing.Size(65, 22)
        Me.tsBottomSpecify.Text = "Specify"
        '
        'tsBottomDefault
        '
        Me.tsBottomDefault.Image = CType(resources.GetObject("tsBottomDefault.Image"), System.Drawing.Image)
        Me.tsBottomDefault.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBottomDefault.Name = "tsBottomDefault"
        Me.tsBottomDefault.Size = New System.Drawing.Size(87, 22)
        Me.tsBottomDefault.Text = "Use Default"
        '
        'tsSelect
        '
        Me.tsSelect.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tsSelect.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsCheckLabel, Me.AllLinkLabel, Me.NoneLinkLabel, Me.InstalledLinkLabel, Me.NotInstalledLinkLabel})
        Me.tsSelect.Location = New System.Drawing.Point(0, 592)
        Me.tsSelect.Name = "tsSelect"
        Me.tsSelect.Size = New System.Drawing.Size(884, 25)
        Me.tsSelect.TabIndex = 36
        Me.tsSelect.Text = "ToolStrip1"
        '
        'tsCheckLabel
        '
        Me.tsCheckLabel.Name = "tsCheckLabel"
        Me.tsCheckLabel.Size = New System.Drawing.Size(43, 22)
        Me.tsCheckLabel.Text = "Check:"
        '
        'AllLinkLabel
        '
        Me.AllLinkLabel.IsLink = True
        Me.AllLinkLabel.Name = "AllLinkLabel"
        Me.AllLinkLabel.Size = New System.Drawing.Size(21, 22)
        Me.AllLinkLabel.Text = "All"
        '
        'NoneLinkLabel
        '
        Me.NoneLinkLabel.IsLink = True
        Me.NoneLinkLabel.Name = "NoneLinkLabel"
        Me.NoneLinkLabel.Size = New System.Drawing.Size(36, 22)
        Me.NoneLinkLabel.Text = "None"
        '
        'InstalledLinkLabel
        '
        Me.InstalledLinkLabel.IsLink = True
        Me.InstalledLinkLabel.Name = "InstalledLinkLabel"
        Me.InstalledLinkLabel.Size = New System.Drawing.Size(51, 22)
        Me.InstalledLinkLabel.Text = "Installed"
        '
        'NotInstalledLinkLabel
        '
        Me.NotInstalledLinkLabel.IsLink = True
        Me.NotInstalledLinkLabel.Name = "NotInstalledLinkLabel"
        Me.NotInstalledLinkLabel.Size = New System.Drawing.Size(74, 22)
        Me.NotInstalledLinkLabel.Text = "Not Installed"
        '
        'lvData
        '
        Me.lvData.CheckBoxes = True
        Me.lvData.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chIPAddress, Me.chStatus, Me.chMessages, Me.chHostname, Me.chDescription, Me.chFramework})
        Me.lvData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvData.FullRowSelect = True
        Me.lvData.GridLines = True
        Me.lvData.HideSelection = False
        Me.lvData.Location = New System.Drawing.Point(0, 25)
        Me.lvData.MultiSelect = False
        Me.lvData.Name = "lvData"
        Me.lvData.Size = New System.Drawing.Size(884, 567)
        Me.lvData.TabIndex = 37
        Me.lvData.UseCompatibleStateImageBehavior = False
        Me.lvData.View = System.Windows.Forms.View.Details
        '
        'chIPAddress
        '
        Me.chIPAddress.Text = "IP Address"
        Me.chIPAddress.Width = 100
        '
        'chStatus
        '
        Me.chStatus.Text = "Status"
        Me.chStatus.Width = 120
        '
        'chMessages
        '
        Me.chMessages.Text = "Messages"
        Me.chMessages.Width = 230
        '
        'chHostname
        '
        Me.chHostname.Text = "Hostname"
        Me.chHostname.Width = 125
        '
        'chDescription
        '
        Me.chDescription.Text = "Description"
        Me.chDescription.Width = 175
        '
        'chFramework
        '
        Me.chFramework.Text = "Framework"
        Me.chFramework.Width = 105
        '
        'frmAgentManagement
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 664)
        Me.Controls.Add(Me.lvData)
        Me.Controls.Add(Me.tsSelect)
        Me.Controls.Add(Me.tsBottom)
        Me.Controls.Add(Me.tsProgress)
        Me.Controls.Add(Me.tsTop)
        Me.Controls.Add(Me.chkDoOSDetect)
        Me.MinimizeBox = False
        Me.Name = "frmAgentManagement"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Title"
        Me.tsTop.ResumeLayout(False)
        Me.tsTop.PerformLayout()
        Me.tsProgress.ResumeLayout(False)
        Me.tsProgress.PerformLayout()
        Me.tsBottom.ResumeLayout(False)
        Me.tsBottom.PerformLayout()
        Me.tsSelect.ResumeLayout(False)
        Me.tsSelect.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkDoOSDetect As System.Windows.Forms.CheckBox
    Friend WithEvents tsTop As System.Windows.Forms.ToolStrip
    Friend WithEvents tsTopProfileLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cboProfiles As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tsTopScanAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsTopSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsTopSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsTopUserLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsTopUser As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsTopSpecify As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsTopCurrentUser As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsProgress As System.Windows.Forms.StatusStrip
    Friend WithEvents lblStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsBottom As System.Windows.Forms.ToolStrip
    Friend WithEvents tsBottomUninstall As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsBottomGetData As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsBottomRescan As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsTopCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsTopAuthentication As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsSelect As System.Windows.Forms.ToolStrip
End Class
