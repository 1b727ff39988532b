' Reads a run of SNMP values with repeated get-next requests under one root OID and builds a
' dictionary from them. Each key is upper-cased text looked up from a numeric code, and each value
' is the fourth delimited field of the reply. ReadEntries drives the walk: for each reply it pulls
' a number out of the second field and hands it to GetErrorText or GetOptionText, chosen by the
' ResultKind argument, and both turn that number into string-table text. Any failure reaches the
' caller as an empty-string key mapped to Nothing rather than as an exception. IsSingleMatch
' stands apart and tests whether a string holds exactly one OID under the 1.3.6.1.4.1 enterprises
' branch or the two other prefixes its pattern allows.
#Region " Imports "

Imports System.Text.RegularExpressions

#End Region

Partial Public Class ReportBuilder2
    Implements IDisposable

#Region " SNMP General Methods "

    ''' <summary>
    ''' Callers can get a filled dictionary, an empty one when the loop exits before any Add, or one
    ''' holding the empty-string key with a Nothing value. iMibFileType defaults to
    ''' ResultKind.Success, so a call without it maps codes through GetErrorText. Any ResultKind
    ''' other than Success or Failure adds nothing for a reply.
    ''' </summary>
    Private Function ReadEntries(ByVal strSnmpId As String, ByVal strCommunityStr As String, ByVal strSnmpIpAddress As String, ByVal iSnmpPort As Integer, Optional ByVal iMibFileType As ResultKind = ResultKind.Success) As Dictionary(Of String, String)

        Dim entries As New Dictionary(Of String, String)
        Dim strSnmpOid As String = ""
        Dim result As String = ""

        Try
            strSnmpOid = strSnmpId

            ' Besides this condition, the loop stops only at the Exit Do statements below or when
            ' something throws into the Catch.
            Do Until strSnmpOid = ""

                ' The split further down reads Parser.result.value, so it relies on this call
                ' having just refreshed that shared state for the current OID.
                result = Parser.SnmpGetNext(strCommunityStr, strSnmpOid, strSnmpIpAddress, iSnmpPort)

                ' Entries already added are kept and the marker is appended; because the loop
                ' exits at once, this path adds the marker at most once.
                If result Is Nothing Then
                    entries.Add("", Nothing)
                    Exit Do
                End If

                ' Keeps the walk inside the requested subtree. Example: root "1.3.6.1.2.1.1" is 13
                ' characters, and current "1.3.6.1.2.1.2.1" begins with "1.3.6.1.2.1.2", so the
                ' loop ends.
                If Left(strSnmpOid, strSnmpId.Length) <> strSnmpId Then
                    Exit Do
                End If

                If strSnmpOid <> "" Then

                    ' Remove snmp variables that do restart counters
                    ' Dont want NHPSetup_1.3.6.1.4.1.1248.15.1.0 = 6152800D5D15184ENHP1.3.6.1.4.1.1248.15.9.1.0 = 0 overwriting NHPSetup_1.3.6.1.4.1.1248.15.1.0
                    If Regex.Matches(strSnmpId, "1.3.6.1.4.1.1248.15.9.1|1.3.6.1.4.1.1248.15.9.2|1.3.6.1.4.1.1248.15.9.3", RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline).Count > 0 Then
                        ' The test above and this split both treat their patterns as regular
                        ' expressions, so each unescaped dot matches any character, not only a
                        ' period. Example: a value of "X1.3.6.1.4.1.1248" splits into "X" and "",
                        ' which takes the exit below without adding an entry.
                        Dim results As String() = Regex.Split(Parser.result.value, "1.3.6.1.4.1.1248")

                        ' No data, don't need a result no just don't add this value
                        If results.Length > 1 AndAlso results(1).Length = 0 Then
                            Exit Do
                        End If
                    End If

                    Dim iType As Integer
                    ' The code comes from the second field of the reply, split on the string-table
                    ' delimiter, with the root ID plus one suffix and one other text removed. If
                    ' what is left is not numeric, CInt throws and the Catch discards every entry
                    ' gathered so far.
                    iType = CInt(GetToken(result, 2, StringTable.GetString(45256)).Replace(strSnmpId & StringTable.GetString(88), "").Replace(StringTable.GetString(91), ""))

                    Select Case iMibFileType
                        Case ResultKind.Success
                            ' Keys are upper-cased, so two texts that differ only in case collide.
                            ' Dictionary.Add throws ArgumentException on any duplicate key, which
                            ' also lands in the Catch and replaces the whole result with the
                            ' failure marker.
                            entries.Add(GetErrorText(iType).ToUpper, GetToken(result, 4, StringTable.GetString(45256)))
                        Case ResultKind.Failure
                            entries.Add(GetOptionText(iType).ToUpper, GetToken(result, 4, StringTable.GetString(45256)))
                    End Select

                End If

            Loop

        Catch
            ' A fresh dictionary means a failure never returns a partial set. The caller sees only
            ' the empty-string key mapped to Nothing, the same marker a Nothing reply adds.
            entries = New Dictionary(Of String, String)
            entries.Add("", Nothing)
        End Try

        Return entries

    End Function

    ''' <summary>
    ''' Maps a numeric code to its string-table text through a fixed table. The codes are sparse,
    ''' for example 36, 37, 51 to 59 and 79 have no case, and every unlisted value falls to Case
    ''' Else.
    ''' </summary>
    Private Function GetErrorText(ByVal iErrorCode As Integer) As String

        Dim strResult As String = ""
        Select Case iErrorCode
            Case 1
                strResult = StringTable.GetString(27476)
            Case 2
                strResult = StringTable.GetString(27452)
            Case 3
                strResult = StringTable.GetString(27465)
            Case 4
                strResult = StringTable.GetString(101573)
            Case 5
                strResult = StringTable.GetString(101584)
            Case 6
                strResult = StringTable.GetString(101607)
            Case 7
                strResult = StringTable.GetString(101640)
            Case 8
                strResult = StringTable.GetString(101677)
            Case 9
                strResult = StringTable.GetString(27495)
            Case 10
                strResult = StringTable.GetString(101712)
            Case 11
                strResult = StringTable.GetString(101729)
            Case 12
                strResult = StringTable.GetString(101740)
            Case 13
                strResult = StringTable.GetString(101751)
            Case 14
                strResult = StringTable.GetString(101762)
            Case 15
                strResult = StringTable.GetString(27506)
            Case 16
                strResult = StringTable.GetString(101773)
            Case 17
                strResult = StringTable.GetString(101786)
            Case 18
                strResult = StringTable.GetString(101799)
            Case 19
                strResult = StringTable.GetString(101824)
            Case 20
                strResult = StringTable.GetString(101835)
            Case 21
                strResult = StringTable.GetString(101842)
            Case 22
                strResult = StringTable.GetString(101847)
            Case 23
                strResult = StringTable.GetString(101852)
            Case 24
                strResult = StringTable.GetString(23394)
            Case 25
                strResult = StringTable.GetString(38331)
            Case 26
                strResult = StringTable.GetString(2075)
            Case 27
                strResult = StringTable.GetString(2070)
            Case 28
                strResult = StringTable.GetString(2065)
            Case 29
                strResult = StringTable.GetString(493)
            Case 30
                strResult = StringTable.GetString(2789)
            Case 31
                strResult = StringTable.GetString(101857)
            Case 32
                strResult = StringTable.GetString(101864)
            Case 33
                strResult = StringTable.GetString(101871)
            Case 34
                strResult = StringTable.GetString(101896)
            Case 35
                strResult = StringTable.GetString(101923)
            Case 38
                strResult = StringTable.GetString(101948)
            Case 39
                strResult = StringTable.GetString(101963)
            Case 40
                strResult = StringTable.GetString(101976)
            Case 41
                strResult = StringTable.GetString(101989)
            Case 42
                strResult = StringTable.GetString(102000)
            Case 43
                strResult = StringTable.GetString(102011)
            Case 44
                strResult = StringTable.GetString(102022)
            Case 45
                strResult = StringTable.GetString(44442)
            Case 46
                strResult = StringTable.GetString(44566)
            Case 47
                strResult = StringTable.GetString(102033)
            Case 48
                strResult = StringTable.GetString(102044)
            Case 49
                strResult = StringTable.GetString(102055)
            Case 50
                strResult = StringTable.GetString(102066)
            Case 60
                strResult = StringTable.GetString(102077)
            Case 61
                strResult = StringTable.GetString(102090)
            Case 62
                strResult = StringTable.GetString(102101)
            Case 63
                strResult = StringTable.GetString(102112)
            Case 64
                strResult = StringTable.GetString(102123)
            Case 65
                strResult = StringTable.GetString(44453)
            Case 66
                strResult = StringTable.GetString(102134)
            Case 67
                strResult = StringTable.GetString(102145)
            Case 68
                strResult = StringTable.GetString(102156)
            Case 69
                strResult = StringTable.GetString(102167)
            Case 70
                strResult = StringTable.GetString(102178)
            Case 71
                strResult = StringTable.GetString(102189)
            Case 72
                strResult = StringTable.GetString(102232)
            Case 73
                strResult = StringTable.GetString(102275)
            Case 74
                strResult = StringTable.GetString(102302)
            Case 75
                strResult = StringTable.GetString(102327)
            Case 76
                strResult = StringTable.GetString(102352)
            Case 77
                strResult = StringTable.GetString(102369)
            Case 78
                strResult = StringTable.GetString(102416)
            Case 80
                strResult = StringTable.GetString(102441)
            Case 81
                strResult = StringTable.GetString(102456)
            Case 82
                strResult = StringTable.GetString(102481)
            Case 83
                strResult = StringTable.GetString(102498)
            Case 89
                strResult = StringTable.GetString(102523)
            Case 90
                strResult = StringTable.GetString(102550)
            Case 91
                strResult = StringTable.GetString(102581)
            Case 92
                strResult = StringTable.GetString(102612)
            Case 93
                strResult = StringTable.GetString(102643)
            Case 100
                strResult = StringTable.GetString(102674)
            Case 101
                strResult = StringTable.GetString(27439)
            Case 102
                strResult = StringTable.GetString(102705)
            Case 108
                strResult = StringTable.GetString(102724)
            Case 109
                strResult = StringTable.GetString(102745)
            Case 110
                strResult = StringTable.GetString(102770)
            Case 111
                strResult = StringTable.GetString(102801)
            Case 112
                strResult = StringTable.GetString(102832)
            Case 113
                strResult = StringTable.GetString(102855)
            Case 114
                strResult = StringTable.GetString(102880)
            Case 118
                strResult = StringTable.GetString(102907)
            Case 119
                strResult = StringTable.GetString(102928)
            Case 120
                strResult = StringTable.GetString(102953)
            Case 121
                strResult = StringTable.GetString(102978)
            Case 122
                strResult = StringTable.GetString(103007)
            Case 123
                strResult = StringTable.GetString(103032)
            Case 124
                strResult = StringTable.GetString(103061)
            Case 125
                strResult = StringTable.GetString(103092)
            Case 126
                strResult = StringTable.GetString(103123)
            Case 257
                strResult = StringTable.GetString(103154)
            Case 258
                strResult = StringTable.GetString(103179)
            Case 273
                strResult = StringTable.GetString(103198)
            Case 280
                strResult = StringTable.GetString(103213)
            Case 281
                strResult = StringTable.GetString(103238)
            Case 282
                strResult = StringTable.GetString(103263)
            Case 300
                strResult = StringTable.GetString(103288)
            Case 301
                strResult = StringTable.GetString(103303)
            Case 302
                strResult = StringTable.GetString(103316)
            Case 32764
                strResult = StringTable.GetString(103337)
            Case 32765
                strResult = StringTable.GetString(103364)
            Case 32766
                strResult = StringTable.GetString(103379)
            Case 32767
                strResult = StringTable.GetString(26984)
            Case 65234
                strResult = StringTable.GetString(103400)
            Case 65235
                strResult = StringTable.GetString(103423)
            Case 65254
                strResult = StringTable.GetString(103438)
            Case 65255
                strResult = StringTable.GetString(103465)
            Case 65278
                strResult = StringTable.GetString(103492)
            Case 65490
                strResult = StringTable.GetString(103513)
            Case 65491
                strResult = StringTable.GetString(103526)
            Case 65509
                strResult = StringTable.GetString(103539)
            Case 65510
                strResult = StringTable.GetString(103564)
            Case 65511
                strResult = StringTable.GetString(103589)
            Case 65521
                strResult = StringTable.GetString(103614)
            Case 65530
                strResult = StringTable.GetString(103635)
            Case 65534
                strResult = StringTable.GetString(103650)

            Case Else
                ' Unlisted codes still give distinct text: code 36 becomes the text for 103669
                ' followed by "36", so ReadEntries keeps two unknown codes as separate keys.
                strResult = StringTable.GetString(103669) & iErrorCode

        End Select

        Return strResult

    End Function

    ''' <summary>
    ''' Used by ReadEntries for the Failure kind; only 0 and 1 have their own texts.
    ''' </summary>
    Private Function GetOptionText(ByVal iOption As Integer) As String

        Dim strResult As String = ""
        Select Case iOption
            Case 0
                strResult = StringTable.GetString(9128)
            Case 1
                strResult = StringTable.GetString(103678)

            Case Else
                ' Any other value, such as 5, becomes the text for 444 followed by "5", so
                ' different values stay distinct keys.
                strResult = StringTable.GetString(444) & iOption

        End Select

        Return strResult

    End Function

    ''' <summary>
    ''' Returns True only when the pattern finds exactly one OID in strOid. Zero matches, two or
    ''' more, or an exception all give False.
    ''' </summary>
    Private Function IsSingleMatch(ByVal strOid As String) As Boolean

        Try
            ' After a word boundary the OID must start with 1.3.6.1.4.1, 1.3.0.1.4.1 or 1.6.1.4.1,
            ' then continue with at least two more numeric arcs: the group needs digits and a dot,
            ' and a final digit run must follow. Example: "1.3.6.1.4.1.1248.15.1.0" matches once,
            ' while "1.3.6.1.4.1.5" has only one more arc and does not match.
            Dim expr As New Regex("(((\b(1\.3\.(6|0)\.1\.4\.1))|(\b(1\.6\.1\.4\.1)))\.([\d]+\.)+\d+)", RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
            Dim aMatches As MatchCollection = expr.Matches(strOid)

            ' A Nothing strOid makes Matches throw ArgumentNullException, which the empty Catch
            ' turns into False.
            If aMatches.Count = 1 Then Return True
        Catch
        End Try

        Return False

    End Function

#End Region

End Class
