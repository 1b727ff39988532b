' Designer half of the log date dialog. It builds the date picker, the Accept and Cancel buttons
' and two labels, and keeps the warning label hidden until the constructor overload shows it.
' Accept is set as the form's AcceptButton, so Enter confirms the chosen date.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogDateSelectForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (Components Is Nothing) Then
                    Components.Dispose()
                End If
            End If
        Finally
            ' Runs in Finally so that the base form is disposed even if disposing the component
            ' container throws.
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
        Me.dtpDate = New System.Windows.Forms.DateTimePicker
        Me.bAccept = New System.Windows.Forms.Button
        Me.bCancel = New System.Windows.Forms.Button
        Me.lblInstructions = New System.Windows.Forms.Label
        Me.lblWarning = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'dtpDate
        '
        Me.dtpDate.CustomFormat = "yyy-MM-dd"
        Me.dtpDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDate.Location = New System.Drawing.Point(12, 54)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(366, 20)
        Me.dtpDate.TabIndex = 2
        '
        'bAccept
        '
        Me.bAccept.Location = New System.Drawing.Point(303, 80)
        Me.bAccept.Name = "bAccept"
        Me.bAccept.Size = New System.Drawing.Size(75, 23)
        Me.bAccept.TabIndex = 4
        Me.bAccept.Text = "Accept"
        Me.bAccept.UseVisualStyleBackColor = True
        '
        'bCancel
        '
        Me.bCancel.Location = New System.Drawing.Point(222, 80)
        Me.bCancel.Name = "bCancel"
        Me.bCancel.Size = New System.Drawing.Size(75, 23)
        Me.bCancel.TabIndex = 3
        Me.bCancel.Text = "Cancel"
        Me.bCancel.UseVisualStyleBackColor = True
        '
        'lblInstructions
        '
        Me.lblInstructions.AutoSize = True
        Me.lblInstructions.Location = New System.Drawing.Point(9, 29)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(253, 13)
        Me.lblInstructions.TabIndex = 1
        Me.lblInstructions.Text = "Please select a date for the log file you wish to view."
        '
        'lblWarning
        '
        Me.lblWarning.AutoSize = True
        Me.lblWarning.Location = New System.Drawing.Point(12, 9)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(240, 13)
        Me.lblWarning.TabIndex = 0
        Me.lblWarning.Text = "A log file was not found for the date you selected."
        Me.lblWarning.Visible = False
        '
        'frmLogDateSelect
        '
        Me.AcceptButton = Me.bAccept
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(390, 109)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.lblInstructions)
        Me.Controls.Add(Me.bCancel)
        Me.Controls.Add(Me.bAccept)
        Me.Controls.Add(Me.dtpDate)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmLogDateSelect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select a Log Date"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dtpDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents bAccept As System.Windows.Forms.Button
    Friend WithEvents bCancel As System.Windows.Forms.Button
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents lblWarning As System.Windows.Forms.Label
End Class
