' Probes a network device for its status and reads named values from it, keeping found-state per
' value in Statuses. ReadStatus runs a search and, when the reply has a given prefix, lets
' HandlePjlError open a PJL connection and change the scan port. It then decides SNMP support
' through Parser queries, falling back to a formatted search result. ReadPrinterValue dispatches
' on the value name and tries Parser, then _pjlValues entries, then pages fetched by _pageFetcher.
' The constructor must run first, since it builds Parser from the timeout and _pageFetcher from
' the port.
Partial Public Class ReportBuilder2
    Implements IDisposable
    Private _isExtended As Boolean
    Private _port As Integer
    Public Parser As ConfigSource
    Private _pageFetcher As PageFetcher
    Private _printerClient As New PrinterClient2
    Private _dnsResolver As New DnsResolver
    Private _alertSnapshot As AlertSnapshot
    ''' <summary>
    ''' Checked for Nothing before use, so while unset the packet-entry fallback in ReadPrinterValue
    ''' is skipped.
    ''' </summary>
    Private _pjlValues As PacketSender
    Private _isHPSNMPProxy As Boolean = False
    Private _pjlClientSocket As System.Net.Sockets.TcpClient
    ''' <summary>
    ''' ReadPrinterValue sets a key to Found only when the value comes from the timestamp parse or
    ''' the packet entries, not from a page.
    ''' </summary>
    Public Statuses As New Dictionary(Of String, ValueKinds.[Enum])
    Private Shared _logger As New Logger(StringTable.GetString(110524), StringTable.GetString(147))
    Public Channel As PathResolver
    Private _errorLog As New Global.ErrorLog

    Public Sub New(ByVal isExtended As Boolean, ByVal timeout As Integer, ByVal port As Integer)
        _isExtended = isExtended
        _port = port
        _pageFetcher = New PageFetcher(_port)
        Parser = New ConfigSource(timeout)
    End Sub

    Public Property IsHPSNMPProxy() As Boolean
        Get
            Return _isHPSNMPProxy
        End Get
        Set(ByVal value As Boolean)
            _isHPSNMPProxy = value
        End Set
    End Property

    Public Property PjlClient() As System.Net.Sockets.TcpClient
        Get
            Return _pjlClientSocket
        End Get
        Set(ByVal value As System.Net.Sockets.TcpClient)
            _pjlClientSocket = value
        End Set
    End Property

    Public Property Errors() As Global.ErrorLog
        Get
            Return _errorLog
        End Get
        Set(ByVal value As Global.ErrorLog)
            _errorLog = value
        End Set
    End Property

    ''' <summary>
    ''' Both ByRef flags are reset to False before any check, so a Nothing search result reports no
    ''' support; scanPort is changed only inside HandlePjlError.
    ''' </summary>
    Public Sub ReadStatus(ByVal ipAddress As String, ByRef snmpSupported As Boolean, ByRef alternateSupported As Boolean, ByVal community As String, ByVal port As Integer, ByRef scanPort As Integer)
        '----------------------
        'This function tests to see if the current IP address supports SNMP.
        '----------------------
        Dim searchResult As String, deviceText As String
        Dim searchFlag As Boolean

        searchFlag = True
        searchResult = RunSearchUpper(ipAddress, community, port, searchFlag)

        snmpSupported = False
        alternateSupported = False

        If Not IsNothing(searchResult) Then
            ' A matching prefix opens the PJL path but does not end the method; the SNMP checks
            ' below still run.
            If searchResult.StartsWith(StringTable.GetString(68082)) Then
                HandlePjlError(ipAddress, community, port, scanPort)
            End If
            'We check to see if the device supports SNMP.
            deviceText = Parser.GetValue(ipAddress, StringTable.GetString(17205), community, port, False, False, False, False, ValueKinds.[Enum].None)
            deviceText = Trim(deviceText)
            ' With OrElse, the managed-count query runs only when the device text is blank.
            If Len(deviceText) > 0 OrElse Parser.GetValues(ipAddress, StringTable.GetString(68089), community, port, False, False).Count > 0 Then 'SNMP Is supported on the device
                'If the device text is nothing, then the device does not support snmp
                'if any managed counts were returned then device does support snmp
                deviceText = Val(deviceText)
                snmpSupported = True
                alternateSupported = False
            ElseIf IsSafeInput(ipAddress, searchResult) = True Then
                If Trim(FormatEntry(searchResult, ipAddress, community, port)) <> "" Then
                    snmpSupported = True
                    alternateSupported = True
                End If
            End If
        End If
    End Sub

    Private Sub HandlePjlError(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer, ByRef scanPort As Integer)
        '----------------------
        'Check if the device responded in a manner consistent with a PJL device, if so, connect here
        '----------------------
        Dim responseCode As Integer = 0

        ' If the value does not parse, or parses to another code, PjlClient and scanPort stay
        ' unchanged.
        If Integer.TryParse(Parser.GetValue(ipAddress, StringTable.GetString(68136), community, port, False, False, False, False, ValueKinds.[Enum].None), responseCode) Then
            If responseCode = 10772 Then
                PjlClient = _printerClient.OpenConnection(ipAddress.ToString())
                scanPort = 59000
            End If
        End If
    End Sub

    Public Function ReadPrinterValue(ByVal ipAddress As String, ByVal valueName As String, ByVal community As String, ByVal port As Integer) As String
        '----------------------
        'Reads the value specified by the name passed in.
        '----------------------
        Dim result As String = ""
        Dim rawValue As String = ""
        Try
            Dim parts As String()
            Dim part As String
            ' The name is trimmed and upper-cased before it is compared, and a name matching no
            ' case returns "".
            Select Case valueName.Trim().ToUpper()
                Case StringTable.GetString(68199)
                    rawValue = Parser.GetValue(ipAddress, StringTable.GetString(68234), community, port, False, False, False, False, ValueKinds.[Enum].None)
                    ' With more than one dot-separated part, each part is decoded and the results
                    ' are joined, so "a.b" gives Decode("a") & Decode("b"). A single part is used
                    ' raw.
                    parts = rawValue.Split(CChar("."))

                    If parts.Length > 1 Then ' more than 1 element
                        For Each part In parts
                            result = result + Codec.Decode(part)
                        Next part
                    Else
                        result = rawValue
                    End If
                    If result = "" Then
                        Exit Select
                    End If
                    ' After two characters are dropped, Insert at index 8 needs at least 8
                    ' remaining, so the joined text must have at least 10 characters. Shorter text
                    ' throws, and the Catch returns "".
                    result = result.Remove(0, 2)
                    result = result.Insert(8, StringTable.GetString(68303))
                    result = result & StringTable.GetString(68306)

                Case StringTable.GetString(26844)
                    Dim key As String = StringTable.GetString(68309)
                    ' The sources are tried in order: timestamp parse, packet entries, the first
                    ' page, then the legacy page. Each later step runs only while result is still
                    ' empty.
                    Dim entry As ParsedEntry = TimestampParser.ParseTimestamp(Parser.GetValue(ipAddress, StringTable.GetString(68354), community, port, True, True, False, False, ValueKinds.[Enum].None))
                    If entry IsNot Nothing Then
                        result = entry.Value
                        Statuses(key) = ValueKinds.[Enum].Found
                    End If

                    If String.IsNullOrEmpty(result) AndAlso Not _pjlValues Is Nothing Then
                        If _pjlValues.Entries.ContainsKey(key) Then
                            Dim candidate As String = FirstNonEmpty(_pjlValues.Entries(key))
                            If Not String.IsNullOrEmpty(candidate) Then
                                result = candidate
                                Statuses(key) = ValueKinds.[Enum].Found
                            End If
                        End If
                    End If

                    If String.IsNullOrEmpty(result) Then
                        ' The address is built from a table prefix, the IP and a suffix. A blank
                        ' page skips parsing and falls through to the legacy page.
                        Dim page As String = _pageFetcher.DownloadText(StringTable.GetString(8596) & ipAddress & StringTable.GetString(68409))
                        If page.Trim() <> "" Then
                            _pageFetcher.ParseRecords(page, result, Nothing, Nothing)
                        End If
                    End If
                    If Not String.IsNullOrEmpty(result) Then Exit Select
                    Dim legacyPage As String = _pageFetcher.DownloadText(StringTable.GetString(8596) & ipAddress & StringTable.GetString(68516))
                    If legacyPage.Trim() = "" Then Exit Select
                    _pageFetcher.ParseLegacyRecords(legacyPage, result, Nothing, Nothing)

                Case StringTable.GetString(68204), StringTable.GetString(68215)
                    Dim match As String = FindFirstMatch(ipAddress, community, result)
                    result = result.Remove(0, 4)
                    ' Eight characters starting two before the first marker are taken as the time,
                    ' and the same span is cut from result so the rest parses as a date. With the
                    ' marker at index 10 that span is indexes 8 to 15. After the marker is removed
                    ' from the slice, the two characters at positions 4 and 5 are dropped.
                    Dim timePart As String = result.Substring(result.IndexOf(StringTable.GetString(26841)) - 2, 8)
                    timePart = timePart.Replace(StringTable.GetString(26841), "")
                    timePart = timePart.Remove(4, 2)
                    result = result.Remove(result.IndexOf(StringTable.GetString(26841)) - 2, 8)
                    Dim stamp As DateTime = DateTime.Parse(result) 'Gets just the date and time from the string
                    ' Month and day below 10 get a table prefix, so for March 5 each of the two
                    ' digits is written after that prefix, following the four-digit year.
                    result = stamp.Year.ToString() & IIf(stamp.Month < 10, StringTable.GetString(4414) & stamp.Month.ToString(), stamp.Month.ToString()) & IIf(stamp.Day < 10, StringTable.GetString(4414) & stamp.Day.ToString(), stamp.Day.ToString()) & StringTable.GetString(68303) & timePart & StringTable.GetString(68306)
            End Select
        Catch
            ' Any exception in any branch, such as a failed parse or an out-of-range Remove,
            ' yields an empty string rather than propagating.
            result = ""
        End Try

        Return result
    End Function
End Class
