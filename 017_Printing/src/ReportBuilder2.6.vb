' Wraps device queries for a given address so callers get plain strings or integers back. It uses
' a printer client, a parser and a DNS resolver, with every literal key, marker and OID drawn from
' StringTable by id. Most methods catch exceptions and return an empty string, or 0 for the
' integer query. LookupHost and RunTrackedSearch also record a ValueKinds result in the shared
' Statuses collection so later code can tell how each value was obtained.
Partial Public Class ReportBuilder2 : Implements IDisposable


#Region "Public Functions/Subroutines"

    ''' <summary>
    ''' Val reads only the leading numeric part of the page count's text, so "123abc" gives "123".
    ''' Text like "abc" gives 0, and any zero or negative count comes back as "", the same as a
    ''' thrown exception.
    ''' </summary>
    Public Function ExtractNumber(ByVal sIP As String) As String
        Try
            Dim sValue As String = CStr(Val(CStr(_printerClient.GetPageCount(sIP))))

            If Val(sValue) <= 0 Then
                sValue = ""
            End If

            Return sValue
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Passes the serial number through unchanged; only an exception turns it into "".
    ''' </summary>
    Public Function TranslateText(ByVal sIP As String) As String
        Try
            Return _printerClient.GetSerialNumber(sIP)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Device info goes straight into ExtractDelimitedField, and a failure in either call yields
    ''' "".
    ''' </summary>
    Public Function DecodeAndTranslate(ByVal sIP As String) As String
        Try
            Dim macWithColons As String = _printerClient.GetDeviceInfo(sIP)

            Return _printerClient.ExtractDelimitedField(macWithColons)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ValidateInput(ByVal sIP As String) As String
        Try
            Dim macWithColons As String = _printerClient.GetDeviceInfo(sIP)
            Return ""

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The four flags start False and kind starts Undefined; only Query's return value is used
    ''' here.
    ''' </summary>
    Public Function RunSearch(ByVal sIP As String, ByVal sCommunity As String, ByVal iVersion As Integer) As String
        Dim sOid As String = StringTable.GetString(75733)
        Dim found As Boolean = False
        Dim found2 As Boolean = False
        Dim foundnext As Boolean = False
        Dim found2next As Boolean = False
        Dim kind As ValueKinds.[Enum] = ValueKinds.[Enum].Undefined
        Return Parser.Query(sIP, sOid, sCommunity, iVersion, found, found2, foundnext, found2next, kind)
    End Function

    ''' <summary>
    ''' Returns what ExtractAfter gives for the text after the marker, or "" when the marker is
    ''' absent.
    ''' </summary>
    Public Function ExtractFirstSegment(sOID As String) As String
        Try
            If InStr(sOID, StringTable.GetString(75768)) > 0 Then
                Dim searchstring As String = StringTable.GetString(75768)
                Return ExtractAfter(sOID, searchstring)
            Else
                Return ""
            End If

        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ExtractSecondSegment(sOID As String) As String
        Try
            If InStr(sOID, StringTable.GetString(75775)) > 0 Then
                Dim searchstring As String = StringTable.GetString(75775)
                Return ExtractAfter(sOID, searchstring)
            Else
                Return ""
            End If

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' If any of the four markers is present, the result is always the text after the 75782 marker,
    ''' whichever one matched. With no marker the input comes back unchanged, while an exception
    ''' gives "".
    ''' </summary>
    Public Function StripMarkers(sOID As String) As String
        Try
            Dim intBubble As Integer = InStr(sOID, StringTable.GetString(75768))
            Dim intProcom As Integer = InStr(sOID, StringTable.GetString(75782))
            Dim intHP As Integer = InStr(sOID, StringTable.GetString(75791))
            Dim intEpson As Integer = InStr(sOID, StringTable.GetString(75775))

            If intBubble > 0 Or intProcom > 0 Or intHP > 0 Or intEpson > 0 Then
                Dim searchstring As String = StringTable.GetString(75782)
                Return ExtractAfter(sOID, searchstring)
            End If

            Return sOID

        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function LookupHost(ByVal sIP As String, ByVal sCommunity As String, ByVal iVersion As Integer, ByVal sCustomOid As String) As String
        Dim sValue As String = ""
        Dim dictValues As Dictionary(Of String, String)
        Dim kind As ValueKinds.[Enum] = ValueKinds.[Enum].Undefined
        Dim sTryValue As String

        Try
            ' Upper-cased once so both Contains tests below check the upper-case form of the
            ' caller's option text.
            sCustomOid = sCustomOid.ToUpper()
            dictValues = Parser.QueryValues(sIP, StringTable.GetString(75800), sCommunity, iVersion, False, True)

            ' With this option a single fixed key is read, and a missing key throws into the
            ' Catch, leaving sValue "". Otherwise values are scanned for a valid address, and the
            ' 75911 option keeps scanning so the last valid one wins.
            If sCustomOid.Contains(StringTable.GetString(75839)) = True Then
                sValue = Trim(dictValues(StringTable.GetString(75868))).Replace(StringTable.GetString(96), StringTable.GetString(13140))
            Else
                sValue = String.Empty
                For Each keyValue As KeyValuePair(Of String, String) In dictValues
                    sTryValue = Trim(keyValue.Value).Replace(StringTable.GetString(96), StringTable.GetString(13140))
                    If IsValidIpAddress(sTryValue) Then
                        sValue = sTryValue
                        kind = ValueKinds.[Enum].Found
                        If sCustomOid.Contains(StringTable.GetString(75911)) = False Then
                            Exit For
                        End If
                    End If
                Next
            End If

            Dim ipAddress As System.Net.IPAddress = Nothing
            ' Fallback when the query gave nothing usable and sIP parses as a supported address.
            ' Up to two DNS lookups are tried, and kind is reset first so it ends as Found only if
            ' DNS returns a valid address.
            If sValue = StringTable.GetString(75942) OrElse String.IsNullOrEmpty(sValue) Then
                If System.Net.IPAddress.TryParse(sIP, ipAddress) = True AndAlso NetworkHelper.IsSupportedAddress(ipAddress) = True Then
                    kind = ValueKinds.[Enum].Undefined
                    For i As Integer = 1 To 2
                        sTryValue = _dnsResolver.LookupName(sIP, StringTable.GetString(13140))

                        If IsValidIpAddress(sTryValue) Then
                            sValue = sTryValue
                            kind = ValueKinds.[Enum].Found
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are logged rather than rethrown, so the status below is still recorded and
            ' any value found so far is returned.
            _logger.WriteError(StringTable.GetString(75977), ex.Message)
            _logger.WriteTrace(ex.StackTrace)
        End Try

        Statuses.Add(StringTable.GetString(76040), kind)
        Return sValue
    End Function

    Public Function RunTrackedSearch(ByVal sIP As String, ByVal sCommunity As String) As String
        Dim kind As ValueKinds.[Enum]
        ' The OID is the table prefix with sIP appended, and the version is fixed at 50 rather
        ' than taken from the caller. kind is passed so Query can set it before it is recorded.
        Dim result As String = Parser.Query(sIP, StringTable.GetString(76083) & sIP, sCommunity, 50, False, False, False, False, kind)
        Statuses.Add(StringTable.GetString(76126), kind)

        Return result
    End Function

    Public Function ApplyResultRules(ByVal sIP As String, ByVal sCommunity As String, ByVal iVersion As Integer) As String
        Dim slist As String
        Try
            slist = Parser.GetShrinkLeft(sIP, Channel.RawPath, sCommunity, iVersion)

            ' Both substitutions apply only when Channel.Segments contains "40093". The checks run
            ' in sequence, so a value produced by the first is then compared by the second.
            If slist = StringTable.GetString(76169) And Channel.Segments.Contains(CStr(40093)) Then
                slist = StringTable.GetString(70906)
            End If

            If slist = StringTable.GetString(68199) And Channel.Segments.Contains(CStr(40093)) Then
                slist = StringTable.GetString(70915)
            End If
        Catch ex As Exception
            slist = ""
        End Try

        Return slist
    End Function

    Public Function GetIntegerResult(ByVal sIP As String, ByVal sCommunity As String, iVersion As Integer) As Integer
        Try
            Dim sResult As String = Trim(Parser.Query(sIP, StringTable.GetString(76186), sCommunity, iVersion, False, False, False, False, ValueKinds.[Enum].Undefined))
            ' If the parsed text is empty or non-numeric, Val gives 0 and the fallback query runs.
            ' A value of 1 or more is kept as is, and any exception returns 0.
            Dim iValue As Integer = CInt(Val(Parser.ParseCategoryResult(sResult)))

            If iValue < 1 Then
                sResult = Parser.QueryFallback(sIP, sCommunity, iVersion)
                iValue = CInt(Val(Parser.ParseCategoryResult(sResult)))
            End If

            Return iValue
        Catch
            Return 0
        End Try
    End Function

    Public Function RunSearchUpper(ByVal sIP As String, ByVal sCommunity As String, ByVal iVersion As Integer, Optional ByRef reqLevel As Boolean = False) As String
        Try
            ' reqLevel is forwarded as Query's sixth argument. A Nothing result is returned as
            ' Nothing, not "", while any other result is trimmed and upper-cased.
            Dim slist As String = Parser.Query(sIP, StringTable.GetString(70789), sCommunity, iVersion, False, reqLevel, False, False, ValueKinds.[Enum].Undefined)

            If Not IsNothing(slist) Then
                slist = UCase(Trim(slist))
            End If

            Return slist
        Catch
            Return ""
        End Try
    End Function

#End Region
End Class
