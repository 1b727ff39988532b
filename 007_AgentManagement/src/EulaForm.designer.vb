<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EulaForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EulaForm))
        Me.txtEULA = New System.Windows.Forms.TextBox
        Me.tsEULA = New System.Windows.Forms.ToolStrip
        Me.cmdDecline = New System.Windows.Forms.ToolStripButton
        Me.cmdAccept = New System.Windows.Forms.ToolStripButton
        Me.cmdPrint = New System.Windows.Forms.ToolStripButton
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog
        Me.cmdClose = New System.Windows.Forms.ToolStripButton
        Me.tsEULA.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtEULA
        '
        Me.txtEULA.BackColor = System.Drawing.SystemColors.Window
        Me.txtEULA.Location = New System.Drawing.Point(12, 12)
        Me.txtEULA.Multiline = True
        Me.txtEULA.Name = "txtEULA"
        Me.txtEULA.ReadOnly = True
        Me.txtEULA.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtEULA.Size = New System.Drawing.Size(438, 492)
        Me.txtEULA.TabIndex = 0
        '
        'tsEULA
        '
        Me.tsEULA.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tsEULA.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdDecline, Me.cmdAccept, Me.cmdPrint, Me.cmdClose})
        Me.tsEULA.Location = New System.Drawing.Point(0, 518)
        Me.tsEULA.Name = "tsEULA"
        Me.tsEULA.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tsEULA.Size = New System.Drawing.Size(462, 25)
        Me.tsEULA.TabIndex = 1
        Me.tsEULA.Text = "ToolStrip1"
        '
        'cmdDecline
        '
        Me.cmdDecline.Image = CType(resources.GetObject("cmdDecline.Image"), System.Drawing.Image)
        Me.cmdDecline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDecline.Name = "cmdDecline"
        Me.cmdDecline.Size = New System.Drawing.Size(66, 22)
        Me.cmdDecline.Text = "Decline"
        Me.cmdDecline.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'cmdAccept
        '
        Me.cmdAccept.Image = CType(resources.GetObject("cmdAccept.Image"), System.Drawing.Image)
        Me.cmdAccept.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAccept.Name = "cmdAccept"
        Me.cmdAccept.Size = New System.Drawing.Size(64, 22)
        Me.cmdAccept.Text = "Accept"
        Me.cmdAccept.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'cmdPrint
        '
        Me.cmdPrint.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.cmdPrint.Image = CType(resources.GetObject("cmdPrint.Image"), System.Drawing.Image)
        Me.cmdPrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(52, 22)
        Me.cmdPrint.Text = "Print"
        Me.cmdPrint.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'cmdClose
        '
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(56, 22)
        Me.cmdClose.Text = "Close"
        Me.cmdClose.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdClose.ToolTipText = "Close"
        '
        'EulaForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(462, 543)
        Me.Controls.Add(Me.tsEULA)
        Me.Controls.Add(Me.txtEULA)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDCAEula"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "EULA"
        Me.tsEULA.ResumeLayout(False)
        Me.tsEULA.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtEULA As System.Windows.Forms.TextBox
    Friend WithEvents tsEULA As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdDecline As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdAccept As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdPrint As System.Windows.Forms.ToolStripButton
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents cmdClose As System.Windows.Forms.ToolStripButton
End Class
