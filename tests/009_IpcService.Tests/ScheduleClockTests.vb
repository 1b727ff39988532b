Imports Utilities

Public Class ScheduleClockTests

    ''' <summary>
    ''' RecurrenceRule.Parse reads its patterns from the absent string table, so every local cycle,
    ''' also one in MonthlyRecurrence2's own format, parses to a NeverRecurrence from
    ''' DateTime.MinValue. The clock computes none of its four rules from that and, on a machine on
    ''' UTC, gives DateTime.MinValue: the local push is due at once.
    ''' </summary>
    <Fact>
    Public Sub UnparsedCycleIsDueAtOnce()
        Dim pattern As String = String.Format(MonthlyRecurrence2.RuleFormat, 1, DayOfWeek.Friday, 5, "2024-01-10T09:00:00")
        Assert.IsType(Of NeverRecurrence)(RecurrenceRule.Parse(pattern, TimeSpan.Zero, True))
        Assert.Equal(DateTime.MinValue, New ScheduleClock().NextOccurrence(pattern, Now.AddDays(-10)))
    End Sub

End Class
