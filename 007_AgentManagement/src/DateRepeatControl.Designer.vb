<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DateRepeatControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Friend WithEvents cboRecur As System.Windows.Forms.ComboBox
    Friend WithEvents pnlDaily As System.Windows.Forms.Panel
    Friend WithEvents lblDailyEvery As System.Windows.Forms.Label
    Friend WithEvents lblDailyDays As System.Windows.Forms.Label
    Friend WithEvents WeeklyPanel As System.Windows.Forms.Panel
    Friend WithEvents cboWeeklyDays As System.Windows.Forms.ComboBox
    Friend WithEvents lblWeeklyWeeks As System.Windows.Forms.Label
    Friend WithEvents lblWeeklyEvery As System.Windows.Forms.Label
    Friend WithEvents pnlMonthly As System.Windows.Forms.Panel
    Friend WithEvents lblMonthlyMonth As System.Windows.Forms.Label
    Friend WithEvents lblMonthlyofEvery As System.Windows.Forms.Label
    Friend WithEvents lblMonthlyDay As System.Windows.Forms.Label
    Friend WithEvents pnlAdvanced As System.Windows.Forms.Panel
    Friend WithEvents cboAdvancedWeekday As System.Windows.Forms.ComboBox
    Friend WithEvents cboAdvancedWeekNum As System.Windows.Forms.ComboBox
    Friend WithEvents lblAdvancedOfEvery As System.Windows.Forms.Label
    Friend WithEvents lblAdvancedThe As System.Windows.Forms.Label
    Friend WithEvents nudDaily As System.Windows.Forms.NumericUpDown
    Friend WithEvents WeeklyWeeksNumeric As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudMonthlyMonth As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudMonthlyDay As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudAdvancedMonths As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblAdvancedMonth As System.Windows.Forms.Label
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents lblRepeat As System.Windows.Forms.Label
    Friend WithEvents dtpStartDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpStartTime As System.Windows.Forms.DateTimePicker

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cboRecur = New System.Windows.Forms.ComboBox
        Me.pnlDaily = New System.Windows.Forms.Panel
        Me.nudDaily = New System.Windows.Forms.NumericUpDown
        Me.lblDailyDays = New System.Windows.Forms.Label
        Me.lblDailyEvery = New System.Windows.Forms.Label
        Me.WeeklyPanel = New System.Windows.Forms.Panel
        Me.WeeklyWeeksNumeric = New System.Windows.Forms.NumericUpDown
        Me.cboWeeklyDays = New System.Windows.Forms.ComboBox
        Me.lblWeeklyWeeks = New System.Windows.Forms.Label
        Me.lblWeeklyEvery = New System.Windows.Forms.Label
        Me.pnlMonthly = New System.Windows.Forms.Panel
        Me.nudMonthlyMonth = New System.Windows.Forms.NumericUpDown
        Me.nudMonthlyDay = New System.Windows.Forms.NumericUpDown
        Me.lblMonthlyMonth = New System.Windows.Forms.Label
        Me.lblMonthlyofEvery = New System.Windows.Forms.Label
        Me.lblMonthlyDay = New System.Windows.Forms.Label
        Me.pnlAdvanced = New System.Windows.Forms.Panel
        Me.lblAdvancedMonth = New System.Windows.Forms.Label
        Me.nudAdvancedMonths = New System.Windows.Forms.NumericUpDown
        Me.cboAdvancedWeekday = New System.Windows.Forms.ComboBox
        Me.cboAdvancedWeekNum = New System.Windows.Forms.ComboBox
        Me.lblAdvancedOfEvery = New System.Windows.Forms.Label
        Me.lblAdvancedThe = New System.Windows.Forms.Label
        Me.lblStart = New System.Windows.Forms.Label
        Me.lblRepeat = New System.Windows.Forms.Label
        Me.dtpStartDate = New System.Windows.Forms.DateTimePicker
        Me.dtpStartTime = New System.Windows.Forms.DateTimePicker
        Me.pnlDaily.SuspendLayout()
        CType(Me.nudDaily, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WeeklyPanel.SuspendLayout()
        CType(Me.WeeklyWeeksNumeric, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMonthly.SuspendLayout()
        CType(Me.nudMonthlyMonth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMonthlyDay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAdvanced.SuspendLayout()
        CType(Me.nudAdvancedMonths, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cboRecur
        '
        Me.cboRecur.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRecur.FormattingEnabled = True
        Me.cboRecur.Location = New System.Drawing.Point(72, 28)
        Me.cboRecur.Name = "cboRecur"
        Me.cboRecur.Size = New System.Drawing.Size(82, 21)
        Me.cboRecur.TabIndex = 0
        '
        'pnlDaily
        '
        Me.pnlDaily.Controls.Add(Me.nudDaily)
        Me.pnlDaily.Controls.Add(Me.lblDailyDays)
        Me.pnlDaily.Controls.Add(Me.lblDailyEvery)
        Me.pnlDaily.Location = New System.Drawing.Point(159, 24)
        Me.pnlDaily.Name = "pnlDaily"
        Me.pnlDaily.Size = New System.Drawing.Size(314, 29)
        Me.pnlDaily.TabIndex = 1
        '
        'nudDaily
        '
        Me.nudDaily.Location = New System.Drawing.Point(54, 4)
        Me.nudDaily.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.nudDaily.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudDaily.Name = "nudDaily"
        Me.nudDaily.Size = New System.Drawing.Size(45, 20)
        Me.nudDaily.TabIndex = 6
        Me.nudDaily.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblDailyDays
        '
        Me.lblDailyDays.AutoSize = True
        Me.lblDailyDays.Location = New System.Drawing.Point(105, 8)
        Me.lblDailyDays.Name = "lblDailyDays"
        Me.lblDailyDays.Size = New System.Drawing.Size(37, 13)
        Me.lblDailyDays.TabIndex = 2
        Me.lblDailyDays.Text = "Day(s)"
        '
        'lblDailyEvery
        '
        Me.lblDailyEvery.AutoSize = True
        Me.lblDailyEvery.Location = New System.Drawing.Point(3, 8)
        Me.lblDailyEvery.Name = "lblDailyEvery"
        Me.lblDailyEvery.Size = New System.Drawing.Size(34, 13)
        Me.lblDailyEvery.TabIndex = 0
        Me.lblDailyEvery.Text = "Every"
        '
        'WeeklyPanel
        '
        Me.WeeklyPanel.Controls.Add(Me.WeeklyWeeksNumeric)
        Me.WeeklyPanel.Controls.Add(Me.cboWeeklyDays)
        Me.WeeklyPanel.Controls.Add(Me.lblWeeklyWeeks)
        Me.WeeklyPanel.Controls.Add(Me.lblWeeklyEvery)
        Me.WeeklyPanel.Location = New System.Drawing.Point(159, 59)
        Me.WeeklyPanel.Name = "pnlWeekly"
        Me.WeeklyPanel.Size = New System.Drawing.Size(314, 29)
        Me.WeeklyPanel.TabIndex = 3
        '
        'WeeklyWeeksNumeric
        '
        Me.WeeklyWeeksNumeric.Location = New System.Drawing.Point(54, 4)
        Me.WeeklyWeeksNumeric.Maximum = New Decimal(New Integer() {52, 0, 0, 0})
        Me.WeeklyWeeksNumeric.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.WeeklyWeeksNumeric.Name = "nudWeeklyWeeks"
        Me.WeeklyWeeksNumeric.Size = New System.Drawing.Size(45, 20)
        Me.WeeklyWeeksNumeric.TabIndex = 7
        Me.WeeklyWeeksNumeric.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cboWeeklyDays
        '
        Me.cboWeeklyDays.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWeeklyDays.FormattingEnabled = True
        Me.cboWeeklyDays.Location = New System.Drawing.Point(190, 4)
        Me.cboWeeklyDays.Name = "cboWeeklyDays"
        Me.cboWeeklyDays.Size = New System.Drawing.Size(53, 21)
        Me.cboWeeklyDays.TabIndex = 3
        '
        'lblWeeklyWeeks
        '
        Me.lblWeeklyWeeks.Location = New System.Drawing.Point(105, 8)
        Me.lblWeeklyWeeks.Name = "lblWeeklyWeeks"
        Me.lblWeeklyWeeks.Size = New System.Drawing.Size(79, 13)
        Me.lblWeeklyWeeks.TabIndex = 2
        Me.lblWeeklyWeeks.Text = "Week(s) on"
        '
        'lblWeeklyEvery
        '
        Me.lblWeeklyEvery.AutoSize = True
        Me.lblWeeklyEvery.Location = New System.Drawing.Point(3, 8)
        Me.lblWeeklyEvery.Name = "lblWeeklyEvery"
        Me.lblWeeklyEvery.Size = New System.Drawing.Size(34, 13)
        Me.lblWeeklyEvery.TabIndex = 0
        Me.lblWeeklyEvery.Text = "Every"
        '
        'pnlMonthly
        '
        Me.pnlMonthly.Controls.Add(Me.nudMonthlyMonth)
        Me.pnlMonthly.Controls.Add(Me.nudMonthlyDay)
        Me.pnlMonthly.Controls.Add(Me.lblMonthlyMonth)
        Me.pnlMonthly.Controls.Add(Me.lblMonthlyofEvery)
        Me.pnlMonthly.Controls.Add(Me.lblMonthlyDay)
        Me.pnlMonthly.Location = New System.Drawing.Point(159, 94)
        Me.pnlMonthly.Name = "pnlMonthly"
        Me.pnlMonthly.Size = New System.Drawing.Size(313, 29)
        Me.pnlMonthly.TabIndex = 4
        '
        'nudMonthlyMonth
        '
        Me.nudMonthlyMonth.Location = New System.Drawing.Point(177, 4)
        Me.nudMonthlyMonth.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.nudMonthlyMonth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudMonthlyMonth.Name = "nudMonthlyMonth"
        Me.nudMonthlyMonth.Size = New System.Drawing.Size(45, 20)
        Me.nudMonthlyMonth.TabIndex = 8
        Me.nudMonthlyMonth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'nudMonthlyDay
        '
        Me.nudMonthlyDay.Location = New System.Drawing.Point(54, 4)
        Me.nudMonthlyDay.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.nudMonthlyDay.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudMonthlyDay.Name = "nudMonthlyDay"
        Me.nudMonthlyDay.Size = New System.Drawing.Size(45, 20)
        Me.nudMonthlyDay.TabIndex = 7
        Me.nudMonthlyDay.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblMonthlyMonth
        '
        Me.lblMonthlyMonth.AutoSize = True
        Me.lblMonthlyMonth.Location = New System.Drawing.Point(228, 8)
        Me.lblMonthlyMonth.Name = "lblMonthlyMonth"
        Me.lblMonthlyMonth.Size = New System.Drawing.Size(47, 13)
        Me.lblMonthlyMonth.TabIndex = 4
        Me.lblMonthlyMonth.Text = "month(s)"
        '
        'lblMonthlyofEvery
        '
        Me.lblMonthlyofEvery.AutoSize = True
        Me.lblMonthlyofEvery.Location = New System.Drawing.Point(105, 8)
        Me.lblMonthlyofEvery.Name = "lblMonthlyofEvery"
        Me.lblMonthlyofEvery.Size = New System.Drawing.Size(45, 13)
        Me.lblMonthlyofEvery.TabIndex = 2
        Me.lblMonthlyofEvery.Text = "of every"
        '
        'lblMonthlyDay
        '
        Me.lblMonthlyDay.AutoSize = True
        Me.lblMonthlyDay.Location = New System.Drawing.Point(3, 8)
        Me.lblMonthlyDay.Name = "lblMonthlyDay"
        Me.lblMonthlyDay.Size = New System.Drawing.Size(26, 13)
        Me.lblMonthlyDay.TabIndex = 0
        Me.lblMonthlyDay.Text = "Day"
        '
        'pnlAdvanced
        '
        Me.pnlAdvanced.Controls.Add(Me.lblAdvancedMonth)
        Me.pnlAdvanced.Controls.Add(Me.nudAdvancedMonths)
        Me.pnlAdvanced.Controls.Add(Me.cboAdvancedWeekday)
        Me.pnlAdvanced.Controls.Add(Me.cboAdvancedWeekNum)
        Me.pnlAdvanced.Controls.Add(Me.lblAdvancedOfEvery)
        Me.pnlAdvanced.Controls.Add(Me.lblAdvancedThe)
        Me.pnlAdvanced.Location = New System.Drawing.Point(159, 129)
        Me.pnlAdvanced.Name = "pnlAdvanced"
        Me.pnlAdvanced.Size = New System.Drawing.Size(313, 29)
        Me.pnlAdvanced.TabIndex = 5
        '
        'lblAdvancedMonth
        '
        Me.lblAdvancedMonth.AutoSize = True
        Me.lblAdvancedMonth.Location = New System.Drawing.Point(263, 7)
        Me.lblAdvancedMonth.Name = "lblAdvancedMonth"
        Me.lblAdvancedMonth.Size = New System.Drawing.Size(47, 13)
        Me.lblAdvancedMonth.TabIndex = 8
        Me.lblAdvancedMonth.Text = "month(s)"
        '
        'nudAdvancedMonths
        '
        Me.nudAdvancedMonths.Location = New System.Drawing.Point(212, 3)
        Me.nudAdvancedMonths.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.nudAdvancedMonths.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudAdvancedMonths.Name = "nudAdvancedMonths"
        Me.nudAdvancedMonths.Size = New System.Drawing.Size(45, 20)
        Me.nudAdvancedMonths.TabIndex = 7
        Me.nudAdvancedMonths.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cboAdvancedWeekday
        '
        Me.cboAdvancedWeekday.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAdvancedWeekday.FormattingEnabled = True
        Me.cboAdvancedWeekday.Location = New System.Drawing.Point(102, 3)
        Me.cboAdvancedWeekday.Name = "cboAdvancedWeekday"
        Me.cboAdvancedWeekday.Size = New System.Drawing.Size(53, 21)
        Me.cboAdvancedWeekday.TabIndex = 4
        '
        'cboAdvancedWeekNum
        '
        Me.cboAdvancedWeekNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAdvancedWeekNum.FormattingEnabled = True
        Me.cboAdvancedWeekNum.Location = New System.Drawing.Point(43, 3)
        Me.cboAdvancedWeekNum.Name = "cboAdvancedWeekNum"
        Me.cboAdvancedWeekNum.Size = New System.Drawing.Size(53, 21)
        Me.cboAdvancedWeekNum.TabIndex = 4
        '
        'lblAdvancedOfEvery
        '
        Me.lblAdvancedOfEvery.AutoSize = True
        Me.lblAdvancedOfEvery.Location = New System.Drawing.Point(161, 7)
        Me.lblAdvancedOfEvery.Name = "lblAdvancedOfEvery"
        Me.lblAdvancedOfEvery.Size = New System.Drawing.Size(45, 13)
        Me.lblAdvancedOfEvery.TabIndex = 4
        Me.lblAdvancedOfEvery.Text = "of every"
        '
        'lblAdvancedThe
        '
        Me.lblAdvancedThe.AutoSize = True
        Me.lblAdvancedThe.Location = New System.Drawing.Point(3, 7)
        Me.lblAdvancedThe.Name = "lblAdvancedThe"
        Me.lblAdvancedThe.Size = New System.Drawing.Size(26, 13)
        Me.lblAdvancedThe.TabIndex = 0
        Me.lblAdvancedThe.Text = "The"
        '
        'lblStart
        '
        Me.lblStart.AutoSize = True
        Me.lblStart.Location = New System.Drawing.Point(3, 6)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(29, 13)
        Me.lblStart.TabIndex = 6
        Me.lblStart.Text = "Start"
        '
        'lblRepeat
        '
        Me.lblRepeat.AutoSize = True
        Me.lblRepeat.Location = New System.Drawing.Point(3, 31)
        Me.lblRepeat.Name = "lblRepeat"
        Me.lblRepeat.Size = New System.Drawing.Size(42, 13)
        Me.lblRepeat.TabIndex = 7
        Me.lblRepeat.Text = "Repeat"
        '
        'dtpStartDate
        '
        Me.dtpStartDate.CustomFormat = "yyyy/MM/dd"
        Me.dtpStartDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStartDate.Location = New System.Drawing.Point(72, 3)
        Me.dtpStartDate.Name = "dtpStartDate"
        Me.dtpStartDate.Size = New System.Drawing.Size(121, 20)
        Me.dtpStartDate.TabIndex = 9
        '
        'dtpStartTime
        '
        Me.dtpStartTime.CustomFormat = "MM/dd/yyyy"
        Me.dtpStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpStartTime.Location = New System.Drawing.Point(201, 3)
        Me.dtpStartTime.Name = "dtpStartTime"
        Me.dtpStartTime.ShowUpDown = True
        Me.dtpStartTime.Size = New System.Drawing.Size(121, 20)
        Me.dtpStartTime.TabIndex = 10
        '
        'DateRepeatControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.dtpStartTime)
        Me.Controls.Add(Me.dtpStartDate)
        Me.Controls.Add(Me.lblRepeat)
        Me.Controls.Add(Me.lblStart)
        Me.Controls.Add(Me.pnlAdvanced)
        Me.Controls.Add(Me.pnlMonthly)
        Me.Controls.Add(Me.WeeklyPanel)
        Me.Controls.Add(Me.pnlDaily)
        Me.Controls.Add(Me.cboRecur)
        Me.Name = "PFDateRepeatControl"
        Me.Size = New System.Drawing.Size(473, 53)
        Me.pnlDaily.ResumeLayout(False)
        Me.pnlDaily.PerformLayout()
        CType(Me.nudDaily, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WeeklyPanel.ResumeLayout(False)
        Me.WeeklyPanel.PerformLayout()
        CType(Me.WeeklyWeeksNumeric, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMonthly.ResumeLayout(False)
        Me.pnlMonthly.PerformLayout()
        CType(Me.nudMonthlyMonth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMonthlyDay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAdvanced.ResumeLayout(False)
        Me.pnlAdvanced.PerformLayout()
        CType(Me.nudAdvancedMonths, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
