' A Windows Forms control for editing a repeating schedule. A Repeat combo offers Daily, Weekly,
' Monthly, Advanced and, when enabled, Never, and each of the first four shows its own panel of
' inputs at a shared location. Reading RecurrenceText builds a DailyRule, WeeklyRule, MonthlyRule
' or AdvancedRule from the visible inputs and the start date and time, then returns its formatted
' text; writing it parses text with CycleSchedule.Parse and loads the matching selection, inputs
' and panel. The nested options classes hold combo item texts in fixed order, and their ChoiceItem
' indexes are the selected indexes the control compares, so list order and index must stay
' aligned. The selectedRecurrence field, kept current by the Repeat combo's change handler,
' decides which rule is built, and localization rebuilds the four combos' items in translated form
' while keeping their selections.
Partial Public Class DateRepeatControl
    Implements IConfigView

#Region " Private Classes "

    'Written so that the cboRecur Items can easily be changed in the designer without having to change any code.
    Private Class RecurrenceOptions
        ''' <summary>
        ''' The order of this list is the order of the cboRecur items, and the properties below
        ''' hard-code positions 0 to 4 into it.
        ''' </summary>
        Public Items As Generic.List(Of String)
        Friend Sub New()
            Items = New Generic.List(Of String)
            Items.Add("Daily")
            Items.Add("Weekly")
            Items.Add("Monthly")
            Items.Add("Advanced")
            Items.Add("Never")
        End Sub
        Public Function GetItem(ByVal index As Integer) As String
            Return Items(index)
        End Function
        ''' <summary>
        ''' Each access builds a new ChoiceItem and translates its text again, so callers compare
        ''' the Index field rather than the object.
        ''' </summary>
        Public ReadOnly Property Daily() As ChoiceItem
            Get
                Return New ChoiceItem(0, Items(0))
            End Get
        End Property
        Public ReadOnly Property Weekly() As ChoiceItem
            Get
                Return New ChoiceItem(1, Items(1))
            End Get
        End Property
        Public ReadOnly Property Monthly() As ChoiceItem
            Get
                Return New ChoiceItem(2, Items(2))
            End Get
        End Property
        Public ReadOnly Property Advanced() As ChoiceItem
            Get
                Return New ChoiceItem(3, Items(3))
            End Get
        End Property
        ''' <summary>
        ''' Never sits at index 4, the position it takes only once ShowNeverOption appends it after
        ''' the four items the constructor adds.
        ''' </summary>
        Public ReadOnly Property Never() As ChoiceItem
            Get
                Return New ChoiceItem(4, Items(4))
            End Get
        End Property
    End Class

    'Written so that the cboAdvancedWeekday and cboWeeklyDays Items can easily be changed in the designer without having to change any code.
    Private Class WeekdayOptions
        ''' <summary>
        ''' The order follows DayOfWeek with Sunday first, so an item's position equals the numeric
        ''' DayOfWeek value for that day.
        ''' </summary>
        Public Items As Generic.List(Of String)
        Friend Sub New()
            Items = New Generic.List(Of String)
            Items.Add("Sun")
            Items.Add("Mon")
            Items.Add("Tue")
            Items.Add("Wed")
            Items.Add("Thu")
            Items.Add("Fri")
            Items.Add("Sat")
        End Sub
        Public ReadOnly Property Sunday() As ChoiceItem
            Get
                Return New ChoiceItem(0, Items(0))
            End Get
        End Property
        Public ReadOnly Property Monday() As ChoiceItem
            Get
                Return New ChoiceItem(1, Items(1))
            End Get
        End Property
        Public ReadOnly Property Tuesday() As ChoiceItem
            Get
                Return New ChoiceItem(2, Items(2))
            End Get
        End Property
        Public ReadOnly Property Wednesday() As ChoiceItem
            Get
                Return New ChoiceItem(3, Items(3))
            End Get
        End Property
        Public ReadOnly Property Thursday() As ChoiceItem
            Get
                Return New ChoiceItem(4, Items(4))
            End Get
        End Property
        Public ReadOnly Property Friday() As ChoiceItem
            Get
                Return New ChoiceItem(5, Items(5))
            End Get
        End Property
        Public ReadOnly Property Saturday() As ChoiceItem
            Get
                Return New ChoiceItem(6, Items(6))
            End Get
        End Property

        'Used for conversion between the DayOfWeek values and string representation 
        Public Shared Function ConvertDay(ByVal dayText As String) As DayOfWeek
            ' Matching ignores surrounding spaces and letter case, so " mon " and "MON" both give
            ' Monday.
            Select Case dayText.Trim.ToUpper
                Case "SUN" : Return DayOfWeek.Sunday
                Case "MON" : Return DayOfWeek.Monday
                Case "TUE" : Return DayOfWeek.Tuesday
                Case "WED" : Return DayOfWeek.Wednesday
                Case "THU" : Return DayOfWeek.Thursday
                Case "FRI" : Return DayOfWeek.Friday
                Case "SAT" : Return DayOfWeek.Saturday
            End Select
        End Function

        'Used for conversion between the weekday combo selected index and DayOfWeek value
        Public Shared Function ConvertDay(ByVal dayIndex As Integer) As DayOfWeek
            ' Maps a weekday combo's selected index to a day: 0 is Sunday and 6 is Saturday,
            ' matching the item order above.
            Select Case dayIndex

                Case 0
                    Return DayOfWeek.Sunday
                Case 1
                    Return DayOfWeek.Monday
                Case 2
                    Return DayOfWeek.Tuesday
                Case 3
                    Return DayOfWeek.Wednesday
                Case 4
                    Return DayOfWeek.Thursday
                Case 5
                    Return DayOfWeek.Friday
                Case 6
                    Return DayOfWeek.Saturday
            End Select
        End Function

        'Used for conversion between the DayOfWeek values and string representation 
        Public Shared Function ConvertDay(ByVal day As DayOfWeek) As String
            ' Gives the same three-letter texts stored in Items; a value outside Sunday to
            ' Saturday yields an empty string.
            Select Case day
                Case DayOfWeek.Sunday : Return "Sun"
                Case DayOfWeek.Monday : Return "Mon"
                Case DayOfWeek.Tuesday : Return "Tue"
                Case DayOfWeek.Wednesday : Return "Wed"
                Case DayOfWeek.Thursday : Return "Thu"
                Case DayOfWeek.Friday : Return "Fri"
                Case DayOfWeek.Saturday : Return "Sat"
                Case Else : Return ""
            End Select
        End Function

        'Used for conversion between the DayOfWeek values and acceptable selected index values for the weekday combos
        Public Shared Function ToIndex(ByVal day As DayOfWeek) As Integer
            ' The inverse of ConvertDay(Integer), used to select a weekday combo from a parsed
            ' rule; for example, Wednesday gives 3.
            Select Case day
                Case DayOfWeek.Sunday : Return 0
                Case DayOfWeek.Monday : Return 1
                Case DayOfWeek.Tuesday : Return 2
                Case DayOfWeek.Wednesday : Return 3
                Case DayOfWeek.Thursday : Return 4
                Case DayOfWeek.Friday : Return 5
                Case DayOfWeek.Saturday : Return 6
                Case Else : Return CInt("")
            End Select
        End Function
    End Class


    'Written so that the cboAdvancedWeekNum Items can easily be changed in the designer without having to change any code.
    Private Class OrdinalOptions
        ''' <summary>
        ''' Positions here are one less than the ordinal values AdvancedRule uses:
        ''' BuildRecurrenceText adds 1 and ApplyRecurrenceText subtracts 1.
        ''' </summary>
        Public Items As Generic.List(Of String)
        Friend Sub New()
            Items = New Generic.List(Of String)
            Items.Add("First")
            Items.Add("Second")
            Items.Add("Third")
            Items.Add("Fourth")
            Items.Add("Last")
            'Keep in sync with Offset Enum
        End Sub
        Public ReadOnly Property First() As ChoiceItem
            Get
                Return New ChoiceItem(0, Items(0))
            End Get
        End Property
        Public ReadOnly Property Second() As ChoiceItem
            Get
                Return New ChoiceItem(1, Items(1))
            End Get
        End Property
        Public ReadOnly Property Third() As ChoiceItem
            Get
                Return New ChoiceItem(2, Items(2))
            End Get
        End Property
        Public ReadOnly Property Fourth() As ChoiceItem
            Get
                Return New ChoiceItem(3, Items(3))
            End Get
        End Property
        Public ReadOnly Property Last() As ChoiceItem
            Get
                Return New ChoiceItem(4, Items(4))
            End Get
        End Property
    End Class

    'Used for storing Value/Selected Index/Text information    
    Private Class ChoiceItem
        ''' <summary>
        ''' Index is the combo position used in comparisons, Value the untranslated text, and
        ''' DisplayText the translated text made at construction.
        ''' </summary>
        Public Index As Integer
        Public Value As String
        Public DisplayText As String
        Friend Sub New(ByVal itemIndex As Integer, ByVal itemValue As String)
            Index = itemIndex
            Value = itemValue
            ' Translation runs once per instance, so DisplayText reflects the translator's
            ' language at the moment the options property was read.
            DisplayText = Translator.GetTranslator().Translate(itemValue)
        End Sub
    End Class

