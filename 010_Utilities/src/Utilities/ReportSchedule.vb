' Schedules recurring report sends. RecurrenceRule.Parse runs several regular expressions over a
' pattern string and builds one concrete rule from them. Each rule can compute its next send time
' and render itself either compactly or as readable text. MonthlyRecurrence2 handles the "Nth or
' last weekday every k months" case: GetOffsetDate places a date within a month, and IncrementTime
' steps months until NextOccurrence reaches the last run. Equality and hashing for every rule go
' through FormatCompact, and invalid input is raised as RecurrenceException carrying an ErrorKind,
' a looked-up message and the raising type.
Imports System.Text.RegularExpressions
Imports System.Globalization

Namespace Utilities

    ''' <summary>
    ''' Monthly rule fixed by a week position, a weekday and a month interval, anchored on the
    ''' inherited StartDate, whose time of day carries into every occurrence because only whole days
    ''' and months are ever added.
    ''' </summary>
    Public Class MonthlyRecurrence2
        Inherits RecurrenceRule

        ''' <summary>
        ''' Placeholders follow the order of the arguments FormatCompact passes: interval, weekday,
        ''' position number, start date.
        ''' </summary>
        Public Const RuleFormat As String = """FREQ=MONTHLY"";""INTERVAL={0}"";""BYDAY={1}"";""BYSETPOS={2}"";""STARTDATE={3}"""

        ''' <summary>
        ''' First to Fourth are turned into whole weeks added after the first matching weekday; Last
        ''' is handled by a separate backwards search from month end, so 5 never means "fifth".
        ''' </summary>
        Public Enum OffsetValue As Integer
            First = 1
            Second = 2
            Third = 3
            Fourth = 4
            Last = 5
        End Enum
        Private _offset As OffsetValue
        Public Property Ordinal() As OffsetValue
            Get
                Return _offset
            End Get
            Set(ByVal value As OffsetValue)
                _offset = value
            End Set
        End Property
        Private _dayOfWeek As DayOfWeek
        Public Property Weekday() As DayOfWeek
            Get
                Return _dayOfWeek
            End Get
            Set(ByVal value As DayOfWeek)
                _dayOfWeek = value
            End Set
        End Property

        ''' <summary>
        ''' Held as Long but exposed as Integer, so the getter narrows it with CInt.
        ''' </summary>
        Private _interval As Long
        Public Property Interval() As Integer
            Get
                Return CInt(_interval)
            End Get
            Set(ByVal value As Integer)
                ' Rejects zero and negatives for the same reason as the constructor.
                If value <= 0 Then
                    Throw New RecurrenceException(RecurrenceException.ErrorKind.Interval, GetType(MonthlyRecurrence2))
                End If
                _interval = value
            End Set
        End Property

        ''' <summary>
        ''' Position and Day are stored unchecked, and the interval is only checked for being
        ''' positive.
        ''' </summary>
        Public Sub New(ByVal Position As OffsetValue, ByVal Day As DayOfWeek, ByVal Interval As Integer, ByVal InitialSendDateAndTime As DateTime)
            MyBase.New(InitialSendDateAndTime)
            ' Zero would leave IncrementTime in the same month, and NextOccurrence would then loop
            ' forever. The Interval setter repeats this check.
            If Interval <= 0 Then
                Throw New RecurrenceException(RecurrenceException.ErrorKind.Interval, GetType(MonthlyRecurrence2))
            End If
            _offset = Position
            _dayOfWeek = Day
            _interval = Interval
        End Sub

        Protected Overrides Function FormatVerbose() As String
            Dim IntervalText As String
            ' Intervals 1 and 2 get fixed phrases; any other value is turned into an ordinal by
            ' ToOrdinal, e.g. 3 becomes "3" plus its suffix, between two fixed fragments.
            Select Case _interval
                Case 1
                    IntervalText = EmbeddedResources.ReadLengthPrefixedString(3404)
                Case 2
                    IntervalText = EmbeddedResources.ReadLengthPrefixedString(3427)
                Case Else
                    IntervalText = EmbeddedResources.ReadLengthPrefixedString(3462) & ToOrdinal(CStr(_interval)) & EmbeddedResources.ReadLengthPrefixedString(3475)
            End Select

            ' The readable text is the position word, then the weekday's enum name, then the
            ' interval phrase, joined by fixed fragments.
            Return PresentableDay(_offset) & EmbeddedResources.ReadLengthPrefixedString(3488) & [Enum].GetName(GetType(DayOfWeek), _dayOfWeek) & EmbeddedResources.ReadLengthPrefixedString(3491) & IntervalText
        End Function

        Private Function PresentableDay(ByVal Value As OffsetValue) As String
            Select Case Value
                Case OffsetValue.First
                    Return EmbeddedResources.ReadLengthPrefixedString(3500)
                Case OffsetValue.Second
                    Return EmbeddedResources.ReadLengthPrefixedString(3507)
                Case OffsetValue.Third
                    Return EmbeddedResources.ReadLengthPrefixedString(3514)
                Case OffsetValue.Fourth
                    Return EmbeddedResources.ReadLengthPrefixedString(3521)
                Case OffsetValue.Last
                    Return EmbeddedResources.ReadLengthPrefixedString(2876)
                ' Reached only when Ordinal holds an integer outside 1 to 5, giving no position
                ' word.
                Case Else
                    Return String.Empty
            End Select
        End Function

        Protected Overrides Function FormatCompact() As String
            ' Every field goes into this text, which matters because Equals and GetHashCode
            ' compare only this string; a new field left out here would not affect equality.
            Return String.Format(EmbeddedResources.ReadLengthPrefixedString(3528), _interval, _dayOfWeek, CInt(_offset), StartDate.ToString(EmbeddedResources.ReadLengthPrefixedString(3674)))
        End Function

        ''' <summary>
        ''' Starts from the occurrence in StartDate's own month and steps forward by the interval,
        ''' so results stay aligned to StartDate. Example: interval 2, start mid-month with that
        ''' month's occurrence already past gives the occurrence two months later; with LastRun
        ''' further on, the loop keeps adding two months.
        ''' </summary>
        Public Overrides Function NextOccurrence(ByVal LastRun As DateTime) As DateTime
            'set the candidate date to the occurrence in the start date's month
            Dim RetVal As DateTime = GetOffsetDate(Me.StartDate)
            'if our candidate date is before the start date, then we know we need to
            'add the interval.
            If RetVal < Me.StartDate Then
                RetVal = IncrementTime(RetVal)
            End If
            'cycle until a date greater than or equal to the last run is found
            Do While RetVal < LastRun
                RetVal = IncrementTime(RetVal)
            Loop
            Return RetVal
        End Function

        ''' <summary>
        ''' AddMonths clamps the day to the target month's length, e.g. day 31 into a 30-day month
        ''' gives day 30, which still lies in the intended month, and GetOffsetDate then rebuilds
        ''' the right weekday from the month's first day.
        ''' </summary>
        Private Function IncrementTime(ByVal dt As DateTime) As DateTime
            'Monthly
            'AddMonths
            dt = GetOffsetDate(dt.AddMonths(CInt(_interval)))
            Return dt
        End Function

        ''' <summary>
        ''' For First to Fourth it rewinds to day 1, walks forward to the wanted weekday and adds
        ''' (position - 1) weeks. Example: month starts on a Thursday and Tuesday is wanted, so five
        ''' steps reach day 6; Third adds 14 days giving day 20. The first match is at most day 7,
        ''' so Fourth lands no later than day 28 and never leaves the month.
        ''' </summary>
        Private Function GetOffsetDate(ByVal SeedDate As DateTime) As DateTime
            '********************************************************************************
            'set the starting date to the first day of the current month
            '********************************************************************************
            If (Not _offset = OffsetValue.Last) Then
                SeedDate = SeedDate.AddDays(-(SeedDate.Day) + 1) 'has to add 1 to set the date into the range of 1-31 rather than zero based
                ' At most six steps are needed because every weekday occurs within the first seven
                ' days.
                While SeedDate.DayOfWeek <> _dayOfWeek
                    SeedDate = SeedDate.AddDays(1)
                End While
                '********************************************************************************
                'run a validation to see if we need to adjust the date by weeks
                '********************************************************************************
                SeedDate = SeedDate.AddDays(((_offset - 1) * 7))
            Else  'last case
                '********************************************************************************
                'if the value is "LAST" then first set the date to the last day of the month
                '********************************************************************************
                SeedDate = SeedDate.AddDays(System.DateTime.DaysInMonth(SeedDate.Year, SeedDate.Month) - SeedDate.Day)
                ' Walks back from the last day of the month; at most six steps, so the result
                ' stays in the same month.
                While SeedDate.DayOfWeek <> _dayOfWeek
                    SeedDate = SeedDate.AddDays(-1)
                End While
                '********************************************************************************
            End If
            Return SeedDate
        End Function
    End Class

    ''' <summary>
    ''' Base for all recurrence kinds: holds the start date, builds subclasses from pattern text,
    ''' and defines equality through each subclass's compact form.
    ''' </summary>
    Public MustInherit Class RecurrenceRule
        Implements System.IEquatable(Of RecurrenceRule)

        ''' <summary>
        ''' Subclasses supply the first send date and time; nothing here validates it.
        ''' </summary>
        Protected Sub New(ByVal InitialSendDateAndTime As DateTime)
            _startDate = InitialSendDateAndTime
        End Sub
        Private _startDate As DateTime
        Public Property StartDate() As DateTime
            Get
                Return _startDate
            End Get
            Set(ByVal value As DateTime)
                _startDate = value
            End Set
        End Property

