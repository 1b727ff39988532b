<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileViewer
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
        Me.tcMain = New System.Windows.Forms.TabControl
        Me.tpTextViewer = New System.Windows.Forms.TabPage
        Me.bDummy = New System.Windows.Forms.Button
        Me.txtTransmissionFile = New System.Windows.Forms.TextBox
        Me.tpCSVViewer = New System.Windows.Forms.TabPage
        Me.CSVDataGridView = New System.Windows.Forms.DataGridView
        Me.tcMain.SuspendLayout()
        Me.tpTextViewer.SuspendLayout()
        Me.tpCSVViewer.SuspendLayout()
        CType(Me.CSVDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcMain
        '
        Me.tcMain.Controls.Add(Me.tpTextViewer)
        Me.tcMain.Controls.Add(Me.tpCSVViewer)
        Me.tcMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcMain.Location = New System.Drawing.Point(0, 0)
        Me.tcMain.Name = "tcMain"
        Me.tcMain.SelectedIndex = 0
        Me.tcMain.Size = New System.Drawing.Size(482, 215)
        Me.tcMain.TabIndex = 5
        '
        'tpTextViewer
        '
        Me.tpTextViewer.Controls.Add(Me.bDummy)
        Me.tpTextViewer.Controls.Add(Me.txtTransmissionFile)
        Me.tpTextViewer.Location = New System.Drawing.Point(4, 22)
        Me.tpTextViewer.Name = "tpTextViewer"
        Me.tpTextViewer.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTextViewer.Size = New System.Drawing.Size(474, 189)
        Me.tpTextViewer.TabIndex = 0
        Me.tpTextViewer.Text = "Text"
        Me.tpTextViewer.UseVisualStyleBackColor = True
        '
        'bDummy
        '
        Me.bDummy.Location = New System.Drawing.Point(570, 262)
        Me.bDummy.Name = "bDummy"
        Me.bDummy.Size = New System.Drawing.Size(10, 10)
        Me.bDummy.TabIndex = 6
        Me.bDummy.UseVisualStyleBackColor = True
        '
        'txtTransmissionFile
        '
        Me.txtTransmissionFile.AllowDrop = True
        Me.txtTransmissionFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtTransmissionFile.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTransmissionFile.Location = New System.Drawing.Point(3, 3)
        Me.txtTransmissionFile.Multiline = True
        Me.txtTransmissionFile.Name = "txtTransmissionFile"
        Me.txtTransmissionFile.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtTransmissionFile.Size = New System.Drawing.Size(468, 183)
        Me.txtTransmissionFile.TabIndex = 0
        Me.txtTransmissionFile.WordWrap = False
        '
        'tpCSVViewer
        '
        Me.tpCSVViewer.Controls.Add(Me.CSVDataGridView)
        Me.tpCSVViewer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tpCSVViewer.Location = New System.Drawing.Point(4, 22)
        Me.tpCSVViewer.Name = "tpCSVViewer"
        Me.tpCSVViewer.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCSVViewer.Size = New System.Drawing.Size(474, 189)
        Me.tpCSVViewer.TabIndex = 1
        Me.tpCSVViewer.Text = "CSV"
        Me.tpCSVViewer.UseVisualStyleBackColor = True
        '
        'CSVDataGridView
        '
        Me.CSVDataGridView.AllowDrop = True
        Me.CSVDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CSVDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CSVDataGridView.Location = New System.Drawing.Point(3, 3)
        Me.CSVDataGridView.Name = "CSVDataGridView"
        Me.CSVDataGridView.RowHeadersVisible = False
        Me.CSVDataGridView.Size = New System.Drawing.Size(468, 183)
        Me.CSVDataGridView.TabIndex = 0
        '
        'FileViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tcMain)
        Me.Name = "PFFileViewer"
        Me.Size = New System.Drawing.Size(482, 215)
        Me.tcMain.ResumeLayout(False)
        Me.tpTextViewer.ResumeLayout(False)
        Me.tpTextViewer.PerformLayout()
        Me.tpCSVViewer.ResumeLayout(False)
        CType(Me.CSVDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Friend WithEvents tpTextViewer As System.Windows.Forms.TabPage
    Friend WithEvents txtTransmissionFile As System.Windows.Forms.TextBox
    Friend WithEvents tpCSVViewer As System.Windows.Forms.TabPage
    Friend WithEvents CSVDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents bDummy As System.Windows.Forms.Button
End Class
