Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' A push cycle read from its pattern text, e.g.
''' "FREQ=WEEKLY";"INTERVAL=2";"BYDAY=Monday";"STARTDATE=2024-01-01T09:00:00".
''' FREQ is DAILY, WEEKLY, MONTHLY (BYDAY with BYSETPOS 1-5, 5 being the last; or BYMONTHDAY)
''' or HOURLY; anything else parses to Nothing.
''' </summary>
Public MustInherit Class ScheduleParser

    Public Property StartDate As DateTime

    Protected Sub New(ByVal start As DateTime)
        StartDate = start
    End Sub

    ''' <summary>The first occurrence at or after the given time.</summary>
    Public Function GetNextOccurrence(ByVal after As DateTime) As DateTime
        Dim run As DateTime = First()
        Do While run < after
            run = NextAfter(run)
        Loop
        Return run
    End Function

    Protected Overridable Function First() As DateTime
        Return StartDate
    End Function

    Protected MustOverride Function NextAfter(ByVal run As DateTime) As DateTime

    Public Shared Function Parse(ByVal pattern As String, ByVal localOffset As TimeSpan, ByVal reverseOffset As Boolean) As ScheduleParser
        Dim parts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each m As Match In Regex.Matches(pattern, "(\w+)=([^"";]*)")
            parts(m.Groups(1).Value) = m.Groups(2).Value.Trim
        Next
        Dim start As DateTime
        If parts.ContainsKey("STARTDATE") Then
            DateTime.TryParse(parts("STARTDATE"), CultureInfo.InvariantCulture, DateTimeStyles.None, start)
            start = start.Add(If(reverseOffset, localOffset.Negate, localOffset))
        End If
        Dim interval As Integer = If(parts.ContainsKey("INTERVAL"), CInt(parts("INTERVAL")), 1)
        Dim day As DayOfWeek
        If parts.ContainsKey("BYDAY") Then day = CType([Enum].Parse(GetType(DayOfWeek), parts("BYDAY"), True), DayOfWeek)
        Select Case If(parts.ContainsKey("FREQ"), parts("FREQ").ToUpperInvariant, "")
            Case "DAILY"
                Return New DailySchedule(interval, start)
            Case "WEEKLY"
                Return New WeeklySchedule(interval, day, start)
            Case "HOURLY"
                Return New IntervalSchedule(interval, DateInterval.Hour, start)
            Case "MONTHLY"
                If parts.ContainsKey("BYSETPOS") Then
                    Dim offset As Integer = CInt(parts("BYSETPOS"))
                    Return New NthWeekdaySchedule(CType(If(offset >= 1 AndAlso offset <= 5, offset, 5), NthWeekdaySchedule.OffsetValue), day, interval, start)
                End If
                If parts.ContainsKey("BYMONTHDAY") Then start = start.AddDays(CInt(parts("BYMONTHDAY")) - start.Day)
                Return New IntervalSchedule(interval, DateInterval.Month, start)
        End Select
        Return Nothing
    End Function

End Class

''' <summary>Every DayInterval days from the start.</summary>
Public Class DailySchedule
    Inherits ScheduleParser

    Public ReadOnly Property DayInterval As Integer

    Public Sub New(ByVal dayInterval As Integer, ByVal start As DateTime)
        MyBase.New(start)
        Me.DayInterval = Math.Max(1, dayInterval)
    End Sub

    Protected Overrides Function NextAfter(ByVal run As DateTime) As DateTime
        Return run.AddDays(DayInterval)
    End Function
End Class

''' <summary>On DayOfWeek every WeekInterval weeks, at the start's time of day.</summary>
Public Class WeeklySchedule
    Inherits ScheduleParser

    Public ReadOnly Property WeekInterval As Integer
    Public ReadOnly Property DayOfWeek As DayOfWeek

    Public Sub New(ByVal weekInterval As Integer, ByVal day As DayOfWeek, ByVal start As DateTime)
        MyBase.New(start)
        Me.WeekInterval = Math.Max(1, weekInterval)
        DayOfWeek = day
    End Sub

    Protected Overrides Function First() As DateTime
        Return StartDate.AddDays((DayOfWeek - StartDate.DayOfWeek + 7) Mod 7)
    End Function

    Protected Overrides Function NextAfter(ByVal run As DateTime) As DateTime
        Return run.AddDays(7 * WeekInterval)
    End Function
End Class

''' <summary>Every IntervalValue units (a DateInterval: Hour, Month, ...) from the start.</summary>
Public Class IntervalSchedule
    Inherits ScheduleParser

    Public ReadOnly Property IntervalValue As Integer
    Public ReadOnly Property IntervalUnit As Integer

    Public Sub New(ByVal intervalValue As Integer, ByVal intervalUnit As Integer, ByVal start As DateTime)
        MyBase.New(start)
        Me.IntervalValue = Math.Max(1, intervalValue)
        Me.IntervalUnit = intervalUnit
    End Sub

    Protected Overrides Function NextAfter(ByVal run As DateTime) As DateTime
        Return DateAdd(CType(IntervalUnit, DateInterval), IntervalValue, run)
    End Function
End Class

''' <summary>On the first to fourth, or last, DayOfWeek of every MonthInterval months.</summary>
Public Class NthWeekdaySchedule
    Inherits ScheduleParser

    Public Enum OffsetValue As Integer
        First = 1
        Second = 2
        Third = 3
        Fourth = 4
        Last = 5
    End Enum

    Public ReadOnly Property Offset As OffsetValue
    Public ReadOnly Property DayOfWeek As DayOfWeek
    Public ReadOnly Property MonthInterval As Integer

    Public Sub New(ByVal offset As OffsetValue, ByVal day As DayOfWeek, ByVal monthInterval As Integer, ByVal start As DateTime)
        MyBase.New(start)
        Me.Offset = offset
        DayOfWeek = day
        Me.MonthInterval = Math.Max(1, monthInterval)
    End Sub

    Protected Overrides Function First() As DateTime
        Dim run As DateTime = InMonth(StartDate)
        Return If(run < StartDate, NextAfter(run), run)
    End Function

    Protected Overrides Function NextAfter(ByVal run As DateTime) As DateTime
        Return InMonth(run.AddDays(1 - run.Day).AddMonths(MonthInterval))
    End Function

    ''' <summary>The occurrence in the month of the given date, at its time of day.</summary>
    Private Function InMonth(ByVal d As DateTime) As DateTime
        If Offset = OffsetValue.Last Then
            d = d.AddDays(DateTime.DaysInMonth(d.Year, d.Month) - d.Day)
            Return d.AddDays(-((d.DayOfWeek - DayOfWeek + 7) Mod 7))
        End If
        d = d.AddDays(1 - d.Day)
        Return d.AddDays((DayOfWeek - d.DayOfWeek + 7) Mod 7 + 7 * (Offset - 1))
    End Function
End Class
