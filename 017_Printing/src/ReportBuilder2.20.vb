' Collects device counters over SNMP and from the device's web pages into one key/value table,
' then flattens that table into text. BuildReportText picks one of two paths from MatchesFilter on
' the model name. The usual path reads entry groups through ReadEntries, single values through
' Parser.GetValue and, for some models, a PrinterStatus summary. It then fills gaps from
' downloaded pages through _pageFetcher and derives further counters by subtracting one value from
' another. The other path reads toner values and four more values. The shared state used is
' _isExtended, which picks the key prefix for derived counters, plus _port and _pageFetcher.
Partial Public Class ReportBuilder2
	Implements IDisposable

    ''' <summary>
    ''' Returns one text line per table entry whose value is set, or an empty string if anything in
    ''' the Try throws, so callers never get a partial report. Keys are fixed StringTable strings,
    ''' so a later step can only find a value if an earlier step added it under exactly the same
    ''' key.
    ''' </summary>
    Private Function BuildReportText(ByVal ipAddress As String, ByVal community As String, ByVal snmpPort As Integer, ByVal modelName As String, ByVal includeDuplex As Boolean) As String
        Dim result As String = ""
        Dim pageText As String = ""
        Dim values As New Dictionary(Of String, String)
        ' IIf evaluates both StringTable lookups whatever _isExtended is, and returns Object,
        ' which is converted to String here. Derived counters written further down use this
        ' prefix, so whether a write replaces an existing key or adds a new one depends on
        ' _isExtended.
        Dim keyPrefix As String = IIf(_isExtended, StringTable.GetString(82949), StringTable.GetString(20550))
        Try
            ' The same MatchesFilter test is repeated at each later block, so the gap-filling and
            ' derivation steps run only on this path; the Else path never adds the keys those
            ' steps read.
            If Not MatchesFilter(StringTable.GetString(68199), modelName) Then
                ' Each of these six groups stores its entries under the shared prefix plus the
                ' entry key plus a group-specific suffix. Entries with an empty key are dropped,
                ' and Dictionary.Add throws on a repeated key, which the Catch turns into an empty
                ' report.
                For Each entry In ReadEntries(StringTable.GetString(97191), ipAddress, community, snmpPort, ResultKind.Success)
                    If Not entry.Key = "" Then
                        values.Add(StringTable.GetString(20550) & entry.Key & StringTable.GetString(97266), entry.Value)
                    End If
                Next
                For Each entry In ReadEntries(StringTable.GetString(97289), ipAddress, community, snmpPort, ResultKind.Success)
                    If Not entry.Key = "" Then
                        values.Add(StringTable.GetString(20550) & entry.Key & StringTable.GetString(97364), entry.Value)
                    End If
                Next
                For Each entry In ReadEntries(StringTable.GetString(97385), ipAddress, community, snmpPort, ResultKind.Success)
                    If Not entry.Key = "" Then
                        values.Add(StringTable.GetString(20550) & entry.Key & StringTable.GetString(97462), entry.Value)
                    End If
                Next
                For Each entry In ReadEntries(StringTable.GetString(97485), ipAddress, community, snmpPort, ResultKind.Success)
                    If Not entry.Key = "" Then
                        values.Add(StringTable.GetString(20550) & entry.Key & StringTable.GetString(97560), entry.Value)
                    End If
                Next
                For Each entry In ReadEntries(StringTable.GetString(97585), ipAddress, community, snmpPort, ResultKind.Success)
                    If Not entry.Key = "" Then
                        values.Add(StringTable.GetString(20550) & entry.Key & StringTable.GetString(97660), entry.Value)
                    End If
                Next
                For Each entry In ReadEntries(StringTable.GetString(97683), ipAddress, community, snmpPort, ResultKind.Success)
                    If Not entry.Key = "" Then
                        values.Add(StringTable.GetString(20550) & entry.Key & StringTable.GetString(97758), entry.Value)
                    End If
                Next
                ' The twelve groups below are read only when MatchesModel agrees. Each group uses
                ' its own prefix before the entry key and no suffix.
                If MatchesModel(modelName, StringTable.GetString(68199), ipAddress, community, snmpPort) Then
                    For Each entry In ReadEntries(StringTable.GetString(97783), ipAddress, community, snmpPort, ResultKind.Success)
                        If Not entry.Key = "" Then
                            values.Add(StringTable.GetString(97864) & entry.Key, entry.Value)
                        End If
                    Next
                    For Each entry In ReadEntries(StringTable.GetString(97923), ipAddress, community, snmpPort, ResultKind.Success)
                        If Not entry.Key = "" Then
                            values.Add(StringTable.GetString(98004) & entry.Key, entry.Value)
                        End If
                    Next
                    For Each entry In ReadEntries(StringTable.GetString(98061), ipAddress, community, snmpPort, ResultKind.Success)
                        If Not entry.Key = "" Then
                            values.Add(StringTable.GetString(98142) & entry.Key, entry.Value)
                        End If
                    Next
                    For Each entry In ReadEntries(StringTable.GetString(98201), ipAddress, community, snmpPort, ResultKind.Success)
                        If Not entry.Key = "" Then
                            values.Add(StringTable.GetString(98282) & entry.Key, entry.Value)
                        End If
                    Next
                    For Each entry In ReadEntries(StringTable.GetString(98353), ipAddress, community, snmpPort, ResultKind.Success)
                        If Not entry.Key = "" Then
                            values.Add(StringTable.GetString(98434) & entry.Key, entry.Value)
                        End If
                    Next
                    For Each entry In ReadEntries(StringTable.GetString(98503), ipAddress, community, snmpPort, ResultKind.Success)
                        If Not entry.Key = "" Then
                            values.Add(StringTable.GetString(98584) & entry.Key, entry.Value)
                        End If
                    Next
                    For Each entry In ReadEntries(StringTable.GetString(98655), ipAddress, community, snmpPort, ResultKind.Success)
                        If Not entry.Key = "" Then
                            values.Add(StringTable.GetString(98736) & entry.Key, entry.Value)
                        End If
                    Next
                    For Each entry In ReadEntries(StringTable.GetString(98785), ipAddress, community, snmpPort, ResultKind.Success)
                        If Not entry.Key = "" Then
                            values.Add(StringTable.GetString(98866) & entry.Key, entry.Value)
                        End If
                    Next
                    For Each entry In ReadEntries(StringTable.GetString(98913), ipAddress, community, snmpPort, ResultKind.Success)
                        If Not entry.Key = "" Then
                            values.Add(StringTable.GetString(98994) & entry.Key, entry.Value)
                        End If
                    Next
                    For Each entry In ReadEntries(StringTable.GetString(99043), ipAddress, community, snmpPort, ResultKind.Success)
                        If Not entry.Key = "" Then
                            values.Add(StringTable.GetString(99124) & entry.Key, entry.Value)
                        End If
                    Next
                    For Each entry In ReadEntries(StringTable.GetString(99185), ipAddress, community, snmpPort, ResultKind.Success)
                        If Not entry.Key = "" Then
                            values.Add(StringTable.GetString(99266) & entry.Key, entry.Value)
                        End If
                    Next
                    For Each entry In ReadEntries(StringTable.GetString(99325), ipAddress, community, snmpPort, ResultKind.Success)
                        If Not entry.Key = "" Then
                            values.Add(StringTable.GetString(99406) & entry.Key, entry.Value)
                        End If
                    Next
                End If
                Dim total As Integer = 0
                For Each counterValue In values.Values
                    If Val(counterValue) > 0 Then
                        total += Val(counterValue)
                    End If
                Next
                ' The reply is kept as text, so an empty one leaves the fallbacks below to fill it.
                Dim pageCount As String = Parser.GetValue(ipAddress, StringTable.GetString(17205), community, snmpPort, False, False, False, False, Nothing)
                ' Every key read later with values.Item must exist, because a missing key throws
                ' KeyNotFoundException. That is why some keys are added as Nothing or "" here and
                ' filled or replaced further down.
                values.Add(StringTable.GetString(19600), pageCount)
                values.Add(StringTable.GetString(30900), Parser.GetValue(ipAddress, StringTable.GetString(99467), community, snmpPort, False, True, False, False, Nothing))
                values.Add(StringTable.GetString(19664), Parser.GetValue(ipAddress, StringTable.GetString(99540), community, snmpPort, False, True, False, False, Nothing))
                values.Add(StringTable.GetString(83316), Nothing)
                values.Add(StringTable.GetString(19631), Nothing)
                values.Add(StringTable.GetString(21211), Parser.GetValue(ipAddress, StringTable.GetString(99613), community, snmpPort, False, True, False, False, Nothing))
                values.Add(StringTable.GetString(83248), Parser.GetValue(ipAddress, StringTable.GetString(99688), community, snmpPort, False, True, False, False, Nothing))
                ' The duplex-related value is queried only when includeDuplex is set; otherwise
                ' the key still exists, holding Nothing.
                If includeDuplex Then
                    values.Add(StringTable.GetString(83281), Parser.GetValue(ipAddress, StringTable.GetString(99759), community, snmpPort, False, True, False, False, Nothing))
                Else
                    values.Add(StringTable.GetString(83281), Nothing)
                End If
                values.Add(StringTable.GetString(33762), Parser.GetValue(ipAddress, StringTable.GetString(99830), community, snmpPort, False, True, False, False, Nothing))
                values.Add(StringTable.GetString(34013), "")
                values.Add(StringTable.GetString(99905), Parser.GetValue(ipAddress, StringTable.GetString(99942), community, snmpPort, False, False, False, False, Nothing))
                values.Add(StringTable.GetString(34101), Parser.GetValue(ipAddress, StringTable.GetString(100017), community, snmpPort, False, False, False, False, Nothing))
                values.Add(StringTable.GetString(100092), Parser.GetValue(ipAddress, StringTable.GetString(100129), community, snmpPort, False, False, False, False, Nothing))
                values.Add(StringTable.GetString(100204), Parser.GetValue(ipAddress, StringTable.GetString(100241), community, snmpPort, False, False, False, False, Nothing))
                ' Summary items go under the shared prefix. ContainsKey decides between
                ' overwriting an entry already read from SNMP and adding a new one, so in either
                ' case the status summary wins and no duplicate-key exception is raised.
                If HasSecureToken(modelName) Then
                    Dim status As New PrinterStatus(ipAddress, _port)
                    For Each statusItem In status.GetPrinterSummary()
                        If values.ContainsKey(StringTable.GetString(20550) & statusItem.Key) Then
                            values.Item(StringTable.GetString(20550) & statusItem.Key) = statusItem.Value
                        Else
                            values.Add(StringTable.GetString(20550) & statusItem.Key, statusItem.Value)
                        End If
                    Next
                End If
            Else
                ' ToUpper makes the match case-insensitive. A Nothing modelName would throw here
                ' and end in the empty report.
                If modelName.ToUpper.Contains(StringTable.GetString(100316)) OrElse modelName.ToUpper.Contains(StringTable.GetString(100339)) Then
                    values.Add(StringTable.GetString(100362), Parser.GetValue(ipAddress, StringTable.GetString(100391), community, snmpPort, False, False, False, False, Nothing))
                Else
                    ' This ReadEntries call passes ResultKind.Failure, unlike the calls on the
                    ' other path.
                    Dim tonerEntries As Dictionary(Of String, String) = ReadEntries(StringTable.GetString(100474), ipAddress, community, snmpPort, ResultKind.Failure)
                    Dim tonerPrefix As String
                    If IsSingleMatch(modelName) Then
                        tonerPrefix = StringTable.GetString(100549)
                    Else
                        tonerPrefix = StringTable.GetString(100568)
                    End If
                    ' Entries from ReadEntries are used as they are when there is at least one.
                    ' Otherwise indexed single queries are tried in their place.
                    If tonerEntries.Count >= 1 Then
                        For Each tonerEntry In tonerEntries
                            values.Add(tonerPrefix & tonerEntry.Key, tonerEntry.Value)
                        Next
                    Else
                        ' The loop probes indices 1 to 50 and stops at the first blank reply. For
                        ' example, if indices 1 to 4 answer and 5 is blank, four toner entries are
                        ' added and no more queries are sent.
                        For index As Integer = 1 To 50
                            Dim tonerValue As String
                            tonerValue = Parser.GetValue(ipAddress, StringTable.GetString(100587) & index & StringTable.GetString(91), community, snmpPort, False, False, False, False, Nothing)
                            If tonerValue.Trim = "" Then Exit For
                            values.Add(tonerPrefix & StringTable.GetString(100664) & GetOptionText(index).ToUpper, tonerValue)
                        Next
                    End If
                End If
                values.Add(StringTable.GetString(100675), Parser.GetValue(ipAddress, StringTable.GetString(100720), community, snmpPort, False, True, False, False, Nothing))
                values.Add(StringTable.GetString(100797), Parser.GetValue(ipAddress, StringTable.GetString(100842), community, snmpPort, False, True, False, False, Nothing))
                values.Add(StringTable.GetString(100919), Parser.GetValue(ipAddress, StringTable.GetString(100964), community, snmpPort, False, True, False, False, Nothing))
                values.Add(StringTable.GetString(101041), Parser.GetValue(ipAddress, StringTable.GetString(101086), community, snmpPort, False, True, False, False, Nothing))
            End If
            If Not MatchesFilter(StringTable.GetString(68199), modelName) Then
                ' Two further single queries are tried in turn. The second runs only if the value
                ' is still empty or equal to the StringTable.GetString(4414) text after the first
                ' one.
                If values.Item(StringTable.GetString(19600)) = "" OrElse values.Item(StringTable.GetString(19600)) = StringTable.GetString(4414) Then values.Item(StringTable.GetString(19600)) = Parser.GetValue(ipAddress, StringTable.GetString(101163), community, snmpPort, False, False, False, False, Nothing)
                If values.Item(StringTable.GetString(19600)) = "" OrElse values.Item(StringTable.GetString(19600)) = StringTable.GetString(4414) Then values.Item(StringTable.GetString(19600)) = Parser.GetValue(ipAddress, StringTable.GetString(101238), community, snmpPort, False, False, False, False, Nothing)
            End If

            If Not MatchesFilter(StringTable.GetString(68199), modelName) Then
                ' Two page addresses are built around the IP address, and both are downloaded even
                ' if the first one already supplied what was missing.
                Dim pageUrls() As String = {StringTable.GetString(8596) & ipAddress & StringTable.GetString(72665), StringTable.GetString(8596) & ipAddress & StringTable.GetString(101311)}
                For Each url In pageUrls
                    pageText = _pageFetcher.DownloadText(url)
                    ' Each pass checks the current value, so a value obtained from the first page
                    ' is not asked for again on the second. Blank pages are skipped.
                    If values.Item(StringTable.GetString(19600)) = "" Then
                        If Not pageText.Trim = "" Then
                            _pageFetcher.ComputeDifference(pageText, values.Item(StringTable.GetString(19600)), Nothing, Nothing, Nothing)
                        End If
                    End If
                    If values.Item(StringTable.GetString(30900)) = "" Or values.Item(StringTable.GetString(30900)) = StringTable.GetString(4414) Then
                        If Not pageText.Trim = "" Then
                            _pageFetcher.ComputeDifference(pageText, Nothing,
                                    values.Item(StringTable.GetString(30900)), Nothing, Nothing)
                        End If
                    End If
                    If includeDuplex Then
                        ' The duplex value is filled from a page only when includeDuplex is set
                        ' and the value is still empty or Nothing.
                        If values.Item(StringTable.GetString(19664)) = "" OrElse IsNothing(values.Item(StringTable.GetString(19664))) Then
                            If Not pageText.Trim = "" Then _pageFetcher.ComputeDifference(pageText, Nothing, Nothing, values.Item(StringTable.GetString(19664)), Nothing)
                        End If
                    End If
                Next
            End If

            If Not MatchesFilter(StringTable.GetString(68199), modelName) Then
                ' These five keys start empty, so the reads of them below return "" rather than
                ' throwing.
                values.Add(StringTable.GetString(101366), "")
                values.Add(StringTable.GetString(101415), "")
                values.Add(StringTable.GetString(101456), "")
                values.Add(StringTable.GetString(101499), "")
                values.Add(StringTable.GetString(101542), "")
                If Not includeDuplex Then
                    ' Without duplex, the value under 30900 is replaced by the numeric reading of
                    ' the value under 19600, stored back as text. Val turns a blank or non-numeric
                    ' value into 0.
                    values.Item(StringTable.GetString(30900)) = Val(values.Item(StringTable.GetString(19600)))
                    If values.Item(StringTable.GetString(83248)) Is Nothing OrElse values.Item(StringTable.GetString(83248)) = "" Then values.Item(keyPrefix & StringTable.GetString(8456)) = values.Item(StringTable.GetString(21211))
                Else
                    ' Per poter includere duplex, calcoliamo il pages_imaged_* dalla differenza frapages_printed_* e sides_imaged_*
                    If values.Item(StringTable.GetString(30900)) = "" OrElse values.Item(StringTable.GetString(30900)) = StringTable.GetString(4414) Then
                        If Val(values.Item(StringTable.GetString(19600))) > 0 Then
                            If Not IsNothing(values.Item(StringTable.GetString(19664))) Then
                                If values.Item(StringTable.GetString(19664)) <> "" Then
                                    ' For example, 1200 under 19600 and 400 under 19664 store 800
                                    ' under the prefixed key. This runs only when the first value
                                    ' is positive and the second is neither Nothing nor empty.
                                    values.Item(keyPrefix & StringTable.GetString(188)) = Val(values.Item(StringTable.GetString(19600))) - Val(values.Item(StringTable.GetString(19664)))
                                End If
                            End If
                        End If
                    End If
                End If

                ' Val returns a Double, and assigning it to this Integer rounds it.
                Dim imagedCount As Integer
                If values.Item(StringTable.GetString(30900)) <> "" Then
                    If values.Item(StringTable.GetString(30900)) <> StringTable.GetString(4414) Then
                        imagedCount = Val(values.Item(StringTable.GetString(30900)))
                    Else
                        ' Se Pages Imaged č null cerco Pages Printed
                        imagedCount = Val(values.Item(StringTable.GetString(101366)))
                    End If
                Else
                    ' Se č ancora null cerco Pages Imaged Printed
                    imagedCount = Val(values.Item(StringTable.GetString(101366)))
                End If

                Dim deductValue As String = Nothing
                ' The value under 83248 is preferred; the value under 101499 is used only when the
                ' first is Nothing or empty. If both are missing, deductValue stays Nothing and
                ' the subtraction below is skipped.
                If values.Item(StringTable.GetString(83248)) IsNot Nothing AndAlso values.Item(StringTable.GetString(83248)) <> "" Then
                    deductValue = values.Item(StringTable.GetString(83248))
                Else
                    If values.Item(StringTable.GetString(101499)) IsNot Nothing Then
                        If values.Item(StringTable.GetString(101499)) <> "" Then
                            deductValue = values.Item(StringTable.GetString(101499))
                        End If
                    End If
                End If

                ' For example, imagedCount 1000, deductValue 200 and 50 under 33762 give 750. All
                ' three are read with Val, so a non-numeric text counts as 0.
                If IsNothing(values.Item(StringTable.GetString(83316))) OrElse values.Item(StringTable.GetString(83316)) = "" Then
                    If imagedCount > 0 Then
                        If Not IsNothing(deductValue) Then
                            values.Item(keyPrefix & StringTable.GetString(13355)) = imagedCount -
                                        Val(deductValue) -
                                        Val(values.Item(StringTable.GetString(33762)))
                        End If
                    End If
                End If

                If includeDuplex Then
                    If Not IsNothing(values.Item(StringTable.GetString(19631))) OrElse values.Item(StringTable.GetString(19631)) = "" Then
                        If Not IsNothing(values.Item(StringTable.GetString(19664))) Then
                            If values.Item(StringTable.GetString(19664)) <> "" Then
                                If Not IsNothing(values.Item(StringTable.GetString(83281))) Then
                                    If values.Item(StringTable.GetString(83281)) <> "" Then
                                        ' The difference is written only when both operands are
                                        ' present and non-empty. For example, 500 minus 120 stores
                                        ' 380.
                                        values.Item(keyPrefix & StringTable.GetString(13480)) = Val(values.Item(StringTable.GetString(19664))) -
                                                            Val(values.Item(StringTable.GetString(83281)))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' IsNullOrEmpty covers both the Nothing and the "" placeholders. For example, 1200
                ' minus 300 minus 100 stores 800 under the prefixed key.
                If Not String.IsNullOrEmpty(values.Item(StringTable.GetString(19600))) Then
                    If Not String.IsNullOrEmpty(values.Item(StringTable.GetString(21211))) Then
                        If Not String.IsNullOrEmpty(values.Item(StringTable.GetString(33762))) Then
                            values.Item(keyPrefix & StringTable.GetString(8528)) =
                                    Val(values.Item(StringTable.GetString(19600))) -
                                    Val(values.Item(StringTable.GetString(21211))) -
                                    Val(values.Item(StringTable.GetString(33762)))
                        End If
                    End If
                End If

                ' Aggiungo pages_printed_all_as_bw
                If values.Item(StringTable.GetString(34013)) = "" Then
                    ' The two values are summed as numbers and stored as text. The following check
                    ' then falls back to the sum of the other two values when the stored text is
                    ' empty or equals the StringTable.GetString(4414) text.
                    values.Item(keyPrefix & StringTable.GetString(10086)) = Val(values.Item(StringTable.GetString(99905))) +
                        Val(values.Item(StringTable.GetString(34101)))
                    If values.Item(keyPrefix & StringTable.GetString(10086)) = "" OrElse
                        values.Item(keyPrefix & StringTable.GetString(10086)) = StringTable.GetString(4414) Then
                        values.Item(keyPrefix & StringTable.GetString(10086)) =
                        Val(values.Item(StringTable.GetString(100092))) +
                        Val(values.Item(StringTable.GetString(100204)))
                    End If
                End If
            End If

            ' Entries whose value is Nothing, "" or the StringTable.GetString(4414) text are left
            ' out. Each remaining entry becomes its key, a separator, its value and a terminator,
            ' in the Dictionary's enumeration order.
            For Each kvp As KeyValuePair(Of String, String) In values
                If kvp.Value IsNot Nothing Then
                    If kvp.Value <> "" AndAlso kvp.Value <> StringTable.GetString(4414) Then
                        result &= kvp.Key & StringTable.GetString(35317) & kvp.Value & StringTable.GetString(23677)
                    End If
                End If
            Next
        Catch
            ' Any failure, including a duplicate key, a missing key or an error from a query or
            ' download, discards everything collected so far.
            result = ""
        End Try
        Return result
    End Function

End Class
