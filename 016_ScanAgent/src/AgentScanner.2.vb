' Turns raw counter data read from a device into a map from label to a list of string values,
' using one of three readers. Each reader maps item codes or names to labels through
' FindLabelForValue and appends repeated labels to the same list. Each then reworks specific keys:
' it folds lists into one string, sums counts, converts hex, expands embedded settings strings
' into keys of their own, or builds percentage entries. Empty input yields an empty map, and a
' thrown exception is logged while the partly built map is still returned. ParseFeatureFlag
' separately maps a string to a small integer code, or to Nothing.
Imports System.Globalization

Partial Public Class AgentScanner
    Implements IDisposable

    ''' <summary>
    ''' Maps a string to one of 0, 1, 2, 4, 8, 16 or 32, or to Nothing when no case matches. If the
    ''' string equals no earlier entry, value must not be Nothing, because the StartsWith checks
    ''' would throw on it.
    ''' </summary>
    Private Function ParseFeatureFlag(ByVal value As String) As Integer?
        Dim result As Integer?
        result = Nothing
        ' Select Case True runs each Case expression in order and takes the first one that is
        ' True, so a string that several cases would accept gets the earlier result.
        Select Case True
            Case value = StringTable.GetString(8854)
                result = 2
            Case value = StringTable.GetString(8865)
                result = 32
            Case value = StringTable.GetString(8876)
                result = 16
            Case value = StringTable.GetString(8887)
                result = 8
            Case value = StringTable.GetString(8898)
                result = 4
            Case value = StringTable.GetString(8909) OrElse value = StringTable.GetString(8865)
                result = 32
            Case value = StringTable.GetString(8920)
                result = 1
            Case value = StringTable.GetString(8931)
                result = 4
            ' The two prefix cases accept only strings that are exactly five characters long, so a
            ' longer string with the same prefix falls through and can end up as Nothing.
            Case value.StartsWith(StringTable.GetString(8942)) AndAlso value.Length = 5
                result = 4
            Case value.StartsWith(StringTable.GetString(8947)) AndAlso value.Length = 5
                result = 4
            Case value = StringTable.GetString(8952)
                ' Returning 0 here sets a recognised string apart from an unrecognised one, which
                ' leaves result as Nothing.
                result = 0
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Builds the label map from a counter document, then derives a combined total and percentage
    ''' entries from the collected values.
    ''' </summary>
    Private Function ParseCounterReport(ByVal data As String) As Dictionary(Of String, List(Of String))
        If String.IsNullOrEmpty(data) Then
            Return New Dictionary(Of String, List(Of String))
        Else
            Dim values As New Dictionary(Of String, List(Of String))
            With values
                ' Any exception ends the parse here and is logged. Whatever
                ' was already collected is returned.
                Try
                    Dim document As New Config.Documents.CounterDocument(data)
                    If document.Items IsNot Nothing Then
                        For Each item In document.Items
                            ' Items whose codes map to the same label collect into one list, in
                            ' document order.
                            Dim label As String = FindLabelForValue(item.Value.Code)
                            If .ContainsKey(label) Then
                                values(label).Add(item.Value.Value)
                            Else
                                .Add(label, New List(Of String)(New String() {item.Value.Value}))
                            End If
                        Next
                    End If

                    ' total stays Nothing unless at least one of the two counts is present and not
                    ' empty, so the combined key is written only when there is something to sum.
                    Dim total As Integer? = Nothing

                    If .ContainsKey(StringTable.GetString(2527)) Then
                        Dim firstCount As String = ""
                        ' The list is collapsed to a single string first. Integer.Parse throws on
                        ' anything that is not an integer, and the catch then ends the parse with
                        ' the map as it stands.
                        firstCount = JoinFilteredValues(values(StringTable.GetString(2527)), False)
                        If Not String.IsNullOrEmpty(firstCount) Then
                            If Not total.HasValue Then total = 0
                            total += Integer.Parse(firstCount)
                        End If
                        ' The list is replaced by its single joined value even when that value is
                        ' empty, so later readers see exactly one entry.
                        values(StringTable.GetString(2527)) = New List(Of String)(New String() {firstCount})
                    End If

                    If .ContainsKey(StringTable.GetString(2879)) Then
                        Dim secondCount As String = ""
                        secondCount = JoinFilteredValues(values(StringTable.GetString(2879)), False)
                        If Not String.IsNullOrEmpty(secondCount) Then
                            If Not total.HasValue Then total = 0
                            total += Integer.Parse(secondCount)
                        End If
                        values(StringTable.GetString(2879)) = New List(Of String)(New String() {secondCount})
                    End If

                    ' Example: counts "120" and "30" give a total of 150, which is stored as the
                    ' one value "150" and overwrites any existing value under that key.
                    If total.HasValue Then
                        If .ContainsKey(StringTable.GetString(2066)) Then
                            values(StringTable.GetString(2066)) = New List(Of String)(New String() {CStr(total.Value)})
                        Else
                            .Add(StringTable.GetString(2066), New List(Of String)(New String() {CStr(total.Value)}))
                        End If
                    End If

                    ' Each suffix is expected to carry all three prefixed keys, since each lookup
                    ' indexes the dictionary directly and takes the first value of the list.
                    For Each suffix As String In GetPrefixedKeys(values)
                        Dim used, capacity As Integer
                        Dim mode As String = values(StringTable.GetString(8636) & suffix)(0)
                        Dim percent As Double = 0
                        ' TryParse leaves used or capacity at 0 when the text is not an integer.
                        Integer.TryParse(values(StringTable.GetString(8487) & suffix)(0), used)
                        Integer.TryParse(values(StringTable.GetString(8588) & suffix)(0), capacity)
                        ' When the mode matches the table entry (compared after upper-casing),
                        ' used is turned into capacity minus used. Example: capacity 200 and used
                        ' 50 give 150, so percent is 75.
                        If Not String.IsNullOrEmpty(mode) AndAlso mode.ToString.ToUpper = StringTable.GetString(8963) Then used = capacity - used
                        If capacity <> 0 Then percent = used / capacity * 100
                        ' An entry is added only when both used and capacity are non-zero. It
                        ' formats the percent together with the raw used and capacity numbers.
                        If used <> 0 AndAlso capacity <> 0 Then .Add(StringTable.GetString(8968) & suffix, New List(Of String)(New String() {String.Format(StringTable.GetString(8983), Format(percent, StringTable.GetString(9010)), used, capacity)}))
                        ' The three source keys are removed whether or not a combined entry was
                        ' added.
                        .Remove(StringTable.GetString(8487) & suffix)
                        .Remove(StringTable.GetString(8588) & suffix)
                        .Remove(StringTable.GetString(8636) & suffix)
                    Next
                Catch ex As Exception
                    _logger.LogError("Failed to parse counter report.", ex)
                End Try
            End With
            Return values
        End If
    End Function

    ''' <summary>
    ''' Picks a parser from the protocol value, then applies the same hex conversion, settings
    ''' expansion and folding to whatever was collected.
    ''' </summary>
    Private Function ReadCountersByProtocol(ByVal data As String, ByVal protocol As DalmeBex.DCA.ScanEngine.Local.LocalTransmission.LocalCommunicationProtocol) As Dictionary(Of String, List(Of String))
        If String.IsNullOrEmpty(data) Then
            Return New Dictionary(Of String, List(Of String))
        Else
            Dim values As New Dictionary(Of String, List(Of String))
            Try
                If protocol = DalmeBex.DCA.ScanEngine.Local.LocalTransmission.LocalCommunicationProtocol.BrotherBasedKonica Then
                    ' With this protocol the report is read as a buffer of coded entries, and each
                    ' code is mapped to a label.
                    Dim report As New Config.Buffers.ProtocolReport(data, True)
                    If report.Entries IsNot Nothing Then
                        For Each entry As Config.Buffers.ConfigEntry In report.Entries
                            Dim label As String = FindLabelForValue(entry.Code)
                            If values.ContainsKey(label) Then
                                values(label).Add(entry.Value)
                            Else
                                values.Add(label, New List(Of String)(New String() {entry.Value}))
                            End If
                        Next
                    End If
                ElseIf protocol = DalmeBex.DCA.ScanEngine.Local.LocalTransmission.LocalCommunicationProtocol.KonicaPjl Then
                    ' Sections parsed from the raw text are merged straight into the map rather
                    ' than going through FindLabelForValue.
                    Dim sections As Dictionary(Of String, List(Of String)) = PrinterDataParser.ParseSections(data)
                    CollectionExtensions.Merge(Of String, List(Of String))(values, sections, False)
                Else
                    ' Any other protocol falls back to a text report whose counter names are
                    ' mapped to labels.
                    Dim counterReport As New Config.TextReport(data, True)
                    If counterReport.Data IsNot Nothing Then
                        For Each counter As Config.TextReport.TextCounter In counterReport.Data
                            Dim label As String = FindLabelForValue(counter.Name)
                            If values.ContainsKey(label) Then
                                values(label).Add(counter.Value)
                            Else
                                values.Add(label, New List(Of String)(New String() {counter.Value}))
                            End If
                        Next
                    End If
                End If

                If values.ContainsKey(StringTable.GetString(5405)) Then
                    ' The values are joined and read as hexadecimal, so "1F" becomes 31 and is
                    ' stored as the decimal string "31". A value that is not hex makes
                    ' Integer.Parse throw, which the catch below handles.
                    Dim hexValue As String = JoinValues(values(StringTable.GetString(5405)), False, False)
                    If Not String.IsNullOrEmpty(hexValue) Then
                        Dim number As Integer = Integer.Parse(hexValue, NumberStyles.HexNumber)
                        values(StringTable.GetString(5405)) = New List(Of String)(New String() {CStr(number)})
                    End If
                End If

                If values.ContainsKey(StringTable.GetString(5546)) Then
                    ' Only the first value under the settings key is parsed. Each setting is
                    ' appended under its own key, and the source key is removed afterwards.
                    For Each setting As KeyValuePair(Of String, String) In ParseKeyValueSettings(values(StringTable.GetString(5546))(0))
                        If values.ContainsKey(setting.Key) Then
                            values(setting.Key).Add(setting.Value)
                        Else
                            values.Add(setting.Key, New List(Of String)(New String() {setting.Value}))
                        End If
                    Next
                    values.Remove(StringTable.GetString(5546))
                Else
                    ' Without a settings key, an empty string is appended so the hex-converted key
                    ' always exists. This runs after the conversion, so the empty value never
                    ' reaches Integer.Parse.
                    If values.ContainsKey(StringTable.GetString(5405)) Then
                        values(StringTable.GetString(5405)).Add("")
                    Else
                        values.Add(StringTable.GetString(5405), New List(Of String)(New String() {""}))
                    End If
                End If

                ' Several values under this label are folded into one joined string.
                If values.ContainsKey(StringTable.GetString(1695)) Then values(StringTable.GetString(1695)) = New List(Of String)(New String() {JoinValues(values(StringTable.GetString(1695)), False, False)})
            Catch ex As Exception
                ' Failures here are logged. The partial map is still
                ' returned.
                _logger.LogError(StringTable.GetString(9017), ex)
            End Try
            Return values
        End If
    End Function

    ''' <summary>
    ''' Reads a coded report and then expands three embedded strings, using settings,
    ''' colon-separated and tab-separated formats, into keys of their own.
    ''' </summary>
    Private Function ReadCountersFromDocument(ByVal data As String) As Dictionary(Of String, List(Of String))
        If String.IsNullOrEmpty(data) Then
            Return New Dictionary(Of String, List(Of String))
        Else
            Dim values As New Dictionary(Of String, List(Of String))
            Try
                ' All post-processing sits inside the Entries check, so a report with no entries
                ' gives an empty map and no placeholder key.
                Dim report As New Config.Buffers.ProtocolReport(data, False)
                If report.Entries IsNot Nothing Then
                    For Each entry As Config.Buffers.ConfigEntry In report.Entries
                        Dim label As String = FindLabelForValue(entry.Code)
                        Dim entryValue As String = entry.Value
                        ' Trim removes every leading and trailing double-quote character, not just
                        ' one pair. For example, a value wrapped in quotes such as "42" becomes
                        ' 42.
                        If entryValue IsNot Nothing AndAlso (entryValue.StartsWith(StringTable.GetString(8851)) OrElse entryValue.EndsWith(StringTable.GetString(8851))) Then entryValue = entryValue.Trim(New Char() {""""c})
                        If values.ContainsKey(label) Then
                            values(label).Add(entryValue)
                        Else
                            values.Add(label, New List(Of String)(New String() {entryValue}))
                        End If
                    Next

                    ' Settings expansion works as in ReadCountersByProtocol, but no hex conversion
                    ' comes before it here.
                    If values.ContainsKey(StringTable.GetString(5546)) Then
                        For Each setting As KeyValuePair(Of String, String) In ParseKeyValueSettings(values(StringTable.GetString(5546))(0))
                            If values.ContainsKey(setting.Key) Then
                                values(setting.Key).Add(setting.Value)
                            Else
                                values.Add(setting.Key, New List(Of String)(New String() {setting.Value}))
                            End If
                        Next
                        values.Remove(StringTable.GetString(5546))
                    Else
                        If values.ContainsKey(StringTable.GetString(5405)) Then
                            values(StringTable.GetString(5405)).Add("")
                        Else
                            values.Add(StringTable.GetString(5405), New List(Of String)(New String() {""}))
                        End If
                    End If

                    If values.ContainsKey(StringTable.GetString(7146)) Then
                        ' Each colon-separated pair is appended under its key. Keys that already
                        ' exist gain an extra value rather than being replaced.
                        For Each pair As KeyValuePair(Of String, String) In ParseColonSeparated(values(StringTable.GetString(7146))(0))
                            If values.ContainsKey(pair.Key) Then
                                values(pair.Key).Add(pair.Value)
                            Else
                                values.Add(pair.Key, New List(Of String)(New String() {pair.Value}))
                            End If
                        Next
                        values.Remove(StringTable.GetString(7146))
                    End If

                    If values.ContainsKey(StringTable.GetString(8222)) Then
                        ' Tab-separated fields are expanded the same way, and the source key is
                        ' removed once they have been copied.
                        For Each field As KeyValuePair(Of String, String) In ParseTabSeparated(values(StringTable.GetString(8222))(0))
                            If values.ContainsKey(field.Key) Then
                                values(field.Key).Add(field.Value)
                            Else
                                values.Add(field.Key, New List(Of String)(New String() {field.Value}))
                            End If
                        Next
                        values.Remove(StringTable.GetString(8222))
                    End If
                End If
            Catch ex As Exception
                ' The exception is logged, and whatever labels were collected before the failure
                ' are still returned.
                _logger.LogError("Failed to read counters from document.", ex)
            End Try
            Return values
        End If
    End Function

End Class