#Region " Factory "

        ''' <summary>
        ''' Runs six independent regular expressions over the whole pattern, reading group 1 of each
        ''' match, then picks a subclass by the frequency text. A missing part for the chosen
        ''' frequency, or an unrecognised frequency, yields Nothing rather than an exception.
        ''' Numeric groups go through CInt or Integer.Parse, which throw on non-numeric text.
        ''' </summary>
        Public Shared Function Parse(ByVal Pattern As String, _
                                      Optional ByVal localOffset As Nullable(Of TimeSpan) = Nothing, _
                                      Optional ByVal reverseOffset As Boolean = False _
                                      ) As RecurrenceRule
            Dim InitialSendDateAndTime As DateTime
            Dim AtMatch, HasPositionMatch, FrequencyMatch, EveryMatch, OccurrencesMatch, EveryPositionMatch As Match
            'Set the datatype to common such that each recurrence can inherit from this
            'define common elements for each class -> date, time

            'use regex splitting to process the string into a datetime object
            FrequencyMatch = Regex.Match(Pattern, EmbeddedResources.ReadLengthPrefixedString(2537), RegexOptions.IgnoreCase)
            ' Every pattern is searched separately and case-insensitively, so the parts may appear
            ' in any order in the input.
            OccurrencesMatch = Regex.Match(Pattern, EmbeddedResources.ReadLengthPrefixedString(2568), RegexOptions.IgnoreCase)
            HasPositionMatch = Regex.Match(Pattern, EmbeddedResources.ReadLengthPrefixedString(2603), RegexOptions.IgnoreCase)
            EveryMatch = Regex.Match(Pattern, EmbeddedResources.ReadLengthPrefixedString(2642), RegexOptions.IgnoreCase)
            EveryPositionMatch = Regex.Match(Pattern, EmbeddedResources.ReadLengthPrefixedString(2685), RegexOptions.IgnoreCase)
            AtMatch = Regex.Match(Pattern, EmbeddedResources.ReadLengthPrefixedString(2736), RegexOptions.IgnoreCase)

            'Validate Date 
            If AtMatch.Success Then
                ' A date part that does not parse raises StartDate. When the date part is empty
                ' or not present at all, the start stays DateTime.MinValue.
                If Not DateTime.TryParse(AtMatch.Groups(1).Value, CultureInfo.GetCultureInfo(EmbeddedResources.ReadLengthPrefixedString(2793)).DateTimeFormat, Nothing, InitialSendDateAndTime) AndAlso AtMatch.Groups(1).Value <> "" Then
                    ' Only raised when a non-empty date part fails to parse in the fixed culture.
                    Throw New RecurrenceException(RecurrenceException.ErrorKind.StartDate, GetType(RecurrenceRule))
                End If
                ' A non-zero offset is added, or subtracted when reverseOffset is set. SpecifyKind
                ' afterwards only labels the value as UTC and does not convert the clock time.
                If localOffset.HasValue AndAlso localOffset.Value.TotalSeconds <> 0 Then
                    If reverseOffset Then
                        InitialSendDateAndTime = InitialSendDateAndTime.Add(localOffset.Value.Negate)
                    Else
                        InitialSendDateAndTime = InitialSendDateAndTime.Add(localOffset.Value)
                    End If
                End If
                'declare the kind to prevent unexpected 'now' comparisons to fail.
                InitialSendDateAndTime = DateTime.SpecifyKind(InitialSendDateAndTime, DateTimeKind.Utc)
            End If

            If FrequencyMatch.Success Then
                ' Lowercasing makes the frequency comparison case-insensitive against the resource
                ' texts.
                Select Case FrequencyMatch.Groups(1).Value.ToLower
                    Case EmbeddedResources.ReadLengthPrefixedString(2804)
                        Return New NeverRecurrence(InitialSendDateAndTime)
                    Case EmbeddedResources.ReadLengthPrefixedString(2815)
                        If HasPositionMatch.Success Then
                            If EveryPositionMatch.Success Then
                                ' An hourly rule needs both numeric groups; without them control
                                ' falls out of the Select and Nothing is returned.
                                Return New HourlyRecurrence(CInt(HasPositionMatch.Groups(1).Value), CInt(EveryPositionMatch.Groups(1).Value), InitialSendDateAndTime)
                            End If
                        End If
                    Case EmbeddedResources.ReadLengthPrefixedString(2828)
                        If HasPositionMatch.Success Then
                            Return New DailyRecurrence(CInt(HasPositionMatch.Groups(1).Value), InitialSendDateAndTime)
                        End If
                    Case EmbeddedResources.ReadLengthPrefixedString(2839)
                        If HasPositionMatch.Success Then
                            If OccurrencesMatch.Success Then
                                Dim dow As DayOfWeek
                                ' Enum.IsDefined with a string is case-sensitive and needs the
                                ' exact DayOfWeek name, so any other spelling raises
                                ' InvalidDayOfWeek.
                                If [Enum].IsDefined(GetType(System.DayOfWeek), OccurrencesMatch.Groups(1).Value) Then
                                    dow = [Enum].Parse(GetType(System.DayOfWeek), OccurrencesMatch.Groups(1).Value)
                                Else
                                    Throw New RecurrenceException(RecurrenceException.ErrorKind.InvalidDayOfWeek, GetType(WeeklyRecurrence))
                                End If
                                Return New WeeklyRecurrence(CInt(HasPositionMatch.Groups(1).Value), dow, InitialSendDateAndTime)

                            End If

                        End If
                    Case EmbeddedResources.ReadLengthPrefixedString(2852)
                        If HasPositionMatch.Success Then
                            If EveryPositionMatch.Success Then
                                If OccurrencesMatch.Success Then
                                    Dim dow As DayOfWeek
                                    Dim position As MonthlyRecurrence2.OffsetValue
                                    If [Enum].IsDefined(GetType(System.DayOfWeek), OccurrencesMatch.Groups(1).Value) Then
                                        dow = [Enum].Parse(GetType(System.DayOfWeek), OccurrencesMatch.Groups(1).Value)
                                    Else
                                        Throw New RecurrenceException(RecurrenceException.ErrorKind.InvalidDayOfWeek, GetType(MonthlyRecurrence))
                                    End If
                                    ' A position text matching the resource text
                                    ' case-insensitively means Last; anything else must be an
                                    ' integer, or Integer.Parse throws.
                                    If EveryPositionMatch.Groups(1).Value.ToUpper.Equals(EmbeddedResources.ReadLengthPrefixedString(2867)) Then
                                        position = MonthlyRecurrence2.OffsetValue.Last
                                    Else
                                        ' Numbers 1 to 5 map straight to OffsetValue; any other
                                        ' number, e.g. 7, falls back to Last.
                                        If [Enum].IsDefined(GetType(MonthlyRecurrence2.OffsetValue), Integer.Parse(EveryPositionMatch.Groups(1).Value)) Then
                                            position = [Enum].Parse(GetType(MonthlyRecurrence2.OffsetValue), EveryPositionMatch.Groups(1).Value)
                                        Else
                                            position = MonthlyRecurrence2.OffsetValue.Last
                                        End If
                                    End If

                                    ' When position, weekday and interval are all present, this
                                    ' rule wins over the MonthlyRecurrence below.
                                    Return New MonthlyRecurrence2(position, dow, CInt(HasPositionMatch.Groups(1).Value), InitialSendDateAndTime)
                                End If
                            End If
                            ' Reached when the weekday or position part is missing, and builds the
                            ' simpler monthly rule from EveryMatch instead.
                            If EveryMatch.Success Then
                                Return New MonthlyRecurrence(CInt(EveryMatch.Groups(1).Value), CInt(HasPositionMatch.Groups(1).Value), InitialSendDateAndTime)
                            End If
                        End If
                End Select
            End If
            ' No frequency match, or a frequency without its required parts, ends here.
            Return Nothing
        End Function

