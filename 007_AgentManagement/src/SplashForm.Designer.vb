<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashForm
 Inherits System.Windows.Forms.Form

 'Form overrides dispose to clean up the component list.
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
  Me.components = New System.ComponentModel.Container
  Me.bClose = New System.Windows.Forms.Button
  Me.lblProductInfoValue = New System.Windows.Forms.Label
  Me.lblProductInfo = New System.Windows.Forms.Label
  Me.lblBestPractices = New System.Windows.Forms.Label
  Me.txtBestPractices = New System.Windows.Forms.TextBox
  Me.tmrShow = New System.Windows.Forms.Timer(Me.components)
  Me.ProgressBar = New System.Windows.Forms.ProgressBar
  Me.ProgressLabel = New System.Windows.Forms.Label
  Me.bDummy = New System.Windows.Forms.Button
  Me.SuspendLayout()
  '
  'bClose
  '
  Me.bClose.Location = New System.Drawing.Point(472, 295)
  Me.bClose.Name = "bClose"
  Me.bClose.Size = New System.Drawing.Size(75, 23)
  Me.bClose.TabIndex = 4
  Me.bClose.Text = "Close"
  Me.bClose.UseVisualStyleBackColor = True
  '
  'lblProductInfoValue
  '
  Me.lblProductInfoValue.BackColor = System.Drawing.Color.White
  Me.lblProductInfoValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
  Me.lblProductInfoValue.Location = New System.Drawing.Point(26, 142)
  Me.lblProductInfoValue.Name = "lblProductInfoValue"
  Me.lblProductInfoValue.Size = New System.Drawing.Size(202, 147)
  Me.lblProductInfoValue.TabIndex = 2
  '
  'lblProductInfo
  '
  Me.lblProductInfo.AutoSize = True
  Me.lblProductInfo.BackColor = System.Drawing.Color.White
  Me.lblProductInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
  Me.lblProductInfo.Location = New System.Drawing.Point(12, 116)
  Me.lblProductInfo.Name = "lblProductInfo"
  Me.lblProductInfo.Size = New System.Drawing.Size(145, 16)
  Me.lblProductInfo.TabIndex = 0
  Me.lblProductInfo.Text = "Product Information:"
  '
  'lblBestPractices
  '
  Me.lblBestPractices.AutoSize = True
  Me.lblBestPractices.BackColor = System.Drawing.Color.White
  Me.lblBestPractices.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
  Me.lblBestPractices.Location = New System.Drawing.Point(216, 116)
  Me.lblBestPractices.Name = "lblBestPractices"
  Me.lblBestPractices.Size = New System.Drawing.Size(147, 16)
  Me.lblBestPractices.TabIndex = 1
  Me.lblBestPractices.Text = "{0} Best Practices:"
  '
  'txtBestPractices
  '
  Me.txtBestPractices.BackColor = System.Drawing.Color.White
  Me.txtBestPractices.BorderStyle = System.Windows.Forms.BorderStyle.None
  Me.txtBestPractices.Cursor = System.Windows.Forms.Cursors.Arrow
  Me.txtBestPractices.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
  Me.txtBestPractices.Location = New System.Drawing.Point(234, 142)
  Me.txtBestPractices.Multiline = True
  Me.txtBestPractices.Name = "txtBestPractices"
  Me.txtBestPractices.ReadOnly = True
  Me.txtBestPractices.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
  Me.txtBestPractices.Size = New System.Drawing.Size(313, 147)
  Me.txtBestPractices.TabIndex = 3
  '
  'tmrShow
  '
  '
  'ProgressBar
  '
  Me.ProgressBar.Location = New System.Drawing.Point(6, 295)
  Me.ProgressBar.Name = "ProgressBar"
  Me.ProgressBar.Size = New System.Drawing.Size(541, 22)
  Me.ProgressBar.TabIndex = 5
  '
  'ProgressLabel
  '
  Me.ProgressLabel.AutoSize = True
  Me.ProgressLabel.BackColor = System.Drawing.Color.White
  Me.ProgressLabel.Location = New System.Drawing.Point(3, 276)
  Me.ProgressLabel.Name = "ProgressLabel"
  Me.ProgressLabel.Size = New System.Drawing.Size(48, 13)
  Me.ProgressLabel.TabIndex = 6
  Me.ProgressLabel.Text = "Progress"
  '
  'bDummy
  '
  Me.bDummy.Location = New System.Drawing.Point(719, 116)
  Me.bDummy.Name = "bDummy"
  Me.bDummy.Size = New System.Drawing.Size(35, 14)
  Me.bDummy.TabIndex = 7
  Me.bDummy.UseVisualStyleBackColor = True
  '
  'frmDCASplash
  '
  Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
  Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
  Me.BackColor = System.Drawing.Color.White
  Me.ClientSize = New System.Drawing.Size(590, 319)
  Me.Controls.Add(Me.bDummy)
  Me.Controls.Add(Me.ProgressLabel)
  Me.Controls.Add(Me.ProgressBar)
  Me.Controls.Add(Me.bClose)
  Me.Controls.Add(Me.lblProductInfoValue)
  Me.Controls.Add(Me.lblProductInfo)
  Me.Controls.Add(Me.lblBestPractices)
  Me.Controls.Add(Me.txtBestPractices)
  Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
  Me.MaximizeBox = False
  Me.MinimizeBox = False
  Me.Name = "frmDCASplash"
  Me.ShowInTaskbar = False
  Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
  Me.Text = "frmDCASplash"
  Me.ResumeLayout(False)
  Me.PerformLayout()

 End Sub
 Friend WithEvents bClose As System.Windows.Forms.Button
 Friend WithEvents lblProductInfoValue As System.Windows.Forms.Label
 Friend WithEvents lblProductInfo As System.Windows.Forms.Label
 Friend WithEvents lblBestPractices As System.Windows.Forms.Label
 Friend WithEvents txtBestPractices As System.Windows.Forms.TextBox
 Friend WithEvents tmrShow As System.Windows.Forms.Timer
 Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
 Friend WithEvents ProgressLabel As System.Windows.Forms.Label
 Friend WithEvents bDummy As System.Windows.Forms.Button
End Class
