' Builds a text report of a device's counters from network queries made through Parser.Fetch.
' ParseEntries repeatedly fetches from a base identifier and pairs each result with a short and a
' long index read from two related identifiers. From these it builds a dictionary keyed by a label
' that joins a severity text with either an error text or a mode label. BuildReport merges three
' such dictionaries and a packed count section into a PropertyBag, fills in missing remainder and
' sum entries from totals and parts, and joins every non-empty entry into one string.
' DescribeFlags maps a single bit value to a string-table name. Any exception in either builder
' produces an empty result instead of propagating.
Partial Public Class ReportBuilder2
    Implements IDisposable

#Region "Private Functions"

#Region "WalkTable"

    ''' <summary>
    ''' Each pass fetches strNewOID and stops once it no longer starts with baseOID. The short index
    ''' is fetched at strShortIndexOID plus the second result token with baseOID removed. The long
    ''' index is fetched at strLongIndexOID plus strNewOID with baseOID removed; for example, base
    ''' "1.2" and current "1.2.7" append ".7".
    ''' </summary>
    Private Function ParseEntries(ByVal baseOID As String, ByVal strShortIndexOID As String, ByVal strLongIndexOID As String, ByVal strHostIP As String, ByVal strReadCommunity As String, ByVal intPort As Integer, ByVal walkTableMethod As ParseMode) As Dictionary(Of String, String)
        Dim dict As New Dictionary(Of String, String)
        Dim strNewOID As String = ""
        Dim strResults As String = ""
        Try
            strNewOID = baseOID
            While strNewOID <> ""
                strResults = Parser.Fetch(strHostIP, strNewOID, strReadCommunity, intPort, False, False, True, False, ValueKinds.[Enum].None)
                ' Left returns the whole string when strNewOID is shorter than baseOID, so a
                ' shorter identifier also fails the prefix test and ends the loop.
                If Left(strNewOID, baseOID.Length) <> baseOID Then 'We went past the oid we were looking for
                    Exit While
                End If
                If strNewOID <> "" Then
                    Dim strShortIndex As String = Parser.Fetch(strHostIP, strShortIndexOID & GetToken(strResults, 2, StringTable.GetString(45256)).Replace(baseOID, ""), strReadCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    Dim strLongIndex As String = Parser.Fetch(strHostIP, strLongIndexOID & strNewOID.Replace(baseOID, ""), strReadCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    ' Rows whose indexes are empty or not integers are skipped silently instead of
                    ' aborting the whole walk.
                    If Not String.IsNullOrEmpty(strShortIndex) AndAlso Not String.IsNullOrEmpty(strLongIndex) Then
                        Dim intShortIndex As Integer
                        If Integer.TryParse(strShortIndex, intShortIndex) Then
                            Dim intLongIndex As Integer
                            If Integer.TryParse(strLongIndex, intLongIndex) Then
                                Dim strFinalID As String
                                ' ParseMode.On puts the upper-cased error text before the severity
                                ' text. Any other mode puts the upper-cased severity first, then
                                ' the upper-cased mode label. CInt on token 4 throws on
                                ' non-numeric text, which discards the whole dictionary.
                                If walkTableMethod = ParseMode.[On] Then
                                    strFinalID = GetErrorText2(intShortIndex).ToUpper & GetSeverityText(CInt(GetToken(strResults, 4, StringTable.GetString(45256))))
                                Else
                                    strFinalID = GetSeverityText(CInt(GetToken(strResults, 4, StringTable.GetString(45256)))).ToUpper & GetModeLabel(intShortIndex).ToUpper
                                End If
                                ' The first row to produce a label wins, and later duplicates are
                                ' dropped. The value is the long index re-rendered by CStr, so
                                ' "007" is stored as "7".
                                If Not dict.ContainsKey(strFinalID) Then dict.Add(strFinalID, CStr(intLongIndex))
                            End If
                        End If
                    End If
                End If
            End While

        Catch ex As Exception
            ' Any exception throws away the rows gathered so far, so callers get either the full
            ' dictionary or an empty one.
            dict = New Dictionary(Of String, String)
        End Try
        Return dict
    End Function

#End Region 'WalkTable

    ''' <summary>
    ''' Each case matches exactly one power of two. Combined bits or unlisted values fall through
    ''' and return an empty string.
    ''' </summary>
    Private Function DescribeFlags(ByVal lngColorantID As Integer, ByVal lngMaxColorantValue As Integer) As String
        Dim strColorantName As String = ""
        Select Case lngColorantID
            Case 1
                strColorantName = StringTable.GetString(104841)
            Case 2
                strColorantName = StringTable.GetString(104850)
            Case 4
                strColorantName = StringTable.GetString(104865)
            Case 8
                strColorantName = StringTable.GetString(104878)
            Case 16
                ' For 16 and 32, a maximum of 6 or less reuses the names also returned for 128 and
                ' 256 respectively; a larger maximum picks a different name.
                If lngMaxColorantValue <= 6 Then
                    strColorantName = StringTable.GetString(104889)
                Else
                    strColorantName = StringTable.GetString(40601)
                End If
            Case 32
                If lngMaxColorantValue <= 6 Then
                    strColorantName = StringTable.GetString(104908)
                Else
                    strColorantName = StringTable.GetString(104933)
                End If
            Case 64
                strColorantName = StringTable.GetString(104944)
            Case 128
                strColorantName = StringTable.GetString(104889)
            Case 256
                strColorantName = StringTable.GetString(104908)
            Case 512
                strColorantName = StringTable.GetString(104953)
            Case 1024
                strColorantName = StringTable.GetString(104966)
            Case 2048
                strColorantName = StringTable.GetString(104975)
            Case 4096
                strColorantName = StringTable.GetString(104994)
            Case 8192
                strColorantName = StringTable.GetString(105015)
            Case 16384
                strColorantName = StringTable.GetString(105036)
            Case 32768
                strColorantName = StringTable.GetString(105053)
            Case 65536
                strColorantName = StringTable.GetString(105080)
        End Select
        Return strColorantName
    End Function

    ''' <summary>
    ''' Builds the final report string. Fetched values are stored under keys that start with the
    ''' fixed string-table prefix. Derived values are stored under strPrefix, which depends on
    ''' _isExtended.
    ''' </summary>
    Private Function BuildReport(ByVal strHostIP As String, ByVal strReadCommunity As String, ByVal intPort As Integer, ByVal strDeviceKey As String, ByVal blnCalculate As Boolean, ByVal strDeviceType As String) As String
        Dim strResult As String = ""
        Dim bag As New PropertyBag(Of String)
        Dim strPrefix As String = CStr(IIf(_isExtended, StringTable.GetString(82949), StringTable.GetString(20550)))
        Dim intTotal As Integer = 0
        Try
            ' CInt requires every dictionary key to be numeric; otherwise the Catch empties the
            ' whole report.
            For Each kvp As KeyValuePair(Of String, String) In ParseEntries(StringTable.GetString(105093), StringTable.GetString(105178), strHostIP, strReadCommunity, intPort)
                bag.Entry(StringTable.GetString(20550) & GetCounterName(CInt(kvp.Key), strDeviceType)) = kvp.Value
                ' intTotal is the sum of these values, with Val turning non-numeric text into 0;
                ' for example, "12" and "30" give 42. It is compared with the grand total further
                ' down.
                intTotal = CInt(intTotal + Val(kvp.Value))
            Next

            Dim intCount As Integer
            intCount = 0
            For Each kvp As KeyValuePair(Of String, String) In ParseEntries(StringTable.GetString(105263), StringTable.GetString(105350), strHostIP, strReadCommunity, intPort)
                bag.Entry(StringTable.GetString(105437) & GetUnitName(CInt(kvp.Key))) = kvp.Value
                ' CDbl throws on non-numeric text where Val would not, and CInt rounds the running
                ' sum.
                intCount = CInt(intCount + CDbl(kvp.Value))
            Next

            For Each kvp As KeyValuePair(Of String, String) In ParseEntries(StringTable.GetString(105460), StringTable.GetString(105543), strHostIP, strReadCommunity, intPort)
                ' Entries whose value equals the string-table value 4414 are left out of the bag.
                If kvp.Value <> StringTable.GetString(4414) Then
                    bag.Entry(StringTable.GetString(20550) & GetSupplyName(CInt(kvp.Key)).ToUpper) = kvp.Value
                End If
            Next

            ' Written only after the unit loop has finished, so it holds the full count.
            bag.Entry(StringTable.GetString(34013)) = CStr(intCount)

            ' PackedCounts splits one fetched value into named integer counts, and each count is
            ' stored as text.
            Dim section As PackedCounts = New PackedCounts(Parser.Fetch(strHostIP, StringTable.GetString(105626), strReadCommunity, intPort, True, False, False, False, ValueKinds.[Enum].None))
            For Each kvp As KeyValuePair(Of String, Integer) In section.Counts
                bag.Entry(StringTable.GetString(20550) & kvp.Key) = CStr(kvp.Value)
            Next

            ' When no grand total was collected, it is fetched directly. Val turns an unreadable
            ' reply into "0".
            If bag.Entry(StringTable.GetString(19600)) = "" OrElse bag.Entry(StringTable.GetString(19600)) Is Nothing Then
                bag.Entry(StringTable.GetString(19600)) = CStr(Val(Parser.Fetch(strHostIP, StringTable.GetString(17205), strReadCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)))
            End If

            ' These local copies, read before any derivation, drive every calculation below.
            Dim strGrandTotal As String = bag.Entry(StringTable.GetString(19600))
            Dim strRestSum As String = bag.Entry(StringTable.GetString(30900))
            Dim strPartSum As String = bag.Entry(StringTable.GetString(19664))
            Dim strTotal2 As String = bag.Entry(StringTable.GetString(21115))
            Dim strRest2 As String = bag.Entry(StringTable.GetString(83316))
            Dim strPart2 As String = bag.Entry(StringTable.GetString(19631))
            Dim strExtra As String = bag.Entry(StringTable.GetString(105701))
            Dim strTotal3 As String = bag.Entry(StringTable.GetString(21211))
            Dim strRest3 As String = bag.Entry(StringTable.GetString(83248))
            Dim strPart3 As String = bag.Entry(StringTable.GetString(83281))
            Dim strTotal1 As String = bag.Entry(StringTable.GetString(21312))
            Dim strRest1 As String = bag.Entry(StringTable.GetString(33762))
            Dim strPart1 As String = bag.Entry(StringTable.GetString(84796))

            ' When calculating with both total and part present, the remainder is total minus
            ' part; for example, 100 and 30 give "70". Every other case stores Val of the total,
            ' which is "0" when the total is empty, so group 1 always gets an entry.
            If strRest1 = "" Then
                If (blnCalculate AndAlso strTotal1 <> "") And strPart1 <> "" Then
                    strRest1 = CStr(Val(strTotal1) - Val(strPart1))
                    bag.Entry(strPrefix & StringTable.GetString(8494)) = strRest1
                ElseIf Not blnCalculate AndAlso strTotal1 <> "" Then
                    strRest1 = CStr(Val(strTotal1))
                    bag.Entry(strPrefix & StringTable.GetString(8494)) = strRest1
                Else
                    strRest1 = CStr(Val(strTotal1))
                    bag.Entry(strPrefix & StringTable.GetString(8494)) = strRest1
                End If
            End If

            ' Unlike group 1, when calculating without a part, or with no total, nothing is
            ' written and strRest2 stays empty.
            If strRest2 = "" Then
                If (blnCalculate AndAlso strTotal2 <> "") And strPart2 <> "" Then
                    strRest2 = CStr(Val(strTotal2) - Val(strPart2))
                    bag.Entry(strPrefix & StringTable.GetString(13355)) = strRest2
                ElseIf Not blnCalculate Then
                    If strTotal2 <> "" Then
                        strRest2 = CStr(Val(strTotal2))
                        bag.Entry(strPrefix & StringTable.GetString(13355)) = strRest2
                    End If
                End If
            End If

            If strRest3 = "" Then
                If (blnCalculate AndAlso strTotal3 <> "") And strPart3 <> "" Then
                    strRest3 = CStr(Val(strTotal3) - Val(strPart3))
                    bag.Entry(strPrefix & StringTable.GetString(8456)) = strRest3
                ElseIf Not blnCalculate Then
                    If strTotal3 <> "" Then
                        strRest3 = CStr(Val(strTotal3))
                        bag.Entry(strPrefix & StringTable.GetString(8456)) = strRest3
                    End If
                End If
            End If

            ' The sum is derived only when all three remainders are not Nothing. For the matching
            ' device type without calculation, it adds remainders and totals. With calculation it
            ' adds only the third and first remainders, so 5 and 7 give "12". All other device
            ' types add all three remainders.
            If strRestSum = "" Then
                If Not IsNothing(strRest3) AndAlso Not IsNothing(strRest2) AndAlso Not IsNothing(strRest1) Then
                    If strDeviceType.ToUpper.Trim <> StringTable.GetString(67505) Then
                        strRestSum = CStr(Val(strRest3) + Val(strRest2) + Val(strRest1))
                    ElseIf strDeviceType.ToUpper.Trim = StringTable.GetString(67505) AndAlso Not blnCalculate Then
                        strRestSum = CStr(Val(strRest3) + Val(strTotal3) + Val(strRest2) + Val(strTotal2) + Val(strRest1) + Val(strTotal1))
                    ElseIf strDeviceType.ToUpper.Trim = StringTable.GetString(67505) Then
                        If blnCalculate Then
                            strRestSum = CStr(Val(strRest3) + Val(strRest1))
                        End If
                    End If
                    bag.Entry(strPrefix & StringTable.GetString(188)) = strRestSum
                End If
            End If

            ' For the matching device type without calculation, strPartSum stays empty. The empty
            ' entry written below is then skipped by the output loop.
            If strPartSum = "" Then
                If Not IsNothing(strPart3) AndAlso Not IsNothing(strPart2) AndAlso Not IsNothing(strPart1) Then
                    If strDeviceType.ToUpper.Trim <> StringTable.GetString(67505) Then
                        strPartSum = CStr(Val(strPart3) + Val(strPart2) + Val(strPart1))
                    ElseIf strDeviceType.ToUpper.Trim = StringTable.GetString(67505) Then
                        If blnCalculate Then
                            strPartSum = CStr(Val(strPart3) + Val(strPart2) + Val(strExtra) + Val(strTotal2) + Val(strPart1))
                        End If
                    End If
                    bag.Entry(strPrefix & StringTable.GetString(215)) = strPartSum
                End If
            End If

            ' Only the matching device type gets a difference entry: the grand total minus the
            ' summed counter values from the first table; for example, 500 minus 420 gives "80".
            If Not IsNothing(strGrandTotal) Then
                If strDeviceType.ToUpper.Trim = StringTable.GetString(67505) Then
                    Dim strDifference As String = CStr(Val(strGrandTotal) - intTotal)
                    If strDifference <> StringTable.GetString(4414) Then
                        If strDifference <> "" Then
                            bag.Entry(strPrefix & StringTable.GetString(105734)) = strDifference
                        End If
                    End If
                End If
            End If

            ' Each non-empty entry is written as key, separator, value and terminator, in the
            ' bag's enumeration order.
            For Each kvp As KeyValuePair(Of String, String) In bag
                If kvp.Value <> "" Then
                    strResult = strResult & kvp.Key & StringTable.GetString(35317) & kvp.Value & StringTable.GetString(23677)
                End If
            Next
        Catch ex As Exception
            ' Any failure during collection or derivation returns an empty report instead of a
            ' partial one.
            strResult = ""
        End Try
        Return strResult
    End Function

#End Region 'Private Functions

End Class
