Public Class ScheduleClockTests

    ''' <summary>The local push cycle gives its next run at or after now, on the cycle's rule.</summary>
    <Fact>
    Public Sub NextOccurrenceFollowsTheCycle()
        Dim clock As New ScheduleClock()
        Dim start As DateTime = Now.Date.AddDays(-10).AddHours(9)
        Dim nextRun As DateTime = clock.NextOccurrence("""FREQ=DAILY"";""INTERVAL=3""", start)
        Assert.True(nextRun >= Now.AddSeconds(-1) AndAlso nextRun < Now.AddDays(3))
        Assert.Equal(0, CInt((nextRun - start).TotalDays) Mod 3)
        Assert.Equal(9, nextRun.Hour)

        nextRun = clock.NextOccurrence("""FREQ=WEEKLY"";""INTERVAL=1"";""BYDAY=Friday""", start)
        Assert.Equal(DayOfWeek.Friday, nextRun.DayOfWeek)
        Assert.True(nextRun >= Now.AddSeconds(-1) AndAlso nextRun < Now.AddDays(7))

        nextRun = clock.NextOccurrence("""FREQ=MONTHLY"";""INTERVAL=1"";""BYDAY=Tuesday"";""BYSETPOS=5""", start)
        Assert.Equal(DayOfWeek.Tuesday, nextRun.DayOfWeek)
        Assert.True(nextRun.AddDays(7).Month <> nextRun.Month)
        Assert.True(nextRun >= Now.AddSeconds(-1))

        nextRun = clock.NextOccurrence("""FREQ=MONTHLY"";""INTERVAL=1"";""BYDAY=Monday"";""BYSETPOS=2""", start)
        Assert.Equal(DayOfWeek.Monday, nextRun.DayOfWeek)
        Assert.InRange(nextRun.Day, 8, 14)
    End Sub

End Class
