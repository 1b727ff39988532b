' Collects a device's meter counters into a keyed string collection and renders them as one text
' block. BuildMeterReport reads single values through Parser.GetValue for the device at ipAddress,
' community and port. It merges in the key/value sets of several helper objects and fills gaps
' with fallback queries. It then passes a chosen set of counters to MeterTotals, whose computed
' totals are written back under prefixed keys. Only entries whose text parses to a positive number
' reach the returned string.
Imports DalmeBex.DCA.Common.ScanData

Partial Public Class ReportBuilder2
    Implements IDisposable

    ''' <summary>
    ''' deviceId is used only to build MeterTotals and the error log message; useCustomSettings goes
    ''' to both PrinterOptions and MeterTotals.
    ''' </summary>
    Private Function BuildMeterReport(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer, ByVal deviceId As String, ByVal useCustomSettings As Boolean) As String
        Dim result As String = ""
        Dim values As New PropertyBag(Of String)
        ' When _isExtended is False, the prefix is the same table entry the cache merges below
        ' use, so the computed totals then share key space with the merged cache values.
        Dim prefix As String = CStr(IIf(_isExtended, StringTable.GetString(82949), StringTable.GetString(20550)))
        Try
            ' These keys are reserved with Nothing; VB string equality treats Nothing as "", so
            ' any reserved key that stays unset is skipped by the output loop.
            values.Item(StringTable.GetString(83281)) = Nothing
            values.Item(StringTable.GetString(84751)) = Nothing
            values.Item(StringTable.GetString(88780)) = Nothing
            values.Item(StringTable.GetString(88823)) = Nothing
            values.Item(StringTable.GetString(83248)) = Nothing
            values.Item(StringTable.GetString(19631)) = Nothing
            values.Item(StringTable.GetString(84663)) = Nothing
            values.Item(StringTable.GetString(88866)) = Nothing
            values.Item(StringTable.GetString(88907)) = Nothing
            values.Item(StringTable.GetString(83316)) = Nothing
            values.Item(StringTable.GetString(88948)) = Nothing
            values.Item(StringTable.GetString(34013)) = Nothing
            values.Item(StringTable.GetString(84903)) = Nothing
            values.Item(StringTable.GetString(38846)) = Nothing
            values.Item(prefix & StringTable.GetString(8371)) = Nothing
            values.Item(prefix & StringTable.GetString(215)) = Nothing
            values.Item(prefix & StringTable.GetString(188)) = Nothing

            ' Direct reads: the scan total key, the 30900 key, the copy total key and the fax
            ' total key each take one query result; several are retried further down if they come
            ' back empty.
            values.Item(StringTable.GetString(19600)) = Parser.GetValue(ipAddress, StringTable.GetString(88981), community, port, False, True, False, False, ValueKinds.[Enum].None)
            values.Item(StringTable.GetString(30900)) = Parser.GetValue(ipAddress, StringTable.GetString(89052), community, port, False, True, False, False, ValueKinds.[Enum].None)
            values.Item(StringTable.GetString(19664)) = Parser.GetValue(ipAddress, StringTable.GetString(89123), community, port, False, True, False, False, ValueKinds.[Enum].None)
            values.Item(StringTable.GetString(33762)) = Parser.GetValue(ipAddress, StringTable.GetString(89194), community, port, False, True, False, False, ValueKinds.[Enum].None)

            ' The helpers' sets are merged under the 20550-table prefix in a fixed order, so a key
            ' supplied by more than one source is written last by the later source.
            For Each entry As KeyValuePair(Of String, String) In New ReportBuilder(ipAddress, community, port, Parser).PrimaryValues
                values.Item(StringTable.GetString(20550) & entry.Key) = entry.Value
            Next

            ' The validator is kept in a variable because its State is needed later when
            ' MeterTotals is built.
            Dim validator As New RecordValidator(ipAddress, community, port, Parser)
            For Each entry As KeyValuePair(Of String, String) In validator.Cache
                values.Item(StringTable.GetString(20550) & entry.Key) = entry.Value
            Next

            For Each entry As KeyValuePair(Of String, String) In New ReportRowLoader(ipAddress, community, port, Parser).Cache
                values.Item(StringTable.GetString(20550) & entry.Key) = entry.Value
            Next

            ' ParseEntries runs with ParseMode.On, and its results join the same prefixed key
            ' space as the helper caches.
            For Each entry As KeyValuePair(Of String, String) In ParseEntries(StringTable.GetString(89269), StringTable.GetString(89340), StringTable.GetString(89411), ipAddress, community, port, ParseMode.On)
                values.Item(StringTable.GetString(20550) & entry.Key) = entry.Value
            Next

            values.Item(StringTable.GetString(89482)) = Parser.GetValue(ipAddress, StringTable.GetString(89507), community, port, False, True, False, False, ValueKinds.[Enum].None)
            values.Item(StringTable.GetString(89586)) = Parser.GetValue(ipAddress, StringTable.GetString(89609), community, port, False, True, False, False, ValueKinds.[Enum].None)
            values.Item(StringTable.GetString(89688)) = Parser.GetValue(ipAddress, StringTable.GetString(89715), community, port, False, True, False, False, ValueKinds.[Enum].None)
            values.Item(StringTable.GetString(89794)) = Parser.GetValue(ipAddress, StringTable.GetString(89819), community, port, False, True, False, False, ValueKinds.[Enum].None)

            ' PrinterOptions is only a gap filler: an entry is copied only when the prefixed key
            ' is still empty or holds the placeholder string. For example, a key already holding
            ' "120" keeps it, while an empty one takes the option value.
            For Each entry As KeyValuePair(Of String, String) In New PrinterOptions(ipAddress, community, port, Parser, useCustomSettings).Cache
                If String.IsNullOrEmpty(values.Item(StringTable.GetString(20550) & entry.Key)) OrElse values.Item(StringTable.GetString(20550) & entry.Key).Equals(StringTable.GetString(4414)) Then
                    values.Item(StringTable.GetString(20550) & entry.Key) = entry.Value
                End If
            Next

            ' These two keys are re-read with the same query strings used above for the copy total
            ' key and the 30900 key, so each pair holds the same source value.
            values.Item(StringTable.GetString(38846)) = Parser.GetValue(ipAddress, StringTable.GetString(89123), community, port, False, True, False, False, ValueKinds.[Enum].None)
            values.Item(StringTable.GetString(84903)) = Parser.GetValue(ipAddress, StringTable.GetString(89052), community, port, False, True, False, False, ValueKinds.[Enum].None)

            ' The scan total key gets up to three more queries, run in this order. Each one runs
            ' only while the value is still empty or the placeholder, so the first usable answer
            ' stops the chain.
            If String.IsNullOrEmpty(values.Item(StringTable.GetString(19600))) OrElse values.Item(StringTable.GetString(19600)) = StringTable.GetString(4414) Then
                values.Item(StringTable.GetString(19600)) = Parser.GetValue(ipAddress, StringTable.GetString(89898), community, port, False, True, False, False, ValueKinds.[Enum].None)
            End If

            If String.IsNullOrEmpty(values.Item(StringTable.GetString(19600))) OrElse values.Item(StringTable.GetString(19600)) = StringTable.GetString(4414) Then
                values.Item(StringTable.GetString(19600)) = Parser.GetValue(ipAddress, StringTable.GetString(88981), community, port, False, True, False, False, ValueKinds.[Enum].None)
            End If

            If String.IsNullOrEmpty(values.Item(StringTable.GetString(19600))) OrElse values.Item(StringTable.GetString(19600)) = StringTable.GetString(4414) Then
                values.Item(StringTable.GetString(19600)) = Parser.GetValue(ipAddress, StringTable.GetString(17205), community, port, False, True, False, False, ValueKinds.[Enum].None)
            End If

            ' The same rule applies to each remaining key, with one fallback query that runs only
            ' when the current value is empty or the placeholder.
            If String.IsNullOrEmpty(values.Item(StringTable.GetString(83316))) OrElse values.Item(StringTable.GetString(83316)) = StringTable.GetString(4414) Then
                values.Item(StringTable.GetString(83316)) = Parser.GetValue(ipAddress, StringTable.GetString(89969), community, port, False, True, False, False, ValueKinds.[Enum].None)
            End If

            If String.IsNullOrEmpty(values.Item(StringTable.GetString(19631))) OrElse values.Item(StringTable.GetString(19631)) = StringTable.GetString(4414) Then
                values.Item(StringTable.GetString(19631)) = Parser.GetValue(ipAddress, StringTable.GetString(90038), community, port, False, True, False, False, ValueKinds.[Enum].None)
            End If

            If String.IsNullOrEmpty(values.Item(StringTable.GetString(83248))) OrElse values.Item(StringTable.GetString(83248)) = StringTable.GetString(4414) Then
                values.Item(StringTable.GetString(83248)) = Parser.GetValue(ipAddress, StringTable.GetString(90107), community, port, False, True, False, False, ValueKinds.[Enum].None)
            End If

            If String.IsNullOrEmpty(values.Item(StringTable.GetString(84751))) OrElse values.Item(StringTable.GetString(84751)) = StringTable.GetString(4414) Then
                values.Item(StringTable.GetString(84751)) = Parser.GetValue(ipAddress, StringTable.GetString(90174), community, port, False, True, False, False, ValueKinds.[Enum].None)
            End If

            If String.IsNullOrEmpty(values.Item(StringTable.GetString(88780))) OrElse values.Item(StringTable.GetString(88780)) = StringTable.GetString(4414) Then
                values.Item(StringTable.GetString(88780)) = Parser.GetValue(ipAddress, StringTable.GetString(90241), community, port, False, True, False, False, ValueKinds.[Enum].None)
            End If

            If String.IsNullOrEmpty(values.Item(StringTable.GetString(34013))) OrElse values.Item(StringTable.GetString(34013)) = StringTable.GetString(4414) Then
                values.Item(StringTable.GetString(34013)) = Parser.GetValue(ipAddress, StringTable.GetString(90308), community, port, False, True, False, False, ValueKinds.[Enum].None)
            End If

            ' This inner Try means a failure while computing totals is only logged, and the values
            ' gathered so far are still rendered.
            Try
                ' Each MeterKey takes the current text of its key. color_scan reads the
                ' 20550-prefixed key, which is either a merged value or, when not extended, the
                ' slot reserved with Nothing above.
                Dim meters As New Dictionary(Of MeterKey, String) From {
                    {MeterKey.mono_total, values.Item(StringTable.GetString(83281))},
                    {MeterKey.color_total, values.Item(StringTable.GetString(84751))},
                    {MeterKey.color_print, values.Item(StringTable.GetString(88823))},
                    {MeterKey.mono_print, values.Item(StringTable.GetString(88780))},
                    {MeterKey.mono_copy, values.Item(StringTable.GetString(83248))},
                    {MeterKey.color_copy, values.Item(StringTable.GetString(90375))},
                    {MeterKey.fax_total, values.Item(StringTable.GetString(33762))},
                    {MeterKey.mono_scan, values.Item(StringTable.GetString(19631))},
                    {MeterKey.mono_large, values.Item(StringTable.GetString(84663))},
                    {MeterKey.mono_small, values.Item(StringTable.GetString(88907))},
                    {MeterKey.color_large, values.Item(StringTable.GetString(88866))},
                    {MeterKey.color_small, values.Item(StringTable.GetString(83316))},
                    {MeterKey.duplex_total, values.Item(StringTable.GetString(90422))},
                    {MeterKey.fax_print, values.Item(StringTable.GetString(88948))},
                    {MeterKey.color_fax, values.Item(StringTable.GetString(90467))},
                    {MeterKey.mono_fax, values.Item(StringTable.GetString(90508))},
                    {MeterKey.copy_total, values.Item(StringTable.GetString(19664))},
                    {MeterKey.copy_total_large, values.Item(StringTable.GetString(38846))},
                    {MeterKey.copy_total_small, values.Item(StringTable.GetString(84903))},
                    {MeterKey.color_scan, values.Item(StringTable.GetString(20550) & StringTable.GetString(188))},
                    {MeterKey.scan_total, values.Item(StringTable.GetString(19600))}
                }

                ' CalculateTotals must run before the ContainsKey checks, since the results are
                ' read back by MeterKey from the totals object.
                Dim totals As New MeterTotals(deviceId, useCustomSettings, meters, validator.State)
                totals.CalculateTotals()
                ' A total is written only if MeterTotals produced it. mono_scan's result goes to a
                ' prefixed key that was not reserved above.
                If totals.ContainsKey(MeterKey.mono_total) Then
                    values.Item(prefix & StringTable.GetString(8371)) = CStr(totals(MeterKey.mono_total))
                End If

                If totals.ContainsKey(MeterKey.mono_scan) Then
                    values.Item(prefix & StringTable.GetString(13480)) = CStr(totals(MeterKey.mono_scan))
                End If

                If totals.ContainsKey(MeterKey.color_scan) Then
                    values.Item(prefix & StringTable.GetString(188)) = CStr(totals(MeterKey.color_scan))
                End If

                If totals.ContainsKey(MeterKey.copy_total) Then
                    values.Item(prefix & StringTable.GetString(215)) = CStr(totals(MeterKey.copy_total))
                End If
            Catch ex As Exception
                ' The log text wraps deviceId between two table strings and passes the exception
                ' along.
                _logger.LogError(StringTable.GetString(90551) & deviceId & StringTable.GetString(90626), ex)
            End Try

            ' Entries are skipped when empty (including Nothing) or equal to the placeholder. The
            ' rest are emitted only if they read as a positive number.
            For Each entry As KeyValuePair(Of String, String) In values
                If entry.Value = "" Then
                    Continue For
                ElseIf entry.Value = StringTable.GetString(4414) Then
                    Continue For
                ElseIf Val(entry.Value) > 0 Then
                    result &= entry.Key & StringTable.GetString(35317) & entry.Value & StringTable.GetString(23677)
                End If
            Next
        Catch ex As Exception
            ' Any failure outside the inner Try discards everything built so far, so the caller
            ' gets an empty string rather than a partial report.
            result = ""
        End Try
        Return result
    End Function

End Class
