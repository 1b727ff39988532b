' Gathers device details over SNMP through the shared Parser and StringTable, turning raw replies
' into plain strings for a report. ResolveByType either parses an extension from a given value or
' runs an agent-specific lookup, and ExtractExtension does the parsing. ValidateFileName trims one
' lookup reply, GetDirectoryLines merges walked entries into one delimited string, and
' ReadNumericValue turns octet bytes into an integer. ReadNumericValue also records the reply's
' type in Statuses. Every method catches its own errors and returns an empty string.
Partial Public Class ReportBuilder2
    Implements IDisposable


#Region "Private Functions"

    Private Function ResolveByType(ByVal strValue As String, ByVal lngAgent As Long, ByVal strIP As String, ByVal strCommunity As String, ByVal intTimeOut As Integer) As String
        ResolveByType = ""
        Try
            ' If the uppercased value contains the marker, the extension is parsed from it and no
            ' SNMP request is sent.
            If strValue.ToUpper.IndexOf(StringTable.GetMsg(68215)) >= 0 Then
                Return ExtractExtension(strValue)
            End If
            ' Agents 23 and 236 share one lookup key. Any agent other than 253, 23 or 236 leaves
            ' the result empty.
            If lngAgent = 253 Then
                ResolveByType = Parser.strSNMPDataLookupString(strIP, StringTable.GetMsg(72720), strCommunity, intTimeOut, False, False, False, False, ValueKinds.[Enum].enNone)
            ElseIf lngAgent = 23 Then
                ResolveByType = Parser.strSNMPDataLookupString(strIP, StringTable.GetMsg(72781), strCommunity, intTimeOut, False, False, False, False, ValueKinds.[Enum].enNone)
            ElseIf lngAgent = 236 Then
                ResolveByType = Parser.strSNMPDataLookupString(strIP, StringTable.GetMsg(72781), strCommunity, intTimeOut, False, False, False, False, ValueKinds.[Enum].enNone)
            End If
        Catch
            ResolveByType = ""
        End Try

    End Function

    Private Function ValidateFileName(ByVal strIP As String, ByVal strCommunity As String, ByVal intTimeOut As Integer) As String
        Dim strResult As String = ""
        Try
            strResult = Parser.strSNMPDataLookupString(strIP, StringTable.GetMsg(72842), strCommunity, intTimeOut, False, False, False, False, ValueKinds.[Enum].enNone)
            ' Stops at the first character with code 47 or less, or 91 or more. For "AB7 x" the
            ' space (32) at index 3 is found, and the string is cut by passing it, 1 and that
            ' character to GetToken. Digits, capitals and codes 58 to 64 never stop the scan.
            For k As Integer = 0 To strResult.Length - 1

                If (Asc(strResult(k)) <= 47) Or (Asc(strResult(k)) >= 91) Then
                    strResult = GetToken(strResult, 1, CStr(strResult(k)))
                    Exit For
                End If
            Next
        Catch
            strResult = ""
        End Try
        Return strResult

    End Function

    Private Function ExtractExtension(ByVal strValue As String) As String
        Dim IntPos As Integer
        ExtractExtension = ""
        Try
            strValue = strValue.Trim
            ' A marker at index 0, or no marker (-1), fails the test below, so the result stays
            ' empty. For a trimmed 10-character value with the marker at index 4, characters 5 to
            ' 9 are returned, trimmed and uppercased.
            IntPos = strValue.LastIndexOf(StringTable.GetMsg(72915))
            If IntPos > 0 Then
                IntPos = IntPos + 1
                ExtractExtension = strValue.Substring(IntPos, strValue.Length - IntPos)
                ExtractExtension = ExtractExtension.Trim.ToUpper
            End If
        Catch
            ExtractExtension = ""
        End Try
    End Function

