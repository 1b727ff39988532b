Namespace Utilities

    ' The recurrence rules RecurrenceRule.Parse builds besides MonthlyRecurrence2. Each keeps the
    ' time of day of StartDate; NextOccurrence gives the first run at or after LastRun.

    ''' <summary>No runs at all: the next occurrence is DateTime.MaxValue.</summary>
    Public Class NeverRecurrence
        Inherits RecurrenceRule

        Public Const RuleFormat As String = """FREQ=NEVER"";""STARTDATE={0}"""

        Public Sub New(ByVal InitialSendDateAndTime As DateTime)
            MyBase.New(InitialSendDateAndTime)
        End Sub

        Protected Overrides Function FormatCompact() As String
            Return String.Format(RuleFormat, StartDate.ToString("s"))
        End Function

        Protected Overrides Function FormatVerbose() As String
            Return "Never"
        End Function

        Public Overrides Function NextOccurrence(ByVal LastRun As DateTime) As DateTime
            Return DateTime.MaxValue
        End Function
    End Class

    ''' <summary>
    ''' A run every IntervalValue units from StartDate; IntervalUnit is the length of a unit in
    ''' minutes (60: hours).
    ''' </summary>
    Public Class HourlyRecurrence
        Inherits RecurrenceRule

        Public Const RuleFormat As String = """FREQ=HOURLY"";""INTERVAL={0}"";""UNIT={1}"";""STARTDATE={2}"""

        Public Property IntervalValue As Integer
        Public Property IntervalUnit As Integer

        Public Sub New(ByVal Interval As Integer, ByVal Unit As Integer, ByVal InitialSendDateAndTime As DateTime)
            MyBase.New(InitialSendDateAndTime)
            If Interval <= 0 OrElse Unit <= 0 Then
                Throw New RecurrenceException(RecurrenceException.ErrorKind.Interval, GetType(HourlyRecurrence))
            End If
            IntervalValue = Interval
            IntervalUnit = Unit
        End Sub

        Protected Overrides Function FormatCompact() As String
            Return String.Format(RuleFormat, IntervalValue, IntervalUnit, StartDate.ToString("s"))
        End Function

        Protected Overrides Function FormatVerbose() As String
            Return String.Format("Every {0} x {1} minutes", IntervalValue, IntervalUnit)
        End Function

        Public Overrides Function NextOccurrence(ByVal LastRun As DateTime) As DateTime
            Return StepFrom(StartDate, TimeSpan.FromMinutes(CDbl(IntervalValue) * IntervalUnit), LastRun)
        End Function
    End Class

    ''' <summary>A run every DayInterval days from StartDate.</summary>
    Public Class DailyRecurrence
        Inherits RecurrenceRule

        Public Const RuleFormat As String = """FREQ=DAILY"";""INTERVAL={0}"";""STARTDATE={1}"""

        Public Property DayInterval As Integer

        Public Sub New(ByVal Interval As Integer, ByVal InitialSendDateAndTime As DateTime)
            MyBase.New(InitialSendDateAndTime)
            If Interval <= 0 Then
                Throw New RecurrenceException(RecurrenceException.ErrorKind.Interval, GetType(DailyRecurrence))
            End If
            DayInterval = Interval
        End Sub

        Protected Overrides Function FormatCompact() As String
            Return String.Format(RuleFormat, DayInterval, StartDate.ToString("s"))
        End Function

        Protected Overrides Function FormatVerbose() As String
            Return String.Format("Every {0} day(s)", DayInterval)
        End Function

        Public Overrides Function NextOccurrence(ByVal LastRun As DateTime) As DateTime
            Return StepFrom(StartDate, TimeSpan.FromDays(DayInterval), LastRun)
        End Function
    End Class

    ''' <summary>A run on Weekday every WeekInterval weeks, from the first such day at or after StartDate.</summary>
    Public Class WeeklyRecurrence
        Inherits RecurrenceRule

        Public Const RuleFormat As String = """FREQ=WEEKLY"";""INTERVAL={0}"";""BYDAY={1}"";""STARTDATE={2}"""

        Public Property WeekInterval As Integer
        Public Property Weekday As DayOfWeek

        Public Sub New(ByVal Interval As Integer, ByVal Day As DayOfWeek, ByVal InitialSendDateAndTime As DateTime)
            MyBase.New(InitialSendDateAndTime)
            If Interval <= 0 Then
                Throw New RecurrenceException(RecurrenceException.ErrorKind.Interval, GetType(WeeklyRecurrence))
            End If
            WeekInterval = Interval
            Weekday = Day
        End Sub

        Protected Overrides Function FormatCompact() As String
            Return String.Format(RuleFormat, WeekInterval, Weekday, StartDate.ToString("s"))
        End Function

        Protected Overrides Function FormatVerbose() As String
            Return String.Format("Every {0} week(s) on {1}", WeekInterval, Weekday)
        End Function

        Public Overrides Function NextOccurrence(ByVal LastRun As DateTime) As DateTime
            Dim first As DateTime = StartDate.AddDays((Weekday - StartDate.DayOfWeek + 7) Mod 7)
            Return StepFrom(first, TimeSpan.FromDays(7 * WeekInterval), LastRun)
        End Function
    End Class

    ''' <summary>
    ''' A run on DayOfMonth (the month's last day where it is shorter) every MonthInterval months,
    ''' from the first such day at or after StartDate.
    ''' </summary>
    Public Class MonthlyRecurrence
        Inherits RecurrenceRule

        Public Const RuleFormat As String = """FREQ=MONTHLY"";""INTERVAL={0}"";""BYMONTHDAY={1}"";""STARTDATE={2}"""

        Public Property DayOfMonth As Integer

        Private _monthInterval As Integer
        Public Property MonthInterval As Integer
            Get
                Return _monthInterval
            End Get
            Set(ByVal value As Integer)
                ' Zero would leave NextOccurrence in the same month for ever.
                If value <= 0 Then
                    Throw New RecurrenceException(RecurrenceException.ErrorKind.Interval, GetType(MonthlyRecurrence))
                End If
                _monthInterval = value
            End Set
        End Property

        Public Sub New(ByVal Day As Integer, ByVal Interval As Integer, ByVal InitialSendDateAndTime As DateTime)
            MyBase.New(InitialSendDateAndTime)
            If Interval <= 0 Then
                Throw New RecurrenceException(RecurrenceException.ErrorKind.Interval, GetType(MonthlyRecurrence))
            End If
            If Day < 1 OrElse Day > 31 Then
                Throw New RecurrenceException(RecurrenceException.ErrorKind.Occurrence, GetType(MonthlyRecurrence))
            End If
            DayOfMonth = Day
            MonthInterval = Interval
        End Sub

        Protected Overrides Function FormatCompact() As String
            Return String.Format(RuleFormat, MonthInterval, DayOfMonth, StartDate.ToString("s"))
        End Function

        Protected Overrides Function FormatVerbose() As String
            Return String.Format("Day {0} of every {1} month(s)", DayOfMonth, MonthInterval)
        End Function

        Public Overrides Function NextOccurrence(ByVal LastRun As DateTime) As DateTime
            Dim months As Integer = 0
            Dim candidate As DateTime = InMonth(0)
            If candidate < StartDate Then months = MonthInterval : candidate = InMonth(months)
            Do While candidate < LastRun
                months += MonthInterval
                candidate = InMonth(months)
            Loop
            Return candidate
        End Function

        ''' <summary>The run in the month that lies the given number of months after StartDate's.</summary>
        Private Function InMonth(ByVal months As Integer) As DateTime
            Dim month As DateTime = StartDate.AddDays(1 - StartDate.Day).AddMonths(months)
            Return month.AddDays(Math.Min(DayOfMonth, DateTime.DaysInMonth(month.Year, month.Month)) - 1)
        End Function
    End Class

    Partial Public MustInherit Class RecurrenceRule
        ''' <summary>The first of first, first + span, first + 2 span, ... that is at or after LastRun.</summary>
        Protected Shared Function StepFrom(ByVal first As DateTime, ByVal span As TimeSpan, ByVal LastRun As DateTime) As DateTime
            If first >= LastRun Then Return first
            Dim steps As Long = ((LastRun - first).Ticks + span.Ticks - 1) \ span.Ticks
            Return first.AddTicks(steps * span.Ticks)
        End Function
    End Class

End Namespace
