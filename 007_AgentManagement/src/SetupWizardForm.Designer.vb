<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetupWizardForm
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.cmdNext = New System.Windows.Forms.Button
		Me.cmdBack = New System.Windows.Forms.Button
		Me.cmdFinish = New System.Windows.Forms.Button
		Me.lblStepCnt = New System.Windows.Forms.Label
		Me.SeparatorPanel = New System.Windows.Forms.Panel
		Me.scMain = New System.Windows.Forms.SplitContainer
		Me.pbMainImg = New System.Windows.Forms.PictureBox
		Me.tcMain = New System.Windows.Forms.TabControl
		Me.tpWelcome = New System.Windows.Forms.TabPage
		Me.cboLanguages = New System.Windows.Forms.ComboBox
		Me.lblLanguage = New System.Windows.Forms.Label
		Me.lblMainMessage = New System.Windows.Forms.Label
		Me.lblMainTitle = New System.Windows.Forms.Label
		Me.tpActivation = New System.Windows.Forms.TabPage
		Me.ActivationControl = New AgentManagement.ActivationControl
		Me.lblActMessage = New System.Windows.Forms.Label
		Me.lblActTitle = New System.Windows.Forms.Label
		Me.lnkProxy = New System.Windows.Forms.LinkLabel
		Me.tpRanges = New System.Windows.Forms.TabPage
		Me.lblRanges = New System.Windows.Forms.Label
		Me.lblScanMessage = New System.Windows.Forms.Label
		Me.lstRanges = New System.Windows.Forms.ListBox
		Me.lblScanTitle = New System.Windows.Forms.Label
		Me.tpUpdates = New System.Windows.Forms.TabPage
		Me.lblUpdatesMessage = New System.Windows.Forms.Label
		Me.lblUpdatesTitle = New System.Windows.Forms.Label
		Me.chkUpdates = New System.Windows.Forms.CheckBox
		Me.tpComplete = New System.Windows.Forms.TabPage
		Me.chkInstall = New System.Windows.Forms.CheckBox
		Me.chkStart = New System.Windows.Forms.CheckBox
		Me.lblSetupCompleteMsg = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.scMain.Panel1.SuspendLayout()
		Me.scMain.Panel2.SuspendLayout()
		Me.scMain.SuspendLayout()
		CType(Me.pbMainImg, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tcMain.SuspendLayout()
		Me.tpWelcome.SuspendLayout()
		Me.tpActivation.SuspendLayout()
		Me.tpRanges.SuspendLayout()
		Me.tpUpdates.SuspendLayout()
		Me.tpComplete.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmdNext
		'
		Me.cmdNext.Location = New System.Drawing.Point(529, 348)
		Me.cmdNext.Name = "cmdNext"
		Me.cmdNext.Size = New System.Drawing.Size(75, 23)
		Me.cmdNext.TabIndex = 5
		Me.cmdNext.Text = "Next >"
		Me.cmdNext.UseVisualStyleBackColor = True
		'
		'cmdBack
		'
		Me.cmdBack.Location = New System.Drawing.Point(450, 348)
		Me.cmdBack.Name = "cmdBack"
		Me.cmdBack.Size = New System.Drawing.Size(75, 23)
		Me.cmdBack.TabIndex = 4
		Me.cmdBack.Text = "< Back"
		Me.cmdBack.UseVisualStyleBackColor = True
		'
		'cmdFinish
		'
		Me.cmdFinish.Location = New System.Drawing.Point(360, 348)
		Me.cmdFinish.Name = "cmdFinish"
		Me.cmdFinish.Size = New System.Drawing.Size(75, 23)
		Me.cmdFinish.TabIndex = 3
		Me.cmdFinish.Text = "Finish"
		Me.cmdFinish.UseVisualStyleBackColor = True
		'
		'lblStepCnt
		'
		Me.lblStepCnt.Location = New System.Drawing.Point(12, 353)
		Me.lblStepCnt.Name = "lblStepCnt"
		Me.lblStepCnt.Size = New System.Drawing.Size(143, 23)
		Me.lblStepCnt.TabIndex = 2
		Me.lblStepCnt.Text = "Step Number"
		'
		'SeparatorPanel
		'
		Me.SeparatorPanel.BackColor = System.Drawing.Color.Black
		Me.SeparatorPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.SeparatorPanel.Location = New System.Drawing.Point(0, 342)
		Me.SeparatorPanel.Name = "pnlSep"
		Me.SeparatorPanel.Size = New System.Drawing.Size(622, 1)
		Me.SeparatorPanel.TabIndex = 1
		'
		'scMain
		'
		Me.scMain.BackColor = System.Drawing.SystemColors.Control
		Me.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
		Me.scMain.IsSplitterFixed = True
		Me.scMain.Location = New System.Drawing.Point(0, 0)
		Me.scMain.Name = "scMain"
		'
		'scMain.Panel1
		'
		Me.scMain.Panel1.BackColor = System.Drawing.SystemColors.Control
		Me.scMain.Panel1.Controls.Add(Me.pbMainImg)
		Me.scMain.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
		'
		'scMain.Panel2
		'
		Me.scMain.Panel2.Controls.Add(Me.tcMain)
		Me.scMain.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.scMain.Size = New System.Drawing.Size(616, 342)
		Me.scMain.SplitterDistance = 204
		Me.scMain.TabIndex = 0
		Me.scMain.TabStop = False
		'
		'pbMainImg
		'
		Me.pbMainImg.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pbMainImg.InitialImage = Nothing
		Me.pbMainImg.Location = New System.Drawing.Point(0, 0)
		Me.pbMainImg.Name = "pbMainImg"
		Me.pbMainImg.Size = New System.Drawing.Size(204, 342)
		Me.pbMainImg.TabIndex = 7
		Me.pbMainImg.TabStop = False
		'
		'tcMain
		'
		Me.tcMain.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
		Me.tcMain.Controls.Add(Me.tpWelcome)
		Me.tcMain.Controls.Add(Me.tpActivation)
		Me.tcMain.Controls.Add(Me.tpRanges)
		Me.tcMain.Controls.Add(Me.tpUpdates)
		Me.tcMain.Controls.Add(Me.tpComplete)
		Me.tcMain.Location = New System.Drawing.Point(-3, -1)
		Me.tcMain.Name = "tcMain"
		Me.tcMain.SelectedIndex = 0
		Me.tcMain.Size = New System.Drawing.Size(411, 343)
		Me.tcMain.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
		Me.tcMain.TabIndex = 0
		'
		'tpWelcome
		'
		Me.tpWelcome.Controls.Add(Me.cboLanguages)
		Me.tpWelcome.Controls.Add(Me.lblLanguage)
		Me.tpWelcome.Controls.Add(Me.lblMainMessage)
		Me.tpWelcome.Controls.Add(Me.lblMainTitle)
		Me.tpWelcome.Location = New System.Drawing.Point(4, 25)
		Me.tpWelcome.Name = "tpWelcome"
		Me.tpWelcome.Size = New System.Drawing.Size(403, 314)
		Me.tpWelcome.TabIndex = 5
		Me.tpWelcome.Text = "Welcome"
		Me.tpWelcome.UseVisualStyleBackColor = True
		'
		'cboLanguages
		'
		Me.cboLanguages.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboLanguages.FormattingEnabled = True
		Me.cboLanguages.Location = New System.Drawing.Point(13, 242)
		Me.cboLanguages.Name = "cboLanguages"
		Me.cboLanguages.Size = New System.Drawing.Size(382, 21)
		Me.cboLanguages.TabIndex = 3
		'
		'lblLanguage
		'
		Me.lblLanguage.Location = New System.Drawing.Point(10, 223)
		Me.lblLanguage.Name = "lblLanguage"
		Me.lblLanguage.Size = New System.Drawing.Size(92, 16)
		Me.lblLanguage.TabIndex = 2
		Me.lblLanguage.Text = "Language:"
		'
		'lblMainMessage
		'
		Me.lblMainMessage.Location = New System.Drawing.Point(35, 67)
		Me.lblMainMessage.Name = "lblMainMessage"
		Me.lblMainMessage.Size = New System.Drawing.Size(360, 74)
		Me.lblMainMessage.TabIndex = 1
		Me.lblMainMessage.Text = "This wizard will guide you through the configuration process, which consists of f" & _
			"our steps, to setup your {0}. Start by selecting your preferred language at the " & _
			"bottom of this window."
		'
		'lblMainTitle
		'
		Me.lblMainTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMainTitle.Location = New System.Drawing.Point(36, 8)
		Me.lblMainTitle.Name = "lblMainTitle"
		Me.lblMainTitle.Size = New System.Drawing.Size(330, 45)
		Me.lblMainTitle.TabIndex = 0
		Me.lblMainTitle.Text = "Welcome to the {0} Setup Wizard!"
		Me.lblMainTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'tpActivation
		'
		Me.tpActivation.Controls.Add(Me.ActivationControl)
		Me.tpActivation.Controls.Add(Me.lblActMessage)
		Me.tpActivation.Controls.Add(Me.lblActTitle)
		Me.tpActivation.Controls.Add(Me.lnkProxy)
		Me.tpActivation.Location = New System.Drawing.Point(4, 25)
		Me.tpActivation.Name = "tpActivation"
		Me.tpActivation.Size = New System.Drawing.Size(403, 314)
		Me.tpActivation.TabIndex = 4
		Me.tpActivation.Text = "Activation"
		Me.tpActivation.UseVisualStyleBackColor = True
		'
		'ActivationControl
		'
		Me.ActivationControl.Location = New System.Drawing.Point(32, 127)
		Me.ActivationControl.MaximumSize = New System.Drawing.Size(360, 105)
		Me.ActivationControl.MinimumSize = New System.Drawing.Size(360, 105)
		Me.ActivationControl.Name = "ActivationControl"
		Me.ActivationControl.ServerUrl = ""
		Me.ActivationControl.Size = New System.Drawing.Size(360, 105)
		Me.ActivationControl.TabIndex = 2
		'
		'lblActMessage
		'
		Me.lblActMessage.Location = New System.Drawing.Point(32, 50)
		Me.lblActMessage.Name = "lblActMessage"
		Me.lblActMessage.Size = New System.Drawing.Size(360, 74)
		Me.lblActMessage.TabIndex = 1
		Me.lblActMessage.Text = "Please key in your activation information. Once you are finished, click next to c" & _
			"ontinue. To configure a proxy server, click ""Show Proxy Configuration"" in the low" & _
			"er right corner."
		'
		'lblActTitle
		'
		Me.lblActTitle.AutoSize = True
		Me.lblActTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblActTitle.Location = New System.Drawing.Point(10, 12)
		Me.lblActTitle.Name = "lblActTitle"
		Me.lblActTitle.Size = New System.Drawing.Size(107, 18)
		Me.lblActTitle.TabIndex = 0
		Me.lblActTitle.Text = "{0} Activation"
		'
		'lnkProxy
		'
		Me.lnkProxy.Anchor = System.Windows.Forms.AnchorStyles.Right
		Me.lnkProxy.AutoSize = True
		Me.lnkProxy.Location = New System.Drawing.Point(262, 292)
		Me.lnkProxy.Name = "lnkProxy"
		Me.lnkProxy.Size = New System.Drawing.Size(130, 13)
		Me.lnkProxy.TabIndex = 3
		Me.lnkProxy.TabStop = True
		Me.lnkProxy.Text = "Show Proxy Configuration"
		'
		'tpRanges
		'
		Me.tpRanges.Controls.Add(Me.lblRanges)
		Me.tpRanges.Controls.Add(Me.lblScanMessage)
		Me.tpRanges.Controls.Add(Me.lstRanges)
		Me.tpRanges.Controls.Add(Me.lblScanTitle)
		Me.tpRanges.Location = New System.Drawing.Point(4, 25)
		Me.tpRanges.Name = "tpRanges"
		Me.tpRanges.Size = New System.Drawing.Size(403, 314)
		Me.tpRanges.TabIndex = 1
		Me.tpRanges.Text = "Ranges"
		Me.tpRanges.UseVisualStyleBackColor = True
		'
		'lblRanges
		'
		Me.lblRanges.Location = New System.Drawing.Point(32, 127)
		Me.lblRanges.Name = "lblRanges"
		Me.lblRanges.Size = New System.Drawing.Size(100, 16)
		Me.lblRanges.TabIndex = 2
		Me.lblRanges.Text = "Scan Ranges:"
		'
		'lblScanMessage
		'
		Me.lblScanMessage.Location = New System.Drawing.Point(32, 50)
		Me.lblScanMessage.Name = "lblScanMessage"
		Me.lblScanMessage.Size = New System.Drawing.Size(360, 74)
		Me.lblScanMessage.TabIndex = 1
		Me.lblScanMessage.Text = "The following scan ranges have been pre-configured to match your network settings." & _
			" You can edit these ranges after the setup is complete by opening the {0} and navi" & _
			"gating to the ""Scan"" tab.  "
		'
		'lstRanges
		'
		Me.lstRanges.FormattingEnabled = True
		Me.lstRanges.Location = New System.Drawing.Point(148, 127)
		Me.lstRanges.Name = "lstRanges"
		Me.lstRanges.Size = New System.Drawing.Size(231, 82)
		Me.lstRanges.TabIndex = 3
		'
		'lblScanTitle
		'
		Me.lblScanTitle.AutoSize = True
		Me.lblScanTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblScanTitle.Location = New System.Drawing.Point(10, 12)
		Me.lblScanTitle.Name = "lblScanTitle"
		Me.lblScanTitle.Size = New System.Drawing.Size(112, 18)
		Me.lblScanTitle.TabIndex = 0
		Me.lblScanTitle.Text = "Scan Settings"
		'
		'tpUpdates
		'
		Me.tpUpdates.Controls.Add(Me.lblUpdatesMessage)
		Me.tpUpdates.Controls.Add(Me.lblUpdatesTitle)
		Me.tpUpdates.Controls.Add(Me.chkUpdates)
		Me.tpUpdates.Location = New System.Drawing.Point(4, 25)
		Me.tpUpdates.Name = "tpUpdates"
		Me.tpUpdates.Size = New System.Drawing.Size(403, 314)
		Me.tpUpdates.TabIndex = 2
		Me.tpUpdates.Text = "Updates"
		Me.tpUpdates.UseVisualStyleBackColor = True
		'
		'lblUpdatesMessage
		'
		Me.lblUpdatesMessage.Location = New System.Drawing.Point(32, 50)
		Me.lblUpdatesMessage.Name = "lblUpdatesMessage"
		Me.lblUpdatesMessage.Size = New System.Drawing.Size(360, 74)
		Me.lblUpdatesMessage.TabIndex = 1
		Me.lblUpdatesMessage.Text = "Intelligent updates allow your server to send commands to this {0} to notify it th" & _
			"at an update is available. This option is strongly recommended."
		'
		'lblUpdatesTitle
		'
		Me.lblUpdatesTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblUpdatesTitle.Location = New System.Drawing.Point(10, 12)
		Me.lblUpdatesTitle.Name = "lblUpdatesTitle"
		Me.lblUpdatesTitle.Size = New System.Drawing.Size(337, 18)
		Me.lblUpdatesTitle.TabIndex = 0
		Me.lblUpdatesTitle.Text = "Intelligent Updates"
		'
		'chkUpdates
		'
		Me.chkUpdates.Checked = True
		Me.chkUpdates.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkUpdates.Location = New System.Drawing.Point(35, 144)
		Me.chkUpdates.Name = "chkUpdates"
		Me.chkUpdates.Size = New System.Drawing.Size(229, 27)
		Me.chkUpdates.TabIndex = 2
		Me.chkUpdates.Text = "Allow Intelligent Updates"
		Me.chkUpdates.UseVisualStyleBackColor = True
		'
		'tpComplete
		'
		Me.tpComplete.Controls.Add(Me.chkInstall)
		Me.tpComplete.Controls.Add(Me.chkStart)
		Me.tpComplete.Controls.Add(Me.lblSetupCompleteMsg)
		Me.tpComplete.Controls.Add(Me.Label2)
		Me.tpComplete.Location = New System.Drawing.Point(4, 25)
		Me.tpComplete.Name = "tpComplete"
		Me.tpComplete.Size = New System.Drawing.Size(403, 314)
		Me.tpComplete.TabIndex = 6
		Me.tpComplete.Text = "Complete"
		Me.tpComplete.UseVisualStyleBackColor = True
		'
		'chkInstall
		'
		Me.chkInstall.AutoSize = True
		Me.chkInstall.Checked = True
		Me.chkInstall.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkInstall.Location = New System.Drawing.Point(35, 195)
		Me.chkInstall.Name = "chkInstall"
		Me.chkInstall.Size = New System.Drawing.Size(122, 17)
		Me.chkInstall.TabIndex = 3
		Me.chkInstall.Text = "Start the {0} Service"
		Me.chkInstall.UseVisualStyleBackColor = True
		'
		'chkStart
		'
		Me.chkStart.AutoSize = True
		Me.chkStart.Checked = True
		Me.chkStart.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkStart.Location = New System.Drawing.Point(35, 149)
		Me.chkStart.Name = "chkStart"
		Me.chkStart.Size = New System.Drawing.Size(132, 17)
		Me.chkStart.TabIndex = 2
		Me.chkStart.Text = "Open the {0} Interface"
		Me.chkStart.UseVisualStyleBackColor = True
		'
		'lblSetupCompleteMsg
		'
		Me.lblSetupCompleteMsg.Location = New System.Drawing.Point(32, 50)
		Me.lblSetupCompleteMsg.Name = "lblSetupCompleteMsg"
		Me.lblSetupCompleteMsg.Size = New System.Drawing.Size(360, 97)
		Me.lblSetupCompleteMsg.TabIndex = 1
		Me.lblSetupCompleteMsg.Text = "Congratulations! you've successfully configured your {0}. If you'd like to change" & _
			" any of these settings, you can do so by running the Data Collector Agent."
		'
		'Label2
		'
		Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.Location = New System.Drawing.Point(10, 12)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(337, 18)
		Me.Label2.TabIndex = 0
		Me.Label2.Text = "Setup is Complete!"
		'
		'SetupWizardForm
		'
		Me.AcceptButton = Me.cmdNext
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(616, 375)
		Me.Controls.Add(Me.SeparatorPanel)
		Me.Controls.Add(Me.lblStepCnt)
		Me.Controls.Add(Me.scMain)
		Me.Controls.Add(Me.cmdFinish)
		Me.Controls.Add(Me.cmdNext)
		Me.Controls.Add(Me.cmdBack)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmSetupWizard"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "DCA Setup Wizard"
		Me.scMain.Panel1.ResumeLayout(False)
		Me.scMain.Panel2.ResumeLayout(False)
		Me.scMain.ResumeLayout(False)
		CType(Me.pbMainImg, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tcMain.ResumeLayout(False)
		Me.tpWelcome.ResumeLayout(False)
		Me.tpActivation.ResumeLayout(False)
		Me.tpActivation.PerformLayout()
		Me.tpRanges.ResumeLayout(False)
		Me.tpRanges.PerformLayout()
		Me.tpUpdates.ResumeLayout(False)
		Me.tpComplete.ResumeLayout(False)
		Me.tpComplete.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents cmdNext As System.Windows.Forms.Button
	Friend WithEvents cmdBack As System.Windows.Forms.Button
	Friend WithEvents cmdFinish As System.Windows.Forms.Button
	Friend WithEvents scMain As System.Windows.Forms.SplitContainer
	Friend WithEvents tcMain As System.Windows.Forms.TabControl
	Friend WithEvents tpActivation As System.Windows.Forms.TabPage
	Friend WithEvents lblActMessage As System.Windows.Forms.Label
	Friend WithEvents lblActTitle As System.Windows.Forms.Label
	Friend WithEvents lnkProxy As System.Windows.Forms.LinkLabel
	Friend WithEvents tpRanges As System.Windows.Forms.TabPage
	Friend WithEvents lblRanges As System.Windows.Forms.Label
	Friend WithEvents lblScanMessage As System.Windows.Forms.Label
	Friend WithEvents lstRanges As System.Windows.Forms.ListBox
	Friend WithEvents lblScanTitle As System.Windows.Forms.Label
	Friend WithEvents tpUpdates As System.Windows.Forms.TabPage
	Friend WithEvents lblUpdatesMessage As System.Windows.Forms.Label
	Friend WithEvents lblUpdatesTitle As System.Windows.Forms.Label
	Friend WithEvents chkUpdates As System.Windows.Forms.CheckBox
	Friend WithEvents pbMainImg As System.Windows.Forms.PictureBox
	Friend WithEvents tpWelcome As System.Windows.Forms.TabPage
	Friend WithEvents tpComplete As System.Windows.Forms.TabPage
	Friend WithEvents lblMainTitle As System.Windows.Forms.Label
	Friend WithEvents lblMainMessage As System.Windows.Forms.Label
	Friend WithEvents cboLanguages As System.Windows.Forms.ComboBox
	Friend WithEvents lblLanguage As System.Windows.Forms.Label
    Friend WithEvents chkStart As System.Windows.Forms.CheckBox
    Friend WithEvents lblSetupCompleteMsg As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents lblStepCnt As System.Windows.Forms.Label
	Friend WithEvents SeparatorPanel As System.Windows.Forms.Panel
    Friend WithEvents ActivationControl As AgentManagement.ActivationControl
    Friend WithEvents chkInstall As System.Windows.Forms.CheckBox
    Friend WithEvents chkRemoteConfig As System.Windows.Forms.CheckBox
End Class
