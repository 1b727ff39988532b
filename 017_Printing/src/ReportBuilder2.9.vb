' Builds one text block for a host by picking a lookup mode from str_lookup and gathering values
' through Parser and a family of loader classes. BuildHeaderBlock runs one branch per mode. Some
' branches append wrapped fragments straight into str_xml. Others fill the ds_host dictionary,
' which is written out as key, separator (entry 35317), value and terminator (entry 23677) after
' the Try block. Several branches also record per-key statuses in the shared Statuses collection,
' and the label-map branch reads the shared _pageFetcher while the Parser branch reads _port.
Partial Public Class ReportBuilder2
    Implements IDisposable

    ''' <summary>
    ''' str_host, str_scanstr and version are passed unchanged to every Parser and loader call,
    ''' while str_lookup chooses the branch and vendor can redirect or change a branch. If no Case
    ''' matches, nothing is gathered and the result is an empty string.
    ''' </summary>
    Public Function BuildHeaderBlock(ByVal str_host As String, ByVal str_lookup As String, ByVal str_scanstr As String, ByVal vendor As String, ByVal version As Integer) As String
        Dim str_xml As String = ""
        Dim str_value As String = ""
        Dim str_part1 As String = ""
        Dim str_part2 As String = ""
        Dim str_part3 As String = ""
        Dim str_part4 As String = ""
        Dim str_part5 As String = ""
        Dim str_part6 As String = ""
        Dim names() As String = Nothing
        Dim values() As String = Nothing
        Dim idx As Integer
        Dim str_tmp As String = ""
        ' Set only when the lookup equals entry 70861 and vendor contains entry 26844. The lookup
        ' is then rewritten to 26844, so the Select runs the label-map branch with page fetching
        ' instead of the device-alert branch.
        Dim useRunner As Boolean = False
        Dim ds_host As Dictionary(Of String, String) = Nothing

        Try
            str_xml = ""
            ' This test is inside the Try, so a Nothing vendor or lookup makes ToUpper or UCase
            ' throw, and the Catch leaves an empty result.
            If Trim(UCase(str_lookup)) = StringTable.GetString(70861) And vendor.ToUpper.IndexOf(StringTable.GetString(26844)) >= 0 Then
                useRunner = True
                str_lookup = StringTable.GetString(26844)
            End If

            Select Case Trim(UCase(str_lookup))
                Case StringTable.GetString(68199)
                    ' The primary value is cleaned and, if non-blank, wrapped in entry 78877 and
                    ' the shared terminator 23677. Every fragment in this method closes with that
                    ' same terminator.
                    str_xml = StripInvalidChars(Parser.GetValue(str_host, StringTable.GetString(78808), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None), StringTable.GetString(70511), False)
                    Dim str_raw As String
                    Dim pos As Short
                    If str_xml.Trim <> "" Then
                        str_xml = StringTable.GetString(78877) & str_xml & StringTable.GetString(23677)
                    ElseIf str_xml = "" Then
                        str_raw = Parser.GetValue(str_host, StringTable.GetString(70083), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                        ' InStr is 1-based but Substring is 0-based. With the marker at position
                        ' 3, extraction starts at index 8, and with the terminator at index 20 it
                        ' takes 12 characters. The search runs on an upper-cased copy, but the
                        ' text is cut from str_raw, so its case is kept. A missing terminator
                        ' gives a negative length and Substring throws. A position above 32767
                        ' overflows the Short.
                        pos = CShort(InStr(str_raw.ToUpper, StringTable.GetString(78892), CompareMethod.Binary))
                        If pos > 0 Then
                            str_xml = StringTable.GetString(78877) & str_raw.Substring(pos + 5, str_raw.IndexOf(StringTable.GetString(23677), pos) - pos - 5) & StringTable.GetString(23677)
                        End If
                    End If

                    ' names and values are read as parallel arrays, with values(idx) paired to
                    ' names(idx). If values is shorter, or names is Nothing, an exception is
                    ' raised and the Catch empties the result.
                    str_value = FindValue(str_host, str_scanstr, version)
                    names = FindValues(str_host, str_scanstr, version)
                    values = FindAllValues(str_host, str_scanstr, version)

                    ' For each name, only the first matching test in this chain applies, so the
                    ' order of the tests matters. A blank name fills str_part2 only if it contains
                    ' none of the 37823 marker. A later name that matches the same test overwrites
                    ' the earlier value.
                    For idx = 0 To UBound(names)
                        If InStr(UCase(names(idx)), StringTable.GetString(37823), CompareMethod.Binary) > 0 Then
                            str_part1 = Trim(values(idx))
                        ElseIf Trim(names(idx)) = "" Then
                            str_part2 = Trim(values(idx))
                        ElseIf InStr(UCase(names(idx)), StringTable.GetString(78905), CompareMethod.Binary) > 0 Then
                            str_part3 = Trim(values(idx))
                        ElseIf InStr(UCase(names(idx)), StringTable.GetString(78912), CompareMethod.Binary) > 0 Then
                            str_part4 = Trim(values(idx))
                        ElseIf InStr(UCase(names(idx)), StringTable.GetString(78919), CompareMethod.Binary) > 0 Then
                            str_part5 = Trim(values(idx))
                        ElseIf InStr(UCase(names(idx)), StringTable.GetString(78930), CompareMethod.Binary) > 0 Then
                            str_part6 = Trim(values(idx))
                        End If
                    Next

                    Dim status As PrinterStatus
                    Dim str_serial As String
                    ' The device serial is read over a new PrinterStatus on the _port field, and
                    ' only for vendors that HasSecureToken accepts. It lands right after the
                    ' primary value and before the other pieces.
                    If HasSecureToken(vendor) Then
                        status = New PrinterStatus(str_host, _port)
                        str_serial = StripInvalidChars(status.GetDeviceSerial(), StringTable.GetString(70511), False)
                        If str_serial.Trim <> "" Then
                            str_xml = str_xml & StringTable.GetString(78941) & str_serial & StringTable.GetString(23677)
                        End If
                    End If

                    ' The remaining pieces are cleaned and appended in a fixed order: value, then
                    ' part1 through part6. Each has its own opening entry and the shared
                    ' terminator, and blank pieces are skipped entirely.
                    str_value = StripInvalidChars(str_value, StringTable.GetString(70511), False)
                    If Trim(str_value) <> "" Then
                        str_xml = str_xml & StringTable.GetString(78952) & str_value & StringTable.GetString(23677)
                    End If
                    str_part1 = StripInvalidChars(str_part1, StringTable.GetString(70511), False)
                    If Trim(str_part1) <> "" Then
                        str_xml = str_xml & StringTable.GetString(78973) & str_part1 & StringTable.GetString(23677)
                    End If
                    str_part2 = StripInvalidChars(str_part2, StringTable.GetString(70511), False)
                    If Trim(str_part2) <> "" Then
                        str_xml = str_xml & StringTable.GetString(78988) & str_part2 & StringTable.GetString(23677)
                    End If
                    str_part3 = StripInvalidChars(str_part3, StringTable.GetString(70511), False)
                    If Trim(str_part3) <> "" Then
                        str_xml = str_xml & StringTable.GetString(79015) & str_part3 & StringTable.GetString(23677)
                    End If
                    str_part4 = StripInvalidChars(str_part4, StringTable.GetString(70511), False)
                    If Trim(str_part4) <> "" Then
                        str_xml = str_xml & StringTable.GetString(79024) & str_part4 & StringTable.GetString(23677)
                    End If
                    str_part5 = StripInvalidChars(str_part5, StringTable.GetString(70511), False)
                    If Trim(str_part5) <> "" Then
                        str_xml = str_xml & StringTable.GetString(79033) & str_part5 & StringTable.GetString(23677)
                    End If
                    str_part6 = StripInvalidChars(str_part6, StringTable.GetString(70511), False)
                    If Trim(str_part6) <> "" Then
                        str_xml = str_xml & StringTable.GetString(79046) & str_part6 & StringTable.GetString(23677)
                    End If

                Case StringTable.GetString(26844)
                    ' The label map becomes ds_host and is emitted after the Try. Entries are
                    ' added below only under keys the map lacks, because Dictionary.Add throws on
                    ' a duplicate key.
                    ds_host = New LabelMapLoader(str_host, str_scanstr, version, Parser).LabelMap
                    Dim str_found As String = ""
                    If useRunner Then
                        If Not ds_host.ContainsKey(StringTable.GetString(79059)) Then
                            ' Page fetching is used only on the redirected path. The value 5000 is
                            ' passed through as is, and only a non-blank str_found read after the
                            ' call is stored.
                            _pageFetcher.FetchPage(str_host, str_found, 5000)
                            If str_found.Trim <> "" Then
                                ds_host.Add(StringTable.GetString(79059), str_found)
                            End If
                        End If
                    Else
                        If Not ds_host.ContainsKey(StringTable.GetString(79059)) Then
                            ' On the normal path, the two keys 79059 and 79123 are each filled
                            ' from their own Parser lookup when missing and non-blank.
                            str_found = Parser.GetValue(str_host, StringTable.GetString(79068), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                            If str_found.Trim <> "" Then
                                ds_host.Add(StringTable.GetString(79059), str_found)
                            End If
                        End If
                        If Not ds_host.ContainsKey(StringTable.GetString(79123)) Then
                            str_found = Parser.GetValue(str_host, StringTable.GetString(79138), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                            If str_found.Trim <> "" Then
                                ds_host.Add(StringTable.GetString(79123), str_found)
                            End If
                        End If
                    End If

                Case StringTable.GetString(67512)
                    ' The single value is wrapped in entry 79238 and the terminator only when it
                    ' is non-blank. A blank value is returned unwrapped as is.
                    str_xml = Parser.GetValue(str_host, StringTable.GetString(79185), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                    If str_xml.Trim <> "" Then
                        str_xml = StringTable.GetString(79238) & str_xml & StringTable.GetString(23677)
                    End If

                Case StringTable.GetString(70155)
                    ' Keys here compare without regard to case, so two loader keys differing only
                    ' in case would make Add throw. Only non-empty loader values are copied.
                    Dim ds_status As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For Each pair As KeyValuePair(Of String, String) In New StatusTextLoader(str_host, str_scanstr, version, Parser).Cache
                        If Not String.IsNullOrEmpty(pair.Value) Then
                            ds_status.Add(pair.Key, pair.Value)
                        End If
                    Next

                    ' Each of the five extra lookups fills its key only when that key is still
                    ' absent. Loader values therefore win over these Parser values.
                    str_tmp = Parser.GetValue(str_host, StringTable.GetString(79255), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                    If str_tmp.Trim <> "" Then
                        If Not ds_status.ContainsKey(StringTable.GetString(37823)) Then
                            ds_status.Add(StringTable.GetString(37823), str_tmp)
                        End If
                    End If
                    str_tmp = Parser.GetValue(str_host, StringTable.GetString(79318), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                    If str_tmp.Trim <> "" Then
                        If Not ds_status.ContainsKey(StringTable.GetString(30096)) Then
                            ds_status.Add(StringTable.GetString(30096), str_tmp)
                        End If
                    End If
                    str_tmp = Parser.GetValue(str_host, StringTable.GetString(79381), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                    If str_tmp.Trim <> "" Then
                        If Not ds_status.ContainsKey(StringTable.GetString(79442)) Then
                            ds_status.Add(StringTable.GetString(79442), str_tmp)
                        End If
                    End If
                    str_tmp = Parser.GetValue(str_host, StringTable.GetString(79453), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                    If str_tmp.Trim <> "" Then
                        If Not ds_status.ContainsKey(StringTable.GetString(36296)) Then
                            ds_status.Add(StringTable.GetString(36296), str_tmp)
                        End If
                    End If
                    str_tmp = Parser.GetValue(str_host, StringTable.GetString(79512), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                    If str_tmp.Trim <> "" Then
                        If Not ds_status.ContainsKey(StringTable.GetString(10095)) Then
                            ds_status.Add(StringTable.GetString(10095), str_tmp)
                        End If
                    End If

                    ' This branch writes its own entries directly and leaves ds_host Nothing, so
                    ' they are not emitted a second time below. Dictionary enumeration order is
                    ' not specified, so the output order is not guaranteed.
                    For Each pair As KeyValuePair(Of String, String) In ds_status
                        If Not String.IsNullOrEmpty(pair.Value) Then
                            str_xml = str_xml & pair.Key & StringTable.GetString(35317) & pair.Value & StringTable.GetString(23677)
                        End If
                    Next

                Case StringTable.GetString(70140)
                    ' For vendors containing entry 79573, five separate values are appended as
                    ' trimmed, wrapped fragments in a fixed order. Other vendors instead get the
                    ' enabled entries from EntryFilter.
                    If vendor.ToUpper.Contains(StringTable.GetString(79573)) Then
                        str_tmp = Parser.GetValue(str_host, StringTable.GetString(79596), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                        If str_tmp.Trim <> "" Then
                            str_xml = str_xml & StringTable.GetString(78877) & str_tmp.Trim & StringTable.GetString(23677)
                        End If
                        str_tmp = Parser.GetValue(str_host, StringTable.GetString(79677), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                        If str_tmp.Trim <> "" Then
                            str_xml = str_xml & StringTable.GetString(79758) & str_tmp.Trim & StringTable.GetString(23677)
                        End If
                        str_tmp = Parser.GetValue(str_host, StringTable.GetString(79777), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                        If str_tmp.Trim <> "" Then
                            str_xml = str_xml & StringTable.GetString(79858) & str_tmp.Trim & StringTable.GetString(23677)
                        End If
                        str_tmp = Parser.GetValue(str_host, StringTable.GetString(79875), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                        If str_tmp.Trim <> "" Then
                            str_xml = str_xml & StringTable.GetString(79956) & str_tmp.Trim & StringTable.GetString(23677)
                        End If
                        str_tmp = Parser.GetValue(str_host, StringTable.GetString(79971), str_scanstr, version, False, False, False, False, ValueKinds.[Enum].None)
                        If str_tmp.Trim <> "" Then
                            str_xml = str_xml & StringTable.GetString(80052) & str_tmp.Trim & StringTable.GetString(23677)
                        End If
                    Else
                        ds_host = New Dictionary(Of String, String)
                        For Each pair As KeyValuePair(Of String, CacheEntry) In EntryFilter.SelectEnabledByKey(str_host, str_scanstr, version, Parser)
                            ' Here both the ds_host key and the Statuses key carry the 80075
                            ' prefix.
                            ds_host.Add(StringTable.GetString(80075) & pair.Key, CStr(pair.Value.Value))
                            Statuses.Add(StringTable.GetString(80075) & pair.Key, pair.Value.Status)
                        Next
                    End If

                Case StringTable.GetString(68587)
                    ' These modes take a loader's Cache unchanged as ds_host, which is emitted
                    ' after the Try.
                    ds_host = New PrinterInfoParser(vendor, str_host, str_scanstr, version, Parser).Cache

                Case StringTable.GetString(70861)
                    ds_host = New DeviceAlertReader(str_host, str_scanstr, version, Parser).Cache

                Case StringTable.GetString(70906)
                    ds_host = New ListStatusLoader(str_host, str_scanstr, version, Parser).Cache

                Case StringTable.GetString(68082)
                    ds_host = New TokenParameterSet(str_host, str_scanstr, version, Parser).Cache

                Case StringTable.GetString(68545)
                    ' Three sources are merged into one dictionary, and a key repeated across them
                    ' makes Add throw. The Catch clears only str_xml, so whatever was merged
                    ' before the failure is still emitted below.
                    ds_host = New DictionaryValueMerger(str_host, str_scanstr, version, Parser).Cache
                    For Each pair As KeyValuePair(Of String, String) In New DifferenceCollector(str_host, str_scanstr, version, Parser).Cache
                        ds_host.Add(pair.Key, pair.Value)
                    Next
                    For Each pair As KeyValuePair(Of String, String) In New PaperNameMapBuilder(str_host, str_scanstr, version, Parser).PaperNameMap
                        ds_host.Add(pair.Key, pair.Value)
                    Next
                    Dim str_extra As String
                    ' This is the only Parser call here whose sixth argument is True. A value
                    ' stored under 79123 by an earlier source would make this Add throw.
                    str_extra = Parser.GetValue(str_host, StringTable.GetString(80116), str_scanstr, version, False, True, False, False, ValueKinds.[Enum].None)
                    If Not String.IsNullOrEmpty(str_extra) Then
                        ds_host.Add(StringTable.GetString(79123), str_extra)
                    End If

                Case StringTable.GetString(70170)
                    ds_host = New ValueReaderBase.CombinedValueReader(str_host, str_scanstr, version, Parser).Cache

                Case StringTable.GetString(68574)
                    ' ds_host is created on the first entry, so an empty loader leaves it Nothing
                    ' and the result empty. In this branch and the next two, ds_host keys are
                    ' unprefixed while Statuses keys carry the 80075 prefix.
                    For Each pair As KeyValuePair(Of String, CacheEntry) In New SingleValueLoader(str_host, str_scanstr, version, Parser).Entries
                        If ds_host Is Nothing Then
                            ds_host = New Dictionary(Of String, String)
                        End If
                        ds_host.Add(pair.Key, CStr(pair.Value.Value))
                        Statuses.Add(StringTable.GetString(80075) & pair.Key, pair.Value.Status)
                    Next

                Case StringTable.GetString(43287)
                    For Each pair As KeyValuePair(Of String, CacheEntry) In New ValueReader(str_host, str_scanstr, version, Parser).Entries
                        If ds_host Is Nothing Then
                            ds_host = New Dictionary(Of String, String)
                        End If
                        ds_host.Add(pair.Key, CStr(pair.Value.Value))
                        Statuses.Add(StringTable.GetString(80075) & pair.Key, pair.Value.Status)
                    Next

                Case StringTable.GetString(70915)
                    For Each pair As KeyValuePair(Of String, CacheEntry) In New ValueCollector(str_host, str_scanstr, version, Parser).Entries
                        If ds_host Is Nothing Then
                            ds_host = New Dictionary(Of String, String)
                        End If
                        ds_host.Add(pair.Key, CStr(pair.Value.Value))
                        Statuses.Add(StringTable.GetString(80075) & pair.Key, pair.Value.Status)
                    Next
            End Select

        Catch ex As Exception
            ' Only the text built so far is discarded here. Entries already in ds_host, and
            ' statuses already added, survive the failure.
            str_xml = ""
        End Try

        ' Each pair is appended as key, separator, value and terminator. For example, key "A" with
        ' value "1" adds "A", entry 35317, "1" and entry 23677, after any text the branch built
        ' directly.
        If ds_host IsNot Nothing Then
            If ds_host.Count > 0 Then
                For Each pair As KeyValuePair(Of String, String) In ds_host
                    str_xml = str_xml & pair.Key & StringTable.GetString(35317) & pair.Value & StringTable.GetString(23677)
                Next
            End If
        End If

        Return str_xml
    End Function

End Class
