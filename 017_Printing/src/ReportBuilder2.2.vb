' RunQuery answers a named query about the device at ipAddress by matching the upper-cased,
' trimmed query name against six branches. Most branches read values through Parser and append
' labelled lines straight to result. Two branches instead fill an attributes dictionary, which is
' written out as key/value lines after the Try block; they also record each key's value kind in
' Statuses. Other branches download pages through _pageFetcher, at addresses built from a prefix,
' the address and a path. An exception is logged and clears the text built so far, but attributes
' already collected are still appended.
Imports System.Globalization

Partial Public Class ReportBuilder2
    Implements IDisposable


    ''' <summary>
    ''' A valueName that matches no case returns an empty string, and a Nothing valueName fails at
    ''' ToUpper inside the Try, so it also ends as an empty, logged result; mode matters only to the
    ''' PercentageReport branch.
    ''' </summary>
    Public Function RunQuery(ByVal ipAddress As String, ByVal valueName As String, ByVal community As String, ByVal timeout As Integer, ByVal mode As Integer) As String
        Dim result As String = ""
        Dim page As String = ""
        ' Declared outside the Try so entries gathered before an exception still reach the output
        ' loop at the end.
        Dim attributes As Dictionary(Of String, String) = Nothing
        Try
            Select Case valueName.ToUpper().Trim()
                Case StringTable.GetString(68199)
                    Dim value As String = ""

                    ' These four readings use the same four label prefixes as the next branch,
                    ' which appends raw values where this one passes each through ParseSingle with
                    ' 2.
                    value = Me.Parser.QueryValue(ipAddress, StringTable.GetString(68602), community, timeout, True, False, False, False, ValueKinds.[Enum].None)
                    If (value <> "") Then
                        ' A fixed culture is built for formatting so the decimal separator does
                        ' not follow the thread's culture; an empty reading adds no line at all.
                        result &= StringTable.GetString(68685) & ParseSingle(value, 2).ToString(New CultureInfo(StringTable.GetString(68716))) & StringTable.GetString(68727)
                    End If

                    value = Me.Parser.QueryValue(ipAddress, StringTable.GetString(68732), community, timeout, True, False, False, False, ValueKinds.[Enum].None)
                    If (value <> "") Then
                        result &= StringTable.GetString(68815) & ParseSingle(value, 2).ToString(New CultureInfo(StringTable.GetString(68716))) & StringTable.GetString(68727)
                    End If

                    value = Me.Parser.QueryValue(ipAddress, StringTable.GetString(68844), community, timeout, True, False, False, False, ValueKinds.[Enum].None)
                    If (value <> "") Then
                        result &= StringTable.GetString(68927) & ParseSingle(value, 2).ToString(New CultureInfo(StringTable.GetString(68716))) & StringTable.GetString(68727)
                    End If

                    value = Me.Parser.QueryValue(ipAddress, StringTable.GetString(68962), community, timeout, True, False, False, False, ValueKinds.[Enum].None)
                    If (value <> "") Then
                        result &= StringTable.GetString(69045) & ParseSingle(value, 2).ToString(New CultureInfo(StringTable.GetString(68716))) & StringTable.GetString(68727)
                    End If
                Case StringTable.GetString(68204), StringTable.GetString(68215)
                    Dim value As String

                    value = Me.Parser.QueryValue(ipAddress, StringTable.GetString(69078), community, timeout, False, False, False, False, ValueKinds.[Enum].None)
                    If (value <> "") Then
                        result &= StringTable.GetString(68685) & value & StringTable.GetString(68727)
                    End If

                    value = Me.Parser.QueryValue(ipAddress, StringTable.GetString(69159), community, timeout, False, False, False, False, ValueKinds.[Enum].None)
                    If (value <> "") Then
                        result &= StringTable.GetString(68815) & value & StringTable.GetString(68727)
                    End If

                    value = Me.Parser.QueryValue(ipAddress, StringTable.GetString(69240), community, timeout, False, False, False, False, ValueKinds.[Enum].None)
                    If (value <> "") Then
                        result &= StringTable.GetString(68927) & value & StringTable.GetString(68727)
                    End If

                    value = Me.Parser.QueryValue(ipAddress, StringTable.GetString(69321), community, timeout, False, False, False, False, ValueKinds.[Enum].None)
                    If (value <> "") Then
                        result &= StringTable.GetString(69045) & value & StringTable.GetString(68727)
                    End If
                Case StringTable.GetString(26844)
                    attributes = New Dictionary(Of String, String)
                    ' When _pjlValues or its ValueLists is missing or empty, attributes stays
                    ' empty and the page fallback below runs instead.
                    If (_pjlValues IsNot Nothing) Then
                        If (_pjlValues.Results.ValueLists IsNot Nothing) Then
                            If (_pjlValues.Results.ValueLists.Count > 0) Then
                                For Each item As KeyValuePair(Of String, List(Of String)) In _pjlValues.Results.ValueLists
                                    If (Not attributes.ContainsKey(item.Key)) Then
                                        ' Each key keeps only FirstNonEmpty of its list, wrapped
                                        ' as a Text cache entry and formatted, and both arms store
                                        ' that same value.
                                        attributes.Add(item.Key, CacheEntry.Format(CacheEntry.Create(ValueKinds.[Enum].Text, FirstNonEmpty(item.Value))))
                                    Else
                                        attributes(item.Key) = CacheEntry.Format(CacheEntry.Create(ValueKinds.[Enum].Text, FirstNonEmpty(item.Value)))
                                    End If
                                    ' The indexer replaces a key Statuses already holds, for
                                    ' example on a repeated call with the same instance.
                                    Me.Statuses(item.Key) = ValueKinds.[Enum].Text
                                Next
                            End If
                        End If
                    End If
                    ' The pages are read only when no attribute came from _pjlValues, so stored
                    ' values take precedence over a download.
                    If (attributes.Count = 0) Then
                        page = _pageFetcher.DownloadText(StringTable.GetString(8596) & ipAddress & StringTable.GetString(68409))
                        If (page.Trim() <> "") Then
                            _pageFetcher.ParseRecords(page, Nothing, Nothing, result)
                        End If
                        ' The second page is fetched and parsed with the legacy parser whether or
                        ' not the first page had content.
                        page = _pageFetcher.DownloadText(StringTable.GetString(8596) & ipAddress & StringTable.GetString(68516))
                        If (page.Trim() <> "") Then
                            _pageFetcher.ParseLegacyRecords(page, Nothing, Nothing, result)
                        End If
                    End If
                Case StringTable.GetString(68545)
                    page = _pageFetcher.DownloadText(StringTable.GetString(8596) & ipAddress & StringTable.GetString(69402))
                    If (page.Trim() <> "") Then
                        _pageFetcher.ParseStatus(page, result)
                    End If
                Case StringTable.GetString(68574)
                    attributes = New Dictionary(Of String, String)
                    ' mode is reduced to a Boolean here, so any non-zero value selects the same
                    ' behaviour.
                    For Each item As KeyValuePair(Of String, CacheEntry) In New PercentageReport(ipAddress, community, timeout, mode <> 0, Me.Parser).Entries
                        ' Keys get the same prefix used for supply lines in the last branch, and
                        ' each value is the entry's Data joined with a fixed suffix.
                        attributes.Add(StringTable.GetString(69427) & item.Key, CStr(item.Value.Data & StringTable.GetString(69450)))
                        Me.Statuses.Add(StringTable.GetString(69427) & item.Key, item.Value.Kind)
                    Next
                Case StringTable.GetString(68587)
                    Dim str As String = Me.Parser.QueryValue(ipAddress, StringTable.GetString(69453), community, timeout, False, False, False, False, ValueKinds.[Enum].None)
                    Dim tableName As String
                    ' A missing reading or one equal to the sentinel string picks the first table;
                    ' any other reading picks the second.
                    If str Is Nothing OrElse str.Trim() = StringTable.GetString(69532) Then
                        tableName = StringTable.GetString(69537)
                    Else
                        tableName = StringTable.GetString(69614)
                    End If
                    Dim supplyData As Dictionary(Of String, String) = Me.Parser.QueryTable(ipAddress, tableName, "", community, timeout, True, False)
                    If supplyData IsNot Nothing Then
                        If supplyData.ContainsKey(tableName & StringTable.GetString(4409)) Then
                            ' The status entry equal to that same sentinel suppresses all supply
                            ' output, including the totals.
                            If supplyData(tableName & StringTable.GetString(4409)).Trim() <> StringTable.GetString(69532) Then
                                Dim levelBase10 As Decimal
                                Dim totalLevel As Decimal = 0
                                Dim totalCapacity As Decimal = 0
                                Dim supplies As String() = New String() {StringTable.GetString(1767), StringTable.GetString(1778), StringTable.GetString(1802), StringTable.GetString(1787)}
                                ' Supplies 1 to 4 map to the four names at index i - 1; a supply
                                ' missing from the table is skipped without a line.
                                For i As Integer = 1 To 4
                                    If supplyData.ContainsKey(tableName & StringTable.GetString(88) & i) Then
                                        ' Int truncates the stored number before dividing by 100;
                                        ' readings 250, 300, 400 and 500 give levels 2.5, 3, 4 and
                                        ' 5.
                                        levelBase10 = CDec(Int(supplyData(tableName & StringTable.GetString(88) & i)) / 100)
                                        ' Only supplies 2 to 4 count toward capacity, so those
                                        ' example readings give totalCapacity 12 and totalLevel
                                        ' 14.5.
                                        If i > 1 Then
                                            totalCapacity += levelBase10
                                        End If
                                        totalLevel += levelBase10
                                        result &= StringTable.GetString(69427) & supplies(i - 1) & StringTable.GetString(69689) & levelBase10.ToString(New CultureInfo(StringTable.GetString(68716))) & StringTable.GetString(68727)
                                    End If
                                Next
                                ' Both totals are written once the status check passes, as 0 if
                                ' none of the four supply keys was present.
                                result &= StringTable.GetString(69710) & totalCapacity.ToString(New CultureInfo(StringTable.GetString(68716))) & StringTable.GetString(68727)
                                result &= StringTable.GetString(69773) & totalLevel.ToString(New CultureInfo(StringTable.GetString(68716))) & StringTable.GetString(68727)
                            End If
                        End If
                    End If
            End Select
        Catch ex As Exception
            ' Only the message and stack trace are kept; the exception is not rethrown, so callers
            ' see an empty or attribute-only result.
            _logger.LogError(StringTable.GetString(69826) & ex.Message)
            _logger.LogDebug(ex.StackTrace)
            ' Text appended before the failure is discarded, while attributes filled before it are
            ' still written below.
            result = ""
        End Try
        ' This runs after both the normal path and the Catch, so dictionary branches always end
        ' here.
        If attributes IsNot Nothing Then
            If attributes.Count > 0 Then
                For Each attribute As KeyValuePair(Of String, String) In attributes
                    ' Each pair becomes key, separator, value and terminator, in the dictionary's
                    ' enumeration order.
                    result &= attribute.Key & StringTable.GetString(35317) & attribute.Value & StringTable.GetString(23677)
                Next
            End If
        End If

        Return result
    End Function
End Class
