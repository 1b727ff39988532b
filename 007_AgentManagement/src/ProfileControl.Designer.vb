<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProfileControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.cboProfiles = New System.Windows.Forms.ComboBox()
        Me.lblProfiles = New System.Windows.Forms.Label()
        Me.bAdd = New System.Windows.Forms.Button()
        Me.bDelete = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cboProfiles
        '
        Me.cboProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProfiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cboProfiles.FormattingEnabled = True
        Me.cboProfiles.Location = New System.Drawing.Point(131, 5)
        Me.cboProfiles.MaxDropDownItems = 100
        Me.cboProfiles.Name = "cboProfiles"
        Me.cboProfiles.Size = New System.Drawing.Size(177, 21)
        Me.cboProfiles.TabIndex = 1
        '
        'lblProfiles
        '
        Me.lblProfiles.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblProfiles.Location = New System.Drawing.Point(3, 8)
        Me.lblProfiles.Name = "lblProfiles"
        Me.lblProfiles.Size = New System.Drawing.Size(94, 18)
        Me.lblProfiles.TabIndex = 0
        Me.lblProfiles.Text = "Scan Profile"
        '
        'bAdd
        '
        Me.bAdd.Location = New System.Drawing.Point(314, 3)
        Me.bAdd.Name = "bAdd"
        Me.bAdd.Size = New System.Drawing.Size(75, 23)
        Me.bAdd.TabIndex = 2
        Me.bAdd.Text = "Add"
        Me.bAdd.UseVisualStyleBackColor = True
        '
        'bDelete
        '
        Me.bDelete.Location = New System.Drawing.Point(395, 3)
        Me.bDelete.Name = "bDelete"
        Me.bDelete.Size = New System.Drawing.Size(75, 23)
        Me.bDelete.TabIndex = 3
        Me.bDelete.Text = "Delete"
        Me.bDelete.UseVisualStyleBackColor = True
        '
        'ProfileControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.bDelete)
        Me.Controls.Add(Me.bAdd)
        Me.Controls.Add(Me.cboProfiles)
        Me.Controls.Add(Me.lblProfiles)
        Me.Name = "PFProfileControl"
        Me.Size = New System.Drawing.Size(475, 30)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cboProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents lblProfiles As System.Windows.Forms.Label
    Friend WithEvents bAdd As System.Windows.Forms.Button
    Friend WithEvents bDelete As System.Windows.Forms.Button

End Class
