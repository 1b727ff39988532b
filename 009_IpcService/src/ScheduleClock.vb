Imports System

Public Class ScheduleClock

#Region "Properties"

	Public LastCheckpoint As DateTime

#End Region

#Region "Methods"

	Public Function NextOccurrence(ByVal patternText As String, ByVal startTime As DateTime) As DateTime

		' Remove the UTC offset from the specified date/time
		' Calculate the next date that has passed using the RecurrencePattern
		' Add the UTC offset back to the specified date/time and return it
		Dim pattern As RecurrenceRule = RecurrenceRule.Parse(patternText, TimeZone.CurrentTimeZone.GetUtcOffset(Now), True)
		' NextOccurrence is compared against DateTime.UtcNow, so the start is moved to UTC
		' first; with an offset of -5 hours, 09:00 local becomes 14:00.
		startTime = startTime.Add(TimeZone.CurrentTimeZone.GetUtcOffset(Now).Negate())

		' If the pattern is none of the four types below, this keeps its default value before the
		' offset is added back.
		Dim nextRun As DateTime

		' Each branch rebuilds the parsed schedule with the shifted start time as its anchor.
		If TypeOf pattern Is DailyRecurrence Then
			Dim daily As New DailyRecurrence(DirectCast(pattern, DailyRecurrence).DayInterval, startTime)
			nextRun = daily.NextOccurrence(DateTime.UtcNow)
		ElseIf TypeOf pattern Is WeeklyRecurrence Then
			Dim targetDay As DayOfWeek = DirectCast(pattern, WeeklyRecurrence).Weekday
			Dim weekly As New WeeklyRecurrence(DirectCast(pattern, WeeklyRecurrence).WeekInterval, targetDay, startTime)
			nextRun = weekly.NextOccurrence(DateTime.UtcNow)
		ElseIf TypeOf pattern Is HourlyRecurrence Then
			Dim intervalValue As Integer = DirectCast(pattern, HourlyRecurrence).IntervalValue
			Dim intervalUnit As Integer = DirectCast(pattern, HourlyRecurrence).IntervalUnit
			Dim interval As New HourlyRecurrence(intervalValue, intervalUnit, startTime)
			nextRun = interval.NextOccurrence(DateTime.UtcNow)
		ElseIf TypeOf pattern Is MonthlyRecurrence2 Then
			Dim offset As MonthlyRecurrence2.OffsetValue = DirectCast(pattern, MonthlyRecurrence2).Ordinal
			Dim monthInterval As Integer = DirectCast(pattern, MonthlyRecurrence2).Interval
			Dim targetDay As DayOfWeek = DirectCast(pattern, MonthlyRecurrence2).Weekday
			Dim nthWeekday As New MonthlyRecurrence2(offset, targetDay, monthInterval, startTime)
			nextRun = nthWeekday.NextOccurrence(DateTime.UtcNow)
		End If

		' Re-adjust the value for the UTC offset
		Return nextRun.Add(TimeZone.CurrentTimeZone.GetUtcOffset(Now))

	End Function

#End Region

End Class
