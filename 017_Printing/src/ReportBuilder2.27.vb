' Builds a settings text for one device by collecting numeric counter values from several readers
' into one dictionary, then filling gaps through direct Parser queries, the page fetcher and
' values derived from other keys. Fixed keys are first seeded with NewResult placeholders. Reader
' results that parse as integers overlay them, then the flag-driven query branches overwrite
' chosen keys. Monochrome devices then get fallback copies and a computed difference. Last, every
' entry with a usable value is serialized into the returned string and its kind is recorded in the
' shared Statuses map. The method also reads the instance fields _pjlValues, _pageFetcher and
' _port, and any exception inside the Try turns the whole result into an empty string.
Partial Public Class ReportBuilder2
    Implements IDisposable

    ''' <summary>
    ''' Returns the concatenated formatted entries, or an empty string if any step throws. hasColor
    ''' adds the color keys and enables the color page-fetcher fallback, while its absence enables
    ''' the monochrome fallbacks. useAlternate takes precedence over the description test, because
    ''' the two are If and ElseIf.
    ''' </summary>
    Private Function BuildSettings(ByVal host As String, _
                                   ByVal community As String, _
                                   ByVal timeout As Integer, _
                                   ByVal description As String, _
                                   ByVal hasColor As Boolean, _
                                   ByVal useAlternate As Boolean) As String
        Dim result As String = ""
        ' Keyed by StringTable texts, and each CacheEntry carries a Kind (NewResult or
        ' ValidResult) alongside its value; the later fallback and serialization steps test that
        ' Kind.
        Dim values As New Dictionary(Of String, CacheEntry)
        Dim prefix As String = IIf(_isExtended, _
                                   StringTable.GetString(82949), _
                                   StringTable.GetString(20550))

        Try
            ' Seeding these keys with NewResult placeholders makes the later indexer reads and the
            ' Kind checks valid even when no reader supplies the key; without the seed those reads
            ' would throw KeyNotFoundException and the method would return an empty string.
            values.Add(StringTable.GetString(19600), _
                       CacheEntry.Create(ValueKinds.[Enum].NewResult, Nothing))
            values.Add(StringTable.GetString(30900), _
                       CacheEntry.Create(ValueKinds.[Enum].NewResult, Nothing))
            values.Add(StringTable.GetString(83316), _
                       CacheEntry.Create(ValueKinds.[Enum].NewResult, Nothing))
            values.Add(StringTable.GetString(83248), _
                       CacheEntry.Create(ValueKinds.[Enum].NewResult, Nothing))
            values.Add(StringTable.GetString(33762), _
                       CacheEntry.Create(ValueKinds.[Enum].NewResult, Nothing))
            values.Add(StringTable.GetString(34013), _
                       CacheEntry.Create(ValueKinds.[Enum].NewResult, Nothing))

            ' The color keys exist only for color devices; every later read of them sits inside a
            ' hasColor test, the useAlternate branch or the description branch, and those branches
            ' write them through the indexer, which adds missing keys.
            If hasColor Then
                values.Add(StringTable.GetString(19664), _
                           CacheEntry.Create(ValueKinds.[Enum].NewResult, Nothing))
                values.Add(StringTable.GetString(19631), _
                           CacheEntry.Create(ValueKinds.[Enum].NewResult, Nothing))
                values.Add(StringTable.GetString(83281), _
                           CacheEntry.Create(ValueKinds.[Enum].NewResult, Nothing))
            End If

            ' Each reader's entries are stored under StringTable.GetString(20550) plus the
            ' reader's key, and only when the value text parses as an integer. Because an existing
            ' key is overwritten, a later reader wins: if this reader and ComboCountReader both
            ' report the same key, the combo value is kept.
            Dim paperReader As New PaperCountReader(host, community, timeout, Parser)
            For Each pair As KeyValuePair(Of String, Integer?) In paperReader.Counts
                ' Reading .Value on an Integer? that holds no value throws
                ' InvalidOperationException, which the outer Catch turns into an empty result.
                Dim text As String = pair.Value.Value
                Dim number As Integer = 0
                If Integer.TryParse(text, number) Then
                    If Not values.ContainsKey(StringTable.GetString(20550) & pair.Key) Then
                        values.Add(StringTable.GetString(20550) & pair.Key, _
                                   CacheEntry.Create(ValueKinds.[Enum].ValidResult, pair.Value))
                    Else
                        values(StringTable.GetString(20550) & pair.Key) = _
                                   CacheEntry.Create(ValueKinds.[Enum].ValidResult, pair.Value)
                    End If
                End If
            Next

            ' Same merge rule as the paper counts, so these values replace any paper-count entry
            ' with the same prefixed key.
            Dim loader As New LimitLoader(host, community, timeout, Parser)
            For Each pair As KeyValuePair(Of String, Integer?) In loader.Values2
                Dim text As String = pair.Value.Value
                Dim number As Integer = 0
                If Integer.TryParse(text, number) Then
                    If Not values.ContainsKey(StringTable.GetString(20550) & pair.Key) Then
                        values.Add(StringTable.GetString(20550) & pair.Key, _
                                   CacheEntry.Create(ValueKinds.[Enum].ValidResult, pair.Value))
                    Else
                        values(StringTable.GetString(20550) & pair.Key) = _
                                   CacheEntry.Create(ValueKinds.[Enum].ValidResult, pair.Value)
                    End If
                End If
            Next

            ' Same merge rule; entries from this reader override the two readers before it for
            ' matching keys.
            Dim comboReader As New ComboCountReader(host, community, timeout, Parser)
            For Each pair As KeyValuePair(Of String, Integer?) In comboReader.Counts
                Dim text As String = pair.Value.Value
                Dim number As Integer = 0
                If Integer.TryParse(text, number) Then
                    If Not values.ContainsKey(StringTable.GetString(20550) & pair.Key) Then
                        values.Add(StringTable.GetString(20550) & pair.Key, _
                                   CacheEntry.Create(ValueKinds.[Enum].ValidResult, pair.Value))
                    Else
                        values(StringTable.GetString(20550) & pair.Key) = _
                                   CacheEntry.Create(ValueKinds.[Enum].ValidResult, pair.Value)
                    End If
                End If
            Next

            ' Same merge rule for scan counts; only the profile catalog and the later query
            ' branches can still replace these entries.
            Dim scanCounters As New LexmarkScanCounters(host, community, timeout, Parser)
            For Each pair As KeyValuePair(Of String, Integer?) In scanCounters.ScanCounts
                Dim text As String = pair.Value.Value
                Dim number As Integer = 0
                If Integer.TryParse(text, number) Then
                    If Not values.ContainsKey(StringTable.GetString(20550) & pair.Key) Then
                        values.Add(StringTable.GetString(20550) & pair.Key, _
                                   CacheEntry.Create(ValueKinds.[Enum].ValidResult, pair.Value))
                    Else
                        values(StringTable.GetString(20550) & pair.Key) = _
                                   CacheEntry.Create(ValueKinds.[Enum].ValidResult, pair.Value)
                    End If
                End If
            Next

            ' The optional entries are stored under their own keys with no prefix. The first
            ' non-empty string in each list is parsed, and the parsed integer is stored rather
            ' than the original text, so "0042" would become 42.
            If _pjlValues IsNot Nothing Then
                For Each entry As KeyValuePair(Of String, List(Of String)) In _pjlValues.Entries
                    Dim number As Integer = 0
                    If Integer.TryParse(FirstNonEmpty(entry.Value), number) Then
                        If Not values.ContainsKey(entry.Key) Then
                            values.Add(entry.Key, _
                                       CacheEntry.Create(ValueKinds.[Enum].ValidResult, number))
                        Else
                            values(entry.Key) = _
                                       CacheEntry.Create(ValueKinds.[Enum].ValidResult, number)
                        End If
                    End If
                Next
            End If

            ' Unlike the readers above, the catalog's CacheEntry is stored as it is, so its Kind
            ' comes from the catalog rather than being forced to ValidResult. The integer test
            ' only decides whether the entry is taken at all.
            Dim catalog As New ProfileCatalog(host, community, timeout, Parser)
            For Each pair As KeyValuePair(Of String, CacheEntry) In catalog.Profiles
                Dim text As String = CacheEntry.GetText(pair.Value)
                Dim number As Integer = 0
                If Integer.TryParse(text, number) Then
                    If Not values.ContainsKey(StringTable.GetString(20550) & pair.Key) Then
                        values.Add(StringTable.GetString(20550) & pair.Key, pair.Value)
                    Else
                        values(StringTable.GetString(20550) & pair.Key) = pair.Value
                    End If
                End If
            Next

            ' A direct query is made only when no reader replaced the seeded placeholder, which
            ' avoids a network call when a value is already known.
            If values(StringTable.GetString(19600)).Kind = ValueKinds.[Enum].NewResult Then
                values(StringTable.GetString(19600)) = _
                    CacheEntry.FromValue( _
                        Parser.Query(host, _
                                     StringTable.GetString(17205), _
                                     community, _
                                     timeout, False, True, False, False, ValueKinds.[Enum].NewResult), _
                        False)
            End If

            ' Same rule for the color key, and only on color devices, where the key is known to be
            ' seeded.
            If hasColor Then
                If values(StringTable.GetString(19664)).Kind = ValueKinds.[Enum].NewResult Then
                    values(StringTable.GetString(19664)) = _
                        CacheEntry.FromValue( _
                            Parser.Query(host, _
                                         StringTable.GetString(25357), _
                                         community, _
                                         timeout, False, True, False, False, ValueKinds.[Enum].NewResult), _
                            False)
                End If
            End If

            ' In this branch the query result replaces the key unconditionally, discarding
            ' anything the readers supplied for it.
            If useAlternate Then
                values(StringTable.GetString(19600)) = _
                    CacheEntry.FromValue( _
                        Parser.Query(host, _
                                     StringTable.GetString(109590), _
                                     community, _
                                     timeout, False, True, False, False, ValueKinds.[Enum].NewResult), _
                        False)
                ' When the query does not yield a ValidResult, the page fetcher supplies nine
                ' values at once, and they are mapped to keys strictly by position.
                If values(StringTable.GetString(19600)).Kind <> ValueKinds.[Enum].ValidResult Then
                    Dim value1 As String = Nothing
                    Dim value2 As String = Nothing
                    Dim value3 As String = Nothing
                    Dim value4 As String = Nothing
                    Dim value5 As String = Nothing
                    Dim value6 As String = Nothing
                    Dim value7 As String = Nothing
                    Dim value8 As String = Nothing
                    Dim value9 As String = Nothing
                    ' The nine outputs are filled ByRef, and their order must match the key
                    ' assignments below; swapping two arguments would silently store values under
                    ' the wrong keys.
                    _pageFetcher.ReadSettings(host, value1, value2, value3, _
                                                value4, value5, value6, value7, _
                                                value8, value9, _port)
                    values(StringTable.GetString(19600)) = _
                        CacheEntry.FromValue(value1, False)
                    values(StringTable.GetString(30900)) = _
                        CacheEntry.FromValue(value2, False)
                    values(StringTable.GetString(19664)) = _
                        CacheEntry.FromValue(value3, False)
                    values(StringTable.GetString(83248)) = _
                        CacheEntry.FromValue(value4, False)
                    values(StringTable.GetString(83281)) = _
                        CacheEntry.FromValue(value5, False)
                    values(StringTable.GetString(83316)) = _
                        CacheEntry.FromValue(value6, False)
                    values(StringTable.GetString(19631)) = _
                        CacheEntry.FromValue(value7, False)
                    values(StringTable.GetString(33762)) = _
                        CacheEntry.FromValue(value8, False)
                    values(StringTable.GetString(34013)) = _
                        CacheEntry.FromValue(value9, False)
                End If

            ElseIf description.ToUpper.Contains(StringTable.GetString(109653)) Then
                ' Chosen only when useAlternate is False and the upper-cased description contains
                ' the marker text. Eight keys are overwritten by direct queries, but 34013 is left
                ' as the readers set it.
                values(StringTable.GetString(19600)) = _
                    CacheEntry.FromValue( _
                        Parser.Query(host, _
                                     StringTable.GetString(73162), _
                                     community, _
                                     timeout, False, True, False, False, ValueKinds.[Enum].NewResult), _
                        False)
                values(StringTable.GetString(30900)) = _
                    CacheEntry.FromValue( _
                        Parser.Query(host, _
                                     StringTable.GetString(73235), _
                                     community, _
                                     timeout, False, True, False, False, ValueKinds.[Enum].NewResult), _
                        False)
                values(StringTable.GetString(19664)) = _
                    CacheEntry.FromValue( _
                        Parser.Query(host, _
                                     StringTable.GetString(75058), _
                                     community, _
                                     timeout, False, True, False, False, ValueKinds.[Enum].NewResult), _
                        False)
                values(StringTable.GetString(83316)) = _
                    CacheEntry.FromValue( _
                        Parser.Query(host, _
                                     StringTable.GetString(74833), _
                                     community, _
                                     timeout, False, True, False, False, ValueKinds.[Enum].NewResult), _
                        False)
                values(StringTable.GetString(19631)) = _
                    CacheEntry.FromValue( _
                        Parser.Query(host, _
                                     StringTable.GetString(73310), _
                                     community, _
                                     timeout, False, True, False, False, ValueKinds.[Enum].NewResult), _
                        False)
                values(StringTable.GetString(83248)) = _
                    CacheEntry.FromValue( _
                        Parser.Query(host, _
                                     StringTable.GetString(74906), _
                                     community, _
                                     timeout, False, True, False, False, ValueKinds.[Enum].NewResult), _
                        False)
                values(StringTable.GetString(83281)) = _
                    CacheEntry.FromValue( _
                        Parser.Query(host, _
                                     StringTable.GetString(75133), _
                                     community, _
                                     timeout, False, True, False, False, ValueKinds.[Enum].NewResult), _
                        False)
                values(StringTable.GetString(33762)) = _
                    CacheEntry.FromValue( _
                        Parser.Query(host, _
                                     StringTable.GetString(74983), _
                                     community, _
                                     timeout, False, True, False, False, ValueKinds.[Enum].NewResult), _
                        False)
            End If

            ' A color value that is still not valid after the branches above is fetched from the
            ' page fetcher; only the third ByRef output is used, and the other inputs are passed
            ' as empty strings.
            If hasColor Then
                If values(StringTable.GetString(19664)).Kind <> ValueKinds.[Enum].ValidResult Then
                    Dim colorValue As String = Nothing
                    _pageFetcher.ReadPageSettings(host, "", "", colorValue, "", "", "", "", "", _port)
                    values(StringTable.GetString(19664)) = _
                        CacheEntry.FromValue(colorValue, False)
                End If
            End If
            ' The monochrome fallbacks run in a fixed order: each copy can supply an input to the
            ' subtraction further down, so reordering changes which keys end up filled.
            If Not hasColor Then
                If values(StringTable.GetString(83316)).Kind <> ValueKinds.[Enum].ValidResult Then
                    ' The source key may be absent, because it comes only from readers or pjl
                    ' entries, so ContainsKey guards the indexer before the Kind check.
                    If values.ContainsKey(StringTable.GetString(21115)) Then
                        If values(StringTable.GetString(21115)).Kind = ValueKinds.[Enum].ValidResult Then
                            values(StringTable.GetString(83316)) = values(StringTable.GetString(21115))
                        End If
                    End If
                End If

                ' Copies 19600 into 30900 only when the source is valid; the unconditional copy at
                ' the end of the block covers the remaining case.
                If values(StringTable.GetString(30900)).Kind <> ValueKinds.[Enum].ValidResult Then
                    If values(StringTable.GetString(19600)).Kind = ValueKinds.[Enum].ValidResult Then
                        values(StringTable.GetString(30900)) = values(StringTable.GetString(19600))
                    End If
                End If

                If values(StringTable.GetString(83248)).Kind <> ValueKinds.[Enum].ValidResult Then
                    If values.ContainsKey(StringTable.GetString(21211)) Then
                        If values(StringTable.GetString(21211)).Kind = ValueKinds.[Enum].ValidResult Then
                            values(StringTable.GetString(83248)) = values(StringTable.GetString(21211))
                        End If
                    End If
                End If

                If values(StringTable.GetString(33762)).Kind <> ValueKinds.[Enum].ValidResult Then
                    If values.ContainsKey(StringTable.GetString(21312)) Then
                        If values(StringTable.GetString(21312)).Kind = ValueKinds.[Enum].ValidResult Then
                            values(StringTable.GetString(33762)) = values(StringTable.GetString(21312))
                        End If
                    End If
                End If

                ' When 83316 is still missing it is derived as 19600 minus 83248 minus 33762, and
                ' only when all three are valid. For example, 1000 - 300 - 200 stores "500". The
                ' subtraction uses late-bound arithmetic on the stored values.
                If values(StringTable.GetString(83316)).Kind <> ValueKinds.[Enum].ValidResult Then
                    If values(StringTable.GetString(19600)).Kind = ValueKinds.[Enum].ValidResult Then
                        If values(StringTable.GetString(83248)).Kind = ValueKinds.[Enum].ValidResult Then
                            If values(StringTable.GetString(33762)).Kind = ValueKinds.[Enum].ValidResult Then
                                values(StringTable.GetString(83316)) = _
                                    CacheEntry.FromValue( _
                                        CType(values(StringTable.GetString(19600)).Value - _
                                              values(StringTable.GetString(83248)).Value - _
                                              values(StringTable.GetString(33762)).Value, _
                                              String), _
                                        False)
                            End If
                        End If
                    End If
                End If

                ' Final fallback: 30900 takes the 19600 entry whatever its Kind, so both keys can
                ' end up holding a NewResult placeholder.
                If values(StringTable.GetString(30900)).Kind <> ValueKinds.[Enum].ValidResult Then
                    values(StringTable.GetString(30900)) = values(StringTable.GetString(19600))
                End If
            End If

            ' Only entries with a non-empty value that differs from StringTable.GetString(4414)
            ' are written; seeded placeholders with Nothing values are therefore skipped. Each
            ' line is formatted from the key plus separator 35317 and ends with 23677.
            For Each pair As KeyValuePair(Of String, CacheEntry) In values
                If Not String.IsNullOrEmpty(pair.Value.Value) Then
                    If pair.Value.Value <> StringTable.GetString(4414) Then
                        result = String.Concat(result, CacheEntry.Format(String.Concat(pair.Key, StringTable.GetString(35317)), pair.Value), StringTable.GetString(23677))
                        ' Statuses is shared across calls and is upserted here, so a later call
                        ' for the same key replaces the earlier Kind instead of throwing on a
                        ' duplicate Add.
                        If Not Statuses.ContainsKey(pair.Key) Then
                            Statuses.Add(pair.Key, pair.Value.Kind)
                        Else
                            Statuses(pair.Key) = pair.Value.Kind
                        End If
                    End If
                End If
            Next

        Catch
            ' Any failure discards the partial text, but Statuses entries written before the
            ' failure remain.
            result = ""
        End Try

        Return result
    End Function

End Class
