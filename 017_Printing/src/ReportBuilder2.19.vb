' Builds a text summary of values read from a device at a given address, community and port.
' BuildSummary2 fetches each value through Parser.GetOidValue into a dictionary of CacheEntry
' results keyed by looked-up names, then emits only the successful entries that are positive whole
' numbers. The set of fetched values depends on whether the upper-cased manufacturer contains a
' looked-up string. The other branch also derives weighted totals from groups of four readings
' and, unless told to skip, copies some of those totals under alternate keys. Each emitted key is
' also recorded with its status in the class's Statuses collection, and any exception yields an
' empty summary.
Partial Public Class ReportBuilder2
    Implements IDisposable

    ''' <summary>
    ''' Returns the concatenated summary text, or an empty string when nothing qualifies or when any
    ''' step throws. blnSkipFallback only matters in the non-matching branch, where it stops two
    ''' totals from being copied under alternate keys.
    ''' </summary>
    Private Function BuildSummary2(ByVal strIPAddress As String,
                                   ByVal strCommunity As String, ByVal intPort As Integer,
                                   ByVal strManufacturer As String, ByVal blnSkipFallback As Boolean) As String

        ' Accumulates the output text. The catch block resets it, so a failure part-way through
        ' never returns a partial summary.
        Dim strValue As String = ""

        Try
            ' Holds one CacheEntry per output key. Keys are added with Add, which throws on a
            ' duplicate key. Every key added below must therefore be distinct within its branch,
            ' or the whole call falls into the catch and returns an empty string.
            Dim SNMPColList As New Dictionary(Of String, CacheEntry)

            ' A Nothing manufacturer throws here, and the method then returns an empty string. The
            ' matching branch fetches five values and derives nothing from them, so
            ' blnSkipFallback has no effect there.
            If strManufacturer.ToUpper.Contains(StringTable.GetString(93979)) Then

                ' Every fetch passes the same address, community, port and flag arguments; only
                ' the lookup string differs. A failed read still gets an entry, because its Status
                ' is only checked later, in the output loop.
                SNMPColList.Add(StringTable.GetString(19600),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94010), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(94069),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94110), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(94173),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94214), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(94277),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94316), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(94379),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94418), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

            Else

                ' The non-matching branch reuses the five lookups of the matching branch but
                ' stores them under different keys and adds many more. The key from
                ' GetString(19600) is paired here with a different lookup than in the matching
                ' branch.
                SNMPColList.Add(StringTable.GetString(19600),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(17205), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(94481),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94010), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(94516),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94110), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(94565),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94316), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(94614),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94214), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(94661),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94418), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(94708),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94759), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(94822),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94873), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(94936),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(94985), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(95048),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(95097), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(95160),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(95207), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(95270),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(95317), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(95380),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(95425), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(95488),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(95533), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(95596),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(95629), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(95692),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(95725), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(95788),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(95823), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(95886),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(95921), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(95984),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(96029), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(96082),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(96125), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(96178),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(96223), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(96276),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(96319), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(96372),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(96415), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(96468),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(96509), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(96562),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(96605), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(96660),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(96701), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(96756),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(96783), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(96838),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(96865), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(96920),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(96947), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                SNMPColList.Add(StringTable.GetString(97014),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(97057), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                ' This is the only fetched entry that can later be overwritten. If all four
                ' readings in the GetString(96372) group succeed, their weighted total replaces
                ' this value.
                SNMPColList.Add(StringTable.GetString(21115),
                    CacheEntry.Create(Parser.GetOidValue(strIPAddress, StringTable.GetString(97124), strCommunity, intPort, False, True, False, False, ValueKinds.[Enum].Unknown), False))

                ' A group of four readings is combined only when all four have Success status; if
                ' any one failed, no total key is added. The total is first + 2 × second + 2 ×
                ' third + 4 × fourth, converted to text with CStr. For readings 1, 0, 3 and 2 this
                ' gives 1 + 0 + 6 + 8 = 15.
                If SNMPColList(StringTable.GetString(95160)).Status = ValueKinds.[Enum].Success Then
                    If SNMPColList(StringTable.GetString(95270)).Status = ValueKinds.[Enum].Success Then
                        If SNMPColList(StringTable.GetString(95380)).Status = ValueKinds.[Enum].Success Then
                            If SNMPColList(StringTable.GetString(95488)).Status = ValueKinds.[Enum].Success Then
                                SNMPColList.Add(StringTable.GetString(83248),
                                    CacheEntry.Create(CStr(SNMPColList(StringTable.GetString(95160)).Value + SNMPColList(StringTable.GetString(95270)).Value * 2 + SNMPColList(StringTable.GetString(95380)).Value * 2 + SNMPColList(StringTable.GetString(95488)).Value * 4), False))
                            End If
                        End If
                    End If
                End If

                ' Uses the same weighted combination for the next group. Its result key is also
                ' the target of a fallback copy further down, which happens only when this block
                ' did not add the key.
                If SNMPColList(StringTable.GetString(94516)).Status = ValueKinds.[Enum].Success Then
                    If SNMPColList(StringTable.GetString(94565)).Status = ValueKinds.[Enum].Success Then
                        If SNMPColList(StringTable.GetString(94614)).Status = ValueKinds.[Enum].Success Then
                            If SNMPColList(StringTable.GetString(94661)).Status = ValueKinds.[Enum].Success Then
                                SNMPColList.Add(StringTable.GetString(83316),
                                    CacheEntry.Create(CStr(SNMPColList(StringTable.GetString(94516)).Value + SNMPColList(StringTable.GetString(94565)).Value * 2 + SNMPColList(StringTable.GetString(94614)).Value * 2 + SNMPColList(StringTable.GetString(94661)).Value * 4), False))
                            End If
                        End If
                    End If
                End If

                ' Uses the same weighted combination, stored under a key that nothing else in this
                ' branch writes.
                If SNMPColList(StringTable.GetString(94708)).Status = ValueKinds.[Enum].Success Then
                    If SNMPColList(StringTable.GetString(94822)).Status = ValueKinds.[Enum].Success Then
                        If SNMPColList(StringTable.GetString(94936)).Status = ValueKinds.[Enum].Success Then
                            If SNMPColList(StringTable.GetString(95048)).Status = ValueKinds.[Enum].Success Then
                                SNMPColList.Add(StringTable.GetString(19631),
                                    CacheEntry.Create(CStr(SNMPColList(StringTable.GetString(94708)).Value + SNMPColList(StringTable.GetString(94822)).Value * 2 + SNMPColList(StringTable.GetString(94936)).Value * 2 + SNMPColList(StringTable.GetString(95048)).Value * 4), False))
                            End If
                        End If
                    End If
                End If

                ' This total is the only source of the GetString(21211) key that the fallback
                ' checks. That key therefore exists only if all four readings in this group
                ' succeeded.
                If SNMPColList(StringTable.GetString(95984)).Status = ValueKinds.[Enum].Success Then
                    If SNMPColList(StringTable.GetString(96082)).Status = ValueKinds.[Enum].Success Then
                        If SNMPColList(StringTable.GetString(96178)).Status = ValueKinds.[Enum].Success Then
                            If SNMPColList(StringTable.GetString(96276)).Status = ValueKinds.[Enum].Success Then
                                SNMPColList.Add(StringTable.GetString(21211),
                                    CacheEntry.Create(CStr(SNMPColList(StringTable.GetString(95984)).Value + SNMPColList(StringTable.GetString(96082)).Value * 2 + SNMPColList(StringTable.GetString(96178)).Value * 2 + SNMPColList(StringTable.GetString(96276)).Value * 4), False))
                            End If
                        End If
                    End If
                End If

                ' Uses indexer assignment rather than Add because the GetString(21115) key already
                ' holds a fetched value. Add would throw a duplicate-key error and empty the whole
                ' result. If any of the four readings fails, the single fetched value stays in
                ' place.
                If SNMPColList(StringTable.GetString(96372)).Status = ValueKinds.[Enum].Success Then
                    If SNMPColList(StringTable.GetString(96468)).Status = ValueKinds.[Enum].Success Then
                        If SNMPColList(StringTable.GetString(96562)).Status = ValueKinds.[Enum].Success Then
                            If SNMPColList(StringTable.GetString(96660)).Status = ValueKinds.[Enum].Success Then
                                SNMPColList(StringTable.GetString(21115)) =
                                    CacheEntry.Create(CStr(SNMPColList(StringTable.GetString(96372)).Value + SNMPColList(StringTable.GetString(96468)).Value * 2 + SNMPColList(StringTable.GetString(96562)).Value * 2 + SNMPColList(StringTable.GetString(96660)).Value * 4), False)
                            End If
                        End If
                    End If
                End If

                ' Combines only two readings, as first + 2 × second; readings 3 and 1 give 3 + 2 =
                ' 5.
                If SNMPColList(StringTable.GetString(96756)).Status = ValueKinds.[Enum].Success Then
                    If SNMPColList(StringTable.GetString(96838)).Status = ValueKinds.[Enum].Success Then
                        SNMPColList.Add(StringTable.GetString(34013),
                            CacheEntry.Create(CStr(SNMPColList(StringTable.GetString(96756)).Value + SNMPColList(StringTable.GetString(96838)).Value * 2), False))
                    End If
                End If

                ' When a total from the GetString(83248) or GetString(83316) group is missing,
                ' this step adds another key's entry under that name instead. With blnSkipFallback
                ' set, those keys stay absent whenever their own groups had a failed reading.
                If Not blnSkipFallback Then
                    ' ContainsKey guards the lookup, since indexing a missing key would throw. The
                    ' GetString(95984) group adds this key only when all four of its readings
                    ' succeed.
                    If SNMPColList.ContainsKey(StringTable.GetString(21211)) Then
                        If SNMPColList(StringTable.GetString(21211)).Status = ValueKinds.[Enum].Success Then
                            ' The copy happens only when the GetString(95160) group did not
                            ' produce its own total, so a computed total is never replaced by the
                            ' fallback.
                            If Not SNMPColList.ContainsKey(StringTable.GetString(83248)) Then
                                SNMPColList.Add(StringTable.GetString(83248), SNMPColList(StringTable.GetString(21211)))
                            End If
                        End If
                    End If

                    ' This key always exists in this branch because it is added with the fetched
                    ' values, so the status check is what decides. The key holds either the single
                    ' fetched value or the GetString(96372) group's total.
                    If SNMPColList.ContainsKey(StringTable.GetString(21115)) Then
                        If SNMPColList(StringTable.GetString(21115)).Status = ValueKinds.[Enum].Success Then
                            ' The copy happens only when the GetString(94516) group did not add
                            ' its own total. Because the copied entry may be a single reading
                            ' rather than a weighted total, the two sources under this key are not
                            ' interchangeable in meaning.
                            If Not SNMPColList.ContainsKey(StringTable.GetString(83316)) Then
                                SNMPColList.Add(StringTable.GetString(83316), SNMPColList(StringTable.GetString(21115)))
                            End If
                        End If
                    End If
                End If

            End If

            ' The output stage is shared by both branches and walks every entry, whether fetched,
            ' derived or copied. A copied entry therefore appears twice in the text, once under
            ' each key.
            For Each kvp As KeyValuePair(Of String, CacheEntry) In SNMPColList
                Dim objValue As CacheEntry = kvp.Value

                ' An entry is emitted only when its status is Success, its text is non-empty and
                ' it parses as an integer greater than zero, so zero and negative readings are
                ' left out. Integer.Parse throws on text such as a decimal or non-digit value.
                ' That sends control to the catch and discards everything built so far.
                If objValue.Status = ValueKinds.[Enum].Success Then
                    If Not String.IsNullOrEmpty(CStr(objValue.Value)) Then
                        If Integer.Parse(CStr(objValue.Value)) > 0 Then
                            ' Each emitted key is recorded here with its status. The dictionary's
                            ' keys are distinct, so within one call no key is offered twice.
                            Statuses.Add(kvp.Key, objValue.Status)
                            ' Each entry becomes the key, a looked-up separator, the value and a
                            ' looked-up terminator, appended in the dictionary's enumeration
                            ' order. For key K with value 15, the piece is K, separator, 15,
                            ' terminator.
                            strValue &= kvp.Key & StringTable.GetString(35317) & objValue.Value & StringTable.GetString(23677)
                        End If
                    End If
                End If

                objValue = Nothing
            Next

        Catch ex As Exception
            ' Any exception, whether from a fetch, a duplicate Add, a missing key or parsing,
            ' produces the same empty string as a call where no entry qualified. Callers cannot
            ' tell the two cases apart.
            strValue = ""
        End Try

        ' Return stays outside the Try, so both the normal path and the catch path leave through
        ' this single exit with whatever strValue then holds.
        Return strValue

    End Function

End Class