#End Region

#Region " Formatting "

        Public Overrides Function ToString() As String
            ' ToString yields the compact form, the same text equality is based on.
            Return Format(False)
        End Function

        ''' <summary>
        ''' Converts this recurrence into a string
        ''' </summary>
        ''' <param name="humanReadable">If false returns the compact pattern. If true will return a string that is native language readable.</param>
        Public Function Format(ByVal humanReadable As Boolean) As String
            If humanReadable Then
                Return FormatVerbose()
            Else
                Return FormatCompact()
            End If
        End Function

        ''' <summary>
        ''' Takes text and returns empty when it is not an integer. -1 has its own word; other
        ''' values get a suffix from the absolute value, and negatives also get a trailing fragment.
        ''' </summary>
        Protected Shared Function ToOrdinal(ByVal IntegerValue As String) As String
            Dim RetVal As String = String.Empty
            Dim Value As Integer = 0
            If Integer.TryParse(IntegerValue, Value) Then
                'all negative represented values are LAST
                If Value = -1 Then Return EmbeddedResources.ReadLengthPrefixedString(2876)
                Dim absValue = Math.Abs(Value)
                RetVal = absValue.ToString
                Select Case absValue
                    ' 11 to 13 get the default suffix before the remainder test, which would
                    ' otherwise pick the 1, 2 or 3 suffix.
                    Case 11 To 13
                        RetVal = RetVal & EmbeddedResources.ReadLengthPrefixedString(2885)
                    Case Else
                        ' IEEERemainder rounds to the nearest multiple, so it can be negative: 22
                        ' gives 2 and the second suffix, while 17 gives -3 and falls to Case Else,
                        ' as 7, 8 and 9 also do.
                        Select Case CInt(Math.IEEERemainder(absValue, 10))
                            Case 1
                                RetVal = RetVal & EmbeddedResources.ReadLengthPrefixedString(2890)
                            Case 2
                                RetVal = RetVal & EmbeddedResources.ReadLengthPrefixedString(2895)
                            Case 3
                                RetVal = RetVal & EmbeddedResources.ReadLengthPrefixedString(2900)
                            Case Else
                                RetVal = RetVal & EmbeddedResources.ReadLengthPrefixedString(2885)
                        End Select
                End Select
                ' Applied after the numeric suffix, so -2 becomes "2" plus its suffix plus this
                ' fragment.
                If Value < 0 Then
                    RetVal = RetVal & EmbeddedResources.ReadLengthPrefixedString(2905)
                End If
            End If
            Return RetVal
        End Function

        ''' <summary>
        ''' Provides the equality comparison to the implemented deriving classes
        ''' parameters.
        ''' </summary>
        ''' <param name="obj">RecurrenceRule</param>
        ''' <returns>Bool</returns>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' Any object that is not a RecurrenceRule, including Nothing, returns False.
            If Not TypeOf obj Is RecurrenceRule Then
                Return False
            End If
            ' Forwards to the typed overload, so both Equals forms share one rule.
            Return Equals(DirectCast(obj, RecurrenceRule))
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Hashing the same compact string Equals compares keeps equal rules on equal hash
            ' codes.
            Return FormatCompact.GetHashCode()
        End Function

        Public Overloads Function Equals(ByVal other As RecurrenceRule) As Boolean Implements IEquatable(Of RecurrenceRule).Equals
            ' Two rules are equal when their compact texts match, even across different subclasses
            ' if the texts coincide.
            Return Me.FormatCompact.Equals(other.FormatCompact)
        End Function

        Public Shared Operator =(ByVal SideA As RecurrenceRule, ByVal SideB As RecurrenceRule) As Object
            ' Both operators delegate to the instance Equals of the left operand and return the
            ' Boolean result typed as Object.
            Return SideA.Equals(SideB)
        End Operator

        Public Shared Operator <>(ByVal SideA As RecurrenceRule, ByVal SideB As RecurrenceRule) As Object
            Return Not SideA.Equals(SideB)
        End Operator

