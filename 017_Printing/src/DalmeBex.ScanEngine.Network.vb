' Queries a host through Parser for a text value and decides whether such values are accepted.
' FetchPage reads a first value, retrying once with a second key if it is blank. Depending on what
' the host reports, it may then change the requested kind or replace the value. It refines the
' value per kind, and finally swaps in a token from a further query when a marker appears.
' ClassifyResult combines IsValidEntry with per-kind text filters and returns one of two
' string-table labels. FetchPage sets the shared _isHPSNMPProxy field when its entry scan matches.
Partial Public Class ReportBuilder2
    Implements IDisposable

    Public Function FetchPage(ByVal host As String, ByVal kind As String, ByVal community As String, ByVal port As Integer) As String
        Dim result As String

        ' Any exception in the chain of queries is caught and turned into an empty string, so
        ' callers cannot tell a failure from an empty answer.
        Try
            result = Parser.GetValue(host, StringTable.GetString(69893), community, port, False, False, False, False, Nothing)
            If result.Trim().Length <= 0 Then
                result = Parser.GetValue(host, StringTable.GetString(69942), community, port, False, False, False, False, Nothing)
            End If

            ' Non-short-circuit And runs ToUpper even when kind does not match; rewriting kind
            ' here routes the Select below into the key 69995 branch.
            If kind = StringTable.GetString(68082) And result.ToUpper().Contains(StringTable.GetString(69995)) Then
                kind = StringTable.GetString(69995)
            End If

            If Channel.Segments.Contains(StringTable.GetString(1815)) Then
                If Channel.Segments.Contains(StringTable.GetString(70006)) Then
                    ' The scan visits all returned entries, and found stays set once any entry
                    ' matches; then the value is replaced and kind is cleared before the Select.
                    Dim found As Boolean = False
                    For Each entry As KeyValuePair(Of String, String) In Parser.GetValues(host, StringTable.GetString(70013), community, port, True, False)
                        If entry.Value.Trim().ToUpper().Contains(StringTable.GetString(70058)) Then
                            found = True
                        End If
                    Next
                    If found Then
                        _isHPSNMPProxy = True
                        result = New PageFetcher.ParseResult(Parser.GetValue(host, StringTable.GetString(70083), community, port, False, False, False, False, Nothing)).Text
                        kind = ""
                    End If
                End If
            End If

            Select Case UCase(Trim(kind))
                Case StringTable.GetString(70140)
                    Dim response As String = Parser.GetValue(host, StringTable.GetString(70187), community, port, False, False, False, False, Nothing)
                    ' Each of these four branches keeps the earlier result unless the
                    ' kind-specific reply is longer than five characters; a 3-character reply, for
                    ' example, is discarded.
                    If Len(response) > 5 Then
                        result = response
                    End If

                Case StringTable.GetString(70155)
                    Dim response As String = Parser.GetValue(host, StringTable.GetString(70262), community, port, False, False, False, False, Nothing)
                    If Len(response) > 5 Then
                        result = response
                    End If

                Case StringTable.GetString(68545)
                    Dim response As String = Parser.GetValue(host, StringTable.GetString(70317), community, port, False, False, False, False, Nothing)
                    If Len(response) > 5 Then
                        result = response
                    End If

                Case StringTable.GetString(69995)
                    Dim response As String = Parser.GetValue(host, StringTable.GetString(70400), community, port, False, False, False, False, Nothing)
                    If Len(response) > 5 Then
                        result = response
                    End If

                Case StringTable.GetString(68199)
                    ' Only a blank result or one equal to key 4414 is re-derived by cutting text
                    ' out of a further reply.
                    If result.Trim() = "" Or result.Trim() = StringTable.GetString(4414) Then
                        Dim response As String = Parser.GetValue(host, StringTable.GetString(70083), community, port, False, False, False, False, Nothing)
                        If InStr(response.ToUpper(), StringTable.GetString(70467)) > 0 OrElse InStr(response.ToUpper(), StringTable.GetString(70478)) > 0 Then
                            ' CShort throws on a match past position 32767, which the Catch turns
                            ' into an empty result.
                            Dim position As Short = CShort(InStr(response.ToUpper(), StringTable.GetString(70489)))
                            If position > 0 Then
                                ' InStr is 1-based, so the cut begins four characters past the
                                ' 0-based match (match at index 10 gives InStr 11, start 14). If
                                ' IndexOf finds no delimiter it returns -1, the length goes
                                ' negative, and Substring throws into the Catch.
                                result = response.Substring(position + 3, response.IndexOf(StringTable.GetString(23677), position) - position - 3)
                            End If
                        ElseIf response.ToUpper().Contains(StringTable.GetString(3864)) Then
                            Dim start As Short = CShort(InStr(response.ToUpper(), StringTable.GetString(70498)))
                            If start > 0 Then
                                ' Same pattern with offsets 5 and 6: the text begins six
                                ' characters past the 0-based match and stops one character before
                                ' the delimiter.
                                result = response.Substring(start + 5, response.IndexOf(StringTable.GetString(67523), start) - start - 6)
                            End If
                        End If
                    End If
                    ' Every result in this branch, whether re-derived or not, passes through
                    ' StripInvalidChars.
                    result = StripInvalidChars(result, StringTable.GetString(70511), False)

                Case StringTable.GetString(70170)
                    If Not String.IsNullOrEmpty(result) AndAlso result.ToUpper().StartsWith(StringTable.GetString(70701)) Then
                        ' The prefix test uses key 70701, but the cut length comes from key 70746.
                        result = result.Substring(StringTable.GetString(70746).Length).Trim()
                    Else
                        ' Otherwise the first non-empty cache value, in enumeration order,
                        ' replaces the result; if there is none, the result is kept.
                        Dim section As Dictionary(Of String, String) = New ReportSectionBase.TextSection(host, community, port, Parser).Cache
                        For Each pair As KeyValuePair(Of String, String) In section
                            If Not String.IsNullOrEmpty(pair.Value) Then
                                result = pair.Value
                                Exit For
                            End If
                        Next
                    End If
            End Select

            ' The whole final result is checked for the marker whatever the kind; on a match it
            ' becomes token 1 of a further reply, as given by GetToken with the key 23677
            ' delimiter.
            If InStr(UCase(result), StringTable.GetString(68587), CompareMethod.Text) > 0 Then
                Dim token As String = Parser.GetValue(host, StringTable.GetString(70789), community, port, False, False, False, False, Nothing)
                If token.Length > 0 Then
                    result = GetToken(token, 1, StringTable.GetString(23677))
                End If
            End If

        Catch ex As Exception
            result = ""
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Any exception yields the second label, key 70835.
    ''' </summary>
    Public Function ClassifyResult(ByVal host As String, ByVal kind As String, ByVal value As String, ByVal community As String, ByVal port As Integer) As String
        ' Trimming and upper-casing make the comparisons below case-insensitive; a null input
        ' becomes empty.
        kind = If(Not String.IsNullOrEmpty(kind), kind.Trim().ToUpper(), "")
        value = If(Not String.IsNullOrEmpty(value), value.Trim().ToUpper(), "")

        Dim isValid As Boolean
        Try
            isValid = IsValidEntry(host, community, port)
            ' Order matters: the value-based override comes first, the block filters can then
            ' revoke it, and the retry and keyword matchers can then restore it.
            If Not isValid Then
                If value.Contains(StringTable.GetString(12861)) Then
                    isValid = True
                End If
            End If

            If isValid Then
                If (kind = StringTable.GetString(68587) AndAlso NullSafeTextFilter.IsBlockedText(value)) OrElse (kind = StringTable.GetString(68545) AndAlso NameFilter.ContainsMarker(value)) Then
                    isValid = False
                End If
            End If

            If Not isValid Then
                If (kind = StringTable.GetString(68082) AndAlso RetryTextMatcher.Matches(value)) OrElse (kind = StringTable.GetString(68199) AndAlso StringChecks.ContainsKeyword(value)) Then
                    isValid = True
                End If
            End If

        Catch ex As Exception
            isValid = False
        End Try

        ' IIf evaluates both GetString calls before it picks one.
        Return CStr(IIf(isValid, StringTable.GetString(70824), StringTable.GetString(70835)))
    End Function

End Class
