Imports AgentManagement

''' <summary>The schedule control (the local agents' push cycle on the main window).</summary>
Public Class DateRepeatControlTests

    ''' <summary>A new control has Daily chosen and shows Daily's interval, and only that.</summary>
    <Fact>
    Public Sub NewControlShowsTheDailyInterval()
        Using schedule As New DateRepeatControl()
            Assert.Equal({True, False, False, False}, {"pnlDaily", "pnlWeekly", "pnlMonthly", "pnlAdvanced"}.Select(Function(name) schedule.Controls.Find(name, True)(0).Visible))
        End Using
    End Sub

End Class
