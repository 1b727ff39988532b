''' <summary>
''' Collects eight column walks from one device address, checks them for missing values and unequal
''' lengths, then joins them by position into per-row results. Each row becomes a ProgressTracker in
''' Rows, and non-empty codes, descriptions and parsed timestamps go into dictionaries keyed by that
''' row's id value. State starts as Success and is only downgraded, but rows are still built
''' wherever possible.
''' </summary>
Public Class AlertSnapshot
    Public ReadOnly State As ValueKinds.[Enum] = ValueKinds.[Enum].Success
    Public ReadOnly AlertCodes As New Dictionary(Of String, String)
    Public ReadOnly AlertDescriptions As New Dictionary(Of String, String)
    Public ReadOnly BinaryValues As New Dictionary(Of String, ParsedEntry)
    Public ReadOnly DecimalValues As New Dictionary(Of String, Decimal?)
    Public ReadOnly Rows As New List(Of ProgressTracker)

    Public Sub New(address As String, community As String, timeout As Integer, ByRef resolver As ValueResolver)
        Dim idValues = New List(Of String)
        Dim codeValues = New List(Of String)
        Dim descriptionValues = New List(Of String)
        Dim timeValues = New List(Of String)
        Dim extraValues = New List(Of String)
        Dim firstNumbers = New List(Of String)
        Dim secondNumbers = New List(Of String)
        Dim trailingValues = New List(Of String)

        ' Only the values of each walk are kept, so the eight lists are matched purely by
        ' position, never by key.
        For Each entry In resolver.Walk(address, StringTable.GetString(22299), community, timeout, True, False)
            idValues.Add(entry.Value)
        Next
        For Each entry In resolver.Walk(address, StringTable.GetString(22354), community, timeout, True, False)
            codeValues.Add(entry.Value)
        Next
        For Each entry In resolver.Walk(address, StringTable.GetString(22409), community, timeout, True, False)
            descriptionValues.Add(entry.Value)
        Next
        For Each entry In resolver.Walk(address, StringTable.GetString(22464), community, timeout, True, False)
            timeValues.Add(entry.Value)
        Next
        For Each entry In resolver.Walk(address, StringTable.GetString(22521), community, timeout, True, False)
            extraValues.Add(entry.Value)
        Next
        For Each entry In resolver.Walk(address, StringTable.GetString(22578), community, timeout, True, False)
            firstNumbers.Add(entry.Value)
        Next
        For Each entry In resolver.Walk(address, StringTable.GetString(22635), community, timeout, True, False)
            secondNumbers.Add(entry.Value)
        Next
        For Each entry In resolver.Walk(address, StringTable.GetString(22692), community, timeout, True, False)
            trailingValues.Add(entry.Value)
        Next

        ' The length check runs only when no Nothing was found, so a snapshot with both problems
        ' reports MissingValue.
        If idValues.Contains(Nothing) OrElse codeValues.Contains(Nothing) OrElse _
               descriptionValues.Contains(Nothing) OrElse timeValues.Contains(Nothing) OrElse _
               extraValues.Contains(Nothing) OrElse firstNumbers.Contains(Nothing) OrElse _
               secondNumbers.Contains(Nothing) OrElse trailingValues.Contains(Nothing) Then
            State = ValueKinds.[Enum].MissingValue
        ElseIf idValues.Count <> codeValues.Count OrElse _
               idValues.Count <> descriptionValues.Count OrElse _
               idValues.Count <> timeValues.Count OrElse _
               idValues.Count <> extraValues.Count OrElse _
               idValues.Count <> firstNumbers.Count OrElse _
               idValues.Count <> secondNumbers.Count OrElse _
               idValues.Count <> trailingValues.Count Then
            State = ValueKinds.[Enum].CountMismatch
        End If

        ' The id list drives the rows; if another list is shorter, indexing it throws into the
        ' catch. Example: 3 ids and 2 codes gives CountMismatch above, and index 2 fails at the
        ' code lookup, so that row is skipped.
        For index As Integer = 0 To idValues.Count - 1
            Try
                Dim id = idValues(index)
                Dim code = codeValues(index)
                Dim description = descriptionValues(index)
                ' The timestamp text is encoded back to bytes with the encoding the settings hold
                ' for the time column key before ParseTimestamp reads it.
                Dim stamp = TimestampParser.ParseTimestamp(New List(Of Byte)(resolver.Settings.TextEncoding(StringTable.GetString(22464)).GetBytes(timeValues(index))))
                Dim extra = extraValues(index)
                Dim trailing = trailingValues(index)
                Dim firstNumber As Integer? = Nothing
                Dim firstText As String = firstNumbers(index)
                Dim parsedFirst As Integer
                ' Empty or non-numeric text leaves the number as Nothing instead of failing the
                ' row.
                If Integer.TryParse(firstText, parsedFirst) Then firstNumber = CInt(firstNumbers(index))
                Dim secondNumber As Integer? = Nothing
                Dim secondText As String = secondNumbers(index)
                Dim parsedSecond As Integer
                If Integer.TryParse(secondText, parsedSecond) Then secondNumber = CInt(secondNumbers(index))

                ' A repeated id makes Add throw, which ends that row in the catch before its
                ' tracker is added.
                If Not code Is Nothing Then
                    If code <> "" Then _
                        AlertCodes.Add(id, code)
                End If
                If Not description Is Nothing Then
                    If description <> "" Then _
                        AlertDescriptions.Add(id, description)
                End If
                Dim tracker As New ProgressTracker(id, firstNumber, secondNumber)
                ' Rank is the 1-based walk position, so the first id gets rank 1.
                tracker.Rank = index + 1
                Rows.Add(tracker)
                ' The tracker is already in Rows here, so a failing timestamp Add keeps the row
                ' but sets CountMismatch.
                If Not stamp Is Nothing Then
                    If Not String.IsNullOrEmpty(stamp.Text) Then _
                               BinaryValues.Add(id, stamp)
                End If
            Catch ex As Exception
                ' This overwrites an earlier MissingValue, and the loop moves on to the next
                ' index.
                State = ValueKinds.[Enum].CountMismatch
            End Try
        Next
    End Sub
End Class
