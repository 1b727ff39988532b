<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ActivationControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If (Not (Me.components) Is Nothing) Then
                    Me.components.Dispose()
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
        Me.txtServerURL = New System.Windows.Forms.TextBox()
        Me.lblPIN = New System.Windows.Forms.Label()
        Me.lblServerURL = New System.Windows.Forms.Label()
        Me.bgwActivate = New System.ComponentModel.BackgroundWorker()
        Me.txtPIN = New System.Windows.Forms.MaskedTextBox()
        Me.imgLoading = New System.Windows.Forms.PictureBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        CType(Me.imgLoading, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtServerURL
        '
        Me.txtServerURL.Location = New System.Drawing.Point(118, 2)
        Me.txtServerURL.Name = "txtServerURL"
        Me.txtServerURL.Size = New System.Drawing.Size(239, 20)
        Me.txtServerURL.TabIndex = 1
        '
        'lblPIN
        '
        Me.lblPIN.AutoSize = True
        Me.lblPIN.Location = New System.Drawing.Point(2, 31)
        Me.lblPIN.Name = "lblPIN"
        Me.lblPIN.Size = New System.Drawing.Size(53, 13)
        Me.lblPIN.TabIndex = 2
        Me.lblPIN.Text = "PIN Code"
        '
        'lblServerURL
        '
        Me.lblServerURL.AutoSize = True
        Me.lblServerURL.Location = New System.Drawing.Point(2, 5)
        Me.lblServerURL.Name = "lblServerURL"
        Me.lblServerURL.Size = New System.Drawing.Size(38, 13)
        Me.lblServerURL.TabIndex = 0
        Me.lblServerURL.Text = "Server"
        '
        'txtPIN
        '
        Me.txtPIN.BeepOnError = True
        Me.txtPIN.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPIN.Location = New System.Drawing.Point(118, 28)
        Me.txtPIN.Mask = ">AAAA-AAAA"
        Me.txtPIN.Name = "txtPIN"
        Me.txtPIN.Size = New System.Drawing.Size(239, 20)
        Me.txtPIN.TabIndex = 3
        Me.txtPIN.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        'imgLoading
        '
        Me.imgLoading.InitialImage = Nothing
        Me.imgLoading.Location = New System.Drawing.Point(70, 68)
        Me.imgLoading.Name = "imgLoading"
        Me.imgLoading.Size = New System.Drawing.Size(220, 19)
        Me.imgLoading.TabIndex = 15
        Me.imgLoading.TabStop = False
        Me.imgLoading.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(3, 52)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(354, 13)
        Me.lblStatus.TabIndex = 4
        '
        'PFDCAActivationControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.txtServerURL)
        Me.Controls.Add(Me.lblPIN)
        Me.Controls.Add(Me.lblServerURL)
        Me.Controls.Add(Me.txtPIN)
        Me.Controls.Add(Me.imgLoading)
        Me.Name = "PFDCAActivationControl"
        Me.Size = New System.Drawing.Size(360, 90)
        CType(Me.imgLoading, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtServerURL As System.Windows.Forms.TextBox
    Friend WithEvents lblPIN As System.Windows.Forms.Label
    Friend WithEvents lblServerURL As System.Windows.Forms.Label
    Friend WithEvents bgwActivate As System.ComponentModel.BackgroundWorker
    Friend WithEvents txtPIN As System.Windows.Forms.MaskedTextBox
    Friend WithEvents imgLoading As System.Windows.Forms.PictureBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label

End Class
