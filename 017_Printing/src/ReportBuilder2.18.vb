' Resolves one value from an SNMP agent by matching a requested key against keys read from
' StringTable and running the matching Parser query. Most keys lead to a single walk. One key
' reads a set of key/value pairs instead. Two key groups try a fixed series of walks in order,
' stopping at the first usable result. Any exception produces an empty string.
Partial Public Class ReportBuilder2
    Implements IDisposable

#Region " SNMP Support "

    ''' <summary>
    ''' Get an SNMP value.
    ''' </summary>
    Public Function ResolveValue(ByVal strAddress As String, ByVal strCommunity As String, ByVal intVersion As Integer, ByVal strOID As String) As String
        ' Starts empty, so a key that matches no Case returns an empty string.
        Dim strValue As String = ""
        ' The Catch also covers a Nothing strOID, since calling Trim on it throws.
        Try
            ' Trimming and upper-casing the key lets padded or lower-case input reach the same
            ' Case as its canonical form.
            Select Case strOID.Trim.ToUpper
                Case StringTable.GetString(68199), StringTable.GetString(26844), StringTable.GetString(68587)
                    strValue = Parser.GetSnmpValuesWalk(strAddress, StringTable.GetString(76443), strCommunity, intVersion, False, False, False, False, ValueKinds.[Enum].None)
                Case StringTable.GetString(67512)
                    strValue = Parser.GetSnmpValuesWalk(strAddress, StringTable.GetString(70928), strCommunity, intVersion, False, False, False, False, ValueKinds.[Enum].None)
                Case StringTable.GetString(70861)
                    ' Every pair is visited, so the last non-empty value in enumeration order
                    ' wins, and the result stays empty if all values are empty.
                    For Each kvp As KeyValuePair(Of String, String) In Parser.GetSnmpValues(strAddress, StringTable.GetString(93212), strCommunity, intVersion, True, False)
                        If Not String.IsNullOrEmpty(kvp.Value) Then
                            strValue = kvp.Value
                        End If
                    Next
                ' Up to five walks run in turn, and each later walk runs only while the trimmed
                ' result is blank or equals table string 13140. For example, if the second walk
                ' returns a non-blank, different value, the third to fifth walks are skipped. The
                ' sentinel itself can still be returned if all five walks produce it.
                Case StringTable.GetString(92560), StringTable.GetString(68545)
                    strValue = Parser.GetSnmpValuesWalk(strAddress, StringTable.GetString(93279), strCommunity, intVersion, False, False, False, False, ValueKinds.[Enum].None)
                    If strValue.Trim = "" OrElse strValue.Trim = StringTable.GetString(13140) Then
                        strValue = Parser.GetSnmpValuesWalk(strAddress, StringTable.GetString(93360), strCommunity, intVersion, False, False, False, False, ValueKinds.[Enum].None)
                    End If
                    If strValue.Trim = "" OrElse strValue.Trim = StringTable.GetString(13140) Then
                        strValue = Parser.GetSnmpValuesWalk(strAddress, StringTable.GetString(93439), strCommunity, intVersion, False, False, False, False, ValueKinds.[Enum].None)
                    End If
                    If strValue.Trim = "" OrElse strValue.Trim = StringTable.GetString(13140) Then
                        strValue = Parser.GetSnmpValuesWalk(strAddress, StringTable.GetString(93518), strCommunity, intVersion, False, False, False, False, ValueKinds.[Enum].None)
                    End If
                    If strValue.Trim = "" OrElse strValue.Trim = StringTable.GetString(13140) Then
                        strValue = Parser.GetSnmpValuesWalk(strAddress, StringTable.GetString(93597), strCommunity, intVersion, False, False, False, False, ValueKinds.[Enum].None)
                    End If
                Case StringTable.GetString(70155)
                    strValue = Parser.GetSnmpValuesWalk(strAddress, StringTable.GetString(93674), strCommunity, intVersion, False, False, False, False, ValueKinds.[Enum].None)
                    ' Unlike the chain above, only a blank result triggers the second walk here,
                    ' not the 13140 value.
                    If strValue.Trim = "" Then
                        strValue = Parser.GetSnmpValuesWalk(strAddress, StringTable.GetString(93735), strCommunity, intVersion, False, False, False, False, ValueKinds.[Enum].None)
                    End If
                Case StringTable.GetString(68082)
                    strValue = Parser.GetSnmpValuesWalk(strAddress, StringTable.GetString(93792), strCommunity, intVersion, False, False, False, False, ValueKinds.[Enum].None)
                Case StringTable.GetString(70140)
                    strValue = Parser.GetSnmpValuesWalk(strAddress, StringTable.GetString(93853), strCommunity, intVersion, False, False, False, False, ValueKinds.[Enum].None)
                Case StringTable.GetString(70915)
                    strValue = Parser.GetSnmpValuesWalk(strAddress, StringTable.GetString(93928), strCommunity, intVersion, False, False, False, False, ValueKinds.[Enum].None)
            End Select
        Catch
            ' Discards any value already assigned before the failure.
            strValue = ""
        End Try
        Return strValue
    End Function

#End Region

End Class