#End Region

#Region " Private Instance Vars "

    Private recurChoices As New RecurrenceOptions
    Private ordinalChoices As New OrdinalOptions
    Private weekdayChoices As New WeekdayOptions
    ''' <summary>
    ''' The recurrence the rule is built for. It starts as Daily in the constructor and is replaced
    ''' only by cboRecur_SelectedValueChanged, so it stays as it is when the selection has no
    ''' matching index.
    ''' </summary>
    Private selectedRecurrence As ChoiceItem

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' The getter builds text from the current inputs and the setter loads text into them, so
    ''' writing and then reading passes a value through CycleSchedule.Parse and a rule's Format.
    ''' </summary>
    Public Default Property RecurrenceText(ByVal convertTimeZone As Boolean) As String
        Get
            Return BuildRecurrenceText(convertTimeZone)
        End Get
        Set(ByVal value As String)
            ApplyRecurrenceText(value)
        End Set
    End Property

    Public Property StartDateTime() As Date
        Get
            Try
                ' Takes the date from dtpStartDate and the time of day from dtpStartTime; a date
                ' picker at 09:00 on some day and a time picker at 14:30 give that day at 14:30.
                Return CDate("#" & dtpStartDate.Value.Date & " " & dtpStartTime.Value.TimeOfDay.ToString & "#")
            Catch
                ' If the combined text cannot be converted, the current local time is returned
                ' instead.
                Return Now
            End Try
        End Get
        Set(ByVal value As Date)
            ' Both pickers get the full value, but the getter reads only the date part of the
            ' first and the time of day of the second.
            dtpStartDate.Value = value
            dtpStartTime.Value = value
        End Set
    End Property

    'Allows for removal/addition of "Never" option from cboRecur
    Public Property ShowNeverOption() As Boolean
        Get
            ' Looks for the translated Never text, the same text the setter adds and removes.
            Return cboRecur.Items.Contains(recurChoices.Never.DisplayText)
        End Get
        Set(ByVal value As Boolean)
            ' Adding appends the item at the end, which is index 4 when the four standard items
            ' are present and so matches recurChoices.Never.Index.
            If value = True AndAlso Not cboRecur.Items.Contains(recurChoices.Never.DisplayText) Then
                'ADD TO COMBO 
                Dim index As Integer = cboRecur.Items.Add(recurChoices.Never.DisplayText)
            ElseIf value = False AndAlso cboRecur.Items.Contains(recurChoices.Never.DisplayText) Then
                'REMOVE FROM COMBO
                cboRecur.Items.Remove(recurChoices.Never.DisplayText)
            End If
        End Set
    End Property

#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' Combines the start pickers as StartDateTime does, but through Date.TryParse, and builds the
    ''' rule matching selectedRecurrence from that panel's inputs.
    ''' </summary>
    Protected Function BuildRecurrenceText(ByVal convertTimeZone As Boolean) As String
        Try
            Dim startDate As Date
            If Date.TryParse(dtpStartDate.Value.Date & " " & dtpStartTime.Value.TimeOfDay.ToString, startDate) Then
                ' Cases compare ChoiceItem indexes, so Never (index 4) matches none and falls
                ' through to the empty result.
                Select Case selectedRecurrence.Index
                    Case recurChoices.Daily.Index 'DAILY
                        Return New DailyRule(CInt(nudDaily.Value), startDate).Format(False)
                    Case recurChoices.Weekly.Index 'WEEKLY 
                        Return New WeeklyRule(CInt(WeeklyWeeksNumeric.Value), WeekdayOptions.ConvertDay(cboWeeklyDays.SelectedIndex), startDate).Format(False)
                    Case recurChoices.Monthly.Index 'MONTHLY 
                        Return New MonthlyRule(CInt(nudMonthlyDay.Value), CInt(nudMonthlyMonth.Value), startDate).Format(False)
                    Case recurChoices.Advanced.Index 'ADVANCED
                        ' The ordinal combo's position is shifted by one for AdvancedRule: First
                        ' at index 0 becomes OffsetValue 1, and Last at index 4 becomes 5.
                        Return New AdvancedRule(CType(cboAdvancedWeekNum.SelectedIndex + 1, AdvancedRule.OffsetValue), WeekdayOptions.ConvertDay(cboAdvancedWeekday.SelectedIndex), CInt(nudAdvancedMonths.Value), startDate).Format(False)
                End Select
            Else
                ' When the combined date text does not parse, the same rules are built with the
                ' current UTC time as their start.
                Select Case selectedRecurrence.Index
                    Case recurChoices.Daily.Index 'DAILY
                        Return New DailyRule(CInt(nudDaily.Value), Date.UtcNow).Format(False)
                    Case recurChoices.Weekly.Index 'WEEKLY 
                        Return New WeeklyRule(CInt(WeeklyWeeksNumeric.Value), WeekdayOptions.ConvertDay(cboWeeklyDays.SelectedIndex), Date.UtcNow).Format(False)
                    Case recurChoices.Monthly.Index 'MONTHLY 
                        Return New MonthlyRule(CInt(nudMonthlyDay.Value), CInt(nudMonthlyMonth.Value), Date.UtcNow).Format(False)
                    Case recurChoices.Advanced.Index 'ADVANCED
                        Return New AdvancedRule(CType(cboAdvancedWeekNum.SelectedIndex + 1, AdvancedRule.OffsetValue), WeekdayOptions.ConvertDay(cboAdvancedWeekday.SelectedIndex), CInt(nudAdvancedMonths.Value), Date.UtcNow).Format(False)
                End Select
            End If
        Catch ex As Exception
        End Try
        ' Any exception while building or formatting a rule is caught and also ends here with an
        ' empty string.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Text that parses selects the matching rule type. Text that does not parse selects Never only
    ''' when that item is shown; otherwise the current selection and panels stay as they are.
    ''' </summary>
    Protected Sub ApplyRecurrenceText(ByVal recurrenceText As String)
        Dim schedule As CycleSchedule = CycleSchedule.Parse(recurrenceText, Nothing, False)
        If schedule IsNot Nothing Then
            'Gets here if the text was parsed into a schedule
            HidePanels()
            Select Case True
                Case TypeOf schedule Is DailyRule
                    ' Setting the Repeat combo first matters because its change handler resets the
                    ' weekly and advanced combos to index 0, and the parsed values written
                    ' afterwards overwrite that reset. The explicit Visible lines cover an
                    ' unchanged index, where no change event fires.
                    cboRecur.SelectedIndex = recurChoices.Daily.Index
                    With CType(schedule, DailyRule)
                        nudDaily.Value = .DayInterval
                        pnlDaily.Visible = True
                    End With
                Case TypeOf schedule Is WeeklyRule
                    cboRecur.SelectedIndex = recurChoices.Weekly.Index
                    With CType(schedule, WeeklyRule)
                        WeeklyWeeksNumeric.Value = .WeekInterval
                        cboWeeklyDays.SelectedIndex = WeekdayOptions.ToIndex(.Weekday)
                        WeeklyPanel.Visible = True
                    End With
                Case TypeOf schedule Is MonthlyRule
                    cboRecur.SelectedIndex = recurChoices.Monthly.Index
                    With CType(schedule, MonthlyRule)
                        nudMonthlyDay.Value = .DayOfMonth
                        nudMonthlyMonth.Value = .MonthInterval
                        pnlMonthly.Visible = True
                    End With
                Case TypeOf schedule Is AdvancedRule
                    cboRecur.SelectedIndex = recurChoices.Advanced.Index
                    With CType(schedule, AdvancedRule)
                        nudAdvancedMonths.Value = .Interval
                        ' Reverses the +1 shift in BuildRecurrenceText, so an Ordinal of 1 selects
                        ' First at index 0.
                        cboAdvancedWeekNum.SelectedIndex = CInt(.Ordinal) - 1
                        cboAdvancedWeekday.SelectedIndex = WeekdayOptions.ToIndex(.Weekday)
                        pnlAdvanced.Visible = True
                    End With
            End Select
        ElseIf ShowNeverOption = True Then
            'Set to Never
            cboRecur.SelectedIndex = recurChoices.Never.Index
        End If
    End Sub

#End Region

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.MaximumSize = Me.Size
        ' Pinning the minimum and maximum size to the designer size keeps the control from being
        ' resized.
        Me.MinimumSize = Me.Size
        'Readd Combo Selections in case the Designer removed them due to my Items generations
        cboRecur.Items.AddRange(New String() {recurChoices.Daily.Value, recurChoices.Weekly.Value, recurChoices.Monthly.Value, recurChoices.Advanced.Value})
        ' Items are added as their untranslated Value texts, and LocalizeControls later replaces
        ' them with translations.
        cboAdvancedWeekNum.Items.AddRange(New String() {ordinalChoices.First.Value, ordinalChoices.Second.Value, ordinalChoices.Third.Value, ordinalChoices.Fourth.Value, ordinalChoices.Last.Value})
        cboAdvancedWeekday.Items.AddRange(New String() {weekdayChoices.Sunday.Value, weekdayChoices.Monday.Value, weekdayChoices.Tuesday.Value, weekdayChoices.Wednesday.Value, weekdayChoices.Thursday.Value, weekdayChoices.Friday.Value, weekdayChoices.Saturday.Value})
        cboWeeklyDays.Items.AddRange(New String() {weekdayChoices.Sunday.Value, weekdayChoices.Monday.Value, weekdayChoices.Tuesday.Value, weekdayChoices.Wednesday.Value, weekdayChoices.Thursday.Value, weekdayChoices.Friday.Value, weekdayChoices.Saturday.Value})
        ' cboRecur got only four items above, so Never is absent until ShowNeverOption is set to
        ' True; selectedRecurrence is set directly so BuildRecurrenceText has a case to match even
        ' if no change event is raised.
        selectedRecurrence = recurChoices.Daily
        cboRecur.SelectedIndex = recurChoices.Daily.Index
        ' These starting positions give First, Sunday and Sunday until a rule is loaded or the
        ' user changes them.
        cboAdvancedWeekNum.SelectedIndex = 0
        cboAdvancedWeekday.SelectedIndex = 0
        cboWeeklyDays.SelectedIndex = 0
        ' This runs after the Daily selection above has shown its panel, so the Daily panel is
        ' shown again after all four are hidden.
        HidePanels()
        pnlDaily.Visible = True
        'Make the Panels line up
        Me.WeeklyPanel.Location = Me.pnlDaily.Location
        Me.pnlMonthly.Location = Me.pnlDaily.Location
        Me.pnlAdvanced.Location = Me.pnlDaily.Location
    End Sub

#Region " Private Methods "

    'Changes Control based on cboRecur selected Item
    Private Sub cboRecur_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboRecur.SelectedValueChanged
        ' Hides all panels and then shows only the one for the chosen item; Never shows none.
        HidePanels()
        ' The position comes from looking up the selected item, so it depends on the item order
        ' matching the RecurrenceOptions indexes. With no selection the result is -1, no case
        ' matches, every panel stays hidden and selectedRecurrence is unchanged.
        Dim recurIndex As Integer = cboRecur.Items.IndexOf(cboRecur.SelectedItem)
        Select Case recurIndex
            Case recurChoices.Daily.Index 'Daily
                selectedRecurrence = recurChoices.Daily
                pnlDaily.Visible = True
            Case recurChoices.Weekly.Index 'Weekly
                selectedRecurrence = recurChoices.Weekly
                WeeklyPanel.Visible = True
                ' Switching to Weekly or Advanced resets the day and ordinal combos to their first
                ' item, which is why ApplyRecurrenceText sets the Repeat combo before them.
                cboWeeklyDays.SelectedIndex = 0
            Case recurChoices.Monthly.Index 'Monthly
                selectedRecurrence = recurChoices.Monthly
                pnlMonthly.Visible = True
            Case recurChoices.Advanced.Index 'Advanced
                selectedRecurrence = recurChoices.Advanced
                pnlAdvanced.Visible = True
                cboAdvancedWeekNum.SelectedIndex = 0
                cboAdvancedWeekday.SelectedIndex = 0
            Case recurChoices.Never.Index 'Never
                selectedRecurrence = recurChoices.Never
        End Select
    End Sub

    ''' <summary>
    ''' Callers show one panel right after this, because the panels overlap at the same location.
    ''' </summary>
    Private Sub HidePanels()
        pnlDaily.Visible = False
        WeeklyPanel.Visible = False
        pnlMonthly.Visible = False
        pnlAdvanced.Visible = False
    End Sub

