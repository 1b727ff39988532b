' Builds a text summary of counter values for one device, reached through ip, community and
' retries. BuildSummary first copies every entry from a RecordLoader2 into a keyed dictionary.
' Depending on markers found in the upper-cased descr, it then asks Parser.GetCounterValue for
' more counters, but only for keys still missing, so earlier sources take precedence. Next it
' derives summed counters from pairs of counter entries, under keys prefixed according to
' _isExtended. Finally it registers each entry's kind in Statuses and joins the entries with
' usable values into the returned string; any exception yields an empty string.
Partial Public Class ReportBuilder2
Implements IDisposable


    ''' <summary>
    ''' Returns the joined formatted entries, or an empty string when no entry qualifies or any step
    ''' throws. descr must not be Nothing: ToUpper is called on it inside the Try, and the resulting
    ''' exception would empty the result.
    ''' </summary>
    Private Function BuildSummary(ByVal ip As String, _
                                   ByVal community As String, _
                                   ByVal retries As Integer, _
                                   ByVal descr As String) As String

        Dim strCounterResult As String
        ' Starting from an empty string means a device with no usable entries yields "" rather
        ' than Nothing.
        strCounterResult = ""

        Dim strP As String
        ' strP prefixes every derived sum key below, so the same pairs land under different keys
        ' depending on _isExtended. One of its two alternatives is the same string that prefixes
        ' the loader keys on the next lines.
        strP = IIf(_isExtended, StringTable.GetString(82949), StringTable.GetString(20550))

        ' Dictionary.Add throws on a duplicate key, which is why almost every later insertion is
        ' guarded by ContainsKey.
        Dim dictOID As New Dictionary(Of String, CacheEntry)
        Try
            ' Loader entries are inserted first, each key prefixed with a fixed string, so they
            ' win over any later query for the same key.
            For Each kvp As KeyValuePair(Of String, CacheEntry) In New RecordLoader2(ip, community, retries, Parser).Entries
                dictOID.Add(StringTable.GetString(20550) & kvp.Key, kvp.Value)
            Next

            ' Substring test on the upper-cased description, so the marker matches regardless of
            ' case in descr. Both this block and the next one can run for the same descr; the
            ' second then only fills keys the first left open.
            If (descr.ToUpper().IndexOf(StringTable.GetString(71949)) >= 0) Then
                ' A query runs only when its key is absent. A Nothing result adds nothing, which
                ' leaves the key open for the later fallbacks.
                If dictOID.ContainsKey(StringTable.GetString(83316)) = False Then
                    Dim strResult As String = Parser.GetCounterValue(ip, StringTable.GetString(91672), community, retries, False, True, False, False, ValueKinds.[Enum].NONE)
                    If Not strResult Is Nothing Then
                        dictOID.Add(StringTable.GetString(83316), CacheEntry.Create(ValueKinds.[Enum].COUNTER, strResult))
                    End If
                End If

                If dictOID.ContainsKey(StringTable.GetString(83248)) = False Then
                    Dim strResult As String = Parser.GetCounterValue(ip, StringTable.GetString(91753), community, retries, False, True, False, False, ValueKinds.[Enum].NONE)
                    If Not strResult Is Nothing Then
                        dictOID.Add(StringTable.GetString(83248), CacheEntry.Create(ValueKinds.[Enum].COUNTER, strResult))
                    End If
                End If

                If dictOID.ContainsKey(StringTable.GetString(19600)) = False Then
                    ' The total is derived here only when both parts are present and the total
                    ' itself was neither loaded nor fetched.
                    If dictOID.ContainsKey(StringTable.GetString(83316)) And dictOID.ContainsKey(StringTable.GetString(83248)) Then
                        Dim strResult As String = Val(dictOID(StringTable.GetString(83316))) + Val(dictOID(StringTable.GetString(83248)))
                        If Not strResult Is Nothing Then
                            dictOID.Add(StringTable.GetString(19600), CacheEntry.Create(ValueKinds.[Enum].COUNTER, strResult))
                        End If
                    End If
                End If

            End If

            If (descr.ToUpper().Contains(StringTable.GetString(79573))) Then
                If dictOID.ContainsKey(StringTable.GetString(83316)) = False Then
                    Dim strResult As String = Parser.GetCounterValue(ip, StringTable.GetString(91834), community, retries, False, True, False, False, ValueKinds.[Enum].NONE)
                    If Not strResult Is Nothing Then
                        dictOID.Add(StringTable.GetString(83316), CacheEntry.Create(ValueKinds.[Enum].COUNTER, strResult))
                    End If
                End If

                ' This is the same query as in the first block, so it is skipped when that block
                ' already stored the key.
                If dictOID.ContainsKey(StringTable.GetString(83248)) = False Then
                    Dim strResult As String = Parser.GetCounterValue(ip, StringTable.GetString(91753), community, retries, False, True, False, False, ValueKinds.[Enum].NONE)
                    If Not strResult Is Nothing Then
                        dictOID.Add(StringTable.GetString(83248), CacheEntry.Create(ValueKinds.[Enum].COUNTER, strResult))
                    End If
                End If

                If dictOID.ContainsKey(StringTable.GetString(34013)) = False Then
                    Dim strResult As String = Parser.GetCounterValue(ip, StringTable.GetString(91915), community, retries, False, True, False, False, ValueKinds.[Enum].NONE)
                    If Not strResult Is Nothing Then
                        dictOID.Add(StringTable.GetString(34013), CacheEntry.Create(ValueKinds.[Enum].COUNTER, strResult))
                    End If
                End If

                If dictOID.ContainsKey(StringTable.GetString(19600)) = False Then
                    Dim strResult As String = Parser.GetCounterValue(ip, StringTable.GetString(91996), community, retries, False, True, False, False, ValueKinds.[Enum].NONE)
                    If Not strResult Is Nothing Then
                        dictOID.Add(StringTable.GetString(19600), CacheEntry.Create(ValueKinds.[Enum].COUNTER, strResult))
                    End If
                End If

                ' This key is added without a presence check. If the loader already supplied it,
                ' Add throws and the catch returns an empty summary.
                Dim strTotal As String = Parser.GetCounterValue(ip, StringTable.GetString(92077), community, retries, False, True, False, False, ValueKinds.[Enum].NONE)
                If Not strTotal Is Nothing Then
                    dictOID.Add(StringTable.GetString(92158), CacheEntry.Create(ValueKinds.[Enum].COUNTER, strTotal))
                End If
            End If

            ' Fallback query for the total when neither the loader nor either marker block
            ' produced it, including when descr matched no marker.
            If dictOID.ContainsKey(StringTable.GetString(19600)) = False Then
                Dim strResult As String = Parser.GetCounterValue(ip, StringTable.GetString(17205), community, retries, False, True, False, False, ValueKinds.[Enum].NONE)
                If Not strResult Is Nothing Then
                    dictOID.Add(StringTable.GetString(19600), CacheEntry.Create(ValueKinds.[Enum].COUNTER, strResult))
                End If
            End If

            ' Each of the five blocks from here on sums one pair of entries, only when both are
            ' present and both are of COUNTER kind. Example: values "7" and "-1" give 7 + 0 = 7.
            If dictOID.ContainsKey(StringTable.GetString(84569)) = True Then
                If dictOID.ContainsKey(StringTable.GetString(92179)) = True Then
                    If dictOID(StringTable.GetString(84569)).Kind = ValueKinds.[Enum].COUNTER Then
                        If dictOID(StringTable.GetString(92179)).Kind = ValueKinds.[Enum].COUNTER Then
                            Dim int As Integer = 0
                            Dim intpr As Integer = 0
                            ' TryParse leaves the target at 0 when the text is not numeric or is
                            ' outside the Int32 range. Such a value then contributes nothing to
                            ' the sum.
                            Integer.TryParse(dictOID(StringTable.GetString(84569)).Value, int)
                            Integer.TryParse(dictOID(StringTable.GetString(92179)).Value, intpr)
                            ' Negative readings are clamped to zero so they cannot reduce the
                            ' combined counter.
                            If int < 0 Then
                                int = 0
                            End If
                            If intpr < 0 Then
                                intpr = 0
                            End If
                            ' The sum is stored under strP plus a fixed suffix, so it passes
                            ' through the output loop like any fetched entry.
                            dictOID.Add(strP & StringTable.GetString(215), CacheEntry.Create(ValueKinds.[Enum].COUNTER, int + intpr))
                        End If
                    End If
                End If
            End If

            ' Same pair rule as the previous block, applied to a second pair and stored under a
            ' different suffix.
            If dictOID.ContainsKey(StringTable.GetString(84663)) = True Then
                If dictOID.ContainsKey(StringTable.GetString(88907)) = True Then
                    If dictOID(StringTable.GetString(84663)).Kind = ValueKinds.[Enum].COUNTER Then
                        If dictOID(StringTable.GetString(88907)).Kind = ValueKinds.[Enum].COUNTER Then
                            Dim int As Integer = 0
                            Dim intpr As Integer = 0
                            Integer.TryParse(dictOID(StringTable.GetString(84663)).Value, int)
                            Integer.TryParse(dictOID(StringTable.GetString(88907)).Value, intpr)
                            If int < 0 Then
                                int = 0
                            End If
                            If intpr < 0 Then
                                intpr = 0
                            End If
                            dictOID.Add(strP & StringTable.GetString(13480), CacheEntry.Create(ValueKinds.[Enum].COUNTER, int + intpr))
                        End If
                    End If
                End If
            End If

            If dictOID.ContainsKey(StringTable.GetString(84751)) = True Then
                If dictOID.ContainsKey(StringTable.GetString(88823)) = True Then
                    If dictOID(StringTable.GetString(84751)).Kind = ValueKinds.[Enum].COUNTER Then
                        If dictOID(StringTable.GetString(88823)).Kind = ValueKinds.[Enum].COUNTER Then
                            Dim int As Integer = 0
                            Dim intpr As Integer = 0
                            Integer.TryParse(dictOID(StringTable.GetString(84751)).Value, int)
                            Integer.TryParse(dictOID(StringTable.GetString(88823)).Value, intpr)
                            If int < 0 Then
                                int = 0
                            End If
                            If intpr < 0 Then
                                intpr = 0
                            End If
                            dictOID.Add(strP & StringTable.GetString(8371), CacheEntry.Create(ValueKinds.[Enum].COUNTER, int + intpr))
                        End If
                    End If
                End If
            End If

            If dictOID.ContainsKey(StringTable.GetString(84864)) = True Then
                If dictOID.ContainsKey(StringTable.GetString(92228)) = True Then
                    If dictOID(StringTable.GetString(84864)).Kind = ValueKinds.[Enum].COUNTER Then
                        If dictOID(StringTable.GetString(92228)).Kind = ValueKinds.[Enum].COUNTER Then
                            Dim int As Integer = 0
                            Dim intpr As Integer = 0
                            Integer.TryParse(dictOID(StringTable.GetString(84864)).Value, int)
                            Integer.TryParse(dictOID(StringTable.GetString(92228)).Value, intpr)
                            If int < 0 Then
                                int = 0
                            End If
                            If intpr < 0 Then
                                intpr = 0
                            End If
                            dictOID.Add(strP & StringTable.GetString(13514), CacheEntry.Create(ValueKinds.[Enum].COUNTER, int + intpr))
                        End If
                    End If
                End If
            End If

            ' Last pair; its sum goes under yet another strP suffix. Pairs are independent, so any
            ' one of them can be missing without affecting the others.
            If dictOID.ContainsKey(StringTable.GetString(92265)) = True Then
                If dictOID.ContainsKey(StringTable.GetString(92308)) = True Then
                    If dictOID(StringTable.GetString(92265)).Kind = ValueKinds.[Enum].COUNTER Then
                        If dictOID(StringTable.GetString(92308)).Kind = ValueKinds.[Enum].COUNTER Then
                            Dim int As Integer = 0
                            Dim intpr As Integer = 0
                            Integer.TryParse(dictOID(StringTable.GetString(92265)).Value, int)
                            Integer.TryParse(dictOID(StringTable.GetString(92308)).Value, intpr)
                            If int < 0 Then
                                int = 0
                            End If
                            If intpr < 0 Then
                                intpr = 0
                            End If
                            dictOID.Add(strP & StringTable.GetString(39517), CacheEntry.Create(ValueKinds.[Enum].COUNTER, int + intpr))
                        End If
                    End If
                End If
            End If

            ' Every entry is registered in Statuses with its kind, even when its value is later
            ' filtered out of the text.
            For Each kvp2 As KeyValuePair(Of String, CacheEntry) In dictOID
                If (String.IsNullOrEmpty(kvp2.Key) = False) Then
                    'Add OID
                    Statuses.Add(kvp2.Key, kvp2.Value.Kind)
                End If
                ' Entries whose value is empty, or equals one of two fixed strings, are registered
                ' but not written to the text.
                If (String.IsNullOrEmpty(kvp2.Value.Value) = False) Then
                    If (kvp2.Value.Value <> StringTable.GetString(4414)) Then
                        ' Each kept entry is formatted from its key plus a fixed suffix and
                        ' followed by a fixed separator, so a non-empty result ends with that
                        ' separator.
                        If (kvp2.Value.Value <> StringTable.GetString(10057)) Then
                            'Add OID value
                            strCounterResult &= CacheEntry.FormatEntry(kvp2.Key & StringTable.GetString(35317), kvp2.Value) _
                            & StringTable.GetString(23677)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any failure discards the partial text. Statuses entries added before the failure
            ' stay in place.
            strCounterResult = ""
        End Try

        ' The caller cannot tell a failed build from a device with nothing to report, since both
        ' return an empty string.
        Return strCounterResult
    End Function

End Class