#End Region

    Public Function GetDirectoryLines(ByVal strIP As String, ByVal strVendor As String, ByVal strCommunity As String, ByVal intTimeOut As Integer) As String
        Dim strResult As String = ""
        Try
            Dim objItems As New EntryDictionary(Of String, String)(Parser.SnmpWalk(strIP, StringTable.GetMsg(72918), strCommunity, intTimeOut, False, False))
            ' Vendor fallbacks run only when the first walk returns nothing. An unmatched vendor
            ' leaves the dictionary empty.
            If objItems Is Nothing OrElse DirectCast(objItems, Dictionary(Of String, String)).Count = 0 Then
                objItems = New EntryDictionary(Of String, String)
                Select Case strVendor.ToUpper
                    Case StringTable.GetMsg(70861)
                        objItems.AddRange(Parser.SnmpWalk(strIP, StringTable.GetMsg(72969), strCommunity, intTimeOut, False, False))
                        ' Entries are changed while looping over a copy, because changing a
                        ' Dictionary during its own enumeration throws.
                        Dim objCopy As New Dictionary(Of String, String)(objItems)
                        For Each objPair As KeyValuePair(Of String, String) In objCopy
                            If objPair.Value.Contains(StringTable.GetMsg(73016)) Then
                                DirectCast(objItems, Dictionary(Of String, String))(objPair.Key) = objPair.Value.Remove(objPair.Value.IndexOf(StringTable.GetMsg(73016))).Trim
                            End If
                        Next
                    Case StringTable.GetMsg(70170)
                        objItems.AddRange(New NumberedEntriesCollector(strIP, intTimeOut, strCommunity, Parser).Cache)
                End Select
            End If
            If objItems IsNot Nothing Then
                If DirectCast(objItems, Dictionary(Of String, String)).Count > 0 Then
                    For Each objPair As KeyValuePair(Of String, String) In DirectCast(objItems, Dictionary(Of String, String))
                        If Not String.IsNullOrEmpty(objPair.Value.Trim) Then
                            ' Both markers are stripped from each value before the delimiter is
                            ' appended, so values cannot add extra separators. Blank values are
                            ' skipped.
                            strResult = strResult & objPair.Value.Replace(StringTable.GetMsg(23677), "").Replace(StringTable.GetMsg(72915), "") & StringTable.GetMsg(23677)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            strResult = ""
        End Try
        ' Removes any trailing ';' characters left after the last entry.
        Return strResult.TrimEnd(";"c)
    End Function

    Public Function ReadNumericValue(ByVal strByteOrder As String, ByVal strCommunity As String) As String
        ReadNumericValue = ""
        Try
            Dim objWalkItems As ResultItem
            'read SNMP bytes
            objWalkItems = Parser.objSnmpGetBytes(StringTable.GetMsg(73019), strCommunity)
            Dim lngInteger As Long = 0
            Dim bytValues As Byte() = objWalkItems.bytSnmpBytes

            ' Any reply that is not an octet string leaves the result at "0", but its type is
            ' still recorded below.
            If objWalkItems.enSnmpTypeAs = ValueKinds.[Enum].enOctetString Then
                If Not bytValues Is Nothing Then
                    If bytValues.Length > 0 Then
                        If strByteOrder.Trim.ToUpper = StringTable.GetMsg(70915) Then
                            Array.Reverse(bytValues)
                        End If
                        For k As Integer = 0 To bytValues.Length - 1
                            ' The byte at index k is weighted by 256^k, so {1, 2} gives 1 + 2*256
                            ' = 513. When the order matches the message, the bytes are reversed
                            ' first, making the first byte the most significant.
                            lngInteger += bytValues(k) * (256 ^ k)
                        Next
                    End If
                End If
            End If
            Statuses.Add(StringTable.GetMsg(73068), objWalkItems.enSnmpTypeAs)
            ReadNumericValue = CStr(lngInteger)
        Catch ex As Exception
            ' On failure the status records an error, so callers can tell a failed read from a
            ' genuine empty value.
            Statuses.Add(StringTable.GetMsg(73068), ValueKinds.[Enum].enError)
            ReadNumericValue = ""
        End Try
    End Function

End Class
