<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProxySetupForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' disposing is True only for an explicit Dispose call, so the component container is
            ' released then and not during finalization.
            If disposing Then
                If Not (Components Is Nothing) Then
                    Components.Dispose()
                End If
            End If
        Finally
            ' Runs in Finally so the base form is disposed even if the component container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private Components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProxySetupForm))
        Me.gbProxy = New System.Windows.Forms.GroupBox
        Me.pxyMain = New ProxySettingsControl
        Me.tsActivation = New System.Windows.Forms.ToolStrip
        Me.tsbSave = New System.Windows.Forms.ToolStripButton
        Me.tsbTest = New System.Windows.Forms.ToolStripButton
        Me.tslImage = New System.Windows.Forms.ToolStripLabel
        Me.gbProxy.SuspendLayout()
        Me.tsActivation.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbProxy
        '
        Me.gbProxy.Controls.Add(Me.pxyMain)
        Me.gbProxy.Location = New System.Drawing.Point(8, 5)
        Me.gbProxy.Name = "gbProxy"
        Me.gbProxy.Size = New System.Drawing.Size(312, 304)
        Me.gbProxy.TabIndex = 0
        Me.gbProxy.TabStop = False
        Me.gbProxy.Text = "Proxy Configuration"
        '
        'pxyMain
        '
        Me.pxyMain.Location = New System.Drawing.Point(9, 19)
        Me.pxyMain.Name = "pxyMain"
        Me.pxyMain.Size = New System.Drawing.Size(295, 279)
        Me.pxyMain.TabIndex = 0
        '
        'tsActivation
        '
        Me.tsActivation.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tsActivation.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbSave, Me.tsbTest, Me.tslImage})
        Me.tsActivation.Location = New System.Drawing.Point(0, 312)
        Me.tsActivation.Name = "tsActivation"
        Me.tsActivation.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tsActivation.Size = New System.Drawing.Size(328, 25)
        Me.tsActivation.TabIndex = 1
        Me.tsActivation.Text = "ToolStrip1"
        '
        'tsbSave
        '
        Me.tsbSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbSave.Image = CType(resources.GetObject("tsbSave.Image"), System.Drawing.Image)
        Me.tsbSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSave.Name = "tsbSave"
        Me.tsbSave.Size = New System.Drawing.Size(35, 22)
        Me.tsbSave.Text = "Save"
        '
        'tsbTest
        '
        Me.tsbTest.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbTest.Image = CType(resources.GetObject("tsbTest.Image"), System.Drawing.Image)
        Me.tsbTest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTest.Name = "tsbTest"
        Me.tsbTest.Size = New System.Drawing.Size(33, 22)
        Me.tsbTest.Text = "Test"
        '
        'tslImage
        '
        Me.tslImage.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tslImage.Name = "tslImage"
        Me.tslImage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tslImage.Size = New System.Drawing.Size(42, 22)
        Me.tslImage.Text = "Status:"
        Me.tslImage.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'frmSetupProxy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(328, 337)
        Me.Controls.Add(Me.tsActivation)
        Me.Controls.Add(Me.gbProxy)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetupProxy"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Proxy Configuration"
        Me.gbProxy.ResumeLayout(False)
        Me.tsActivation.ResumeLayout(False)
        Me.tsActivation.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' WithEvents lets the other part of this partial class attach handlers with Handles clauses;
    ''' pxyMain sits inside gbProxy at (9,19), so its 295x279 size fits the 312x304 group box.
    ''' </summary>
    Friend WithEvents pxyMain As ProxySettingsControl
    Friend WithEvents gbProxy As System.Windows.Forms.GroupBox
    Friend WithEvents tsActivation As System.Windows.Forms.ToolStrip
    ''' <summary>
    ''' Save and Test use DisplayStyle Text, so their resource images load but are not drawn.
    ''' </summary>
    Friend WithEvents tsbSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbTest As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' tsActivation lays out right to left, so tslImage sets RightToLeft back to No to keep its
    ''' "Status:" text before the image.
    ''' </summary>
    Friend WithEvents tslImage As System.Windows.Forms.ToolStripLabel
End Class
