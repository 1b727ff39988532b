<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileViewerForm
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
        Me.fvExpanded = New FileViewer()
        Me.SuspendLayout()
        '
        'fvExpanded
        '
        Me.fvExpanded.CsvTabTitle = "CSV"
        Me.fvExpanded.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fvExpanded.Location = New System.Drawing.Point(0, 0)
        Me.fvExpanded.Name = "fvExpanded"
        Me.fvExpanded.Size = New System.Drawing.Size(567, 469)
        Me.fvExpanded.TabIndex = 0
        Me.fvExpanded.TextTabTitle = "Text"
        Me.fvExpanded.WordWrapEnabled = True
        '
        'frmTransmissionViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(567, 469)
        Me.Controls.Add(Me.fvExpanded)
        Me.Name = "frmTransmissionViewer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Title"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fvExpanded As FileViewer

End Class
