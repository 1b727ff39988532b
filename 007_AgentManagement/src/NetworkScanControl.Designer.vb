<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetworkScanControl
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
        Me.nudSNMPRetries = New System.Windows.Forms.NumericUpDown
        Me.lblNetworkSNMPRetries = New System.Windows.Forms.Label
        Me.lblNetworkLocalAgentTimeout = New System.Windows.Forms.Label
        Me.nudLocalTimeout = New System.Windows.Forms.NumericUpDown
        Me.lblNetworkLocalMilliseconds = New System.Windows.Forms.Label
        Me.lblNetworkTimeout = New System.Windows.Forms.Label
        Me.nudNetworkTimeout = New System.Windows.Forms.NumericUpDown
        Me.lblNetworkMilli = New System.Windows.Forms.Label
        Me.lblNetworkScanInterval = New System.Windows.Forms.Label
        Me.nudScanInterval = New System.Windows.Forms.NumericUpDown
        Me.lblNetworkMins = New System.Windows.Forms.Label
        Me.lblScanEstimate = New System.Windows.Forms.Label
        CType(Me.nudSNMPRetries, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLocalTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNetworkTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudScanInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'nudSNMPRetries
        '
        Me.nudSNMPRetries.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.nudSNMPRetries.Location = New System.Drawing.Point(113, 110)
        Me.nudSNMPRetries.Name = "nudSNMPRetries"
        Me.nudSNMPRetries.Size = New System.Drawing.Size(50, 20)
        Me.nudSNMPRetries.TabIndex = 10
        '
        'lblNetworkSNMPRetries
        '
        Me.lblNetworkSNMPRetries.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblNetworkSNMPRetries.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblNetworkSNMPRetries.Location = New System.Drawing.Point(3, 112)
        Me.lblNetworkSNMPRetries.Name = "lblNetworkSNMPRetries"
        Me.lblNetworkSNMPRetries.Size = New System.Drawing.Size(86, 29)
        Me.lblNetworkSNMPRetries.TabIndex = 9
        Me.lblNetworkSNMPRetries.Text = "SNMP Retries:"
        '
        'lblNetworkLocalAgentTimeout
        '
        Me.lblNetworkLocalAgentTimeout.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblNetworkLocalAgentTimeout.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblNetworkLocalAgentTimeout.Location = New System.Drawing.Point(3, 74)
        Me.lblNetworkLocalAgentTimeout.Name = "lblNetworkLocalAgentTimeout"
        Me.lblNetworkLocalAgentTimeout.Size = New System.Drawing.Size(104, 38)
        Me.lblNetworkLocalAgentTimeout.TabIndex = 6
        Me.lblNetworkLocalAgentTimeout.Text = "Local Agent Timeout:"
        '
        'nudLocalTimeout
        '
        Me.nudLocalTimeout.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.nudLocalTimeout.Increment = New Decimal(New Integer() {500, 0, 0, 0})
        Me.nudLocalTimeout.Location = New System.Drawing.Point(113, 72)
        Me.nudLocalTimeout.Maximum = New Decimal(New Integer() {120000, 0, 0, 0})
        Me.nudLocalTimeout.Minimum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.nudLocalTimeout.Name = "nudLocalTimeout"
        Me.nudLocalTimeout.Size = New System.Drawing.Size(50, 20)
        Me.nudLocalTimeout.TabIndex = 7
        Me.nudLocalTimeout.Value = New Decimal(New Integer() {500, 0, 0, 0})
        '
        'lblNetworkLocalMilliseconds
        '
        Me.lblNetworkLocalMilliseconds.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblNetworkLocalMilliseconds.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblNetworkLocalMilliseconds.Location = New System.Drawing.Point(167, 74)
        Me.lblNetworkLocalMilliseconds.Name = "lblNetworkLocalMilliseconds"
        Me.lblNetworkLocalMilliseconds.Size = New System.Drawing.Size(74, 38)
        Me.lblNetworkLocalMilliseconds.TabIndex = 8
        Me.lblNetworkLocalMilliseconds.Text = "milliseconds"
        '
        'lblNetworkTimeout
        '
        Me.lblNetworkTimeout.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblNetworkTimeout.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblNetworkTimeout.Location = New System.Drawing.Point(3, 39)
        Me.lblNetworkTimeout.Name = "lblNetworkTimeout"
        Me.lblNetworkTimeout.Size = New System.Drawing.Size(104, 33)
        Me.lblNetworkTimeout.TabIndex = 3
        Me.lblNetworkTimeout.Text = "Network Timeout:"
        '
        'nudNetworkTimeout
        '
        Me.nudNetworkTimeout.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.nudNetworkTimeout.Increment = New Decimal(New Integer() {25, 0, 0, 0})
        Me.nudNetworkTimeout.Location = New System.Drawing.Point(113, 37)
        Me.nudNetworkTimeout.Maximum = New Decimal(New Integer() {20000, 0, 0, 0})
        Me.nudNetworkTimeout.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudNetworkTimeout.Name = "nudNetworkTimeout"
        Me.nudNetworkTimeout.Size = New System.Drawing.Size(50, 20)
        Me.nudNetworkTimeout.TabIndex = 4
        Me.nudNetworkTimeout.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblNetworkMilli
        '
        Me.lblNetworkMilli.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblNetworkMilli.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblNetworkMilli.Location = New System.Drawing.Point(167, 39)
        Me.lblNetworkMilli.Name = "lblNetworkMilli"
        Me.lblNetworkMilli.Size = New System.Drawing.Size(74, 33)
        Me.lblNetworkMilli.TabIndex = 5
        Me.lblNetworkMilli.Text = "milliseconds"
        '
        'lblNetworkScanInterval
        '
        Me.lblNetworkScanInterval.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblNetworkScanInterval.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblNetworkScanInterval.Location = New System.Drawing.Point(3, 5)
        Me.lblNetworkScanInterval.Name = "lblNetworkScanInterval"
        Me.lblNetworkScanInterval.Size = New System.Drawing.Size(104, 34)
        Me.lblNetworkScanInterval.TabIndex = 0
        Me.lblNetworkScanInterval.Text = "Scan Interval:"
        '
        'nudScanInterval
        '
        Me.nudScanInterval.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.nudScanInterval.Location = New System.Drawing.Point(113, 3)
        Me.nudScanInterval.Maximum = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.nudScanInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudScanInterval.Name = "nudScanInterval"
        Me.nudScanInterval.Size = New System.Drawing.Size(50, 20)
        Me.nudScanInterval.TabIndex = 1
        Me.nudScanInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblNetworkMins
        '
        Me.lblNetworkMins.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblNetworkMins.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblNetworkMins.Location = New System.Drawing.Point(169, 5)
        Me.lblNetworkMins.Name = "lblNetworkMins"
        Me.lblNetworkMins.Size = New System.Drawing.Size(72, 34)
        Me.lblNetworkMins.TabIndex = 2
        Me.lblNetworkMins.Text = "minutes"
        '
        'lblScanEstimate
        '
        Me.lblScanEstimate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblScanEstimate.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblScanEstimate.Location = New System.Drawing.Point(3, 141)
        Me.lblScanEstimate.Name = "lblScanEstimate"
        Me.lblScanEstimate.Size = New System.Drawing.Size(235, 52)
        Me.lblScanEstimate.TabIndex = 11
        '
        'PFTransmissionControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblScanEstimate)
        Me.Controls.Add(Me.lblNetworkScanInterval)
        Me.Controls.Add(Me.nudScanInterval)
        Me.Controls.Add(Me.lblNetworkLocalAgentTimeout)
        Me.Controls.Add(Me.lblNetworkMins)
        Me.Controls.Add(Me.nudSNMPRetries)
        Me.Controls.Add(Me.nudLocalTimeout)
        Me.Controls.Add(Me.lblNetworkLocalMilliseconds)
        Me.Controls.Add(Me.lblNetworkSNMPRetries)
        Me.Controls.Add(Me.lblNetworkTimeout)
        Me.Controls.Add(Me.nudNetworkTimeout)
        Me.Controls.Add(Me.lblNetworkMilli)
        Me.Name = "PFTransmissionControl"
        Me.Size = New System.Drawing.Size(241, 205)
        CType(Me.nudSNMPRetries, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLocalTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNetworkTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudScanInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents nudSNMPRetries As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblNetworkSNMPRetries As System.Windows.Forms.Label
    Friend WithEvents lblNetworkLocalAgentTimeout As System.Windows.Forms.Label
    Friend WithEvents nudLocalTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblNetworkLocalMilliseconds As System.Windows.Forms.Label
    Friend WithEvents lblNetworkTimeout As System.Windows.Forms.Label
    Friend WithEvents nudNetworkTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblNetworkMilli As System.Windows.Forms.Label
    Friend WithEvents lblNetworkScanInterval As System.Windows.Forms.Label
    Friend WithEvents nudScanInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblNetworkMins As System.Windows.Forms.Label
    Friend WithEvents lblScanEstimate As System.Windows.Forms.Label

End Class
