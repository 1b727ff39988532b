<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProxySettingsControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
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
        Me.rdoNoProxy = New System.Windows.Forms.RadioButton
        Me.txtCommunicationPort = New System.Windows.Forms.TextBox
        Me.pnlProxyAuthentication = New System.Windows.Forms.Panel
        Me.cboCredentialType = New System.Windows.Forms.ComboBox
        Me.lblCommunicationCredentialType = New System.Windows.Forms.Label
        Me.chkUseProxyAuthentication = New System.Windows.Forms.CheckBox
        Me.rdoDefaultAuthentication = New System.Windows.Forms.RadioButton
        Me.bCommunicationLoadCurrent = New System.Windows.Forms.Button
        Me.txtCommunicationProxyDomain = New System.Windows.Forms.TextBox
        Me.lblCommunicationProxyDomain = New System.Windows.Forms.Label
        Me.txtCommunicationProxyPassword = New System.Windows.Forms.TextBox
        Me.lbCommunicationlProxyPassword = New System.Windows.Forms.Label
        Me.txtCommunicationProxyUsername = New System.Windows.Forms.TextBox
        Me.rdoCustomAuthentication = New System.Windows.Forms.RadioButton
        Me.lblCommunicationProxyUsername = New System.Windows.Forms.Label
        Me.lblCommunicationPort = New System.Windows.Forms.Label
        Me.txtCommunicationServer = New System.Windows.Forms.TextBox
        Me.lblCommunicationServer = New System.Windows.Forms.Label
        Me.rdoCustomProxy = New System.Windows.Forms.RadioButton
        Me.rdoWindowsProxy = New System.Windows.Forms.RadioButton
        Me.pnlProxyAuthentication.SuspendLayout()
        Me.SuspendLayout()
        '
        'rdoNoProxy
        '
        Me.rdoNoProxy.AutoSize = True
        Me.rdoNoProxy.Checked = True
        Me.rdoNoProxy.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoNoProxy.Location = New System.Drawing.Point(9, 3)
        Me.rdoNoProxy.Name = "rdoNoProxy"
        Me.rdoNoProxy.Size = New System.Drawing.Size(51, 17)
        Me.rdoNoProxy.TabIndex = 0
        Me.rdoNoProxy.TabStop = True
        Me.rdoNoProxy.Text = "None"
        Me.rdoNoProxy.UseVisualStyleBackColor = True
        '
        'txtCommunicationPort
        '
        Me.txtCommunicationPort.Enabled = False
        Me.txtCommunicationPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtCommunicationPort.Location = New System.Drawing.Point(212, 73)
        Me.txtCommunicationPort.Name = "txtCommunicationPort"
        Me.txtCommunicationPort.Size = New System.Drawing.Size(57, 20)
        Me.txtCommunicationPort.TabIndex = 6
        '
        'pnlProxyAuthentication
        '
        Me.pnlProxyAuthentication.Controls.Add(Me.cboCredentialType)
        Me.pnlProxyAuthentication.Controls.Add(Me.lblCommunicationCredentialType)
        Me.pnlProxyAuthentication.Controls.Add(Me.chkUseProxyAuthentication)
        Me.pnlProxyAuthentication.Controls.Add(Me.rdoDefaultAuthentication)
        Me.pnlProxyAuthentication.Controls.Add(Me.bCommunicationLoadCurrent)
        Me.pnlProxyAuthentication.Controls.Add(Me.txtCommunicationProxyDomain)
        Me.pnlProxyAuthentication.Controls.Add(Me.lblCommunicationProxyDomain)
        Me.pnlProxyAuthentication.Controls.Add(Me.txtCommunicationProxyPassword)
        Me.pnlProxyAuthentication.Controls.Add(Me.lbCommunicationlProxyPassword)
        Me.pnlProxyAuthentication.Controls.Add(Me.txtCommunicationProxyUsername)
        Me.pnlProxyAuthentication.Controls.Add(Me.rdoCustomAuthentication)
        Me.pnlProxyAuthentication.Controls.Add(Me.lblCommunicationProxyUsername)
        Me.pnlProxyAuthentication.Enabled = False
        Me.pnlProxyAuthentication.Location = New System.Drawing.Point(6, 103)
        Me.pnlProxyAuthentication.Name = "pnlProxyAuthentication"
        Me.pnlProxyAuthentication.Size = New System.Drawing.Size(276, 165)
        Me.pnlProxyAuthentication.TabIndex = 7
        '
        'cboCredentialType
        '
        Me.cboCredentialType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCredentialType.FormattingEnabled = True
        Me.cboCredentialType.Items.AddRange(New Object() {"Basic", "NTLM", "Kerberos", "Digest", "Negotiate"})
        Me.cboCredentialType.Location = New System.Drawing.Point(156, 69)
        Me.cboCredentialType.Name = "cboCredentialType"
        Me.cboCredentialType.Size = New System.Drawing.Size(117, 21)
        Me.cboCredentialType.TabIndex = 11
        '
        'lblCommunicationCredentialType
        '
        Me.lblCommunicationCredentialType.AutoSize = True
        Me.lblCommunicationCredentialType.Enabled = False
        Me.lblCommunicationCredentialType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblCommunicationCredentialType.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCommunicationCredentialType.Location = New System.Drawing.Point(45, 72)
        Me.lblCommunicationCredentialType.Name = "lblCommunicationCredentialType"
        Me.lblCommunicationCredentialType.Size = New System.Drawing.Size(105, 13)
        Me.lblCommunicationCredentialType.TabIndex = 10
        Me.lblCommunicationCredentialType.Text = "Authentication Type:"
        Me.lblCommunicationCredentialType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkUseProxyAuthentication
        '
        Me.chkUseProxyAuthentication.AutoSize = True
        Me.chkUseProxyAuthentication.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkUseProxyAuthentication.Location = New System.Drawing.Point(9, 3)
        Me.chkUseProxyAuthentication.Name = "chkUseProxyAuthentication"
        Me.chkUseProxyAuthentication.Size = New System.Drawing.Size(94, 17)
        Me.chkUseProxyAuthentication.TabIndex = 0
        Me.chkUseProxyAuthentication.Text = "Authentication"
        Me.chkUseProxyAuthentication.UseVisualStyleBackColor = True
        '
        'rdoDefaultAuthentication
        '
        Me.rdoDefaultAuthentication.AutoSize = True
        Me.rdoDefaultAuthentication.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.rdoDefaultAuthentication.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoDefaultAuthentication.Location = New System.Drawing.Point(28, 22)
        Me.rdoDefaultAuthentication.Name = "rdoDefaultAuthentication"
        Me.rdoDefaultAuthentication.Size = New System.Drawing.Size(59, 17)
        Me.rdoDefaultAuthentication.TabIndex = 1
        Me.rdoDefaultAuthentication.Text = "Default"
        Me.rdoDefaultAuthentication.UseVisualStyleBackColor = True
        '
        'bCommunicationLoadCurrent
        '
        Me.bCommunicationLoadCurrent.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.bCommunicationLoadCurrent.Location = New System.Drawing.Point(156, 42)
        Me.bCommunicationLoadCurrent.Name = "bCommunicationLoadCurrent"
        Me.bCommunicationLoadCurrent.Size = New System.Drawing.Size(117, 21)
        Me.bCommunicationLoadCurrent.TabIndex = 3
        Me.bCommunicationLoadCurrent.Text = "Load Current"
        Me.bCommunicationLoadCurrent.UseVisualStyleBackColor = True
        '
        'txtCommunicationProxyDomain
        '
        Me.txtCommunicationProxyDomain.Enabled = False
        Me.txtCommunicationProxyDomain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtCommunicationProxyDomain.Location = New System.Drawing.Point(156, 142)
        Me.txtCommunicationProxyDomain.Name = "txtCommunicationProxyDomain"
        Me.txtCommunicationProxyDomain.Size = New System.Drawing.Size(117, 20)
        Me.txtCommunicationProxyDomain.TabIndex = 9
        '
        'lblCommunicationProxyDomain
        '
        Me.lblCommunicationProxyDomain.AutoSize = True
        Me.lblCommunicationProxyDomain.Enabled = False
        Me.lblCommunicationProxyDomain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblCommunicationProxyDomain.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCommunicationProxyDomain.Location = New System.Drawing.Point(45, 145)
        Me.lblCommunicationProxyDomain.Name = "lblCommunicationProxyDomain"
        Me.lblCommunicationProxyDomain.Size = New System.Drawing.Size(46, 13)
        Me.lblCommunicationProxyDomain.TabIndex = 8
        Me.lblCommunicationProxyDomain.Text = "Domain:"
        Me.lblCommunicationProxyDomain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCommunicationProxyPassword
        '
        Me.txtCommunicationProxyPassword.Enabled = False
        Me.txtCommunicationProxyPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtCommunicationProxyPassword.Location = New System.Drawing.Point(156, 118)
        Me.txtCommunicationProxyPassword.Name = "txtCommunicationProxyPassword"
        Me.txtCommunicationProxyPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtCommunicationProxyPassword.Size = New System.Drawing.Size(117, 20)
        Me.txtCommunicationProxyPassword.TabIndex = 7
        '
        'lbCommunicationlProxyPassword
        '
        Me.lbCommunicationlProxyPassword.AutoSize = True
        Me.lbCommunicationlProxyPassword.Enabled = False
        Me.lbCommunicationlProxyPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lbCommunicationlProxyPassword.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbCommunicationlProxyPassword.Location = New System.Drawing.Point(45, 121)
        Me.lbCommunicationlProxyPassword.Name = "lbCommunicationlProxyPassword"
        Me.lbCommunicationlProxyPassword.Size = New System.Drawing.Size(56, 13)
        Me.lbCommunicationlProxyPassword.TabIndex = 6
        Me.lbCommunicationlProxyPassword.Text = "Password:"
        Me.lbCommunicationlProxyPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCommunicationProxyUsername
        '
        Me.txtCommunicationProxyUsername.Enabled = False
        Me.txtCommunicationProxyUsername.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtCommunicationProxyUsername.Location = New System.Drawing.Point(156, 94)
        Me.txtCommunicationProxyUsername.Name = "txtCommunicationProxyUsername"
        Me.txtCommunicationProxyUsername.Size = New System.Drawing.Size(117, 20)
        Me.txtCommunicationProxyUsername.TabIndex = 5
        '
        'rdoCustomAuthentication
        '
        Me.rdoCustomAuthentication.AutoSize = True
        Me.rdoCustomAuthentication.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.rdoCustomAuthentication.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoCustomAuthentication.Location = New System.Drawing.Point(28, 44)
        Me.rdoCustomAuthentication.Name = "rdoCustomAuthentication"
        Me.rdoCustomAuthentication.Size = New System.Drawing.Size(60, 17)
        Me.rdoCustomAuthentication.TabIndex = 2
        Me.rdoCustomAuthentication.Text = "Custom"
        Me.rdoCustomAuthentication.UseVisualStyleBackColor = True
        '
        'lblCommunicationProxyUsername
        '
        Me.lblCommunicationProxyUsername.AutoSize = True
        Me.lblCommunicationProxyUsername.Enabled = False
        Me.lblCommunicationProxyUsername.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblCommunicationProxyUsername.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCommunicationProxyUsername.Location = New System.Drawing.Point(45, 97)
        Me.lblCommunicationProxyUsername.Name = "lblCommunicationProxyUsername"
        Me.lblCommunicationProxyUsername.Size = New System.Drawing.Size(58, 13)
        Me.lblCommunicationProxyUsername.TabIndex = 4
        Me.lblCommunicationProxyUsername.Text = "Username:"
        Me.lblCommunicationProxyUsername.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCommunicationPort
        '
        Me.lblCommunicationPort.AutoSize = True
        Me.lblCommunicationPort.Enabled = False
        Me.lblCommunicationPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblCommunicationPort.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCommunicationPort.Location = New System.Drawing.Point(167, 76)
        Me.lblCommunicationPort.Name = "lblCommunicationPort"
        Me.lblCommunicationPort.Size = New System.Drawing.Size(29, 13)
        Me.lblCommunicationPort.TabIndex = 5
        Me.lblCommunicationPort.Text = "Port:"
        Me.lblCommunicationPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCommunicationServer
        '
        Me.txtCommunicationServer.Enabled = False
        Me.txtCommunicationServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtCommunicationServer.Location = New System.Drawing.Point(78, 73)
        Me.txtCommunicationServer.Name = "txtCommunicationServer"
        Me.txtCommunicationServer.Size = New System.Drawing.Size(83, 20)
        Me.txtCommunicationServer.TabIndex = 4
        '
        'lblCommunicationServer
        '
        Me.lblCommunicationServer.AutoSize = True
        Me.lblCommunicationServer.Enabled = False
        Me.lblCommunicationServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblCommunicationServer.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCommunicationServer.Location = New System.Drawing.Point(25, 76)
        Me.lblCommunicationServer.Name = "lblCommunicationServer"
        Me.lblCommunicationServer.Size = New System.Drawing.Size(41, 13)
        Me.lblCommunicationServer.TabIndex = 3
        Me.lblCommunicationServer.Text = "Server:"
        Me.lblCommunicationServer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rdoCustomProxy
        '
        Me.rdoCustomProxy.AutoSize = True
        Me.rdoCustomProxy.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.rdoCustomProxy.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoCustomProxy.Location = New System.Drawing.Point(9, 49)
        Me.rdoCustomProxy.Name = "rdoCustomProxy"
        Me.rdoCustomProxy.Size = New System.Drawing.Size(148, 17)
        Me.rdoCustomProxy.TabIndex = 2
        Me.rdoCustomProxy.Text = "Use custom proxy settings"
        Me.rdoCustomProxy.UseVisualStyleBackColor = True
        '
        'rdoWindowsProxy
        '
        Me.rdoWindowsProxy.AutoSize = True
        Me.rdoWindowsProxy.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.rdoWindowsProxy.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.rdoWindowsProxy.Location = New System.Drawing.Point(9, 26)
        Me.rdoWindowsProxy.Name = "rdoWindowsProxy"
        Me.rdoWindowsProxy.Size = New System.Drawing.Size(158, 17)
        Me.rdoWindowsProxy.TabIndex = 1
        Me.rdoWindowsProxy.Text = "Use Windows proxy settings"
        Me.rdoWindowsProxy.UseVisualStyleBackColor = True
        '
        'DCAProxyControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.rdoNoProxy)
        Me.Controls.Add(Me.txtCommunicationPort)
        Me.Controls.Add(Me.pnlProxyAuthentication)
        Me.Controls.Add(Me.lblCommunicationPort)
        Me.Controls.Add(Me.txtCommunicationServer)
        Me.Controls.Add(Me.lblCommunicationServer)
        Me.Controls.Add(Me.rdoCustomProxy)
        Me.Controls.Add(Me.rdoWindowsProxy)
        Me.Name = "DCAProxyControl"
        Me.Size = New System.Drawing.Size(287, 271)
        Me.pnlProxyAuthentication.ResumeLayout(False)
        Me.pnlProxyAuthentication.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rdoNoProxy As System.Windows.Forms.RadioButton
    Friend WithEvents txtCommunicationPort As System.Windows.Forms.TextBox
    Friend WithEvents pnlProxyAuthentication As System.Windows.Forms.Panel
    Friend WithEvents chkUseProxyAuthentication As System.Windows.Forms.CheckBox
    Friend WithEvents rdoDefaultAuthentication As System.Windows.Forms.RadioButton
    Friend WithEvents bCommunicationLoadCurrent As System.Windows.Forms.Button
    Friend WithEvents txtCommunicationProxyDomain As System.Windows.Forms.TextBox
    Friend WithEvents lblCommunicationProxyDomain As System.Windows.Forms.Label
    Friend WithEvents txtCommunicationProxyPassword As System.Windows.Forms.TextBox
    Friend WithEvents lbCommunicationlProxyPassword As System.Windows.Forms.Label
    Friend WithEvents txtCommunicationProxyUsername As System.Windows.Forms.TextBox
    Friend WithEvents rdoCustomAuthentication As System.Windows.Forms.RadioButton
    Friend WithEvents lblCommunicationProxyUsername As System.Windows.Forms.Label
    Friend WithEvents lblCommunicationPort As System.Windows.Forms.Label
    Friend WithEvents txtCommunicationServer As System.Windows.Forms.TextBox
    Friend WithEvents lblCommunicationServer As System.Windows.Forms.Label
    Friend WithEvents rdoCustomProxy As System.Windows.Forms.RadioButton
    Friend WithEvents rdoWindowsProxy As System.Windows.Forms.RadioButton
    Friend WithEvents cboCredentialType As System.Windows.Forms.ComboBox
    Friend WithEvents lblCommunicationCredentialType As System.Windows.Forms.Label

End Class
