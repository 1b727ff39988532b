<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomLoginForm
    Inherits AgentManagement.MessageDialog2

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.bOk = New System.Windows.Forms.Button
        Me.bCancel = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtUsername = New System.Windows.Forms.TextBox
        Me.gbCredentials = New System.Windows.Forms.GroupBox
        Me.txtDomain = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.gbCredentials.SuspendLayout()
        Me.SuspendLayout()
        '
        'bOk
        '
        Me.bOk.Location = New System.Drawing.Point(185, 126)
        Me.bOk.Name = "bOk"
        Me.bOk.Size = New System.Drawing.Size(89, 23)
        Me.bOk.TabIndex = 1
        Me.bOk.Text = "Ok"
        Me.bOk.UseVisualStyleBackColor = True
        '
        'bCancel
        '
        Me.bCancel.Location = New System.Drawing.Point(280, 126)
        Me.bCancel.Name = "bCancel"
        Me.bCancel.Size = New System.Drawing.Size(89, 23)
        Me.bCancel.TabIndex = 2
        Me.bCancel.Text = "Cancel"
        Me.bCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Username:"
        '
        'txtUsername
        '
        Me.txtUsername.Location = New System.Drawing.Point(107, 22)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(171, 20)
        Me.txtUsername.TabIndex = 1
        '
        'gbCredentials
        '
        Me.gbCredentials.Controls.Add(Me.txtDomain)
        Me.gbCredentials.Controls.Add(Me.Label3)
        Me.gbCredentials.Controls.Add(Me.txtPassword)
        Me.gbCredentials.Controls.Add(Me.Label2)
        Me.gbCredentials.Controls.Add(Me.txtUsername)
        Me.gbCredentials.Controls.Add(Me.Label1)
        Me.gbCredentials.Location = New System.Drawing.Point(82, 6)
        Me.gbCredentials.Name = "gbCredentials"
        Me.gbCredentials.Size = New System.Drawing.Size(287, 114)
        Me.gbCredentials.TabIndex = 0
        Me.gbCredentials.TabStop = False
        Me.gbCredentials.Text = "Credentials"
        '
        'txtDomain
        '
        Me.txtDomain.Location = New System.Drawing.Point(107, 82)
        Me.txtDomain.Name = "txtDomain"
        Me.txtDomain.Size = New System.Drawing.Size(171, 20)
        Me.txtDomain.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Domain:"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(107, 52)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(171, 20)
        Me.txtPassword.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 55)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Password:"
        '
        'frmCustomLogin
        '
        Me.AcceptButton = Me.bOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(372, 153)
        Me.Controls.Add(Me.gbCredentials)
        Me.Controls.Add(Me.bOk)
        Me.Controls.Add(Me.bCancel)
        Me.Name = "frmCustomLogin"
        Me.Controls.SetChildIndex(Me.bCancel, 0)
        Me.Controls.SetChildIndex(Me.bOk, 0)
        Me.Controls.SetChildIndex(Me.gbCredentials, 0)
        Me.gbCredentials.ResumeLayout(False)
        Me.gbCredentials.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents bOk As System.Windows.Forms.Button
    Friend WithEvents bCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents gbCredentials As System.Windows.Forms.GroupBox
    Friend WithEvents txtDomain As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
