' Builds one text summary of numeric counters read from the device at a given address, as one
' function of the partial ReportBuilder2 class. BuildSummary takes one of two paths, chosen by
' MatchesFilter. When the filter does not match, it loads cached name/value pairs through
' ConfigLoader into a PropertyBag, fills in missing totals by adding up their part counters, and
' writes every non-empty pair out. When it matches, it queries four values directly through Parser
' and writes only the positive ones. It relies on the class's _isExtended flag, its Parser and its
' _logger; any exception ends the method with an empty result.
Imports DalmeBex.DCA.Helpers
Imports DalmeBex.DCA.Vendors.PrinterVendors
Imports DalmeBex.DCA.ScanEngine.Common

Partial Public Class ReportBuilder2
    Implements IDisposable

    ''' <summary>
    ''' Returns the accumulated text, or an empty string when manufacturer is blank, when nothing
    ''' qualifies, or when any step throws. When skipExtraCounters is True, the two single-key
    ''' fallbacks for primaryPartA and primaryPartB are skipped, so primaryCount is summed only from
    ''' values that were already present.
    ''' </summary>
    Private Function BuildSummary(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer, ByVal modelName As String, ByVal manufacturer As String, ByVal skipExtraCounters As Boolean) As String
        ' Output accumulator. Each branch appends to it, and the Catch block resets it to empty,
        ' so a failure part-way never returns a partial summary.
        Dim xml As String = ""

        ' Holds both the values copied from the loader's cache and the derived counters added
        ' below. The final loop writes out everything left in it.
        Dim values As New PropertyBag(Of String)
        ' Derived keys use this prefix, while cached keys are always stored under string 20550.
        ' The two only match when _isExtended is False. IIf evaluates both lookups, whichever is
        ' chosen.
        Dim prefix As String = IIf(_isExtended, StringTable.GetString(82949), StringTable.GetString(20550))

        Try

            ' A blank manufacturer skips both branches, leaving values empty, so the result is an
            ' empty string.
            If ValueChecks.IsBlank(manufacturer) = False Then

                ' A False match takes the cached-counter path. Any other result takes the
                ' direct-query path.
                Select Case MatchesFilter(modelName, manufacturer)
                    Case False
                        ' The loader is built from the same address, community, port and Parser
                        ' used for direct queries. Its Cache is read right away, before Loaded is
                        ' checked.
                        Dim loader As New ConfigLoader(ipAddress, community, port, Parser)
                        ' Every cached key is stored with string 20550 in front of it, whatever
                        ' _isExtended is.
                        For Each cachedEntry In loader.Cache
                            values(StringTable.GetString(20550) & cachedEntry.Key) = cachedEntry.Value
                        Next

                        ' If the value under this key is missing or empty, it is fetched with a
                        ' single direct query, so the total counter can still be filled in when
                        ' the cache lacks it.
                        If String.IsNullOrEmpty(values(StringTable.GetString(19600))) Then
                            values(StringTable.GetString(19600)) = Parser.QueryValue(ipAddress, StringTable.GetString(17205), community, port, False, False, False, False, ValueKinds.[Enum].None)
                        End If

                        ' Derivation only runs for a loaded configuration. Otherwise the copied
                        ' values are written out unchanged.
                        If loader.Loaded Then

                            ' Each counter stays Nothing unless its key holds a non-empty value.
                            ' That lets the code below tell "absent" apart from zero and derive
                            ' only what is absent.
                            Dim totalCount As Integer? = Nothing, primaryCount As Integer? = Nothing
                            Dim secondaryCount As Integer? = Nothing, secondaryPartA As Integer? = Nothing, primaryPartA As Integer? = Nothing
                            Dim secondaryPartB As Integer? = Nothing, primaryPartB As Integer? = Nothing
                            Dim primaryPartC As Integer? = Nothing, extraCount As Integer? = Nothing
                            Dim extraPartA As Integer? = Nothing, extraPartB As Integer? = Nothing

                            ' CInt throws on non-numeric text. The exception is caught at the end
                            ' and wipes the whole result. Text with a fraction is rounded, so
                            ' "7.5" becomes 8.
                            If values.ContainsKey(StringTable.GetString(19600)) Then
                                If (String.IsNullOrEmpty(values(StringTable.GetString(19600))) = False) Then
                                    totalCount = CInt(values(StringTable.GetString(19600)))
                                End If
                            End If

                            If values.ContainsKey(StringTable.GetString(30900)) Then
                                If (String.IsNullOrEmpty(values(StringTable.GetString(30900))) = False) Then
                                    primaryCount = CInt(values(StringTable.GetString(30900)))
                                End If
                            End If

                            If values.ContainsKey(StringTable.GetString(19664)) Then

                                If (String.IsNullOrEmpty(values(StringTable.GetString(19664))) = False) Then
                                    secondaryCount = CInt(values(StringTable.GetString(19664)))
                                End If
                            End If

                            If values.ContainsKey(StringTable.GetString(19631)) Then
                                If (String.IsNullOrEmpty(values(StringTable.GetString(19631))) = False) Then
                                    secondaryPartA = CInt(values(StringTable.GetString(19631)))
                                End If
                            End If

                            If values.ContainsKey(StringTable.GetString(83316)) Then
                                If (String.IsNullOrEmpty(values(StringTable.GetString(83316))) = False) Then
                                    primaryPartA = CInt(values(StringTable.GetString(83316)))
                                End If
                            End If

                            If values.ContainsKey(StringTable.GetString(83281)) Then
                                If (String.IsNullOrEmpty(values(StringTable.GetString(83281))) = False) Then
                                    secondaryPartB = CInt(values(StringTable.GetString(83281)))
                                End If
                            End If

                            If values.ContainsKey(StringTable.GetString(83248)) Then
                                If (String.IsNullOrEmpty(values(StringTable.GetString(83248))) = False) Then
                                    primaryPartB = CInt(values(StringTable.GetString(83248)))
                                End If
                            End If

                            If values.ContainsKey(StringTable.GetString(33762)) Then
                                If (String.IsNullOrEmpty(values(StringTable.GetString(33762))) = False) Then
                                    primaryPartC = CInt(values(StringTable.GetString(33762)))
                                End If
                            End If

                            If values.ContainsKey(StringTable.GetString(34013)) Then
                                If (String.IsNullOrEmpty(values(StringTable.GetString(34013))) = False) Then
                                    extraCount = CInt(values(StringTable.GetString(34013)))
                                End If
                            End If

                            If values.ContainsKey(StringTable.GetString(90631)) Then
                                If (String.IsNullOrEmpty(values(StringTable.GetString(90631))) = False) Then
                                    extraPartA = CInt(values(StringTable.GetString(90631)))
                                End If
                            End If

                            If values.ContainsKey(StringTable.GetString(90662)) Then
                                If (String.IsNullOrEmpty(values(StringTable.GetString(90662))) = False) Then
                                    extraPartB = CInt(values(StringTable.GetString(90662)))
                                End If
                            End If

                            ' secondaryPartB is built from up to three part keys only when it was
                            ' not read directly. For example, parts "10", absent and "5" give 15,
                            ' which is then stored under prefix plus string 8371.
                            If Not secondaryPartB.HasValue Then
                                If values.ContainsKey(StringTable.GetString(84706)) And Not values(StringTable.GetString(84706)) Is Nothing Then
                                    If Not secondaryPartB.HasValue Then
                                        secondaryPartB = 0
                                    End If
                                    ' secondaryPartB was just set to at least 0, so subtotal
                                    ' always has a value here and the part count is added to it.
                                    Dim subtotal As Integer? = secondaryPartB
                                    ' Integer.Parse accepts only whole-number text. Anything else
                                    ' throws, and the Catch block turns the whole result into an
                                    ' empty string.
                                    Dim partCount As Integer = Integer.Parse(values(StringTable.GetString(84706)))
                                    secondaryPartB = If(subtotal Is Nothing, Nothing, subtotal + partCount)
                                End If

                                If values.ContainsKey(StringTable.GetString(88823)) And Not values(StringTable.GetString(88823)) Is Nothing Then
                                    If Not secondaryPartB.HasValue Then
                                        secondaryPartB = 0
                                    End If
                                    Dim subtotal As Integer? = secondaryPartB
                                    Dim partCount As Integer = Integer.Parse(values(StringTable.GetString(88823)))
                                    secondaryPartB = If(subtotal Is Nothing, Nothing, subtotal + partCount)
                                End If

                                If values.ContainsKey(StringTable.GetString(84751)) And Not values(StringTable.GetString(84751)) Is Nothing Then
                                    If Not secondaryPartB.HasValue Then
                                        secondaryPartB = 0
                                    End If
                                    Dim subtotal As Integer? = secondaryPartB
                                    Dim partCount As Integer = Integer.Parse(values(StringTable.GetString(84751)))
                                    secondaryPartB = If(subtotal Is Nothing, Nothing, subtotal + partCount)
                                End If

                                ' The derived sum is added only if at least one part key supplied
                                ' a value. Otherwise nothing is written for it.
                                If secondaryPartB.HasValue Then
                                    values.Add(String.Concat(prefix, StringTable.GetString(8371)), CStr(secondaryPartB.Value))
                                End If
                            End If

                            ' Builds secondaryPartA from its three part keys exactly as
                            ' secondaryPartB was built above, then stores it under prefix plus
                            ' string 13480.
                            If Not secondaryPartA.HasValue Then
                                If values.ContainsKey(StringTable.GetString(84620)) And Not values(StringTable.GetString(84620)) Is Nothing Then
                                    If Not secondaryPartA.HasValue Then
                                        secondaryPartA = 0
                                    End If
                                    Dim subtotal As Integer? = secondaryPartA
                                    Dim partCount As Integer = Integer.Parse(values(StringTable.GetString(84620)))
                                    secondaryPartA = If(subtotal Is Nothing, Nothing, subtotal + partCount)
                                End If

                                If values.ContainsKey(StringTable.GetString(88907)) And Not values(StringTable.GetString(88907)) Is Nothing Then
                                    If Not secondaryPartA.HasValue Then
                                        secondaryPartA = 0
                                    End If
                                    Dim subtotal As Integer? = secondaryPartA
                                    Dim partCount As Integer = Integer.Parse(values(StringTable.GetString(88907)))
                                    secondaryPartA = If(subtotal Is Nothing, Nothing, subtotal + partCount)
                                End If

                                If values.ContainsKey(StringTable.GetString(84663)) And Not values(StringTable.GetString(84663)) Is Nothing Then
                                    If Not secondaryPartA.HasValue Then
                                        secondaryPartA = 0
                                    End If
                                    Dim subtotal As Integer? = secondaryPartA
                                    Dim partCount As Integer = Integer.Parse(values(StringTable.GetString(84663)))
                                    secondaryPartA = If(subtotal Is Nothing, Nothing, subtotal + partCount)
                                End If

                                ' Writes the sum only when at least one of the three parts
                                ' contributed.
                                If secondaryPartA.HasValue Then
                                    values.Add(String.Concat(prefix, StringTable.GetString(13480)), CStr(secondaryPartA.Value))
                                End If
                            End If

                            ' A missing secondaryCount becomes secondaryPartA plus secondaryPartB,
                            ' counting whichever of them exists. For example, A = 40 with B absent
                            ' gives 40, and A = 40 with B = 15 gives 55.
                            If Not secondaryCount.HasValue Then
                                If secondaryPartA.HasValue Then
                                    If secondaryCount.HasValue = False Then
                                        secondaryCount = 0
                                    End If
                                    If (secondaryCount.HasValue And secondaryPartA.HasValue) = False Then
                                        secondaryCount = Nothing
                                    Else
                                        secondaryCount = CInt(secondaryCount.GetValueOrDefault() + secondaryPartA.GetValueOrDefault())
                                    End If

                                End If
                                ' Starting from 0 when nothing has been added yet means a lone
                                ' part B still produces a count.
                                If secondaryPartB.HasValue Then
                                    If secondaryCount.HasValue = False Then
                                        secondaryCount = 0
                                    End If
                                    If (secondaryCount.HasValue And secondaryPartB.HasValue) = False Then
                                        secondaryCount = Nothing
                                    Else
                                        secondaryCount = CInt(secondaryCount.GetValueOrDefault() + secondaryPartB.GetValueOrDefault())
                                    End If

                                End If
                                ' The derived secondary count is only recorded here when it was
                                ' not read directly. This runs before totalCount is worked out
                                ' below.
                                If secondaryCount.HasValue Then
                                    values.Add(String.Concat(prefix, StringTable.GetString(215)), CStr(secondaryCount.Value))
                                End If
                            End If

                            ' Fallback for primaryPartB: a single alternate key is copied as is,
                            ' with no summing, and only when extra counters are not skipped.
                            If Not primaryPartB.HasValue AndAlso Not skipExtraCounters Then
                                If values.ContainsKey(StringTable.GetString(21211)) And Not String.IsNullOrEmpty(values(StringTable.GetString(21211))) Then
                                    primaryPartB = CInt(values(StringTable.GetString(21211)))
                                End If

                                If (primaryPartB.HasValue) Then
                                    values.Add(String.Concat(prefix, StringTable.GetString(8456)), CStr(primaryPartB.Value))
                                End If
                            End If


                            ' The same single-key fallback as above, applied to primaryPartA with
                            ' its own alternate key.
                            If Not primaryPartA.HasValue AndAlso Not skipExtraCounters Then
                                If values.ContainsKey(StringTable.GetString(21115)) And Not String.IsNullOrEmpty(values(StringTable.GetString(21115))) Then
                                    primaryPartA = CInt(values(StringTable.GetString(21115)))
                                End If

                                If primaryPartA.HasValue Then
                                    values.Add(String.Concat(prefix, StringTable.GetString(13355)), CStr(primaryPartA.Value))
                                End If
                            End If

                            ' A missing primaryCount becomes the sum of whichever of primaryPartA,
                            ' primaryPartB and primaryPartC exist. For example, 100, absent and 20
                            ' give 120.
                            If Not primaryCount.HasValue Then
                                If primaryPartA.HasValue Then
                                    If primaryCount.HasValue = False Then
                                        primaryCount = 0
                                    End If
                                    If (primaryCount.HasValue And primaryPartA.HasValue) = False Then
                                        primaryCount = Nothing
                                    Else
                                        primaryCount = CInt(primaryCount.GetValueOrDefault() + primaryPartA.GetValueOrDefault())
                                    End If

                                End If
                                If primaryPartB.HasValue Then
                                    If primaryCount.HasValue = False Then
                                        primaryCount = 0
                                    End If
                                    If (primaryCount.HasValue And primaryPartB.HasValue) = False Then
                                        primaryCount = Nothing
                                    Else
                                        primaryCount = CInt(primaryCount.GetValueOrDefault() + primaryPartB.GetValueOrDefault())
                                    End If
                                End If
                                ' primaryPartC has no fallback key. It contributes only if it was
                                ' read directly.
                                If primaryPartC.HasValue Then
                                    If primaryCount.HasValue = False Then
                                        primaryCount = 0
                                    End If
                                    If (primaryCount.HasValue And primaryPartC.HasValue) = False Then
                                        primaryCount = Nothing
                                    Else
                                        primaryCount = CInt(primaryCount.GetValueOrDefault() + primaryPartC.GetValueOrDefault())
                                    End If
                                End If
                                If primaryCount.HasValue Then
                                    values.Add(String.Concat(prefix, StringTable.GetString(188)), CStr(primaryCount.Value))
                                End If
                            End If

                            ' When no total was read, it is built as primaryCount plus
                            ' secondaryCount. For example, 120 and 55 give 175. If neither exists,
                            ' no total is written.
                            If Not totalCount.HasValue Then
                                If primaryCount.HasValue Then
                                    If totalCount.HasValue = False Then
                                        totalCount = 0
                                    End If
                                    If (totalCount.HasValue And primaryCount.HasValue) = False Then
                                        totalCount = Nothing
                                    Else
                                        totalCount = CInt(totalCount.GetValueOrDefault() + primaryCount.GetValueOrDefault())
                                    End If
                                End If
                                If secondaryCount.HasValue Then
                                    If totalCount.HasValue = False Then
                                        totalCount = 0
                                    End If
                                    If (totalCount.HasValue And secondaryCount.HasValue) = False Then
                                        totalCount = Nothing
                                    Else
                                        totalCount = CInt(totalCount.GetValueOrDefault() + secondaryCount.GetValueOrDefault())
                                    End If
                                End If
                                ' A total derived here is stored under prefix plus string 169. A
                                ' total that was read stays only under its cached key.
                                If totalCount.HasValue Then
                                    values.Add(String.Concat(prefix, StringTable.GetString(169)), CStr(totalCount.Value))
                                End If
                            Else

                                ' With a known total, a missing secondaryCount is treated as 0 so
                                ' the comparison below can be made.
                                If secondaryCount.HasValue = False Then
                                    secondaryCount = 0
                                End If
                                ' If the known total is larger than the two counts together,
                                ' primaryCount is raised to take up the difference. For example,
                                ' total 1000, primary 600 and secondary 300 make 1000 greater than
                                ' 900, so primary becomes 700. A missing primaryCount skips this
                                ' step.
                                If primaryCount.HasValue AndAlso totalCount > primaryCount + secondaryCount Then
                                    If (totalCount.HasValue And secondaryCount.HasValue) = False Then
                                        primaryCount = Nothing
                                    Else
                                        primaryCount = CInt(totalCount.GetValueOrDefault() - secondaryCount.GetValueOrDefault())
                                    End If
                                    ' The corrected value replaces the derived entry if one was
                                    ' added above. Otherwise it overwrites the unprefixed key that
                                    ' primaryCount was read from.
                                    If values.ContainsKey(String.Concat(prefix, StringTable.GetString(188))) Then
                                        values(String.Concat(prefix, StringTable.GetString(188))) = CStr(primaryCount.Value)
                                    Else
                                        values(StringTable.GetString(30900)) = CStr(primaryCount.Value)
                                    End If
                                End If
                            End If

                            ' The extra count is only derived, as partA plus partB, when both
                            ' parts are present. The sum is written out without changing
                            ' extraCount itself.
                            If Not extraCount.HasValue Then
                                If extraPartA.HasValue Then
                                    If extraPartB.HasValue Then
                                        values.Add(String.Concat(prefix, StringTable.GetString(10086)), CStr((extraPartA + extraPartB).Value))
                                    End If
                                End If
                            End If
                        End If
                        Exit Select
                    ' Direct-query path. values stays empty here, so only the lines appended in
                    ' this branch reach the output.
                    Case Else
                        Dim countText1 As String = ""
                        Dim countText2 As String = ""
                        Dim countText3 As String = ""
                        Dim countText4 As String = ""
                        ' The four queries run only when the upper-cased manufacturer contains one
                        ' of three marker strings. For any other manufacturer, all four texts stay
                        ' empty and nothing is appended.
                        If manufacturer.ToUpper.Contains(StringTable.GetString(90695)) _
                            OrElse manufacturer.ToUpper.Contains(StringTable.GetString(90738)) _
                            OrElse manufacturer.ToUpper.Contains(StringTable.GetString(90763)) Then
                            ' The results are stored in a different order from the order in which
                            ' they are appended below: the fourth query fills countText2.
                            countText1 = Parser.QueryValue(ipAddress, StringTable.GetString(90788), community, port, False, False, False, False, ValueKinds.[Enum].None)
                            countText3 = Parser.QueryValue(ipAddress, StringTable.GetString(90859), community, port, False, False, False, False, ValueKinds.[Enum].None)
                            countText4 = Parser.QueryValue(ipAddress, StringTable.GetString(90930), community, port, False, False, False, False, ValueKinds.[Enum].None)
                            countText2 = Parser.QueryValue(ipAddress, StringTable.GetString(91001), community, port, False, False, False, False, ValueKinds.[Enum].None)
                        End If

                        ' Val reads leading digits and returns 0 for empty or non-numeric text, so
                        ' only replies that begin with a positive number are emitted. For example,
                        ' "12abc" counts as 12, and the full text is appended as is.
                        If Val(countText1) > 0 Then
                            xml &= StringTable.GetString(91072) & countText1 & StringTable.GetString(23677)
                        End If
                        If Val(countText2) > 0 Then
                            xml &= StringTable.GetString(91099) & countText2 & StringTable.GetString(23677)
                        End If
                        If Val(countText3) > 0 Then
                            xml &= StringTable.GetString(91134) & countText3 & StringTable.GetString(23677)
                        End If
                        If Val(countText4) > 0 Then
                            xml &= StringTable.GetString(91171) & countText4 & StringTable.GetString(23677)
                        End If

                        Exit Select
                End Select
            End If

            ' This loop writes out cached and derived entries in whatever order the PropertyBag
            ' enumerates them.
            For Each valueEntry As KeyValuePair(Of String, String) In values
                ' Null, empty, and entries equal to string 4414 are left out of the output.
                If Not IsNothing(valueEntry.Value) AndAlso valueEntry.Value <> "" AndAlso valueEntry.Value <> StringTable.GetString(4414) Then
                    ' Each entry becomes key, separator string 35317, value and terminator string
                    ' 23677. The terminator is the same one used by the direct-query branch.
                    xml &= valueEntry.Key & StringTable.GetString(35317) & valueEntry.Value & StringTable.GetString(23677)
                End If
            Next
        Catch ex As Exception
            ' The message and the stack trace are logged separately, and the caller gets an empty
            ' string rather than an exception.
            _logger.WriteError(StringTable.GetString(91206) & ex.Message)
            _logger.WriteTrace(ex.StackTrace)
            xml = ""
        End Try
        ' An empty string is returned both on failure and when nothing qualified, so callers
        ' cannot tell those two cases apart from the result alone.
        Return xml
    End Function


End Class
