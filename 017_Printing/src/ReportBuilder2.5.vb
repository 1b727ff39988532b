' Reads a networked printer's page counters over SNMP-style queries sent through Parser.GetValue,
' and returns them as strings through ByRef parameters. A single method reads the total counter,
' rewrites the given manufacturer through ordered matching rules, and then picks a query set from
' the rewritten manufacturer. Some branches fall back to _pageFetcher.ReadCounters when the query
' gives no colour count. The method then derives the mono count from the total and colour counts
' and blanks every counter that is not positive. Every string it compares against comes from
' StringTable.GetString, and Channel.Description is read as shared state.
Partial Public Class ReportBuilder2

    ''' <summary>
    ''' Fills nine ByRef counter strings for the device at strIP, using strCommunity and intPort for
    ''' every query. Results are blank or numeric strings and are never returned as a value.
    ''' Exceptions are caught here, so callers only ever see blanked counters. strTotal and strMono
    ''' keep whatever they held when the exception occurred.
    ''' </summary>
    Public Sub ReadPrinterCounters(ByVal strIP As String, ByVal strManufacturer As String, ByVal strModel As String, ByVal strColorType As String, ByRef strTotal As String, ByRef strMono As String, ByRef strColor As String, ByRef strMonoPrint As String, ByRef strColorPrint As String, ByRef strMonoCopy As String, ByRef strColorCopy As String, ByRef strFax As String, ByRef strScan As String, ByVal strCommunity As String, ByVal intPort As Integer)
        Try
            Dim IsColor As Boolean
            Dim strValue As String = ""
            Dim strTotalOID As String = ""
            Dim strMonoOID As String = ""
            Dim strColorOID As String = ""
            Dim strMonoCopyOID As String = ""
            Dim strColorCopyOID As String = ""
            Dim strMonoPrintOID As String = ""
            Dim strColorPrintOID As String = ""
            Dim strFaxOID As String = ""
            Dim strAltMono As String = ""
            Dim strAltMonoCopy As String = ""
            Dim strAltMonoPrint As String = ""
            Dim strAltFax As String = ""
            Dim strAltColor As String = ""
            Dim strAltColorCopy As String = ""
            Dim strAltColorPrint As String = ""
            ' Used only as the timeout for the _pageFetcher fallback; the Parser queries get no
            ' timeout from here.
            Dim lngTimeout As Long = 10000

            ' Colour handling depends only on an exact match against one string-table entry after
            ' trimming and upper-casing. Any other text, including an empty string, makes the
            ' device mono.
            If UCase(Trim(strColorType)) = StringTable.GetString(12861) Then
                IsColor = True
            Else
                IsColor = False
            End If

            ' Clearing the outputs first means values left by the caller cannot leak through paths
            ' that skip assignment, such as the early Return.
            strTotal = ""
            strMono = ""
            strColor = ""
            strMonoPrint = ""
            strColorPrint = ""
            strMonoCopy = ""
            strColorCopy = ""
            strFax = ""
            strScan = ""

            ' The total is read for every manufacturer before branching. Branches below replace it
            ' only when their own reading is positive, so this value is the default.
            strTotal = Trim(Parser.GetValue(strIP, StringTable.GetString(17205), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None))

            ' These rules rewrite the ByVal manufacturer from model substrings, so the caller's
            ' copy is unchanged. They run in order and each sees earlier rewrites. For example,
            ' the rule at 65 can only fire after 62 has set its manufacturer. Comparisons here are
            ' case-sensitive, while the Select below upper-cases.
            If strManufacturer = StringTable.GetString(68199) And (strModel.ToUpper().IndexOf(StringTable.GetString(72650)) >= 0 Or strManufacturer.ToUpper().IndexOf(StringTable.GetString(72650)) >= 0) Then
                strManufacturer = StringTable.GetString(72650)
            End If
            If strManufacturer = StringTable.GetString(68204) And strModel.ToUpper().IndexOf(StringTable.GetString(73101)) >= 0 Then
                strManufacturer = StringTable.GetString(73101)
            End If
            If strManufacturer = StringTable.GetString(70861) And strModel.ToUpper().IndexOf(StringTable.GetString(26844)) >= 0 Then
                strManufacturer = StringTable.GetString(26844)
            End If
            If strManufacturer.Trim().ToUpper() = StringTable.GetString(68545) Then
                If strModel.Trim().ToUpper().StartsWith(StringTable.GetString(69995)) Then
                    strManufacturer = StringTable.GetString(73110)
                End If
            End If
            If strManufacturer.Trim().ToUpper() = StringTable.GetString(68545) Then
                If strModel.Trim().ToUpper().StartsWith(StringTable.GetString(69995)) Then
                    strManufacturer = StringTable.GetString(73110)
                End If
            End If
            ' This rule depends on Channel.Description, not on the parameters, so the same
            ' arguments can take different branches depending on that shared state.
            If Channel.Description.Contains(StringTable.GetString(73123)) Then
                strManufacturer = StringTable.GetString(68082)
            End If
            If strManufacturer = StringTable.GetString(68082) And strModel.ToUpper().Contains(StringTable.GetString(69995)) Then
                strManufacturer = StringTable.GetString(69995)
            End If
            ' Models listed in the ExceptionLists members are moved onto the manufacturer value
            ' that falls into the first Case group, which blanks all counters.
            If strManufacturer = StringTable.GetString(70140) And ExceptionLists.ToshibaExceptions.Contains(strModel.Trim()) Then
                strManufacturer = StringTable.GetString(70155)
            End If
            If strManufacturer = StringTable.GetString(70861) And ExceptionLists.RicohExceptions.Contains(strModel.Trim()) Then
                strManufacturer = StringTable.GetString(70155)
            End If

            ' Matching uses the upper-cased, trimmed manufacturer. A value missing from every
            ' Case, including an empty string, goes to Case Else.
            Select Case strManufacturer.ToUpper().Trim()
                ' For this group everything is blanked. Since strTotal is now empty, the
                ' derivation below gives strMono as empty for mono devices, and also for colour
                ' devices because Val("") is 0. All nine outputs therefore end empty.
                Case StringTable.GetString(68199), StringTable.GetString(72650), StringTable.GetString(68587), StringTable.GetString(69995), StringTable.GetString(70861), StringTable.GetString(70155), StringTable.GetString(68545), StringTable.GetString(68082), StringTable.GetString(67512), StringTable.GetString(70170), StringTable.GetString(70140), StringTable.GetString(26844), StringTable.GetString(73132), StringTable.GetString(43287)
                    strTotal = ""
                    strMono = ""
                    strColor = ""
                    strMonoPrint = ""
                    strColorPrint = ""
                    strMonoCopy = ""
                    strColorCopy = ""
                    strFax = ""
                    strScan = ""

                Case StringTable.GetString(73110)
                    ' Returning here skips the derivation and blanking steps, so strTotal keeps
                    ' its raw reading from 41, untrimmed of non-positive values, and the others
                    ' stay empty.
                    Return

                Case StringTable.GetString(68204), StringTable.GetString(68215)
                    ' InStr is 1-based, so a result above zero means the model contains the entry.
                    If InStr(strModel.ToUpper(), StringTable.GetString(73139)) > 0 Then
                        strValue = Parser.GetValue(strIP, StringTable.GetString(73162), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        ' Val reads a leading number and gives 0 for empty or non-numeric text, so
                        ' only a positive reading replaces the total from 41.
                        If Val(strValue) > 0 Then
                            strTotal = strValue
                        End If
                        strMono = Parser.GetValue(strIP, StringTable.GetString(73235), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        If Val(strMono) <= 0 Then
                            ' A non-positive mono or colour reading is replaced by a fixed
                            ' string-table entry. For colour devices the derivation after the
                            ' Select later overwrites strMono anyway.
                            strMono = StringTable.GetString(4414)
                        End If
                        strColor = Parser.GetValue(strIP, StringTable.GetString(73310), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        If Val(strColor) <= 0 Then
                            strColor = StringTable.GetString(4414)
                        End If
                    ElseIf strModel.ToUpper().Contains(StringTable.GetString(73385)) Then
                        strValue = Parser.GetValue(strIP, StringTable.GetString(73412), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        If Val(strValue) > 0 Then
                            strTotal = strValue
                        End If
                        strMono = Parser.GetValue(strIP, StringTable.GetString(73489), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        If Val(strMono) <= 0 Then
                            strMono = StringTable.GetString(4414)
                        End If
                        strColor = Parser.GetValue(strIP, StringTable.GetString(73566), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        If Val(strColor) <= 0 Then
                            strColor = StringTable.GetString(4414)
                        End If
                    Else
                        ' The OID variables passed here are then appended to one common prefix
                        ' entry to build each query below. If they are still empty, each query is
                        ' the prefix alone.
                        ExtractFields(strIP, strTotalOID, strMonoOID, strColorOID, strMonoCopyOID, strColorCopyOID, strMonoPrintOID, strColorPrintOID, strFaxOID, strCommunity, intPort)
                        strValue = Parser.GetValue(strIP, StringTable.GetString(73643) & strTotalOID, strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        If Val(strValue) > 0 Then
                            strTotal = strValue
                        End If
                        strMono = Parser.GetValue(strIP, StringTable.GetString(73643) & strMonoOID, strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        strMonoCopy = Parser.GetValue(strIP, StringTable.GetString(73643) & strMonoCopyOID, strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        strMonoPrint = Parser.GetValue(strIP, StringTable.GetString(73643) & strMonoPrintOID, strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        strFax = Parser.GetValue(strIP, StringTable.GetString(73643) & strFaxOID, strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        ' Colour queries run only for colour devices, so on mono devices the
                        ' colour outputs stay empty.
                        If IsColor Then
                            strColor = Parser.GetValue(strIP, StringTable.GetString(73643) & strColorOID, strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                            strColorCopy = Parser.GetValue(strIP, StringTable.GetString(73643) & strColorCopyOID, strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                            strColorPrint = Parser.GetValue(strIP, StringTable.GetString(73643) & strColorPrintOID, strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        End If
                        _logger.Log(StringTable.GetString(73704), New Object() {strMono, strMonoCopy, strMonoPrint, strFax})
                        _logger.Log(StringTable.GetString(73860), New Object() {strColor, strColorCopy, strColorPrint})
                        _logger.Log(StringTable.GetString(74002), New Object() {strTotal})
                    End If

                    ' When a colour device still has no positive colour count, the counters are
                    ' read through _pageFetcher instead. strValue is reused as the source for the
                    ' alternative total.
                    If IsColor AndAlso Val(strColor) <= 0 Then
                        _logger.Log(StringTable.GetString(74073))
                        _pageFetcher.ReadCounters(strIP, strValue, strAltMono, strAltColor, strAltMonoPrint, strAltColorPrint, strAltMonoCopy, strAltColorCopy, strAltFax, lngTimeout)
                        ' The alternative readings are adopted all together, and only when their
                        ' colour count is positive. A partial result from the fetcher is otherwise
                        ' discarded and the SNMP readings stay.
                        If Val(strAltColor) > 0 Then
                            If Val(strValue) > 0 Then
                                strTotal = strValue
                            End If
                            strMono = strAltMono
                            strColor = strAltColor
                            strMonoPrint = strAltMonoPrint
                            strColorPrint = strAltColorPrint
                            strMonoCopy = strAltMonoCopy
                            strColorCopy = strAltColorCopy
                            strFax = strAltFax
                            _logger.Log(StringTable.GetString(74198), New Object() {strMono, strMonoCopy, strMonoPrint, strFax})
                            _logger.Log(StringTable.GetString(74356), New Object() {strColor, strColorCopy, strColorPrint})
                            _logger.Log(StringTable.GetString(74500), New Object() {strTotal})
                        End If
                    End If

                Case StringTable.GetString(70872)
                    ' Each counter tries up to three queries in turn and keeps the first positive
                    ' one. The last two queries are the same ones used in the second branch above.
                    strMono = Parser.GetValue(strIP, StringTable.GetString(74573), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    If Val(strMono) <= 0 Then
                        strMono = Parser.GetValue(strIP, StringTable.GetString(74636), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    End If
                    If Val(strMono) <= 0 Then
                        strMono = Parser.GetValue(strIP, StringTable.GetString(73489), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    End If
                    strColor = Parser.GetValue(strIP, StringTable.GetString(74703), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    If Val(strColor) <= 0 Then
                        strColor = Parser.GetValue(strIP, StringTable.GetString(74766), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    End If
                    If Val(strColor) <= 0 Then
                        strColor = Parser.GetValue(strIP, StringTable.GetString(73566), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    End If

                Case StringTable.GetString(73101)
                    Dim strTotalValue As String = Parser.GetValue(strIP, StringTable.GetString(73162), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    ' The total is replaced only by a non-empty reading that also differs from the
                    ' string-table entry used as a placeholder above.
                    If strTotalValue <> "" Then
                        If strTotalValue <> StringTable.GetString(4414) Then
                            strTotal = strTotalValue
                        End If
                    End If
                    strMono = Parser.GetValue(strIP, StringTable.GetString(73235), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    strMonoCopy = Parser.GetValue(strIP, StringTable.GetString(74833), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    strMonoPrint = Parser.GetValue(strIP, StringTable.GetString(74906), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    strFax = Parser.GetValue(strIP, StringTable.GetString(74983), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    If IsColor Then
                        strColor = Parser.GetValue(strIP, StringTable.GetString(75058), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        strColorCopy = Parser.GetValue(strIP, StringTable.GetString(73310), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                        strColorPrint = Parser.GetValue(strIP, StringTable.GetString(75133), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    End If

                Case StringTable.GetString(70891)
                    ' Two readings are added with Val, so an empty or non-numeric reply counts as
                    ' 0. For example, "120" and "" give "120".
                    strMonoCopy = CStr(Val(Parser.GetValue(strIP, StringTable.GetString(75212), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)) + Val(Parser.GetValue(strIP, StringTable.GetString(75263), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)))
                    strMonoPrint = Parser.GetValue(strIP, StringTable.GetString(75314), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    strFax = Parser.GetValue(strIP, StringTable.GetString(75365), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)
                    strScan = Parser.GetValue(strIP, StringTable.GetString(75416), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)

                Case StringTable.GetString(70906)
                    ' CInt throws on an empty or non-numeric reply, which sends control to the
                    ' Catch block. Only the counters listed there are blanked at that point.
                    strColorCopy = CStr(CInt(Parser.GetValue(strIP, StringTable.GetString(75465), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)) + CInt(Parser.GetValue(strIP, StringTable.GetString(75532), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)))
                    strMonoCopy = CStr(CInt(Parser.GetValue(strIP, StringTable.GetString(75599), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)) + CInt(Parser.GetValue(strIP, StringTable.GetString(75666), strCommunity, intPort, False, False, False, False, ValueKinds.[Enum].None)))

                ' Unknown manufacturers keep only the total from 41. strMono is derived from it
                ' below, and for colour devices it ends empty because strColor is blank.
                Case Else
                    strColor = ""
                    strMonoPrint = ""
                    strColorPrint = ""
                    strMonoCopy = ""
                    strColorCopy = ""
                    strFax = ""
                    strScan = ""
            End Select

            ' Any mono value read above is overwritten here. For a colour device with total 1000
            ' and colour 300, mono becomes "700". With colour 0 or blank, mono becomes empty. A
            ' mono device gets mono equal to the total.
            If IsColor Then
                If Val(strColor) = 0 Then
                    strMono = ""
                Else
                    strMono = CStr(Val(strTotal) - Val(strColor))
                End If
            Else
                strMono = strTotal
            End If

            ' Val gives 0 for blank text and a negative value for a negative difference, so zero,
            ' negative and unreadable counters all become empty strings. A colour count larger
            ' than the total therefore leaves mono empty.
            If Val(strTotal) <= 0 Then
                strTotal = ""
            End If
            If Val(strMono) <= 0 Then
                strMono = ""
            End If
            If Val(strColor) <= 0 Then
                strColor = ""
            End If
            If Val(strMonoPrint) <= 0 Then
                strMonoPrint = ""
            End If
            If Val(strColorPrint) <= 0 Then
                strColorPrint = ""
            End If
            If Val(strMonoCopy) <= 0 Then
                strMonoCopy = ""
            End If
            If Val(strColorCopy) <= 0 Then
                strColorCopy = ""
            End If
            If Val(strFax) <= 0 Then
                strFax = ""
            End If
            If Val(strScan) <= 0 Then
                strScan = ""
            End If
        Catch ex As Exception
            ' strTotal and strMono are not reset here, so after an exception they hold whatever
            ' they were last given, possibly an unblanked raw reading.
            strColor = ""
            strMonoPrint = ""
            strColorPrint = ""
            strMonoCopy = ""
            strColorCopy = ""
            strFax = ""
            strScan = ""
        End Try

    End Sub

End Class
