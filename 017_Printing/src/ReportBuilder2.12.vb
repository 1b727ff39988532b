' Collects a device's page counters over SNMP and returns them as one text block of key/value
' entries. ReadCounters takes one of three paths. For one manufacturer match it reads a fixed set
' of values directly. For manufacturers on an exception list it hands off to BuildSummary.
' Otherwise it merges several loader objects' results into a PropertyBag and fills missing totals
' by arithmetic. Derived values are written back under keys that start with a prefix chosen by
' _isExtended, while device values are read under unprefixed keys, and exceptions in the main
' block are logged through _logger instead of being thrown.
Partial Public Class ReportBuilder2
    Implements IDisposable

#Region " Private Methods "

    ''' <summary>
    ''' Gets device counts (SNMP)
    ''' </summary>
    Private Function ReadCounters(ByVal ipAddress As String, ByVal community As String, ByVal version As Integer, ByVal mfg As String, doCalculations As Boolean) As String
        ' Stays empty until the output loop at the end runs, so any path that fails before that
        ' loop returns an empty string.
        Dim results As String = ""
        ' Collects every counter by key, whether read from the device or derived below; the output
        ' loop serializes this bag and nothing else.
        Dim temp_count As New PropertyBag(Of String)
        ' Derived totals are stored under this prefix plus a suffix, so the same calculation can
        ' land under two different key families depending on _isExtended.
        Dim prefix As String = IIf(_isExtended, StringTable.GetString(82949), StringTable.GetString(20550))
        ' Nine entries, each the middle part of a per-color counter key; the fallback sums near
        ' the end iterate them to rebuild the color and black totals.
        Dim color_list As New List(Of String)(New String() {StringTable.GetString(2075), StringTable.GetString(38331), StringTable.GetString(83347), StringTable.GetString(44518), StringTable.GetString(44412), StringTable.GetString(44399), StringTable.GetString(44529),
            StringTable.GetString(83352), StringTable.GetString(83365)})

        Try
            ' In this branch the eleven counters come straight from the device and no fallback
            ' arithmetic runs; control goes directly to the output loop.
            If mfg.Contains(StringTable.GetString(83378)) Then
                temp_count.Value(StringTable.GetString(19600)) = Parser.GetValue(ipAddress, StringTable.GetString(83403), community, version, False, True, False, False, ValueKinds.[Enum].None)
                temp_count.Value(StringTable.GetString(19664)) = Parser.GetValue(ipAddress, StringTable.GetString(83110), community, version, False, True, False, False, ValueKinds.[Enum].None)
                temp_count.Value(StringTable.GetString(30900)) = Parser.GetValue(ipAddress, StringTable.GetString(83179), community, version, False, True, False, False, ValueKinds.[Enum].None)
                temp_count.Value(StringTable.GetString(21115)) = Parser.GetValue(ipAddress, StringTable.GetString(82972), community, version, False, True, False, False, ValueKinds.[Enum].None)
                temp_count.Value(StringTable.GetString(19631)) = Parser.GetValue(ipAddress, StringTable.GetString(83041), community, version, False, True, False, False, ValueKinds.[Enum].None)
                temp_count.Value(StringTable.GetString(83316)) = Parser.GetValue(ipAddress, StringTable.GetString(83472), community, version, False, True, False, False, ValueKinds.[Enum].None)
                temp_count.Value(StringTable.GetString(21211)) = Parser.GetValue(ipAddress, StringTable.GetString(83541), community, version, False, True, False, False, ValueKinds.[Enum].None)
                temp_count.Value(StringTable.GetString(83281)) = Parser.GetValue(ipAddress, StringTable.GetString(83610), community, version, False, True, False, False, ValueKinds.[Enum].None)
                temp_count.Value(StringTable.GetString(83248)) = Parser.GetValue(ipAddress, StringTable.GetString(83679), community, version, False, True, False, False, ValueKinds.[Enum].None)
                temp_count.Value(StringTable.GetString(21312)) = Parser.GetValue(ipAddress, StringTable.GetString(83750), community, version, False, True, False, False, ValueKinds.[Enum].None)
                temp_count.Value(StringTable.GetString(33762)) = Parser.GetValue(ipAddress, StringTable.GetString(83821), community, version, False, True, False, False, ValueKinds.[Enum].None)
            Else
                ' When the trimmed manufacturer is on this exception list, the whole result comes
                ' from BuildSummary. Because the return is inside the Try, an exception from
                ' BuildSummary is logged and an empty string is returned.
                If ExceptionLists.RicohExceptions IsNot Nothing Then
                    If ExceptionLists.RicohExceptions.Contains(mfg.Trim()) Then
                        Return BuildSummary(ipAddress, community, version, mfg.Trim(), doCalculations)
                    End If
                End If

                ' The loaders run in a fixed order and each writes into the same bag, so a later
                ' source's non-empty value is assigned over an earlier one with the same key.
                ' Nothing or empty values are skipped so that a blank never erases a value that
                ' was already found.
                For Each kvp As KeyValuePair(Of String, String) In New ReportLoader(ipAddress, community, version, Parser).Cache
                    If kvp.Value IsNot Nothing Then
                        If kvp.Value <> "" Then
                            temp_count.Value(kvp.Key) = kvp.Value
                        End If
                    End If
                Next

                For Each kvp As KeyValuePair(Of String, String) In New MetadataLoader(ipAddress, community, version, Parser, mfg).Cache
                    If kvp.Value IsNot Nothing Then
                        If kvp.Value <> "" Then
                            temp_count.Value(kvp.Key) = kvp.Value
                        End If
                    End If
                Next

                ' This flag changes how FaxCounterReader reads fax counters for manufacturers on
                ' the scan/fax exception list.
                Dim isScanFax As Boolean = ExceptionLists.ScanFaxExceptions IsNot Nothing AndAlso ExceptionLists.ScanFaxExceptions.Contains(mfg.Trim())

                For Each kvp As KeyValuePair(Of String, String) In New FaxCounterReader(ipAddress, community, version, Parser, isScanFax).Results
                    If kvp.Value IsNot Nothing Then
                        If kvp.Value <> "" Then
                            temp_count.Value(kvp.Key) = kvp.Value
                        End If
                    End If
                Next

                For Each kvp As KeyValuePair(Of String, String) In New SummaryBuilder(ipAddress, community, version, Parser).Results
                    If kvp.Value IsNot Nothing Then
                        If kvp.Value <> "" Then
                            temp_count.Value(kvp.Key) = kvp.Value
                        End If
                    End If
                Next

                ' The overall total is always queried again here, replacing any loader value under
                ' that key. If that query yields nothing, a second query (last flag False) is
                ' used, and Val turns its result into a number, so an empty reply becomes 0.
                temp_count.Value(StringTable.GetString(19600)) = Parser.GetValue(ipAddress, StringTable.GetString(83892), community, version, False, True, False, False, ValueKinds.[Enum].None)
                If String.IsNullOrEmpty(temp_count.Value(StringTable.GetString(19600))) Then
                    temp_count.Value(StringTable.GetString(19600)) = Val(Parser.GetValue(ipAddress, StringTable.GetString(17205), community, version, False, False, False, False, ValueKinds.[Enum].None))
                End If

                ' For manufacturers on this list, the specific counters below are read after all
                ' loaders have run, so they take precedence over the loader values for the same
                ' keys.
                If ExceptionLists.ToshibaExceptions IsNot Nothing Then
                    If ExceptionLists.ToshibaExceptions.Contains(mfg.Trim()) Then
                        temp_count.Value(StringTable.GetString(19664)) = Parser.GetValue(ipAddress, StringTable.GetString(83959), community, version, False, True, False, False, ValueKinds.[Enum].None)
                        temp_count.Value(StringTable.GetString(83316)) = Parser.GetValue(ipAddress, StringTable.GetString(84040), community, version, False, True, False, False, ValueKinds.[Enum].None)
                        temp_count.Value(StringTable.GetString(19631)) = Parser.GetValue(ipAddress, StringTable.GetString(84121), community, version, False, True, False, False, ValueKinds.[Enum].None)
                        temp_count.Value(StringTable.GetString(83248)) = Parser.GetValue(ipAddress, StringTable.GetString(84202), community, version, False, True, False, False, ValueKinds.[Enum].None)
                        temp_count.Value(StringTable.GetString(83281)) = Parser.GetValue(ipAddress, StringTable.GetString(84283), community, version, False, True, False, False, ValueKinds.[Enum].None)
                        Dim faxBlackValue As String = Parser.GetValue(ipAddress, StringTable.GetString(84364), community, version, False, True, False, False, ValueKinds.[Enum].None)
                        Dim blackLargeValue As String = Parser.GetValue(ipAddress, StringTable.GetString(84441), community, version, False, True, False, False, ValueKinds.[Enum].None)
                        temp_count.Value(StringTable.GetString(33762)) = faxBlackValue
                        temp_count.Value(StringTable.GetString(34013)) = blackLargeValue
                    End If
                End If

                ' Snapshots the bag into locals. The checks below compare these locals against
                ' empty or the sentinel string, and derived results are written back under
                ' prefixed keys rather than into these source keys.
                Dim blackTotal As String = temp_count.Value(StringTable.GetString(30900))
                Dim colorTotal As String = temp_count.Value(StringTable.GetString(19664))
                Dim fullColorTotal As String = temp_count.Value(StringTable.GetString(84518))
                Dim twoColorTotal As String = temp_count.Value(StringTable.GetString(84569))
                Dim printTotal As String = temp_count.Value(StringTable.GetString(21115))
                Dim printBlack As String = temp_count.Value(StringTable.GetString(83316))
                Dim printColor As String
                ' Uses a reported print-color value when the key exists. Otherwise it sums
                ' full-color and two-color print counts, e.g. "400" and "100" give 500; if either
                ' part is empty the result is "".
                If temp_count.ContainsKey(StringTable.GetString(19631)) Then
                    printColor = temp_count.Value(StringTable.GetString(19631))
                Else
                    printColor = If(temp_count.Value(StringTable.GetString(84620)) = "" OrElse temp_count.Value(StringTable.GetString(84663)) = "", "", Val(temp_count.Value(StringTable.GetString(84620))) + Val(temp_count.Value(StringTable.GetString(84663))))
                    temp_count.Value(prefix & StringTable.GetString(13480)) = printColor
                End If
                Dim printFullColor As String = temp_count.Value(StringTable.GetString(84620))
                Dim printTwoColor As String = temp_count.Value(StringTable.GetString(84663))
                Dim copyTotal As String = temp_count.Value(StringTable.GetString(21211))
                Dim copyBlack As String = temp_count.Value(StringTable.GetString(83248))
                Dim copyColor As String
                ' Same rule as print color, applied to copy counters.
                If temp_count.ContainsKey(StringTable.GetString(83281)) Then
                    copyColor = temp_count.Value(StringTable.GetString(83281))
                Else
                    copyColor = If(temp_count.Value(StringTable.GetString(84706)) = "" OrElse temp_count.Value(StringTable.GetString(84751)) = "", "", Val(temp_count.Value(StringTable.GetString(84706))) + Val(temp_count.Value(StringTable.GetString(84751))))
                    temp_count.Value(prefix & StringTable.GetString(8371)) = copyColor
                End If
                Dim copyFullColor As String = temp_count.Value(StringTable.GetString(84706))
                Dim copyTwoColor As String = temp_count.Value(StringTable.GetString(84751))
                Dim faxTotal As String = temp_count.Value(StringTable.GetString(21312))
                Dim faxBlack As String = temp_count.Value(StringTable.GetString(33762))
                Dim faxColor As String
                ' Same rule for fax color.
                If temp_count.ContainsKey(StringTable.GetString(84796)) Then
                    faxColor = temp_count.Value(StringTable.GetString(84796))
                Else
                    faxColor = If(temp_count.Value(StringTable.GetString(84825)) = "" OrElse temp_count.Value(StringTable.GetString(84864)) = "", "", Val(temp_count.Value(StringTable.GetString(84825))) + Val(temp_count.Value(StringTable.GetString(84864))))
                    temp_count.Value(prefix & StringTable.GetString(13514)) = copyColor
                End If
                Dim faxFullColor As String = temp_count.Value(StringTable.GetString(84825))
                Dim faxTwoColor As String = temp_count.Value(StringTable.GetString(84864))
                Dim spareCount1 As String = temp_count.Value(StringTable.GetString(21684))
                Dim spareCount2 As String = temp_count.Value(StringTable.GetString(21780))
                Dim spareCount3 As String = temp_count.Value(StringTable.GetString(21402))
                Dim blackLarge As String = temp_count.Value(StringTable.GetString(34013))
                Dim largePart1 As String = temp_count.Value(StringTable.GetString(21876))
                Dim largePart2 As String = temp_count.Value(StringTable.GetString(21972))
                Dim largePart3 As String = temp_count.Value(StringTable.GetString(22070))
                Dim largePart4 As String = temp_count.Value(StringTable.GetString(22166))
                Dim largePart5 As String = temp_count.Value(StringTable.GetString(22203))
                ' Stores faxColor under the prefixed key whether it came from the device or was
                ' summed, so after this line that entry holds faxColor.
                temp_count.Value(prefix & StringTable.GetString(13514)) = faxColor

                ' A missing or sentinel fax black count is derived from the fax total. With
                ' doCalculations it is the total minus color, e.g. 1200 - 300 = 900; without, it
                ' is the whole total. If calculations are on but either input is empty, it stays
                ' unchanged.
                If faxBlack = "" OrElse faxBlack = StringTable.GetString(4414) Then
                    If doCalculations AndAlso faxTotal <> "" And faxColor <> "" Then
                        faxBlack = Val(faxTotal) - Val(faxColor)
                        temp_count.Value(prefix & StringTable.GetString(8494)) = faxBlack
                    ElseIf Not doCalculations Then
                        If faxTotal <> "" Then
                            faxBlack = Val(faxTotal)
                            temp_count.Value(prefix & StringTable.GetString(8494)) = faxBlack
                        End If
                    End If
                End If

                ' Same derivation for print black: total minus color when calculating, otherwise
                ' the total alone.
                If printBlack = "" OrElse printBlack = StringTable.GetString(4414) Then
                    If doCalculations AndAlso printTotal <> "" And printColor <> "" Then
                        printBlack = Val(printTotal) - Val(printColor)
                        temp_count.Value(prefix & StringTable.GetString(13355)) = printBlack
                    ElseIf Not doCalculations Then
                        If printTotal <> "" Then
                            printBlack = Val(printTotal)
                            temp_count.Value(prefix & StringTable.GetString(13355)) = printBlack
                        End If
                    End If
                End If

                ' Same derivation for copy black.
                If copyBlack = "" OrElse copyBlack = StringTable.GetString(4414) Then
                    If doCalculations AndAlso copyTotal <> "" And copyColor <> "" Then
                        copyBlack = Val(copyTotal) - Val(copyColor)
                        temp_count.Value(prefix & StringTable.GetString(8456)) = copyBlack
                    ElseIf Not doCalculations Then
                        If copyTotal <> "" Then
                            copyBlack = Val(copyTotal)
                            temp_count.Value(prefix & StringTable.GetString(8456)) = copyBlack
                        End If
                    End If
                End If

                ' Sums the three black counts. Val treats empty parts as 0, so 900 + 2000 + ""
                ' gives 2900 even when one part is missing.
                If blackTotal = "" OrElse blackTotal = StringTable.GetString(4414) Then
                    blackTotal = Val(copyBlack) + Val(printBlack) + Val(faxBlack)
                    temp_count.Value(prefix & StringTable.GetString(188)) = blackTotal
                End If

                ' Unlike the black sum, the color total is only summed when all three color parts
                ' are non-empty; otherwise colorTotal stays as read.
                If colorTotal = "" OrElse colorTotal = StringTable.GetString(4414) Then
                    If copyColor <> "" Then
                        If printColor <> "" Then
                            If faxColor <> "" Then
                                colorTotal = Val(copyColor) + Val(printColor) + Val(faxColor)
                                temp_count.Value(prefix & StringTable.GetString(215)) = colorTotal
                            End If
                        End If
                    End If
                End If

                ' Full-color total from copy, print and fax parts, computed only when all three
                ' are present.
                If fullColorTotal Is Nothing OrElse fullColorTotal = "" OrElse fullColorTotal = StringTable.GetString(4414) Then
                    If copyFullColor <> "" Then
                        If printFullColor <> "" Then
                            If faxFullColor <> "" Then
                                fullColorTotal = Val(copyFullColor) + Val(printFullColor) + Val(faxFullColor)
                                temp_count.Value(prefix & StringTable.GetString(84903)) = fullColorTotal
                            End If
                        End If
                    End If
                End If

                ' Two-color total, built under the same all-parts-present rule.
                If twoColorTotal Is Nothing OrElse twoColorTotal = "" OrElse twoColorTotal = StringTable.GetString(4414) Then
                    If copyTwoColor <> "" Then
                        If printTwoColor <> "" Then
                            If faxTwoColor <> "" Then
                                twoColorTotal = Val(copyTwoColor) + Val(printTwoColor) + Val(faxTwoColor)
                                temp_count.Value(prefix & StringTable.GetString(38846)) = twoColorTotal
                            End If
                        End If
                    End If
                End If

                ' Second fallback for the color total. It reads the full-color and two-color
                ' totals from the bag, not the locals just computed, and adds them numerically,
                ' e.g. 700 + 300 = 1000.
                If colorTotal Is Nothing OrElse colorTotal = "" OrElse colorTotal = StringTable.GetString(4414) Then
                    If temp_count.Value(StringTable.GetString(84518)) IsNot Nothing Then
                        If temp_count.Value(StringTable.GetString(84518)) <> "" Then
                            If temp_count.Value(StringTable.GetString(84569)) IsNot Nothing Then
                                If temp_count.Value(StringTable.GetString(84569)) <> "" Then
                                    If colorTotal Is Nothing Then colorTotal = ""
                                    colorTotal = Val(temp_count.Value(StringTable.GetString(84518)))
                                    ' CDbl forces numeric addition of the string held in
                                    ' colorTotal with the second Val result.
                                    colorTotal = CDbl(colorTotal) + Val(temp_count.Value(StringTable.GetString(84569)))
                                    temp_count.Value(prefix & StringTable.GetString(215)) = colorTotal
                                End If
                            End If
                        End If
                    End If
                End If

                ' A color total that is still empty, zero or non-numeric is rebuilt from the
                ' per-color counters. Keys are built with the fixed string from index 20550 rather
                ' than prefix, and missing counters count as 0, so this can store 0.
                If String.IsNullOrEmpty(colorTotal) OrElse Not Val(colorTotal) > 0 Then
                    colorTotal = 0
                    For Each el As String In color_list
                        colorTotal += Val(temp_count.Value(StringTable.GetString(20550) & el & StringTable.GetString(20700)))
                    Next
                    temp_count.Value(prefix & StringTable.GetString(215)) = colorTotal
                End If

                ' The same per-color rebuild for the black total, using the other key suffix.
                ' After this block blackTotal holds either a positive value or a summed number.
                If String.IsNullOrEmpty(blackTotal) OrElse Not Val(blackTotal) > 0 Then
                    blackTotal = 0
                    For Each el As String In color_list
                        blackTotal += Val(temp_count.Value(StringTable.GetString(20550) & el & StringTable.GetString(20626)))
                    Next
                    temp_count.Value(prefix & StringTable.GetString(188)) = blackTotal
                End If

                ' Large black count is the sum of the five large-size parts when at least one of
                ' them is non-empty; empty parts add 0.
                If String.IsNullOrEmpty(blackLarge) OrElse blackLarge = StringTable.GetString(4414) Then
                    If largePart2 <> "" OrElse largePart3 <> "" OrElse largePart4 <> "" OrElse largePart5 <> "" OrElse largePart1 <> "" Then
                        blackLarge = Val(largePart2) + Val(largePart3) + Val(largePart4) + Val(largePart5) + Val(largePart1)
                        temp_count.Value(prefix & StringTable.GetString(10086)) = blackLarge
                    End If
                End If

                ' If the black total is still missing or the sentinel, it becomes the overall
                ' total minus the color total, e.g. 5000 - 1200 = 3800.
                If String.IsNullOrEmpty(blackTotal) OrElse blackTotal = StringTable.GetString(4414) Then
                    If Not String.IsNullOrEmpty(colorTotal) Then
                        If Not String.IsNullOrEmpty(temp_count.Value(StringTable.GetString(19600))) Then
                            temp_count.Value(prefix & StringTable.GetString(188)) = Val(temp_count.Value(StringTable.GetString(19600))) - Val(colorTotal)
                        End If
                    End If
                End If

                ' Last fallback: the black total takes the whole overall total when no color total
                ' was available.
                If String.IsNullOrEmpty(blackTotal) OrElse blackTotal = StringTable.GetString(4414) Then
                    If Not String.IsNullOrEmpty(temp_count.Value(StringTable.GetString(19600))) Then
                        temp_count.Value(prefix & StringTable.GetString(188)) = Val(temp_count.Value(StringTable.GetString(19600)))
                    End If
                End If
            End If

            ' Serializes each entry that is neither empty nor the sentinel as key, separator,
            ' value and terminator. In VB, a Nothing string compares equal to "", so null values
            ' are skipped here too.
            For Each kvp As KeyValuePair(Of String, String) In temp_count
                If kvp.Value <> "" Then
                    If kvp.Value <> StringTable.GetString(4414) Then
                        results &= kvp.Key & StringTable.GetString(35317) & kvp.Value & StringTable.GetString(23677)
                    End If
                End If
            Next
        Catch ex As Exception
            ' Logs the message and stack trace and does not rethrow. The caller then receives
            ' whatever results held, which is empty unless the output loop had already started.
            _logger.LogException(StringTable.GetString(84942), New Object() {ex.Message})
            _logger.LogStackTrace(ex.StackTrace)
        End Try

        Return results
    End Function
#End Region
End Class
