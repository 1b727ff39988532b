<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LocalAgentConfigForm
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
        Me.pnlOptions = New System.Windows.Forms.Panel()
        Me.bCancel = New System.Windows.Forms.Button()
        Me.bSave = New System.Windows.Forms.Button()
        Me.pnlFilter = New System.Windows.Forms.Panel()
        Me.lblHostname = New System.Windows.Forms.Label()
        Me.lblLocalPrintersOn = New System.Windows.Forms.Label()
        Me.chEnable = New System.Windows.Forms.ColumnHeader()
        Me.chPrinterName = New System.Windows.Forms.ColumnHeader()
        Me.chDriverName = New System.Windows.Forms.ColumnHeader()
        Me.lvData = New System.Windows.Forms.ListView()
        Me.chPort = New System.Windows.Forms.ColumnHeader()
        Me.pnlOptions.SuspendLayout()
        Me.pnlFilter.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlOptions
        '
        Me.pnlOptions.Controls.Add(Me.bCancel)
        Me.pnlOptions.Controls.Add(Me.bSave)
        Me.pnlOptions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlOptions.Location = New System.Drawing.Point(0, 415)
        Me.pnlOptions.Name = "pnlOptions"
        Me.pnlOptions.Size = New System.Drawing.Size(624, 47)
        Me.pnlOptions.TabIndex = 2
        '
        'bCancel
        '
        Me.bCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bCancel.Location = New System.Drawing.Point(424, 12)
        Me.bCancel.Name = "bCancel"
        Me.bCancel.Size = New System.Drawing.Size(91, 23)
        Me.bCancel.TabIndex = 12
        Me.bCancel.Text = "Cancel"
        Me.bCancel.UseVisualStyleBackColor = True
        '
        'bSave
        '
        Me.bSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bSave.Location = New System.Drawing.Point(521, 12)
        Me.bSave.Name = "bSave"
        Me.bSave.Size = New System.Drawing.Size(91, 23)
        Me.bSave.TabIndex = 10
        Me.bSave.Text = "Save Changes"
        Me.bSave.UseVisualStyleBackColor = True
        '
        'pnlFilter
        '
        Me.pnlFilter.Controls.Add(Me.lblHostname)
        Me.pnlFilter.Controls.Add(Me.lblLocalPrintersOn)
        Me.pnlFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFilter.Location = New System.Drawing.Point(0, 0)
        Me.pnlFilter.Name = "pnlFilter"
        Me.pnlFilter.Size = New System.Drawing.Size(624, 30)
        Me.pnlFilter.TabIndex = 0
        '
        'lblHostname
        '
        Me.lblHostname.Location = New System.Drawing.Point(151, 7)
        Me.lblHostname.Name = "lblHostname"
        Me.lblHostname.Size = New System.Drawing.Size(478, 18)
        Me.lblHostname.TabIndex = 1
        '
        'lblLocalPrintersOn
        '
        Me.lblLocalPrintersOn.Location = New System.Drawing.Point(6, 7)
        Me.lblLocalPrintersOn.Name = "lblLocalPrintersOn"
        Me.lblLocalPrintersOn.Size = New System.Drawing.Size(139, 18)
        Me.lblLocalPrintersOn.TabIndex = 0
        Me.lblLocalPrintersOn.Text = "Local Printers on:"
        '
        'chEnable
        '
        Me.chEnable.Text = "Enable"
        '
        'chPrinterName
        '
        Me.chPrinterName.Text = "Printer Name"
        Me.chPrinterName.Width = 250
        '
        'chDriverName
        '
        Me.chDriverName.Text = "Driver Name"
        Me.chDriverName.Width = 250
        '
        'lvData
        '
        Me.lvData.CheckBoxes = True
        Me.lvData.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chEnable, Me.chPrinterName, Me.chDriverName, Me.chPort})
        Me.lvData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvData.FullRowSelect = True
        Me.lvData.GridLines = True
        Me.lvData.HideSelection = False
        Me.lvData.Location = New System.Drawing.Point(0, 30)
        Me.lvData.Name = "lvData"
        Me.lvData.Size = New System.Drawing.Size(624, 385)
        Me.lvData.TabIndex = 1
        Me.lvData.UseCompatibleStateImageBehavior = False
        Me.lvData.View = System.Windows.Forms.View.Details
        '
        'chPort
        '
        Me.chPort.Text = "Port"
        '
        'frmLAConfigDock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 462)
        Me.Controls.Add(Me.lvData)
        Me.Controls.Add(Me.pnlFilter)
        Me.Controls.Add(Me.pnlOptions)
        Me.MinimumSize = New System.Drawing.Size(640, 500)
        Me.Name = "frmLAConfigDock"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Local Print Agent Configuration "
        Me.pnlOptions.ResumeLayout(False)
        Me.pnlFilter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlOptions As System.Windows.Forms.Panel
    Friend WithEvents pnlFilter As System.Windows.Forms.Panel
    Friend WithEvents chEnable As System.Windows.Forms.ColumnHeader
    Friend WithEvents chPrinterName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDriverName As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvData As System.Windows.Forms.ListView
    Friend WithEvents lblHostname As System.Windows.Forms.Label
    Friend WithEvents lblLocalPrintersOn As System.Windows.Forms.Label
    Friend WithEvents bCancel As System.Windows.Forms.Button
    Friend WithEvents bSave As System.Windows.Forms.Button
    Friend WithEvents chPort As System.Windows.Forms.ColumnHeader
End Class