#End Region

#Region " cControl Methods "

    ''' <summary>
    ''' The Static local keeps the list between calls on the same control, so the three controls are
    ''' added on the first call and later calls return the same list.
    ''' </summary>
    Public Function GetPersistedControls() As List(Of Object) Implements IConfigView.GetLocalizableControls
        Static persistedControls As New List(Of Object)
        If persistedControls Is Nothing OrElse persistedControls.Count <= 0 Then
            With persistedControls
                .Add(dtpStartDate)
                .Add(dtpStartTime)
                .Add(nudDaily)
            End With
            If persistedControls Is Nothing Then
                persistedControls = New List(Of Object)
            End If
        End If
        Return persistedControls
    End Function

    ''' <summary>
    ''' Uses the same fill-once pattern as GetPersistedControls, listing the combos and labels
    ''' handed to the translator.
    ''' </summary>
    Public Function GetTranslatableControls() As List(Of Object) Implements IConfigView.GetExtraLocalizable
        Static translatableControls As New List(Of Object)
        If translatableControls Is Nothing OrElse translatableControls.Count <= 0 Then
            With translatableControls
                .Add(cboRecur)
                .Add(cboAdvancedWeekday)
                .Add(cboAdvancedWeekNum)
                .Add(cboWeeklyDays)
                .Add(lblRepeat)
                .Add(lblStart)
                .Add(lblDailyEvery)
                .Add(lblDailyDays)
            End With
            If translatableControls Is Nothing Then
                translatableControls = New List(Of Object)
            End If
        End If
        Return translatableControls
    End Function

    Public Sub LocalizeControls() Implements IConfigView.ApplyLocalization
        ' Any exception in the steps below is caught and ignored, so the remaining steps are
        ' skipped without notice.
        Try
            With Translator.GetTranslator()
                .TranslateControls(Translator.GetControls(Me), Name, GetPersistedControls(), GetTranslatableControls())
                'Now translate all the combo item values
                Dim allCombos As New List(Of ComboBox)
                allCombos.Add(cboAdvancedWeekday)
                allCombos.Add(cboAdvancedWeekNum)
                allCombos.Add(cboWeeklyDays)
                allCombos.Add(cboRecur)
                'Make a note of the current selected indexes
                Dim selIndexes As New List(Of Integer)
                selIndexes.Add(cboAdvancedWeekday.SelectedIndex)
                selIndexes.Add(cboAdvancedWeekNum.SelectedIndex)
                selIndexes.Add(cboWeeklyDays.SelectedIndex)
                selIndexes.Add(cboRecur.SelectedIndex)
                For i As Integer = 0 To allCombos.Count - 1
                    Dim item As List(Of String) = Nothing
                    If allCombos(i).Equals(cboRecur) Then
                        item = recurChoices.Items
                    ElseIf allCombos(i).Equals(cboAdvancedWeekday) Or allCombos(i).Equals(cboWeeklyDays) Then
                        item = weekdayChoices.Items
                    ElseIf allCombos(i).Equals(cboAdvancedWeekNum) Then
                        item = ordinalChoices.Items
                    Else : Exit For
                    End If
                    ' The current item count is reused, so cboRecur is rebuilt with five items
                    ' when Never is shown and with four when it is not.
                    Dim itemCount As Integer = allCombos(i).Items.Count
                    allCombos(i).Items.Clear()
                    For itemIndex As Integer = 0 To itemCount - 1
                        ' Each translation key joins the control's Name, the combo's name and the
                        ' item position with underscores, ending for example in _cboRecur_2 for
                        ' Monthly, and the matching untranslated text from the options list is
                        ' passed with it.
                        allCombos(i).Items.Insert(itemIndex, .TranslateItem(Name & "_" & allCombos(i).Name & "_" & itemIndex, item(itemIndex)))
                    Next
                Next
                ' cboRecur is restored first because its change handler resets the weekly and
                ' advanced combos to 0; restoring them afterwards brings back their saved
                ' positions.
                cboRecur.SelectedIndex = selIndexes(3)
                cboAdvancedWeekday.SelectedIndex = selIndexes(0)
                cboAdvancedWeekNum.SelectedIndex = selIndexes(1)
                cboWeeklyDays.SelectedIndex = selIndexes(2)
            End With
        Catch
            'nothing to do here
        End Try
    End Sub

    Public Sub OnPropertyChanged(ByVal sender As Object, ByVal propertyName As String, Optional ByVal save As Boolean = True) Implements IConfigView.SetLocalizedText
        'Nothing to save here
    End Sub

#End Region

End Class
