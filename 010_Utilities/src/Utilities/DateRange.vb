' Turns text into a start date and an optional end date. Parse splits the input and passes each
' piece to ParseDate, which matches it against a pattern from embedded resources and picks a base
' date from a keyword. ParseDate then applies an optional day or month offset and, if the shared
' rounding flag is set, drops the time of day. Text that does not match raises DateParseException
' carrying the input.
Imports System.Text.RegularExpressions

Namespace Utilities
    ''' <summary>
    ''' Holds the start and end of a date range. 
    ''' </summary>
    Public Class DateRange

        ''' <summary>
        ''' Holds start date of date range. 
        ''' </summary>
        Public Start As Date?

        ''' <summary>
        ''' Holds end date of date range. 
        ''' </summary>
        Public [End] As Date?

        Private Shared _pattern As New Regex(EmbeddedResources.ReadLengthPrefixedString(12509), RegexOptions.IgnoreCase)
        ''' <summary>
        ''' Process-wide: once set through RoundToDay, it affects every later parse.
        ''' </summary>
        Private Shared _roundToDay As Boolean = False

        ''' <summary>
        ''' Private, so ranges come only from Parse, with both ends Nothing until set.
        ''' </summary>
        Private Sub New()
            Me.Start = Nothing
            Me.[End] = Nothing
        End Sub

        Public Shared WriteOnly Property RoundToDay As Boolean
            Set(ByVal value As Boolean)
                DateRange._roundToDay = value
            End Set
        End Property

        Private Shared Function ParseDate(ByVal text As String) As Date
            Dim match As Match = DateRange._pattern.Match(text)
            Dim result As Nullable(Of Date) = Nothing
            If match.Success Then
                Dim utcNow As DateTime = DateTime.UtcNow
                If match.Groups(EmbeddedResources.ReadLengthPrefixedString(12343)).Success Then
                    ' The first three characters of the keyword, upper-cased, choose the base: the
                    ' current UTC time, the first day of next month, or the first day of this
                    ' month. From December, the next month rolls into the next year.
                    Select Case match.Groups(EmbeddedResources.ReadLengthPrefixedString(12343)).Value.ToUpper().Substring(0, 3)
                        Case EmbeddedResources.ReadLengthPrefixedString(12362)
                            result = New Nullable(Of DateTime)(DateTime.UtcNow)
                        Case EmbeddedResources.ReadLengthPrefixedString(12369)
                            Dim firstOfMonth As DateTime = New DateTime(utcNow.Year, utcNow.Month, 1)
                            result = New Nullable(Of DateTime)(firstOfMonth.AddMonths(1))
                        Case EmbeddedResources.ReadLengthPrefixedString(12376)
                            result = New Nullable(Of DateTime)(New DateTime(utcNow.Year, utcNow.Month, 1))
                    End Select
                    ' An offset needs both the number and the unit. One unit string means days and
                    ' any other means months, and a number that fails Integer.TryParse leaves the
                    ' base unchanged.
                    If match.Groups(EmbeddedResources.ReadLengthPrefixedString(12383)).Success AndAlso match.Groups(EmbeddedResources.ReadLengthPrefixedString(12394)).Success Then
                        Dim offset As Integer = 0
                        Dim unit As String = match.Groups(EmbeddedResources.ReadLengthPrefixedString(12394)).Value.ToLower()
                        If Integer.TryParse(match.Groups(EmbeddedResources.ReadLengthPrefixedString(12383)).Value, offset) Then
                            If unit = EmbeddedResources.ReadLengthPrefixedString(12413) Then
                                result = New Nullable(Of DateTime)(result.Value.AddDays(CDbl(offset)))
                            Else
                                result = New Nullable(Of DateTime)(result.Value.AddMonths(offset))
                            End If
                        End If
                    End If
                End If
            Else
                Throw New DateRange.DateParseException(EmbeddedResources.ReadLengthPrefixedString(12416), text)
            End If
            If result.HasValue AndAlso DateRange._roundToDay Then
                ' Round-tripping through the short date string sets the time to midnight and the
                ' Kind to Unspecified.
                result = New Nullable(Of DateTime)(DateTime.Parse(result.Value.ToShortDateString()))
            End If
            ' If no keyword case matched, result is empty and reading Value throws
            ' InvalidOperationException.
            Return result.Value
        End Function

        Public Class DateParseException
            Inherits Exception
            <DebuggerBrowsable(DebuggerBrowsableState.Never)> Private _input As String
            Public Sub New(ByVal message As String, ByVal input As String)
                MyBase.New(message)
                Me._input = input
            End Sub
            Public Property Input As String
                <DebuggerNonUserCode> Get
                    Return Me._input
                End Get
                <DebuggerNonUserCode> Set(ByVal value As String)
                    Me._input = value
                End Set
            End Property
        End Class

        Public Shared Function Parse(text As String) As DateRange

            Dim range As New DateRange()

            If Not String.IsNullOrEmpty(text) Then

                ' With the separator present, text before the first comma is Start and text after
                ' it is End, and any further commas are ignored; otherwise the whole text is
                ' Start.
                If text.Contains(EmbeddedResources.ReadLengthPrefixedString(8170)) Then
                    range.Start = DateRange.ParseDate(text.Split(","c)(0).Trim())
                    range.[End] = DateRange.ParseDate(text.Split(","c)(1).Trim())
                Else
                    range.Start = DateRange.ParseDate(text)
                End If
            End If

            Return range
        End Function

        ''' <summary>
        ''' Each side is parsed on its own, so a null or empty argument leaves only that end
        ''' Nothing.
        ''' </summary>
        Public Shared Function Parse(startText As String, endText As String) As DateRange

            Dim range As New DateRange()

            If Not String.IsNullOrEmpty(startText) Then

                range.Start = DateRange.ParseDate(startText)
            End If

            If Not String.IsNullOrEmpty(endText) Then

                range.[End] = DateRange.ParseDate(endText)
            End If

            Return range
        End Function

        ''' <summary>
        ''' Checks the pattern only; ParseDate can still fail on matching text whose keyword fits no
        ''' case.
        ''' </summary>
        Public Shared Function IsMatch(ByVal text As String) As Boolean
            Dim match As Match = DateRange._pattern.Match(text)
            Return match.Success
        End Function

    End Class

End Namespace