#End Region

        ''' <summary>
        ''' Must encode all of a subclass's state, since equality and hashing depend only on it.
        ''' </summary>
        Protected MustOverride Function FormatCompact() As String

        Protected MustOverride Function FormatVerbose() As String

        ''' <summary>
        ''' Returns the first occurrence on or after LastRun, as MonthlyRecurrence2 implements it.
        ''' </summary>
        Public MustOverride Function NextOccurrence(ByVal LastRun As DateTime) As DateTime

        ''' <summary>
        ''' Carries an ErrorKind-selected text in MessageText and the raising type in ObjectType;
        ''' the base Exception is built without a message.
        ''' </summary>
        Public Class RecurrenceException
            Inherits System.Exception

            Public Sub New(ByVal messageKey As ErrorKind, ByVal sender As Type)
                MyBase.New()
                SetupMessageTexts()
                ' Looking up a key not added in SetupMessageTexts would throw
                ' KeyNotFoundException; all seven ErrorKind values are added.
                _messageInfo = _messageTexts(messageKey)
                _sender = sender
            End Sub

            Private _sender As Type
            Private _messageTexts As Dictionary(Of ErrorKind, String)
            Private _messageInfo As String

            Public ReadOnly Property Messages() As Dictionary(Of ErrorKind, String)
                Get
                    Return _messageTexts
                End Get
            End Property

            Public ReadOnly Property MessageText() As String
                Get
                    Return _messageInfo
                End Get
            End Property

            Public ReadOnly Property ObjectType() As Type
                Get
                    Return _sender
                End Get
            End Property

            Private Sub SetupMessageTexts()
                ' A Static local in an instance method is kept per object, so each new exception
                ' builds its own table, once, during construction.
                Static localMessageTexts As Dictionary(Of ErrorKind, String)
                If (localMessageTexts Is Nothing) Then
                    localMessageTexts = New Dictionary(Of ErrorKind, String)
                    With localMessageTexts
                        .Add(ErrorKind.Frequency, EmbeddedResources.ReadLengthPrefixedString(2979))
                        .Add(ErrorKind.Weekday, EmbeddedResources.ReadLengthPrefixedString(3042))
                        .Add(ErrorKind.Occurrence, EmbeddedResources.ReadLengthPrefixedString(3103))
                        .Add(ErrorKind.InvalidDayOfWeek, EmbeddedResources.ReadLengthPrefixedString(3178))
                        .Add(ErrorKind.Interval, EmbeddedResources.ReadLengthPrefixedString(3227))
                        .Add(ErrorKind.Offset, EmbeddedResources.ReadLengthPrefixedString(3272))
                        .Add(ErrorKind.StartDate, EmbeddedResources.ReadLengthPrefixedString(3339))
                    End With
                End If
                _messageTexts = localMessageTexts
            End Sub

            ''' <summary>
            ''' Explicit values fix each kind's integer independently of declaration order.
            ''' </summary>
            Public Enum ErrorKind As Integer
                Interval = 0
                Frequency = 1
                Occurrence = 2
                Weekday = 3
                Offset = 4
                StartDate = 5
                InvalidDayOfWeek = 6
            End Enum
        End Class


    End Class
End Namespace
