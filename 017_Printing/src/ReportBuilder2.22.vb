' Turns numeric codes into table text and builds text and dictionaries from values read through
' Parser. The three Get… functions each map a code to a StringTable string. BuildPatternReport
' pairs two walked value sets by a shared key suffix, and ParseEntries collects labelled values by
' index. ResolveValue reads one value and falls back to _pageFetcher when the read is blank. Both
' builders catch every exception and return an empty result rather than a partial one.
Imports System.Text.RegularExpressions

Partial Public Class ReportBuilder2
    Implements IDisposable

    ''' <summary>
    ''' Every branch assigns errorText, so the initial empty string is never returned. A known code
    ''' gives its fixed table string, and any other code gives a prefix with the decimal code
    ''' appended.
    ''' </summary>
    Private Function GetErrorText2(ByVal code As Integer) As String
        Dim errorText As String = ""

        Select Case code
            Case 1
                errorText = StringTable.Lookup(26999)
            Case 2
                errorText = StringTable.Lookup(26984)
            Case 259
                errorText = StringTable.Lookup(2070)
            Case 260
                errorText = StringTable.Lookup(2075)
            Case 261
                errorText = StringTable.Lookup(38331)
            Case 262
                errorText = StringTable.Lookup(44548)
            Case 516
                errorText = StringTable.Lookup(103760)
            Case 517
                errorText = StringTable.Lookup(83347)
            Case 518
                errorText = StringTable.Lookup(103765)
            Case 772
                errorText = StringTable.Lookup(102134)
            Case 773
                errorText = StringTable.Lookup(44453)
            Case 774
                errorText = StringTable.Lookup(102123)
            Case 1029
                errorText = StringTable.Lookup(44495)
            Case 1285
                errorText = StringTable.Lookup(103770)
            Case 1539
                errorText = StringTable.Lookup(103793)
            Case 1540
                errorText = StringTable.Lookup(103804)
            Case 1541
                errorText = StringTable.Lookup(101729)
            Case 1542
                errorText = StringTable.Lookup(103815)
            Case 1543
                errorText = StringTable.Lookup(103826)
            Case 1545
                errorText = StringTable.Lookup(103837)
            Case 1547
                errorText = StringTable.Lookup(27465)
            Case 1548
                errorText = StringTable.Lookup(103848)
            Case 1549
                errorText = StringTable.Lookup(103873)
            Case 1551
                errorText = StringTable.Lookup(27452)
            Case 1553
                errorText = StringTable.Lookup(103890)
            Case 1554
                errorText = StringTable.Lookup(103907)
            Case 1556
                errorText = StringTable.Lookup(103932)
            Case 1557
                errorText = StringTable.Lookup(103941)
            Case 1558
                errorText = StringTable.Lookup(103958)
            Case 1559
                errorText = StringTable.Lookup(103967)
            Case 1560
                errorText = StringTable.Lookup(103992)
            Case 1568
                errorText = StringTable.Lookup(104015)
            Case 1808
                errorText = StringTable.Lookup(104034)
            Case 2049
                errorText = StringTable.Lookup(104055)
            Case 2050
                errorText = StringTable.Lookup(104074)
            ' Each of these three Case lines maps two codes to one text: 2051 and 2055 share one,
            ' 2052 and 2056 share one, and 2053 and 2057 share one.
            Case 2051, 2055
                errorText = StringTable.Lookup(104095)
            Case 2052, 2056
                errorText = StringTable.Lookup(104100)
            Case 2053, 2057
                errorText = StringTable.Lookup(104107)
            Case 2320
                errorText = StringTable.Lookup(104114)
            Case 2321
                errorText = StringTable.Lookup(104123)
            Case 2322
                errorText = StringTable.Lookup(104132)
            Case 2323
                errorText = StringTable.Lookup(104141)
            Case 2324
                errorText = StringTable.Lookup(104150)
            Case 2562
                errorText = StringTable.Lookup(104159)
            Case 2564
                errorText = StringTable.Lookup(104176)
            Case 2578
                errorText = StringTable.Lookup(104193)
            Case 2592
                errorText = StringTable.Lookup(104210)
            Case 2593
                errorText = StringTable.Lookup(104225)
            Case 2594
                errorText = StringTable.Lookup(104240)
            Case 2595
                errorText = StringTable.Lookup(104255)
            Case 2826
                errorText = StringTable.Lookup(44490)
            Case 3073
                errorText = StringTable.Lookup(104270)
            Case 3074
                errorText = StringTable.Lookup(104301)
            Case 3121
                errorText = StringTable.Lookup(104328)
            Case 3586
                errorText = StringTable.Lookup(104361)
            Case 3587
                errorText = StringTable.Lookup(104406)
            Case 3602
                errorText = StringTable.Lookup(104439)
            Case 8451
                errorText = StringTable.Lookup(104462)
            Case 8452
                errorText = StringTable.Lookup(104475)
            Case 8453
                errorText = StringTable.Lookup(104488)
            Case 8708
                errorText = StringTable.Lookup(104501)
            Case 8709
                errorText = StringTable.Lookup(104514)
            Case 9733
                errorText = StringTable.Lookup(104527)
            Case 9739
                errorText = StringTable.Lookup(104546)
            Case 9743
                errorText = StringTable.Lookup(104571)
            Case 9752
                errorText = StringTable.Lookup(104596)
            Case 16643
                errorText = StringTable.Lookup(104627)
            Case 16644
                errorText = StringTable.Lookup(104642)
            Case 16900
                errorText = StringTable.Lookup(104657)
            Case 16901
                errorText = StringTable.Lookup(104672)
            Case 17931
                errorText = StringTable.Lookup(104687)
            Case 17935
                errorText = StringTable.Lookup(104714)
            ' Example: code 3 matches no Case, so the result is StringTable.Lookup(103669)
            ' followed by "3".
            Case Else
                errorText = StringTable.Lookup(103669) & CStr(code)
        End Select

        Return errorText
    End Function

    ''' <summary>
    ''' Codes 0 to 4 each map to a fixed string. Any other code, such as 9, gives
    ''' StringTable.Lookup(444) followed by "9".
    ''' </summary>
    Private Function GetSeverityText(ByVal code As Integer) As String
        Dim severityText As String = ""

        Select Case code
            Case 0
                severityText = StringTable.Lookup(10608)
            Case 1
                severityText = StringTable.Lookup(10629)
            Case 2
                severityText = StringTable.Lookup(10642)
            Case 3
                severityText = StringTable.Lookup(10102)
            Case 4
                severityText = StringTable.Lookup(10095)
            Case Else
                severityText = StringTable.Lookup(444) & CStr(code)
        End Select

        Return severityText
    End Function

    ''' <summary>
    ''' There is no Case Else, so any code other than 1, 2, 6, 7 or 8 returns the empty string, and
    ''' callers get "" for an unknown mode.
    ''' </summary>
    Private Function GetModeLabel(ByVal code As Integer) As String
        Dim modeLabel As String = ""

        Select Case code
            Case 1
                modeLabel = StringTable.Lookup(10521)
            Case 2
                modeLabel = StringTable.Lookup(10530)
            Case 6
                modeLabel = StringTable.Lookup(10551)
            Case 7
                modeLabel = StringTable.Lookup(10570)
            Case 8
                modeLabel = StringTable.Lookup(10589)
        End Select

        Return modeLabel
    End Function

    ''' <summary>
    ''' Builds one text block from name/value pairs that Parser finds under two different roots. It
    ''' returns "" when nothing qualifies or when any step throws.
    ''' </summary>
    Private Function BuildPatternReport(ByVal source As String, ByVal credentials As String, ByVal timeout As Integer) As String
        Dim report As String = ""
        Dim pairs As New Dictionary(Of String, String)
        Dim names, values As Dictionary(Of String, String)
        Dim suffix, valueKey As String
        Dim pattern As Regex

        Try
            ' Both walks use the same source, credentials, timeout and flags, so the two
            ' dictionaries describe the same set of items under separate roots.
            names = Parser.WalkValues(source, StringTable.Lookup(80887), credentials, timeout, True, False)
            values = Parser.WalkValues(source, StringTable.Lookup(104741), credentials, timeout, True, False)
            pattern = New Regex(StringTable.Lookup(104800))

            For Each entry As KeyValuePair(Of String, String) In names
                ' Replace strips every occurrence of the root text from the key, not only a
                ' leading one. What remains is the suffix shared with the matching value key.
                suffix = entry.Key.Replace(StringTable.Lookup(80887), "")
                ' Only suffixes that match the regex are paired; other names are skipped.
                If pattern.IsMatch(suffix) Then
                    ' Example: a name key of root1 & "X" looks for a value key of root2 & "X". A
                    ' name with no counterpart under root2 is dropped.
                    valueKey = StringTable.Lookup(104741) & suffix
                    If values.ContainsKey(valueKey) Then
                        ' Dictionary.Add throws on a duplicate key, so two names that give the
                        ' same label after the replacement send control to the Catch and blank the
                        ' whole report.
                        pairs.Add(StringTable.Lookup(20550) & entry.Value.Replace(StringTable.Lookup(96), StringTable.Lookup(99)), values(valueKey))
                    End If
                End If
            Next

            For Each pair As KeyValuePair(Of String, String) In pairs
                ' Pairs whose value is empty or equals StringTable.Lookup(4414) are left out. Each
                ' kept pair is written as key, separator, value, terminator.
                If pair.Value <> "" Then
                    If pair.Value <> StringTable.Lookup(4414) Then
                        report = report & pair.Key & StringTable.Lookup(35317) & pair.Value & StringTable.Lookup(23677)
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any failure discards text already built, so callers see either a complete report or
            ' "".
            report = ""
        End Try

        Return report
    End Function

    ''' <summary>
    ''' Reads successive keys that start with prefix and maps each line's label to the value stored
    ''' under basePath at the index taken from that line. Any failure returns an empty dictionary.
    ''' </summary>
    Private Function ParseEntries(ByVal prefix As String, ByVal basePath As String, ByVal source As String, ByVal credentials As String, ByVal timeout As Integer) As Dictionary(Of String, String)
        Dim entries As New Dictionary(Of String, String)
        Dim current As String = ""
        Dim line As String = ""

        Try
            current = prefix
            ' The loop ends only when current becomes empty or stops beginning with prefix. In
            ' this method current is only passed to FetchValue, so progress depends on that call.
            Do While current <> ""
                line = Parser.FetchValue(source, current, credentials, timeout, False, False, True, False, Nothing)

                ' The prefix check runs before anything is added, so the first key outside the
                ' prefix range is never recorded.
                If Left(current, prefix.Length) <> prefix Then
                    Exit Do
                End If

                If current <> "" Then
                    Dim index As Integer
                    ' The index comes from the second separator token with prefix & Lookup(88) and
                    ' Lookup(91) removed. If the rest is not numeric, CInt throws and the Catch
                    ' empties the result.
                    index = CInt(GetToken(line, 2, StringTable.Lookup(45256)).Replace(prefix & StringTable.Lookup(88), "").Replace(StringTable.Lookup(91), ""))
                    ' The key is the fourth token after the character replacement, and the value
                    ' is read at basePath & Lookup(88) & index. Example: an index of 3 reads
                    ' basePath & Lookup(88) & "3". A repeated label makes Add throw.
                    entries.Add(GetToken(line, 4, StringTable.Lookup(45256)).Replace(StringTable.Lookup(96), StringTable.Lookup(99)), Parser.FetchValue(source, basePath & StringTable.Lookup(88) & CStr(index), credentials, timeout, False, False, False, False, Nothing))
                End If
            Loop
        Catch ex As Exception
            ' Entries collected before the failure are dropped, never returned partially.
            entries = New Dictionary(Of String, String)
        End Try

        Return entries
    End Function

    ''' <summary>
    ''' Reads one value under key and treats a blank result or StringTable.Lookup(4414) as missing,
    ''' then tries the key from GetFallbackKey.
    ''' </summary>
    Private Function ResolveValue(ByVal key As String, ByVal credentials As String, ByVal timeout As Integer) As String
        Dim value As String = ""
        Dim fallbackKey As String = ""

        value = Parser.FetchValue(key, StringTable.Lookup(72781), credentials, timeout, False, False, False, False, Nothing).Trim()

        If value.Trim() = "" OrElse value.Trim() = StringTable.Lookup(4414) Then
            ' value is cleared before the fallback, so a blank fallback key, or a Fetch that
            ' leaves value unchanged, makes the function return "". A fallback result is neither
            ' trimmed nor checked again.
            value = ""
            fallbackKey = GetFallbackKey(key)
            If fallbackKey.Trim() <> "" Then
                _pageFetcher.Fetch(fallbackKey, value)
            End If
        End If

        Return value
    End Function

End Class
