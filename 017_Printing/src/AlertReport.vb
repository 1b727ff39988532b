' Collects a device's alert table by walking six OID subtrees into parallel lists, then turns each
' row into an AlertEntry. The lists are joined by position, and the severity list decides how many
' rows are read. A result state is built up through ParseOptions.Combine as rows are accepted or
' rejected. Callers can test for a specific alert with ContainsAlert, or turn the entries into one
' text line with Summary or the shared BuildSummary. AlertEntry holds one row's fields and can
' hand them back as a name/value dictionary.
Imports DalmeBex.DCA.Helpers
Imports DalmeBex.DCA.ScanEngine.Common
Imports DalmeBex.Common

Public Class AlertReport

    ''' <summary>
    ''' Starts at the enum's default value and is only changed through ParseOptions.Combine within
    ''' the constructor.
    ''' </summary>
    Dim _valueState As ParseOptions.Enum
    Public ReadOnly Property ResultState() As ParseOptions.Enum
        Get
            Return _valueState
        End Get
    End Property

    Public Sub New(ipAddress As String,
                   community As String,
                   port As Integer,
                   manufacturer As String,
                   ByRef queryClient As ConfigSource)

        ' Set up front so that Values is never Nothing, even when the NotAvailable branch below
        ' runs.
        Values = New List(Of AlertEntry)

        Dim severities As New List(Of String)
        Dim descriptions As New List(Of String)
        Dim codes As New List(Of String)
        Dim locations As New List(Of String)
        Dim groups As New List(Of String)
        Dim groupIndexes As New List(Of String)

        ' Each walk keeps only its values, in the order returned; index i in every list is taken
        ' to describe the same alert row.
        For Each pair As KeyValuePair(Of String, String) In _
            queryClient.OidWalk(ipAddress, StringTable.GetString(119623), community, port, True, False)
            severities.Add(pair.Value)
        Next
        For Each pair As KeyValuePair(Of String, String) In _
            queryClient.OidWalk(ipAddress, StringTable.GetString(72969), community, port, True, False)
            descriptions.Add(pair.Value)
        Next
        For Each pair As KeyValuePair(Of String, String) In _
            queryClient.OidWalk(ipAddress, StringTable.GetString(119670), community, port, True, False)
            codes.Add(pair.Value)
        Next
        For Each pair As KeyValuePair(Of String, String) In _
            queryClient.OidWalk(ipAddress, StringTable.GetString(119717), community, port, True, False)
            locations.Add(pair.Value)
        Next
        For Each pair As KeyValuePair(Of String, String) In _
            queryClient.OidWalk(ipAddress, StringTable.GetString(119764), community, port, True, False)
            groups.Add(pair.Value)
        Next
        For Each pair As KeyValuePair(Of String, String) In _
            queryClient.OidWalk(ipAddress, StringTable.GetString(119811), community, port, True, False)
            groupIndexes.Add(pair.Value)
        Next

        ' Only the first four lists count toward data being present; results from the groups or
        ' group-index walks alone lead to NotAvailable.
        If severities.Count >= 1 OrElse descriptions.Count >= 1 OrElse codes.Count >= 1 OrElse locations.Count >= 1 Then
            ' Failed is combined first and Good last, with Invalid combined between them for each
            ' rejected row; the final state depends on how Combine merges these.
            _valueState = ParseOptions.Combine(_valueState, ParseOptions.Enum.Failed)
            Values = New List(Of AlertEntry)

            ' The row count comes from severities alone. For example, with 3 severities and 2
            ' descriptions, row 2 gets a Nothing description; extra rows in the other lists are
            ' ignored.
            For index As Integer = 0 To severities.Count - 1
                Dim severity As String = If(severities.Count - 1 >= index, severities(index), Nothing)
                Dim description As String = If(descriptions.Count - 1 >= index, descriptions(index), Nothing)
                Dim code As String = If(codes.Count - 1 >= index, codes(index), Nothing)
                Dim parsedLocation As Integer
                Dim parsedGroup As Integer
                Dim parsedGroupIndex As Integer
                ' Location is Nothing when its list is too short or the text is not an integer, so
                ' "abc" and a missing value give the same result.
                Dim location As Integer? = If(locations.Count - 1 >= index, If(Integer.TryParse(locations(index), parsedLocation), New Integer?(parsedLocation), Nothing), Nothing)
                Dim group As Integer? = If(groups.Count - 1 >= index, If(Integer.TryParse(groups(index), parsedGroup), New Integer?(parsedGroup), Nothing), Nothing)
                Dim groupIndex As Integer? = If(groupIndexes.Count - 1 >= index, If(Integer.TryParse(groupIndexes(index), parsedGroupIndex), New Integer?(parsedGroupIndex), Nothing), Nothing)

                ' A row with a blank severity is dropped rather than stored, and it marks the
                ' state Invalid.
                If Not String.IsNullOrEmpty(severity) Then
                    severity = Normalizer.Normalize(severity)
                    If Not String.IsNullOrEmpty(description) Then
                        ' Two fixed substrings are removed from the description before it is
                        ' stored.
                        description = description.Replace(StringTable.GetString(88), "").Replace(StringTable.GetString(72915), "")
                    End If
                    ' For one manufacturer, matched after trimming and upper-casing, two specific
                    ' codes override the device severity with a fixed normalized value; And and Or
                    ' evaluate every operand.
                    If manufacturer.Trim().ToUpper() = StringTable.GetString(70155) And (code = StringTable.GetString(119858) Or code = StringTable.GetString(119865)) Then
                        severity = Normalizer.Normalize(StringTable.GetString(9002))
                    End If

                    Values.Add(New AlertEntry(severity, description, code, location, group, groupIndex))
                Else
                    _valueState = ParseOptions.Combine(_valueState, ParseOptions.Enum.Invalid)
                End If
            Next

            _valueState = ParseOptions.Combine(_valueState, ParseOptions.Enum.Good)
        Else
            ' No row data was found at all, so Values stays the empty list created at the top.
            _valueState = ParseOptions.Combine(_valueState, ParseOptions.Enum.NotAvailable)
        End If
    End Sub

    Public Property Values As List(Of AlertEntry)
        Get
            Return _values
        End Get
        Set(value As List(Of AlertEntry))
            _values = value
        End Set
    End Property
    Dim _values As List(Of AlertEntry)

    ''' <summary>
    ''' Returns True at the first entry whose severity, code and description all match the
    ''' arguments, compared after trimming and ignoring case. A Nothing code or description on an
    ''' entry is compared as empty.
    ''' </summary>
    Public Function ContainsAlert(severityLevel As String, alertCode As String, alertDescription As String) As Boolean
        For Each entry In Values
            If entry.prtAlertSeverityLevel.Trim().Equals(severityLevel.Trim(), StringComparison.OrdinalIgnoreCase) Then
                If If(entry.prtAlertCode, "").Trim().Equals(alertCode.Trim(), StringComparison.OrdinalIgnoreCase) Then
                    If If(entry.prtAlertDescription, "").Trim().Equals(alertDescription.Trim(), StringComparison.OrdinalIgnoreCase) Then
                        Return True
                    End If
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing list and an empty string for an empty list. Otherwise it joins
    ''' each entry's severity and description with a separator, adds the code when it applies, and
    ''' ends each entry with a fixed terminator.
    ''' </summary>
    Public Shared Function BuildSummary(alerts As List(Of AlertEntry)) As String
        Dim summaryText As String = Nothing
        If alerts Is Nothing Then
            summaryText = Nothing
        ElseIf alerts.Count <= 0 Then
            summaryText = ""
        Else
            For Each entry In alerts
                ' summaryText starts as Nothing, and VB's & treats it as empty, so the first
                ' append needs no special case.
                summaryText &= entry.prtAlertSeverityLevel & StringTable.GetString(88) & entry.prtAlertDescription
                ' The code is added, wrapped in two fixed strings, only when it is not blank and
                ' not equal to one excluded value.
                If Not ValueChecks.IsBlank(entry.prtAlertCode) Then
                    If Not entry.prtAlertCode = StringTable.GetString(4414) Then
                        summaryText &= StringTable.GetString(23661) & entry.prtAlertCode & StringTable.GetString(23674)
                    End If
                End If
                summaryText &= StringTable.GetString(23677)
            Next
        End If

        ' Removes any ';' characters at the very end of the combined text, after all entries have
        ' been added.
        If Not String.IsNullOrEmpty(summaryText) Then
            summaryText = summaryText.TrimEnd(";"c)
        End If


        Return summaryText
    End Function


    ''' <summary>
    ''' Instance shortcut that summarizes this report's own Values.
    ''' </summary>
    Public Function Summary() As String
        Return BuildSummary(Values)
    End Function

    ''' <summary>
    ''' One alert row; the constructor just copies its six arguments into the properties.
    ''' </summary>
    Public Class AlertEntry
        Inherits DeviceAlertBase

        Public Sub New(severityLevel As String,
                       alertDescription As String,
                       alertCode As String,
                       alertLocation As Integer?,
                       alertGroup As Integer?,
                       alertGroupIndex As Integer?)

            Me.prtAlertSeverityLevel = severityLevel
            Me.prtAlertDescription = alertDescription
            Me.prtAlertCode = alertCode
            Me.prtAlertLocation = alertLocation
            Me.prtAlertGroup = alertGroup
            Me.prtAlertGroupIndex = alertGroupIndex

        End Sub

        Public Property prtAlertSeverityLevel() As String
            Get
                Return _severityLevel
            End Get
            Set(ByVal value As String)
                _severityLevel = value
            End Set
        End Property
        Dim _severityLevel As String

        Public Property prtAlertDescription() As String
            Get
                Return _description
            End Get
            Set(ByVal value As String)
                _description = value
            End Set
        End Property
        Dim _description As String

        Public Property prtAlertCode() As String
            Get
                Return _code
            End Get
            Set(ByVal value As String)
                _code = value
            End Set
        End Property
        Dim _code As String

        Public Property prtAlertLocation() As Integer?
            Get
                Return _location
            End Get
            Set(ByVal value As Integer?)
                _location = value
            End Set
        End Property
        Dim _location As Integer?

        Public Property prtAlertGroup() As Integer?
            Get
                Return _group
            End Get
            Set(ByVal value As Integer?)
                _group = value
            End Set
        End Property
        Dim _group As Integer?

        Public Property prtAlertGroupIndex() As Integer?
            Get
                Return _groupIndex
            End Get
            Set(ByVal value As Integer?)
                _groupIndex = value
            End Set
        End Property
        Dim _groupIndex As Integer?

        ''' <summary>
        ''' Builds a new dictionary on every read; a Nullable with no value turns into an empty
        ''' string through ToString.
        ''' </summary>
        Public ReadOnly Property ValueList() As Dictionary(Of String, String)
            Get
                Return New Dictionary(Of String, String) From {
                    {StringTable.GetString(128815), Me.prtAlertSeverityLevel},
                    {StringTable.GetString(128858), Me.prtAlertDescription},
                    {StringTable.GetString(128897), Me.prtAlertCode},
                    {StringTable.GetString(128922), Me.prtAlertLocation.ToString()},
                    {StringTable.GetString(128955), Me.prtAlertGroup.ToString()},
                    {StringTable.GetString(128982), Me.prtAlertGroupIndex.ToString()}
                }
            End Get
        End Property

    End Class

End Class
