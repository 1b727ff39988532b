' Scans a list of network printer addresses and turns each device's answers into a flat ScanResult
' record and a keyed dictionary of CacheEntry values. Scan_IP does the per-address work: it
' connects, finds a working SNMP community, then reads identity, counters, supplies, errors and
' firmware through ReportBuilder2, or uses PJL when the device answers only that way. StartScan
' fans the address list out over worker threads, and each worker calls Scan_IP, then
' CreateScanDict, then raises the add-item events. The choice between the thread-pool path and the
' BackgroundWorker path is made by _DCA4. Both paths share _blnStopScan for stopping and
' _IPAddress for the work list.
Imports Printing
Imports System.Net
Imports System.Threading
Imports System.ComponentModel

Namespace Global.DalmeBex.DCA.ScanEngine.Network
    ''' <summary>
    ''' Callers construct it with the full settings, call StartScan, and receive results through the
    ''' events. StopScan or Dispose ends the work early. All events are raised from worker or
    ''' background threads rather than from the caller's thread, except where a BackgroundWorker's
    ''' completed handler runs.
    ''' </summary>
    Public Class cls_ScanController
        Implements IDisposable

        ''' <summary>
        ''' One logger is shared by every instance of the controller and by all of its worker
        ''' threads.
        ''' </summary>
        Private Shared Log As New Logger("PrinterDCA.Service", "_Default")

#Region "Properties"
        ''' <summary>
        ''' Raised at the end of Initialize on the background thread, by StopScan, and by the last
        ''' DCA3 completion handler that finds no active workers left.
        ''' </summary>
        Public Event ScanComplete As ScanCompleteHandler
        ''' <summary>
        ''' Raised only by Thread_DoWork, on a pool thread, just before that address is scanned.
        ''' </summary>
        Public Event Scan_ItemStarted As ItemStartedHandler
        ''' <summary>
        ''' Receives the finished ScanResult together with the current _ReturnIndex, and is skipped
        ''' once a stop has been requested.
        ''' </summary>
        Public Event Scan_AddItem As AddItemHandler ' Used to add items to the parent datagrid
        ''' <summary>
        ''' Receives the dictionary built by CreateScanDict; only the pool-based worker raises it.
        ''' </summary>
        Public Event Scan_AddItem_Dict As AddItemDictHandler
        ''' <summary>
        ''' Thread_DoWork raises this with a message, the parsed address and the time since the
        ''' worker started. The DCA3 completion handler passes Nothing for both the address and the
        ''' elapsed time.
        ''' </summary>
        Public Event ProgressChanged As ProgressChangedHandler

        ' Thread Increments
        Private disposedValue As Boolean = False    ' To detect redundant calls
        ''' <summary>
        ''' Opaque index set through SetGridIndex and handed unchanged to every Scan_AddItem
        ''' handler; it stays -1 until a caller sets it.
        ''' </summary>
        Private _ReturnIndex As Integer = -1

        ''' <summary>
        ''' Highest worker slot index, one less than the requested thread count, so slots run from 0
        ''' to _MaxThreads inclusive.
        ''' </summary>
        Private _MaxThreads As Integer
        ''' <summary>
        ''' Read by every worker thread before and after each scan; setting it does not interrupt a
        ''' Scan_IP call already running.
        ''' </summary>
        Private _blnStopScan As Boolean = False ' Used to stop Scan
        ''' <summary>
        ''' Work list of address strings, kept by reference from the constructor; each entry must
        ''' parse as an IPAddress or its worker skips it.
        ''' </summary>
        Private _IPAddress() As String ' Array of target IP Addresses
        ''' <summary>
        ''' Per-query timeout for the reads after discovery. It is one field shared by all
        ''' concurrent Scan_IP calls, and those calls can change it.
        ''' </summary>
        Private _WaitTime As Integer
        ''' <summary>
        ''' Timeout used for the discovery and status probes, taken from the caller's wait time.
        ''' </summary>
        Private _DiscoverWaitTime As Integer
        ''' <summary>
        ''' Retry count applied to the parser once a community has been found.
        ''' </summary>
        Private _SNMPRetries As Integer
        ''' <summary>
        ''' Retry count given to ReportBuilder2 when it is created, used during discovery.
        ''' </summary>
        Private _DiscoverSNMPRetries As Integer
        ''' <summary>
        ''' In the DCA3 path this holds the highest address index handed out so far; it is advanced
        ''' only through Interlocked.
        ''' </summary>
        Private _IPAddress_Index As Integer = 0 ' IP Increment to insure that the same address is not used more than once.
        ''' <summary>
        ''' Community strings tried in array order until one lets ReadStatus find the device.
        ''' </summary>
        Private _SNMPCommunity As String()
        ''' <summary>
        ''' When set, PJL-only devices are asked for total count, serial and display text; otherwise
        ''' those fields are left empty.
        ''' </summary>
        Private _UsePJL As Boolean
        Private _MaskPhoneNum As Boolean
        ''' <summary>
        ''' Passed to ReportBuilder2, used as the connect timeout and as both PJL timeouts, and used
        ''' as the sleep after the PJL command.
        ''' </summary>
        Private _HTTPTimeout As Integer
        ''' <summary>
        ''' The SNMPv3 settings below are passed only to the quick connection check in Scan_IP.
        ''' </summary>
        Private _SNMP3Enabled As Boolean
        Private _SNMP3Context As String
        Private _SNMP3Authentication As Boolean
        Private _SNMP3Hash As String
        Private _SNMP3Privacy As Boolean
        Private _SNMP3Encryption As String
        Private _SNMP3User As String
        Private _SNMP3UserPassword As String
        Private _SNMP3EncryptionPassword As String
        Private sDeviceDescrExceptions() As String = {"AP3800", "LANIER 2138"}
        ''' <summary>
        ''' Selects the pool-based scan path when True and the BackgroundWorker path when False; it
        ''' is also passed to ReportBuilder2 and StripInvalidChars. No code in this class assigns it
        ''' after its declaration.
        ''' </summary>
        Private _DCA4 As Boolean = True

        ''' <summary>
        ''' Holds one queued item per address. It is locked on itself when Initialize adds to it and
        ''' when StopScan cancels from it.
        ''' </summary>
        Private poolWorkItems As List(Of SmartThreadPool.WorkItem)
        ''' <summary>
        ''' One WorkState per address, in the order queued, so Initialize can wait on each done
        ''' event.
        ''' </summary>
        Private states As List(Of WorkState)

        'Used to change Thread Pool settings
        Private workThMin As Integer, compThMin As Integer
        ''' <summary>
        ''' ThreadPool limits saved at the start of Initialize and restored at its end.
        ''' </summary>
        Private workThMax As Integer, compThMax As Integer

        ''' <summary>
        ''' DCA3 worker slots, one BackgroundWorker per index from 0 to _MaxThreads, reused for
        ''' successive addresses.
        ''' </summary>
        Private _thThreads() As BackgroundWorker
        ''' <summary>
        ''' Count of DCA3 workers currently running an address; when it drops to zero, ScanComplete
        ''' is raised.
        ''' </summary>
        Private _ThreadCount As Integer = 0

        ''' <summary>
        ''' Extra headroom added to the pool maximum, and the number of free worker threads
        ''' Initialize waits for before queuing each address.
        ''' </summary>
        Private Const THREADS_SYSTEM As Integer = 10
#End Region

#Region "Methods"
        ''' <summary>
        ''' Copies the settings into fields. The thread count is checked only after every field is
        ''' assigned, so a bad count throws from the constructor and no object is produced.
        ''' </summary>
        Sub New(ByVal IPAddress() As String, ByVal i_WaitTime As Integer, ByVal i_MaxThreads As Integer, ByVal a_SNMPCommunity() As String, ByVal bln_UsePJL As Boolean, ByVal SNMPRetries As Integer, ByVal MaskPhoneNum As Boolean, ByVal HTTPTimeout As Integer, ByVal SNMP3Enabled As Boolean, ByVal SNMP3Context As String, ByVal SNMP3Authentication As Boolean, ByVal SNMP3Hash As String, ByVal SNMP3Privacy As Boolean, ByVal SNMP3Encryption As String, ByVal SNMP3User As String, ByVal SNMP3UserPassword As String, ByVal SNMP3EncryptionPassword As String)
            ' Initialisation for start-up

            ' Pass variables to Class Variables
            _IPAddress = IPAddress
            ' The caller's wait time governs discovery only; the later per-field reads start from
            ' StatusResolver.DefaultTimeoutMs.
            _DiscoverWaitTime = i_WaitTime
            _WaitTime = StatusResolver.DefaultTimeoutMs

            _DiscoverSNMPRetries = SNMPRetries
            ' Later reads retry once, whatever count the caller passed; the caller's count applies
            ' only while discovering.
            _SNMPRetries = 1

            ' For example, i_MaxThreads = 4 gives _MaxThreads = 3, so DCA3 creates workers 0 to 3
            ' and Initialize sets the pool minimum to 4.
            _MaxThreads = i_MaxThreads - 1

            _SNMPCommunity = a_SNMPCommunity
            _UsePJL = bln_UsePJL
            _MaskPhoneNum = MaskPhoneNum
            _HTTPTimeout = HTTPTimeout
            _SNMP3Enabled = SNMP3Enabled
            _SNMP3Context = SNMP3Context
            _SNMP3Authentication = SNMP3Authentication
            _SNMP3Hash = SNMP3Hash
            _SNMP3Privacy = SNMP3Privacy
            _SNMP3Encryption = SNMP3Encryption
            _SNMP3User = SNMP3User
            _SNMP3UserPassword = SNMP3UserPassword
            _SNMP3EncryptionPassword = SNMP3EncryptionPassword

            ' A count of 0 or less would leave _MaxThreads negative and no worker slots.
            If i_MaxThreads <= 0 Then Throw New Exception("No threads specified.")
        End Sub

        ''' <summary>
        ''' Returns a ScanResult for one address. On failure, or when no community works, only
        ''' IpText is filled. The work runs in a fixed order: a quick connection check, a community
        ''' search, device identification, type-specific timing tweaks, then the SNMP or PJL reads.
        ''' After that come normalization and copying into the result, where each value is passed
        ''' through StripInvalidChars unless nic.HasFeature() is true. ReportBuilder2 keeps state
        ''' between these calls, such as its parser, channel, errors and statuses, so the order of
        ''' the nic calls matters.
        ''' </summary>
        Public Function Scan_IP(ByVal IPAddress As IPAddress) As ScanResult
            ' Grabs the printer information
            Dim PjlOnly As Boolean
            Dim Found As Boolean
            ' A fresh ReportBuilder2 is built for each call and disposed in the Finally block, so
            ' concurrent scans do not share one.
            Dim nic As New ReportBuilder2(_DCA4, _DiscoverSNMPRetries, _HTTPTimeout)
            Dim result As ScanResult
            ' Assigning Nothing to a structure resets every field to its default, so string fields
            ' start as Nothing rather than "".
            result = Nothing
            ' IpText is set first so that even an empty or failed result still names its address.
            result.IpText = IPAddress.ToString

            ' Instance variables for Scan_IP
            Dim ScanTime As DateTime
            Dim i As Integer
            Dim CommunityFound As String = ""
            Dim sSnmpSerialNumber As String = ""
            Dim sDeviceID As String = ""
            Dim sScanTime As String = ""
            Dim sMacAddress As String = ""
            Dim sSubnet As String = ""
            Dim sDeviceDescr As String = ""
            Dim sBaseDeviceDescr As String = ""
            Dim sIsColor As String = ""
            Dim sSerialNumber As String = ""

            Dim sMeterTotal As String = ""
            Dim sMeterTotalMono As String = ""
            Dim sMeterTotalColor As String = ""
            Dim sMeterCopierMono As String = ""
            Dim sMeterCopierColor As String = ""
            Dim sMeterPrintMono As String = ""
            Dim sMeterPrintColor As String = ""
            Dim sMeterFaxMono As String = ""
            Dim sMeterScan As String = ""

            Dim sLCDMessage As String = ""
            Dim sTonerLevel_Black As String = ""
            Dim sTonerLevel_Cyan As String = ""
            Dim sTonerLevel_Magenta As String = ""
            Dim sTonerLevel_Yellow As String = ""
            Dim sTonerCapacity_Black As String = ""
            Dim sTonerCapacity_Cyan As String = ""
            Dim sTonerCapacity_Magenta As String = ""
            Dim sTonerCapacity_Yellow As String = ""

            Dim sLocation As String = ""
            Dim sAssetNumber As String = ""
            Dim sErrorState As String = ""
            Dim sServiceCode As String = ""
            Dim sEntireMiscData As String = ""
            Dim sManufacturer As String = ""
            Dim sModel As String = ""
            Dim sSupplyList As String = ""
            Dim sDeviceInfoList As String = ""
            Dim iDeviceType As Integer
            Dim sDeviceFWList As String = ""

            Try

                ' Checks needed
                ' Needs another to check if wait time is 0 (due to no settings being available at startup)
                If _WaitTime = 0 Then _WaitTime = 50

                ' Uses the discovery wait and the fixed community "public", regardless of
                ' _SNMPCommunity. A Nothing result throws into the Catch below, so the caller gets
                ' a result holding only IpText. Before this, a _WaitTime of 0 is replaced by 50.
                If nic.Parser.CheckQuickConnectionSetup(IPAddress.ToString, _DiscoverWaitTime, _SNMP3Enabled, _SNMP3Context, _SNMP3Authentication, _SNMP3Hash, _SNMP3Privacy, _SNMP3Encryption, _SNMP3User, _SNMP3UserPassword, _SNMP3EncryptionPassword, "public") Is Nothing Then
                    Throw New Exception("Error obtaining requested parameters.")
                End If

                ' Tries each community in order and stops at the first one for which ReadStatus
                ' sets Found. An empty array skips the loop and leaves Found False, and a Nothing
                ' array makes UBound throw into the Catch.
                For i = 0 To UBound(_SNMPCommunity)
                    CommunityFound = _SNMPCommunity(i)
                    nic.ReadStatus(IPAddress.ToString, Found, PjlOnly, CommunityFound, _DiscoverWaitTime, _WaitTime)
                    If Found Then Exit For
                Next

                ' When no community answered, everything below is skipped and the result carries
                ' only IpText.
                If Found Then
                    ' Switches the parser from the discovery retry count to the fixed count for
                    ' all the reads that follow.
                    nic.Parser.SNMP_Retries = _SNMPRetries

                    ' These calls run in order: the device type, then opening the channel, then
                    ' the base description, which FetchPage needs to produce the full description.
                    ' ApplySettings then receives both descriptions.
                    iDeviceType = nic.GetIntegerResult(IPAddress.ToString, CommunityFound, _WaitTime)
                    nic.Open(IPAddress, CommunityFound, _WaitTime)
                    sBaseDeviceDescr = nic.ApplyResultRules(IPAddress.ToString, CommunityFound, _WaitTime)
                    sDeviceDescr = nic.FetchPage(IPAddress.ToString, sBaseDeviceDescr, CommunityFound, _WaitTime)
                    nic.ApplySettings(IPAddress.ToString, CommunityFound, _WaitTime, sBaseDeviceDescr, sDeviceDescr)

                    ' For one specific base description, or for an object id containing both
                    ' number fragments, extra parameters are set and a connection is made with the
                    ' HTTP timeout.
                    If sBaseDeviceDescr.Equals("LEXMARK") OrElse (nic.Channel.ObjectId.Contains("641") AndAlso nic.Channel.ObjectId.Contains("18334")) Then
                        nic.SetParameters(IPAddress.ToString, CommunityFound, _WaitTime)
                        nic.Connect(IPAddress, _HTTPTimeout)
                    End If

                    ' Proxy detection
                    If nic.IsHPSNMPProxy Then
                        ' A device reached through the proxy is marked local; for such devices the
                        ' MAC and subnet reads are skipped, and CreateScanDict reports the type as
                        ' LOCAL.
                        result.IsLocal = True
                    Else
                        result.IsLocal = False
                    End If

                    '(CHECK FOR FAX) This IF Statement ensures that we are not connecting to a fax machine via PJL
                    If KeywordMatcher.MatchesKnownKeyword(sDeviceDescr) OrElse sDeviceDescr.ToUpper.Contains("LEXMARK X342N") OrElse sBaseDeviceDescr.Equals("INTERMEC") Then
                        ' Devices matched here are forced onto the SNMP branch even when
                        ' ReadStatus reported them as PJL-only.
                        PjlOnly = False
                    End If

                    ' Make sure that the device has been initialized before reading statistics
                    If KeywordChecker.IsRestrictedStatement(sDeviceDescr) Then
                        ' Sends a PJL job framed by the Universal Exit Language escape sequence,
                        ' asking for the device ID and a statistics resource, so the device
                        ' prepares its statistics before the SNMP reads.
                        Dim pjlClient As New PrinterClient2()
                        pjlClient.SendCommand(IPAddress, Chr(27) & "%-12345X@PJL INFO ID " & vbCrLf & "@PJL OKIRESOURCEREAD LOCATION=""PrintStatistic:getStatisticInfo""" & vbCrLf & Chr(27) & "%-12345X" & vbCrLf, _HTTPTimeout, _HTTPTimeout)

                        ' Blocks this worker for _HTTPTimeout milliseconds so the device can
                        ' finish the request before it is read.
                        System.Threading.Thread.Sleep(_HTTPTimeout)
                    End If

                    'Jalrovik printers
                    If sBaseDeviceDescr.Trim.ToUpper = "JALROVIK" Then
                        ' These type-specific timeout changes write to the shared _WaitTime field,
                        ' so they persist into later scans, and into concurrent ones, on the same
                        ' controller.
                        _WaitTime = nic.GetTimeout(IPAddress.ToString, CommunityFound, _WaitTime)
                    End If

                    'Samsung Printers
                    If sBaseDeviceDescr.Trim.ToUpper = "SAMSUNG" AndAlso KeywordFilter.ContainsBlockedWord(sDeviceDescr) Then
                        ' For this base description, and only when the description contains a
                        ' blocked word, the shared wait time is passed through ClampToMinimum.
                        _WaitTime = KeywordFilter.ClampToMinimum(_WaitTime)
                    End If

                    'OKI, TOSHIBA
                    If sBaseDeviceDescr.Trim.ToUpper = "OKI" OrElse sBaseDeviceDescr.Trim.ToUpper = "TOSHIBA" Then
                        ' For either of these two base descriptions, the shared wait time is
                        ' adjusted from the full description.
                        _WaitTime = ResultLimiter.ClampRowCount(sDeviceDescr, _WaitTime)
                    End If

                    ' The device ID read here is used later by the PJL description, the misc data,
                    ' and the manufacturer and model lookups.
                    sDeviceID = nic.RunSearchUpper(IPAddress.ToString, CommunityFound, _WaitTime, False)

                    ' For local devices sMacAddress and sSubnet stay "", which CreateScanDict then
                    ' leaves out of the dictionary.
                    If Not result.IsLocal Then
                        ' Pulls the MAC Address and Subnet Mask
                        sMacAddress = nic.LookupHost(IPAddress.ToString, CommunityFound, _WaitTime, sDeviceDescr)
                        sSubnet = nic.RunTrackedSearch(IPAddress.ToString, CommunityFound)
                    End If

                    ' sLocation, sAssetNumber and sSnmpSerialNumber are passed in here for the
                    ' call to fill; this is the only place in the method that can set them.
                    nic.GetLocationAndAsset(IPAddress.ToString, CommunityFound, _WaitTime, sBaseDeviceDescr, sLocation, sAssetNumber, sSnmpSerialNumber)
                    ' sSerialNumber is still empty at this point, so it takes the SNMP serial. The
                    ' SNMP branch may replace it, and the override further down restores the SNMP
                    ' serial if that serial is non-blank.
                    If Trim(sSerialNumber) = "" Then sSerialNumber = sSnmpSerialNumber

                    ' The color classification is computed before the misc data, the counters and
                    ' the supplies because all three receive sIsColor.
                    sDeviceFWList = nic.BuildHeaderBlock(IPAddress.ToString, sBaseDeviceDescr, CommunityFound, sDeviceDescr, _WaitTime)
                    sIsColor = nic.ClassifyResult(IPAddress.ToString, sBaseDeviceDescr, sDeviceDescr, CommunityFound, _WaitTime)
                    sEntireMiscData = nic.RenderReport(IPAddress.ToString, sBaseDeviceDescr, CommunityFound, _WaitTime, sDeviceDescr, sDeviceID, sIsColor)

                    ' PjlOnly comes from ReadStatus, unless it was forced off above.
                    If Not PjlOnly Then
                        ' SNMP RELATED
                        sSerialNumber = nic.ResolveValue(IPAddress.ToString, sBaseDeviceDescr, sDeviceDescr, CommunityFound, _WaitTime)
                        sLCDMessage = nic.GetDirectoryLines(IPAddress.ToString, sBaseDeviceDescr, CommunityFound, _WaitTime)
                        sErrorState = nic.ReadNumericValue(sBaseDeviceDescr, CommunityFound)

                        ' Pulls the Counter Information
                        nic.ReadPrinterCounters(IPAddress.ToString, sBaseDeviceDescr, sDeviceDescr, sIsColor, sMeterTotal, sMeterTotalMono, sMeterTotalColor, sMeterCopierMono, sMeterCopierColor, sMeterPrintMono, sMeterPrintColor, sMeterFaxMono, sMeterScan, CommunityFound, _WaitTime)
                        ' The counter variables are passed to ReadPrinterCounters for it to fill,
                        ' and the device info list is read afterwards.
                        sDeviceInfoList = nic.GetDeviceInfoList(IPAddress.ToString, sBaseDeviceDescr, CommunityFound, _WaitTime)

                        ' Pulls the Printer Supply levels
                        For Each supply As ProgressTracker In nic.LoadEntries(IPAddress.ToString, sBaseDeviceDescr, sDeviceDescr, sIsColor, CommunityFound, _WaitTime, sTonerLevel_Black, sTonerLevel_Cyan, sTonerLevel_Magenta, sTonerLevel_Yellow, sTonerCapacity_Black, sTonerCapacity_Cyan, sTonerCapacity_Magenta, sTonerCapacity_Yellow)
                            ' Each supply becomes one "Name=...;" segment, which CreateScanDict
                            ' later splits on ";" and "=".
                            sSupplyList &= supply.Name & "="
                            If IsNothing(supply.Message) Then
                                ' With no message, a supply becomes percent plus current/total,
                                ' for example 12.5 with 25 and 200 giving "Toner=12.5%(25/200);".
                                ' A Nothing percent gives "Toner=(25/200);". The comma-to-dot
                                ' replace makes the decimal separator a dot even in cultures that
                                ' format 12.5 as "12,5".
                                sSupplyList &= IIf(IsNothing(supply.Percent), "", Format(supply.Percent, "0.0").Replace(",", ".").ToString(New System.Globalization.CultureInfo("en-US")) & "%") & "(" & supply.Current & "/" & supply.Total & ");"
                            Else
                                ' A supply that carries a message reports only that message, with
                                ' no counts in brackets.
                                sSupplyList &= supply.Message & ";"
                            End If
                        Next

                        ' Service codes are read only on the SNMP branch and stay "" for PJL-only
                        ' devices.
                        sServiceCode = nic.GetServiceCodes(IPAddress.ToString, sBaseDeviceDescr, CommunityFound, sDeviceDescr, _WaitTime)
                    Else
                        ' PJL RELATED
                        sDeviceDescr = nic.FormatEntry(sDeviceID, IPAddress.ToString, CommunityFound, _WaitTime)
                        ' On the PJL branch the description is rebuilt from the device ID, and
                        ' color is left blank.
                        sIsColor = ""
                        ' The three PJL reads run only when PJL is enabled; otherwise the total,
                        ' serial, error state and display text are all empty.
                        If _UsePJL Then
                            sMeterTotal = nic.ExtractNumber(IPAddress.ToString)
                            sSerialNumber = nic.TranslateText(IPAddress.ToString)
                            sErrorState = ""
                            sLCDMessage = nic.DecodeAndTranslate(IPAddress.ToString)
                        Else
                            sMeterTotal = ""
                            sSerialNumber = ""
                            sErrorState = ""
                            sLCDMessage = ""
                        End If
                    End If

                    ' In Visual Basic, comparing a string with "= Nothing" is also true for "", so
                    ' this step only turns a Nothing serial into "" before Trim runs.
                    If sSnmpSerialNumber = Nothing Then sSnmpSerialNumber = ""
                    ' A non-blank SNMP serial always wins over the value from the SNMP or PJL
                    ' branch.
                    If sSnmpSerialNumber.Trim.Length > 0 Then sSerialNumber = sSnmpSerialNumber

                    ' The description is cleaned before the manufacturer and model are derived
                    ' from it, so both lookups see the cleaned text.
                    sDeviceDescr = TextFilter.Clean(sDeviceDescr)
                    sManufacturer = nic.ResolveMessage(sDeviceDescr, sBaseDeviceDescr, iDeviceType, sDeviceID)
                    sModel = nic.NormalizeValue(sDeviceDescr, sBaseDeviceDescr, iDeviceType, sDeviceID)

                    ' UTC is used so results from different machines line up. The formatted value
                    ' has the fixed 16-character shape yyyyMMddTHHmmssZ.
                    ScanTime = DateTime.UtcNow
                    ' SCAN TIME - Unique Scan Identifier
                    sScanTime = Format(ScanTime, "yyyy") & Format(ScanTime, "MM") & Format(ScanTime, "dd") & "T" & Format(ScanTime, "HH") & Format(ScanTime, "mm") & Format(ScanTime, "ss") & "Z"

                    ' DCA3 - Handle Parsing of vMiscData
                    If Not _DCA4 Then
                        ' On the non-DCA4 path, values embedded in the misc data replace the
                        ' meters read earlier. inputMeterValue keeps the earlier value when the
                        ' embedded one is empty or "0".
                        dca3GetMeters(sEntireMiscData, sMeterTotal, sMeterTotalMono, sMeterTotalColor, sMeterCopierMono, sMeterCopierColor, sMeterPrintMono, sMeterPrintColor, sMeterFaxMono, sMeterScan)
                        dca3GetToner(sEntireMiscData, sTonerLevel_Black, sTonerCapacity_Black, sTonerLevel_Cyan, sTonerCapacity_Cyan, sTonerLevel_Magenta, sTonerCapacity_Magenta, sTonerLevel_Yellow, sTonerCapacity_Yellow)
                    End If

                    ' HasFeature is checked separately for each of the three groups of fields. In
                    ' each group, either the raw values are copied, or every value goes through
                    ' StripInvalidChars with the same permitted-character list and the _DCA4 flag.
                    If nic.HasFeature() Then
                        result.ScanTime = sScanTime
                        result.IpAddress = IPAddress.ToString
                        result.MacAddress = sMacAddress
                        result.SubnetMask = sSubnet
                        result.DeviceName = sDeviceDescr
                        result.Manufacturer = sManufacturer
                        result.Model = sModel
                        result.IsColor = sIsColor
                        result.SerialNumber = sSerialNumber
                        ' The localized encoding comes straight from nic on both paths and is
                        ' never stripped.
                        result.LocalizedEncoding = nic.GetLanguage()
                        result.LifeCount = sMeterTotal
                        result.LifeCountMono = sMeterTotalMono
                        result.LifeCountColor = sMeterTotalColor
                        result.CopierMono = sMeterCopierMono
                        result.CopierColor = sMeterCopierColor
                        result.PrintMono = sMeterPrintMono
                        result.PrintColor = sMeterPrintColor
                        result.FaxMono = sMeterFaxMono
                        result.ScanCount = sMeterScan
                    Else
                        ' Each field below is filtered independently, so an empty input stays
                        ' empty and is later dropped by AddToDictionary.
                        result.ScanTime = nic.StripInvalidChars(sScanTime, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.IpAddress = nic.StripInvalidChars(IPAddress.ToString, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.MacAddress = nic.StripInvalidChars(sMacAddress, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.SubnetMask = nic.StripInvalidChars(sSubnet, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.DeviceName = nic.StripInvalidChars(sDeviceDescr, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.Manufacturer = nic.StripInvalidChars(sManufacturer, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.Model = nic.StripInvalidChars(sModel, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.IsColor = nic.StripInvalidChars(sIsColor, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.SerialNumber = nic.StripInvalidChars(sSerialNumber, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.LifeCount = nic.StripInvalidChars(sMeterTotal, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.LifeCountMono = nic.StripInvalidChars(sMeterTotalMono, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.LifeCountColor = nic.StripInvalidChars(sMeterTotalColor, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.CopierMono = nic.StripInvalidChars(sMeterCopierMono, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.CopierColor = nic.StripInvalidChars(sMeterCopierColor, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.PrintMono = nic.StripInvalidChars(sMeterPrintMono, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.PrintColor = nic.StripInvalidChars(sMeterPrintColor, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.FaxMono = nic.StripInvalidChars(sMeterFaxMono, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.ScanCount = nic.StripInvalidChars(sMeterScan, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                    End If

                    If _MaskPhoneNum Then
                        ' Masking runs before the display text is copied, so both the raw and the
                        ' stripped paths receive the masked text.
                        sLCDMessage = nic.MaskPhoneNumbers(sLCDMessage)
                    End If

                    If nic.HasFeature() Then
                        result.Lcd = sLCDMessage
                        result.TonerLevelBlack = sTonerLevel_Black
                        result.TonerLevelCyan = sTonerLevel_Cyan
                        result.TonerLevelMagenta = sTonerLevel_Magenta
                        result.TonerLevelYellow = sTonerLevel_Yellow
                        result.TonerCapacityBlack = sTonerCapacity_Black
                        result.TonerCapacityCyan = sTonerCapacity_Cyan
                        result.TonerCapacityMagenta = sTonerCapacity_Magenta
                        result.TonerCapacityYellow = sTonerCapacity_Yellow
                        result.Location = sLocation
                        result.AssetNumber = sAssetNumber
                        result.ErrorState = sErrorState
                    Else
                        result.Lcd = nic.StripInvalidChars(sLCDMessage, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.TonerLevelBlack = nic.StripInvalidChars(sTonerLevel_Black, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.TonerLevelCyan = nic.StripInvalidChars(sTonerLevel_Cyan, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.TonerLevelMagenta = nic.StripInvalidChars(sTonerLevel_Magenta, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.TonerLevelYellow = nic.StripInvalidChars(sTonerLevel_Yellow, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.TonerCapacityBlack = nic.StripInvalidChars(sTonerCapacity_Black, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.TonerCapacityCyan = nic.StripInvalidChars(sTonerCapacity_Cyan, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.TonerCapacityMagenta = nic.StripInvalidChars(sTonerCapacity_Magenta, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.TonerCapacityYellow = nic.StripInvalidChars(sTonerCapacity_Yellow, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.Location = nic.StripInvalidChars(sLocation, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.AssetNumber = nic.StripInvalidChars(sAssetNumber, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.ErrorState = nic.StripInvalidChars(sErrorState, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                    End If

                    If _MaskPhoneNum Then
                        ' Service codes are masked in the same way as the display text, before
                        ' either copy path runs.
                        sServiceCode = nic.MaskPhoneNumbers(sServiceCode)
                    End If

                    If nic.HasFeature() Then
                        result.ServiceCodes = sServiceCode
                        ' The misc, supply, device info and firmware strings are kept as
                        ' ";"-separated "key=value" lists; CreateScanDict expands them into
                        ' separate keys.
                        result.MiscData = sEntireMiscData
                        result.SupplyData = sSupplyList
                        result.DeviceInfoData = sDeviceInfoList
                        result.FirmwareData = sDeviceFWList
                    Else
                        result.ServiceCodes = nic.StripInvalidChars(sServiceCode, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.MiscData = nic.StripInvalidChars(sEntireMiscData, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.SupplyData = nic.StripInvalidChars(sSupplyList, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.DeviceInfoData = nic.StripInvalidChars(sDeviceInfoList, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                        result.FirmwareData = nic.StripInvalidChars(sDeviceFWList, " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", _DCA4)
                    End If

                    ' Errors and State Properties
                    result.Errors = nic.Errors.ErrorList
                    ' Errors and value states are taken from nic as they stand after all the
                    ' reads; CreateScanDict uses ValueStates to tag every entry it adds.
                    result.ValueStates = nic.Statuses
                End If

            Catch ex1 As Exception
                ' Any exception in the scan discards all partial data. The result is reset to
                ' defaults with only IpText restored, so a later CreateScanDict sees a Nothing MAC
                ' address.
                Log.Info("Scan structure is being reset", ex1)
                ' Reset structure - just in case
                result = Nothing
                result.IpText = IPAddress.ToString

            Finally
                ' This runs on every path, including the early throw. It closes any PJL client
                ' that nic opened, then disposes nic.
                If nic.PjlClient IsNot Nothing Then
                    Log.Debug("Closing PJL connection to " & IPAddress.ToString)
                    nic.PjlClient.Close()
                End If
                nic.Dispose()
            End Try

            ' The structure is returned by value, so the caller receives its own copy of the
            ' fields.
            Return result
        End Function

        ''' <summary>
        ''' Resets the address index and the stop flag, then starts the scan. The DCA4 path returns
        ''' at once because Initialize runs on its own background thread. The DCA3 path starts its
        ''' workers directly on the calling thread.
        ''' </summary>
        Public Sub StartScan()
            ' Allows the scan to start
            _IPAddress_Index = 0
            _blnStopScan = False

            If _DCA4 Then
                ' Assigns workers to all existing pools
                Dim InitThread As New Threading.Thread(AddressOf Initialize)
                ' A background thread does not keep the process alive if the application exits
                ' during a scan.
                InitThread.IsBackground = True
                InitThread.Start()
            Else
                DCA3_AssignWorkers()
            End If
        End Sub

        ''' <summary>
        ''' Sets the stop flag that every worker checks before scanning and before raising its
        ''' add-item events. Scans already inside Scan_IP run to completion, but their results are
        ''' no longer raised.
        ''' </summary>
        Public Sub StopScan()
            ' Stops the scan
            _blnStopScan = True
            ' ScanComplete is raised here at once. Initialize raises it again once it stops
            ' waiting for outstanding items, so handlers can see it twice for one scan.
            RaiseEvent ScanComplete()

            If _DCA4 Then
                'Prevents more work items from being enqueued and closes idle threads
                Dim items As List(Of SmartThreadPool.WorkItem) = poolWorkItems
                If Not IsNothing(items) Then
                    ' Taking the same lock that Initialize uses when adding keeps the list from
                    ' changing while it is enumerated here.
                    SyncLock items
                        For Each workItem As SmartThreadPool.WorkItem In items
                            SmartThreadPool.SmartThreadPool.Cancel(workItem, True)
                        Next
                    End SyncLock
                End If
            Else
                ' Asks every DCA3 slot to cancel. The DCA3 worker code checks _blnStopScan, and
                ' DCA3_AssignWorkers skips slots with a pending cancellation.
                For I As Integer = 0 To _MaxThreads
                    _thThreads(I).CancelAsync()
                Next I
            End If
        End Sub

        ''' <summary>
        ''' Despite the name, this is a plain read and write of _ReturnIndex, which is then passed
        ''' to each Scan_AddItem handler.
        ''' </summary>
        Public Property SetGridIndex() As Integer
            Get
                Return _ReturnIndex
            End Get
            Set(Value As Integer)
                _ReturnIndex = Value
            End Set
        End Property

        ''' <summary>
        ''' True from the moment StopScan runs until the next StartScan resets it.
        ''' </summary>
        Public ReadOnly Property IsScanStopped() As Boolean
            Get
                Return _blnStopScan
            End Get
        End Property

#End Region

#Region "Dictionary"

        ''' <summary>
        ''' Adds an entry only for a non-null, non-empty value, so missing fields are left out of
        ''' the dictionary rather than stored as blanks. Dictionary.Add throws on a repeated label,
        ''' and that exception ends CreateScanDict early.
        ''' </summary>
        Private Sub AddToDictionary(ByVal scanStrucItem As String, ByVal dataLabel As String, ByVal scanDictionary As Dictionary(Of String, CacheEntry), ByVal valuestates As Dictionary(Of String, ValueKinds.[Enum]))
            ' Intermediate checking function used for validating and adding items from Scan Structure to the Scan Dictionary
            If Not String.IsNullOrEmpty(scanStrucItem) Then
                scanDictionary.Add(dataLabel, CacheEntry.Create(getValueStateForKey(valuestates, dataLabel), scanStrucItem))
            End If
        End Sub

        ''' <summary>
        ''' Builds the dictionary in a fixed order. First come DEVICEID and the fixed labels, then
        ''' the misc, supply, device info and firmware lists, and ERRORS last. Misc entries
        ''' overwrite any key that already exists. Supply, device info and firmware entries never
        ''' replace an existing key. If anything throws, the entries added up to that point are
        ''' returned.
        ''' </summary>
        Public Function CreateScanDict(ByVal myScanStruc As ScanResult) As Dictionary(Of String, CacheEntry)
            ''' <summary>
            ''' Maps values from a ScanResult into a Dictionary
            ''' </summary>
            ''' <param name="myScanStruc">Takes a ScanResult object containing values for mapping</param>
            ''' <returns>Returns a map with values from the scan</returns>
            ''' <remarks></remarks>

            Log.Info("Starting ScanController.CreateScanDict()")
            Dim myScanDictionary As New Dictionary(Of String, CacheEntry)

            Try

                ' DEVICEID is the MAC address uppercased, with everything except hex digits
                ' removed, so "00:1a:2b" becomes "001A2B". A failed Scan_IP leaves MacAddress as
                ' Nothing, and that gives a NotPresent entry instead.
                If Not IsNothing(myScanStruc.MacAddress) Then
                    myScanDictionary.Add("DEVICEID", CacheEntry.Create(getValueStateForKey(myScanStruc.ValueStates, "DEVICEID"),
                                                            StringHelper.Hex.RemoveAllButHexChars(StringHelper.ToUpperHex(myScanStruc.MacAddress))))
                Else
                    myScanDictionary.Add("DEVICEID", CacheEntry.Create(ValueKinds.[Enum].NotPresent, Nothing))
                End If

                ' SCANTIME, DEVICEINFO_TYPE and DEVICEINFO_IPADDRESS are always added with state
                ' Ok, even when their values are empty.
                myScanDictionary.Add("SCANTIME", CacheEntry.Create(ValueKinds.[Enum].Ok, myScanStruc.ScanTime))
                myScanDictionary.Add("DEVICEINFO_TYPE", CacheEntry.Create(ValueKinds.[Enum].Ok, If(myScanStruc.IsLocal = False, "NETWORK", "LOCAL")))
                myScanDictionary.Add("DEVICEINFO_IPADDRESS", CacheEntry.Create(ValueKinds.[Enum].Ok, myScanStruc.IpAddress))
                ' Only proxy-reached devices get the local-agent entry, with a fixed label as its
                ' value.
                If myScanStruc.IsLocal Then myScanDictionary.Add("DEVICEINFO_LOCALAGENTVERSION", CacheEntry.Create(ValueKinds.[Enum].Ok, "HP SNMP Proxy"))
                AddToDictionary(myScanStruc.MacAddress, "DEVICEINFO_MACADDRESS", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.SubnetMask, "DEVICEINFO_SUBNETMASK", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.DeviceName, "DEVICEINFO_DEVICENAME", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.Manufacturer, "DEVICEINFO_MANUFACTURER", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.Model, "DEVICEINFO_MODEL", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.IsColor, "DEVICEINFO_ISCOLOR", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.SerialNumber, "DEVICEINFO_SERIALNUMBER", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.LocalizedEncoding, "DEVICEINFO_LOCALIZEDENCODING", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.LifeCount, "METER_LIFECOUNT", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.LifeCountMono, "METER_LIFECOUNTMONO", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.LifeCountColor, "METER_LIFECOUNTCOLOR", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.CopierMono, "METER_COPIERMONO", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.CopierColor, "METER_COPIERCOLOR", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.PrintMono, "METER_PRINTMONO", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.PrintColor, "METER_PRINTCOLOR", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.FaxMono, "METER_FAXMONO", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.ScanCount, "METER_SCAN", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.Lcd, "DEVICEINFO_LCD", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.TonerLevelBlack, "SUPPLY_TONERLEVEL_BLACK", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.TonerLevelCyan, "SUPPLY_TONERLEVEL_CYAN", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.TonerLevelMagenta, "SUPPLY_TONERLEVEL_MAGENTA", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.TonerLevelYellow, "SUPPLY_TONERLEVEL_YELLOW", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.TonerCapacityBlack, "SUPPLY_TONERCAPACITY_BLACK", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.TonerCapacityCyan, "SUPPLY_TONERCAPACITY_CYAN", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.TonerCapacityMagenta, "SUPPLY_TONERCAPACITY_MAGENTA", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.TonerCapacityYellow, "SUPPLY_TONERCAPACITY_YELLOW", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.Location, "DEVICEINFO_LOCATION", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.AssetNumber, "DEVICEINFO_ASSETNUMBER", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.ErrorState, "ERROR_ERRORSTATE", myScanDictionary, myScanStruc.ValueStates)
                AddToDictionary(myScanStruc.ServiceCodes, "ERROR_SERVICECODES", myScanDictionary, myScanStruc.ValueStates)

                ' Read the misc data entries, prefixing each key by its category
                If Not IsNothing(myScanStruc.MiscData) Then
                    ' Each "key=value" segment gets a category prefix from getPrefix, so
                    ' "TRAYLEVEL_1=50" becomes DEVICEINFO_TRAYLEVEL_1 with the value "50".
                    ' Segments without "=" are skipped, and only the text between the first and
                    ' second "=" is kept as the value.
                    For Each sTray As String In myScanStruc.MiscData.Split(";")
                        If sTray.Contains("=") Then
                            ' getPrefix receives the whole segment, value included, which works
                            ' because it only tests how the text starts.
                            Dim sTrayKey As String = getPrefix(sTray) & sTray.Split("=")(0)
                            Dim sTrayValue As String = sTray.Split("=")(1)
                            If sTrayValue.Trim <> "" Then
                                If Not myScanDictionary.ContainsKey(sTrayKey) Then
                                    myScanDictionary.Add(sTrayKey, CacheEntry.Create(getValueStateForKey(myScanStruc.ValueStates, sTrayKey), sTrayValue))
                                Else
                                    ' Unlike the lists below, misc data replaces an existing
                                    ' entry. A misc segment "METER_LIFECOUNT=123" gets no prefix
                                    ' and so overwrites the value added from the LifeCount field
                                    ' above.
                                    myScanDictionary(sTrayKey) = CacheEntry.Create(getValueStateForKey(myScanStruc.ValueStates, sTrayKey), sTrayValue)
                                End If
                            End If
                        End If
                    Next
                End If

                If Not IsNothing(myScanStruc.SupplyData) Then
                    ' Supply segments built by Scan_IP, such as "Toner=12.5%(25/200)", become
                    ' SUPPLY_Toner. Blank values are skipped, and the first occurrence of a key
                    ' wins.
                    For Each sSupply As String In myScanStruc.SupplyData.Split(";")
                        If sSupply.Contains("=") Then
                            Dim sSupplyKey As String = "SUPPLY_" & sSupply.Split("=")(0)
                            Dim sSupplyValue As String = sSupply.Split("=")(1)
                            If Not sSupplyValue.Trim = "" Then
                                If Not myScanDictionary.ContainsKey(sSupplyKey) Then
                                    myScanDictionary.Add(sSupplyKey, CacheEntry.Create(getValueStateForKey(myScanStruc.ValueStates, sSupplyKey), sSupplyValue))
                                End If
                            End If
                        End If
                    Next
                End If
                If Not IsNothing(myScanStruc.DeviceInfoData) Then
                    For Each sDeviceInfo As String In myScanStruc.DeviceInfoData.Split(";")
                        If sDeviceInfo.Contains("=") Then
                            Dim sFWKey As String = sDeviceInfo.Split("=")(0)
                            Dim sFWKey_Pfxed As String
                            ' Keys that already carry the DEVICEINFO_ prefix are kept as they are,
                            ' so the prefix is never doubled.
                            If sFWKey Is Nothing OrElse sFWKey.StartsWith("DEVICEINFO_") Then sFWKey_Pfxed = sFWKey Else sFWKey_Pfxed = "DEVICEINFO_" & sFWKey
                            Dim sFWValue As String = sDeviceInfo.Split("=")(1)
                            ' Here only null or empty values are dropped, so a value of spaces is
                            ' kept, unlike in the other lists.
                            If Not String.IsNullOrEmpty(sFWValue) AndAlso Not myScanDictionary.ContainsKey(sFWKey_Pfxed) Then
                                myScanDictionary.Add(sFWKey_Pfxed, CacheEntry.Create(getValueStateForKey(myScanStruc.ValueStates, sFWKey_Pfxed), sFWValue))
                            End If
                        End If
                    Next
                End If


                If Not IsNothing(myScanStruc.FirmwareData) Then
                    For Each sFW As String In myScanStruc.FirmwareData.Split(";")
                        If sFW.Contains("=") Then
                            ' Firmware keys always get the DEVICEINFO_FIRMWARE_ prefix. Blank
                            ' values are skipped and the first occurrence of a key wins.
                            Dim sFWKey As String = "DEVICEINFO_FIRMWARE_" & sFW.Split("=")(0)
                            Dim sFWValue As String = sFW.Split("=")(1)
                            If Not sFWValue.Trim = "" Then
                                If Not myScanDictionary.ContainsKey(sFWKey) Then
                                    myScanDictionary.Add(sFWKey, CacheEntry.Create(getValueStateForKey(myScanStruc.ValueStates, sFWKey), sFWValue))
                                End If
                            End If
                        End If
                    Next
                End If
                ' Added last with Add, so a misc segment that already produced an ERRORS key makes
                ' this throw, and the dictionary is returned without it.
                myScanDictionary.Add("ERRORS", New NetworkErrors(getValueStateForKey(myScanStruc.ValueStates, "ERRORS"), myScanStruc.Errors))

                Log.Info("Finished ScanController.CreateScanDict()")

            Catch ex As Exception
                ' The exception is logged and swallowed, and the partly built dictionary is still
                ' returned and raised to the handlers.
                Log.Warn("Error in ScanController.CreateScanDict()", ex)
            End Try
            Return myScanDictionary
        End Function

#End Region

#Region "Threads"
        ''' <summary>
        ''' Passed to each DCA3 worker and returned through e.Result, so the completion handler
        ''' knows which slot to reuse for the next address.
        ''' </summary>
        Private Structure WorkerArgs
            Dim ThreadIndex As Integer
            Dim IpText As String
        End Structure

        ''' <summary>
        ''' Pairs an address with the event its worker signals when done; Initialize waits on these
        ''' events in queue order.
        ''' </summary>
        Friend Class WorkState
            Public _doneEvent As AutoResetEvent = Nothing
            Public _ipText As String = String.Empty

            Public Sub New(ByVal doneEvent As AutoResetEvent, ByVal ipText As String)
                _doneEvent = doneEvent
                _ipText = ipText

            End Sub
        End Class

        ''' <summary>
        ''' Runs one address on a pool thread: parse, stop check, Scan_IP, CreateScanDict, then the
        ''' add-item events. The done event is set on every exit path through the Finally block, and
        ''' ProgressChanged reports how long the worker ran.
        ''' </summary>
        Private Sub Thread_DoWork(ByVal state As WorkState)
            ' Worker method for assigning ThreadPool
            ' Each one of these tasks must be very un CPU intensive
            Log.Info("Entering dowork")
            Dim startDateTime As DateTime = DateTime.Now
            Log.Info(Now.ToString("O") & " Started Thread ID # " & Thread.CurrentThread.ManagedThreadId)
            Dim currentIPDevice As ScanResult
            Dim nicIP As IPAddress = Nothing

            Try
                Dim myScanDictionary As Dictionary(Of String, CacheEntry)
                Try
                    ' An unparsable address ends this worker. Because the Return sits inside the
                    ' outer Try, the Finally still sets the done event and raises a second
                    ' ProgressChanged, "Scan complete".
                    nicIP = System.Net.IPAddress.Parse(state._ipText)
                    Log.Info("Parsed IP Address")
                Catch
                    Log.Info(Now.ToString("O") & " Thread_DoWork Error: Structure could not be converted")
                    RaiseEvent ProgressChanged("Error parsing IP address", Nothing, DateTime.Now.Subtract(startDateTime))
                    Return
                End Try

                ' -----------Validate the Result Object-----------------------------
                If nicIP Is Nothing Or _blnStopScan = True Then
                    Log.Info("Stopping scan")
                    Log.Info(Now.ToString("O") & " Ended Thread ID # " & Thread.CurrentThread.ManagedThreadId)
                    ' Initialize blocks on this event; setting it here, and again in Finally, is
                    ' harmless because an AutoResetEvent simply stays signaled.
                    state._doneEvent.Set()  'This is critical to release threads or app will freeze
                    ' After this Return the Finally block also runs, so a stopped worker reports
                    ' both "Scan stop requested" and "Scan complete".
                    RaiseEvent ProgressChanged("Scan stop requested", nicIP, DateTime.Now.Subtract(startDateTime))
                    Return
                End If

                Log.Info("Scanning IP")
                ' Start of SCAN
                RaiseEvent Scan_ItemStarted(nicIP)

                'Scan an IP -- will also create a dictionary element if possible
                currentIPDevice = Scan_IP(nicIP)
                myScanDictionary = CreateScanDict(currentIPDevice)
                ' The stop flag is checked again before each of the two events below, so a stop
                ' that arrives during the scan suppresses both.
                Log.Info("Scan Dictionary created, Raising the additem event")

                ' Should the worker stop before adding to the control or grid, it should not be allowed to.
                If _blnStopScan = False Then RaiseEvent Scan_AddItem(currentIPDevice, _ReturnIndex)

                ' If the user has requested that we stop the scan, we don't add this info anymore
                If _blnStopScan = False Then RaiseEvent Scan_AddItem_Dict(myScanDictionary)

            Catch ex As Exception
                Log.Info("General Thread_DoWork Error: " & ex.ToString)
            Finally
                Log.Info("Ended Thread ID # " & Thread.CurrentThread.ManagedThreadId)
                ' Setting the done event in Finally covers exceptions from the scan and from the
                ' event handlers alike.
                state._doneEvent.Set()   'This is critical to release threads or the app will freeze
                RaiseEvent ProgressChanged("Scan complete", nicIP, DateTime.Now.Subtract(startDateTime))
            End Try
        End Sub

        ''' <summary>
        ''' DCA3 worker body, run by a BackgroundWorker. It sets e.Result to the incoming WorkerArgs
        ''' on every exit path so that the completion handler can read ThreadIndex.
        ''' </summary>
        Private Sub DCA3_Thread_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
            ' Handles the work done for a thread in DCA3
            Dim mThread As ScanResult
            Dim nicIP As IPAddress
            Dim tmpResult As New WorkerArgs

            Try
                Try
                    ' A missing or wrong-typed argument, or an unparsable address, returns early
                    ' with whatever WorkerArgs could be read.
                    tmpResult = CType(e.Argument, WorkerArgs)
                    nicIP = System.Net.IPAddress.Parse(tmpResult.IpText)
                Catch
                    Log.Info("Thread_DoWork Error: Structure could not be converted")
                    e.Result = tmpResult
                    Return
                End Try


                ' -----------Validate the Result Object-----------------------------
                If nicIP Is Nothing Or _blnStopScan = True Then
                    ' A stop requested before the scan returns without calling Scan_IP.
                    e.Result = tmpResult
                    Return
                End If

                ' Scan an IP (Writes some handling sub statements to return information during scan)
                mThread = Scan_IP(nicIP)

                ' Should the worker stop before adding to the control or grid, it should not be allowed to.
                If _blnStopScan = False Then
                    ' This handler is raised on the worker thread, not on the thread that started
                    ' the worker.
                    RaiseEvent Scan_AddItem(mThread, _ReturnIndex)
                End If

                e.Result = tmpResult
            Catch ex As Exception
                Log.Info("General Thread_DoWork Error: " & ex.ToString)
                e.Result = tmpResult
            End Try
        End Sub

        ''' <summary>
        ''' Runs after each DCA3 worker finishes. It claims the next address index, decrements the
        ''' active count, and either restarts the same slot with the next address or, when the
        ''' active count reaches zero, raises ScanComplete.
        ''' </summary>
        Private Sub DCA3_Thread_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
            ' Handles assigning the next IP after completion of a thread in DCA3
            Dim tmpResult As New WorkerArgs
            Dim currentIndex As Integer = 0
            Dim currentThread As Integer = -1

            Dim ActiveThreads As Integer = 0
            Try
                ' Uses this syntax Thread-Safely increments the IP Address Index
                currentIndex = Interlocked.Add(_IPAddress_Index, 1)
                ' The finished worker no longer counts as active. The count goes back up below if
                ' this slot gets another address.
                ActiveThreads = Interlocked.Decrement(_ThreadCount)
                RaiseEvent ProgressChanged("DCA3 scan complete", Nothing, Nothing)
                Try
                    ' Attempts to grab the status of the current thread
                    tmpResult = CType(e.Result, WorkerArgs)
                    ' currentThread stays -1 when the result cannot be read.
                    currentThread = tmpResult.ThreadIndex
                Catch ex As Exception
                    Log.Info("Thread_RunWorkerCompleted Error: Structure could not be converted")
                End Try

                ' Sets it up so that no new work is delegated once all IP addresses have been handed out
                ' OR, FORCED CODE STOP
                If currentIndex > _IPAddress.Length - 1 Or _blnStopScan = True Then
                    ' Nothing is restarted here, so the active count stays decremented and the
                    ' last finishing worker brings it to zero.
                    Log.Info("Final threads ending - Thread #" & currentThread.ToString & " complete.")
                Else
                    ' Delegate work to the thread
                    tmpResult.IpText = _IPAddress(currentIndex)
                    ' The count is raised before the restart, so the Finally block below does not
                    ' report completion while this slot still has work.
                    ActiveThreads = Interlocked.Add(_ThreadCount, 1)
                    Try
                        ' RunWorkerAsync throws if the worker is still busy or the slot index is
                        ' invalid; that case is logged and the address is not scanned.
                        _thThreads(currentThread).RunWorkerAsync(tmpResult)
                        Log.Info("Started Worker (" & tmpResult.ThreadIndex.ToString & ") - " & tmpResult.IpText)
                    Catch
                        Log.Info("Thread_RunWorkerCompleted - CRITICAL ERROR: Async Opperation failed on thread #" & CStr(tmpResult.ThreadIndex) & " IP: " & tmpResult.IpText)
                    End Try
                End If
            Catch ex As Exception
                Log.Info("General Thread_RunWorkerCompleted Error: " & ex.ToString)
            Finally

                ' When there is no more work, raise the completed event
                If ActiveThreads <= 0 Then
                    ' Fires once the active count reaches zero or below, whether because the list
                    ' is exhausted or a stop was requested.
                    RaiseEvent ScanComplete()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Runs on the background thread from StartScan. It widens the ThreadPool limits, queues
        ''' one work item per address while waiting for free workers, waits for every done event,
        ''' gives active threads up to two seconds to drain, then restores the limits and raises
        ''' ScanComplete.
        ''' </summary>
        Private Sub Initialize()
            ' Queues every IP address on the pool and waits for all of them to finish
            poolWorkItems = New List(Of SmartThreadPool.WorkItem)
            states = New List(Of WorkState)

            ' The current limits are saved first so that the finally restored values match what
            ' the process had before the scan.
            ThreadPool.GetMinThreads(workThMin, compThMin)
            ThreadPool.GetMaxThreads(workThMax, compThMax)
            ' With i_MaxThreads = 4 this sets the minimum to 4 and the maximum to 14 for both
            ' worker and completion-port threads.
            ThreadPool.SetMinThreads(_MaxThreads + 1, _MaxThreads + 1)
            ThreadPool.SetMaxThreads(_MaxThreads + 1 + THREADS_SYSTEM, _MaxThreads + 1 + THREADS_SYSTEM)

            Dim watch As Stopwatch
            Dim availableWorkers, availablePorts As Integer
            For Each ip As String In _IPAddress
                ' Polls every millisecond until at least THREADS_SYSTEM pool workers are free,
                ' which throttles how fast work is queued.
                Do
                    ThreadPool.GetAvailableThreads(availableWorkers, availablePorts)
                    If availableWorkers >= THREADS_SYSTEM Then Exit Do
                    Thread.Sleep(1)
                Loop
                ' Each address gets its own unsignaled event, which its worker sets when it
                ' finishes.
                Dim workState As New WorkState(New AutoResetEvent(False), ip)
                states.Add(workState)
                ' Queuing happens under the list lock so that StopScan never enumerates the list
                ' while an item is being added.
                SyncLock poolWorkItems
                    poolWorkItems.Add(SmartThreadPool.SmartThreadPool.QueueWorkItem(New WaitCallback(AddressOf Thread_DoWork), workState))
                End SyncLock
                Thread.Sleep(1)
            Next

            ' Blocks until every queued item has signaled, in queue order, or the scan is
            ' stopped. This runs on the background thread started by StartScan, so the caller is
            ' not blocked.
            For Each doneState As WorkState In states
                ' Polls in 100 ms steps so that a stop request is noticed within about that long,
                ' even while waiting on a slow item.
                Do Until doneState._doneEvent.WaitOne(100) OrElse _blnStopScan
                Loop
            Next

            watch = New Stopwatch()
            watch.Start()
            ' After the waits, threads that are still active get at most two seconds to finish
            ' before the limits are restored.
            While SmartThreadPool.SmartThreadPool.ActiveThreads > 0 AndAlso watch.ElapsedMilliseconds < 2000
                Thread.Sleep(1)
            End While
            watch.Stop()

            ' Minimum and maximum are restored from the values saved at the start.
            ThreadPool.SetMinThreads(workThMin, compThMin)
            ThreadPool.SetMaxThreads(workThMax, compThMax)
            RaiseEvent ScanComplete()
        End Sub

#Region "DCA3"

        ''' <summary>
        ''' Creates one cancellable BackgroundWorker per slot and wires both the work handler and
        ''' the completion handler. This must run before DCA3_AssignWorkers or StopScan uses
        ''' _thThreads.
        ''' </summary>
        Private Sub DCA3_Initialize()
            ' Create pool of threads, setup DoWork events.
            ReDim _thThreads(_MaxThreads)
            For I As Integer = 0 To _MaxThreads
                _thThreads(I) = New BackgroundWorker
                _thThreads(I).WorkerSupportsCancellation = True
                AddHandler _thThreads(I).DoWork, AddressOf DCA3_Thread_DoWork
                AddHandler _thThreads(I).RunWorkerCompleted, AddressOf DCA3_Thread_RunWorkerCompleted
            Next I

        End Sub

        ''' <summary>
        ''' Starts the first batch of DCA3 work. It presets the shared index and the active count to
        ''' match the batch size, then starts each idle slot with the address of the same index. The
        ''' completion handler continues from there.
        ''' </summary>
        Private Sub DCA3_AssignWorkers()
            ' Assign work to threads.
            Dim tmpResult As New WorkerArgs
            Try
                ' With ten addresses and four slots, the index becomes 3 and the count 4, so slots
                ' 0 to 3 take addresses 0 to 3. With two addresses, the index becomes 1 and the
                ' count 2.
                If _IPAddress.Length > _MaxThreads + 1 Then
                    ' IP address count is greater to threads, assign to threads then increment index
                    Interlocked.Add(_IPAddress_Index, _MaxThreads)
                    Interlocked.Add(_ThreadCount, _MaxThreads + 1)
                Else
                    ' IP address count is less than threads, assign to threads then increment index
                    Interlocked.Add(_IPAddress_Index, _IPAddress.Length - 1)
                    Interlocked.Add(_ThreadCount, _IPAddress.Length)
                End If

                For I As Integer = 0 To _MaxThreads
                    ' If there are no more IP addresses to assign, leave the sub.
                    If I > _IPAddress.Length - 1 Then Exit For
                    ' Using a non-busy thread, assign the next IP address
                    If Not IsNothing(_thThreads(I)) Then
                        ' Busy slots, or slots already asked to cancel, are skipped; the active
                        ' count set above still includes them.
                        If _thThreads(I).IsBusy = False And _thThreads(I).CancellationPending = False Then
                            ' Assign Next IP
                            tmpResult.IpText = _IPAddress(I)
                            ' RunWorkerAsync here
                            Try
                                tmpResult.ThreadIndex = I
                                _thThreads(I).RunWorkerAsync(tmpResult)
                                Log.Info("Started Worker (" & tmpResult.IpText & ")")
                            Catch
                                Log.Info("AssignWorkers - CRITICAL ERROR: Async Opperation failed on thread #" & CStr(tmpResult.ThreadIndex) & " IP: " & tmpResult.IpText)
                            End Try
                        End If
                    End If
                Next I
            Catch ex As Exception
                Log.Info("Assign workers critical error")
            End Try
        End Sub

#End Region

#End Region

#Region "Dispose Methods"
        'IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Runs the cleanup once. The DCA4 path cancels every queued work item, and the DCA3
            ' path disposes each worker and clears its slot.
            If Not Me.disposedValue Then
                If disposing Then
                    If _DCA4 Then
                        'Prevents more work items from being enqueued and closes idle threads
                        If Not IsNothing(poolWorkItems) Then
                            For Each workItem As SmartThreadPool.WorkItem In poolWorkItems
                                SmartThreadPool.SmartThreadPool.Cancel(workItem, True)
                            Next
                        End If
                    Else
                        For I As Integer = 0 To _MaxThreads
                            _thThreads(I).Dispose()
                            _thThreads(I) = Nothing
                        Next I

                    End If
                End If
            End If
            ' Set on every call, so a second Dispose does nothing.
            Me.disposedValue = True
        End Sub

        ''' <summary>
        ''' Dispose(True) releases the workers, and GC.SuppressFinalize(Me) stops a finalizer from
        ''' running for this object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Other Functions"
        ''' <summary>
        ''' Maps a misc data label to the dictionary category: DEVICEINFO_ for the first group,
        ''' ERROR_ for the error code, METER_ for the counter group, and "" for anything else. The
        ''' device-information test runs first, so a label that starts with a device-name prefix is
        ''' classed there, even though it also starts with the shorter prefix in the meter group.
        ''' </summary>
        Private Function getPrefix(ByVal Datalabel As String) As String
            Try
                ' StartsWith here is case-sensitive, so a label must match the exact case listed.
                ' That is why the "11X17" and "11x17" forms appear as separate entries.
                If Datalabel.StartsWith("CANON_DEVICENAME") OrElse Datalabel.StartsWith("SYSNAME") OrElse Datalabel.StartsWith("DELLSVCTAG") OrElse Datalabel.StartsWith("INSTALLDATE") OrElse
                    Datalabel.StartsWith("SSN_BLACK") OrElse Datalabel.StartsWith("SSN_CYAN") OrElse Datalabel.StartsWith("SSN_MAGENTA") OrElse Datalabel.StartsWith("SSN_YELLOW") OrElse
                    Datalabel.StartsWith("BLACK_COVERAGE") OrElse Datalabel.StartsWith("CYAN_COVERAGE") OrElse Datalabel.StartsWith("MAGENTA_COVERAGE") OrElse Datalabel.StartsWith("YELLOW_COVERAGE") OrElse
                    Datalabel.StartsWith("SUPPLIESMODEL_") OrElse Datalabel.StartsWith("TRAYLEVEL_") OrElse Datalabel.StartsWith("HOSTNAME") Then
                    Return "DEVICEINFO_"
                End If
                If Datalabel.StartsWith("MURATEC_ERRORCODE") Then
                    Return "ERROR_"
                End If
                'Everything here will be classified as a meter
                If Datalabel.StartsWith("CANON_") OrElse Datalabel.StartsWith("LFTOTALCOPIERMONO") OrElse Datalabel.StartsWith("EL_BLACK_DUPLEX11X17") OrElse Datalabel.StartsWith("EL_BLACK_DUPLEXLETTER") OrElse
                    Datalabel.StartsWith("EL_BLACK_SIMPLEX11X17") OrElse Datalabel.StartsWith("EL_BLACK_SIMPLEXLETTER") OrElse
                    Datalabel.StartsWith("EL_GENERALACCENT_DUPLEX11X17") OrElse
                    Datalabel.StartsWith("EL_GENERALACCENT_DUPLEXLETTER") OrElse
                    Datalabel.StartsWith("EL_GENERALACCENT_SIMPLEX11X17") OrElse
                    Datalabel.StartsWith("EL_GENERALACCENT_SIMPLEXLETTER") OrElse
                    Datalabel.StartsWith("EL_GENERAL_DUPLEX11X17") OrElse Datalabel.StartsWith("EL_GENERAL_DUPLEXLETTER") OrElse Datalabel.StartsWith("EL_GENERAL_SIMPLEX11X17") OrElse Datalabel.StartsWith("EL_GENERAL_SIMPLEXLETTER") OrElse
                    Datalabel.StartsWith("EL_PROFESSIONALACCENT_DUPLEX11X17") OrElse Datalabel.StartsWith("EL_PROFESSIONALACCENT_DUPLEXLETTER") OrElse Datalabel.StartsWith("EL_PROFESSIONALACCENT_SIMPLEX11X17") OrElse
                    Datalabel.StartsWith("EL_PROFESSIONALACCENT_SIMPLEXLETTER") OrElse Datalabel.StartsWith("EL_PROFESSIONAL_DUPLEX11X17") OrElse Datalabel.StartsWith("EL_PROFESSIONAL_DUPLEXLETTER") OrElse
                    Datalabel.StartsWith("EL_PROFESSIONAL_SIMPLEX11X17") OrElse Datalabel.StartsWith("EL_PROFESSIONAL_SIMPLEXLETTER") OrElse Datalabel.StartsWith("EL_BLACK_DUPLEXA3") OrElse Datalabel.StartsWith("EL_BLACK_DUPLEXA4") OrElse
                    Datalabel.StartsWith("EL_BLACK_SIMPLEXA3") OrElse Datalabel.StartsWith("EL_BLACK_SIMPLEXA4") OrElse Datalabel.StartsWith("EL_GENERALACCENT_DUPLEXA3") OrElse Datalabel.StartsWith("EL_GENERALACCENT_DUPLEXA4") OrElse
                    Datalabel.StartsWith("EL_GENERALACCENT_SIMPLEXA3") OrElse Datalabel.StartsWith("EL_GENERALACCENT_SIMPLEXA4") OrElse Datalabel.StartsWith("EL_GENERAL_DUPLEXA3") OrElse Datalabel.StartsWith("EL_GENERAL_DUPLEXA4") OrElse
                    Datalabel.StartsWith("EL_GENERAL_SIMPLEXA3") OrElse Datalabel.StartsWith("EL_GENERAL_SIMPLEXA4") OrElse Datalabel.StartsWith("EL_PROFESSIONALACCENT_DUPLEXA3") OrElse Datalabel.StartsWith("EL_PROFESSIONALACCENT_DUPLEXA4") OrElse
                    Datalabel.StartsWith("EL_PROFESSIONALACCENT_SIMPLEXA3") OrElse Datalabel.StartsWith("EL_PROFESSIONALACCENT_SIMPLEXA4") OrElse Datalabel.StartsWith("EL_PROFESSIONAL_DUPLEXA3") OrElse Datalabel.StartsWith("EL_PROFESSIONAL_DUPLEXA4") OrElse
                    Datalabel.StartsWith("EL_PROFESSIONAL_SIMPLEXA3") OrElse Datalabel.StartsWith("EL_PROFESSIONAL_SIMPLEXA4") OrElse Datalabel.StartsWith("LFTOTALFAXMONO") OrElse Datalabel.StartsWith("LFTOTALPRINTMONO") OrElse
                    Datalabel.StartsWith("LFTOTALSCANCOUNT") OrElse Datalabel.StartsWith("11X17A3TOTALCOUNT") OrElse Datalabel.StartsWith("11X17TOTALCOUNT") OrElse Datalabel.StartsWith("11x17COLORDUPLEX") OrElse Datalabel.StartsWith("11x17COLORSIMPLEX") OrElse
                    Datalabel.StartsWith("11x17MONODUPLEX") OrElse Datalabel.StartsWith("11x17MONOSIMPLEX") OrElse Datalabel.StartsWith("A3TOTALCOUNT") OrElse Datalabel.StartsWith("A3COLORDUPLEX") OrElse Datalabel.StartsWith("A3COLORSIMPLEX") OrElse
                    Datalabel.StartsWith("A3COPIERCOLOR") OrElse Datalabel.StartsWith("A3COPIERMONO") OrElse Datalabel.StartsWith("A3MONODUPLEX") OrElse Datalabel.StartsWith("A3MONOSIMPLEX") OrElse
                    Datalabel.StartsWith("A3PRINTCOLOR") OrElse Datalabel.StartsWith("A3PRINTMONO") OrElse Datalabel.StartsWith("A4TOTALCOUNT") OrElse Datalabel.StartsWith("A4COLORDUPLEX") OrElse Datalabel.StartsWith("A4COLORSIMPLEX") OrElse
                    Datalabel.StartsWith("A4MONODUPLEX") OrElse Datalabel.StartsWith("A4MONOSIMPLEX") OrElse Datalabel.StartsWith("LEGALTOTALCOUNT") OrElse
                    Datalabel.StartsWith("LEGALCOLORDUPLEX") OrElse Datalabel.StartsWith("LEGALCOLORSIMPLEX") OrElse Datalabel.StartsWith("LEGALMONODUPLEX") OrElse Datalabel.StartsWith("LEGALMONOSIMPLEX") OrElse
                    Datalabel.StartsWith("LETTERTOTALDUPLEX") OrElse Datalabel.StartsWith("LETTERCOLORDUPLEX") OrElse Datalabel.StartsWith("LETTERCOLORSIMPLEX") OrElse
                    Datalabel.StartsWith("LETTERMONODUPLEX") OrElse Datalabel.StartsWith("LETTERMONOSIMPLEX") OrElse Datalabel.StartsWith("LFTOTALCOUNT") OrElse
                    Datalabel.StartsWith("LFTOTALCOLORCOUNT") OrElse
                    Datalabel.StartsWith("LFTOTALMONOCOUNT") OrElse
                    Datalabel.StartsWith("OTHERPAGES") OrElse
                    Datalabel.StartsWith("TOTALDUPLEX") OrElse
                    Datalabel.StartsWith("TOTALCOPIERDUPLEX") OrElse
                    Datalabel.StartsWith("TOTALPRINTDUPLEX") Then
                    ' Labels with no listed prefix keep their own names, so a label that already
                    ' carries a category prefix passes through unchanged.
                    Return "METER_"
                End If

                Return ""
            Catch
                ' A Nothing label throws inside StartsWith, and that case is returned as no
                ' prefix.
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Splits the misc data into "key=value" pairs and lets embedded meter values replace the
        ''' ones passed in. Segments without "=" fail at index 1 and are skipped, and a repeated key
        ''' fails on Add, so its first occurrence wins.
        ''' </summary>
        Private Sub dca3GetMeters(ByVal EntireMiscData As String, ByRef MeterTotal As String, ByRef MeterTotalMono As String, ByRef MeterTotalColor As String, ByRef MeterCopierMono As String, ByRef MeterCopierColor As String, ByRef MeterPrintMono As String, ByRef MeterPrintColor As String, ByRef MeterFaxMono As String, ByRef MeterScan As String)
            ' Dissects the Entire EntireMiscData into a dictionary object
            Dim tmpDic As New Dictionary(Of String, String)

            Try

                If Not IsNothing(EntireMiscData) Then
                    Dim sSegment() As String = Split(EntireMiscData, ";")
                    If Not IsNothing(sSegment) Then

                        ' Use each segment to add to the dictionary
                        For Each i As String In sSegment
                            Try
                                If Not String.IsNullOrEmpty(i) Then
                                    ' Only the text between the first and second "=" is kept as
                                    ' the value.
                                    tmpDic.Add(i.Split("=")(0), i.Split("=")(1))
                                End If
                            Catch
                            End Try
                        Next

                        ' Semi-Dynamically run the counters - zero values keep the previous value
                        MeterTotal = inputMeterValue(tmpDic, "METER_LIFECOUNT", MeterTotal)
                        MeterTotalMono = inputMeterValue(tmpDic, "METER_LIFECOUNTMONO", MeterTotalMono)
                        MeterTotalColor = inputMeterValue(tmpDic, "METER_LIFECOUNTCOLOR", MeterTotalColor)
                        MeterCopierMono = inputMeterValue(tmpDic, "METER_COPIERMONO", MeterCopierMono)
                        MeterCopierColor = inputMeterValue(tmpDic, "METER_COPIERCOLOR", MeterCopierColor)
                        MeterPrintMono = inputMeterValue(tmpDic, "METER_PRINTMONO", MeterPrintMono)
                        MeterPrintColor = inputMeterValue(tmpDic, "METER_PRINTCOLOR", MeterPrintColor)
                        MeterFaxMono = inputMeterValue(tmpDic, "METER_FAXMONO", MeterFaxMono)
                        MeterScan = inputMeterValue(tmpDic, "METER_SCAN", MeterScan)
                    End If
                End If
            Catch
                ' Most likely a cast error
            End Try
        End Sub

        ''' <summary>
        ''' Keeps previousValue when the key is missing, or when its value is "" or exactly "0". For
        ''' example, "METER_LIFECOUNT=0" leaves the SNMP count in place, while "METER_LIFECOUNT=500"
        ''' replaces it.
        ''' </summary>
        Private Function inputMeterValue(ByVal dict As Dictionary(Of String, String), ByVal key As String, ByVal previousValue As String) As String
            ' Code for inserting a value into a meter
            If dict.ContainsKey(key) Then
                If dict(key) = "" Then Return previousValue
                If dict(key) = "0" Then Return previousValue
                Return dict(key)
            Else
                Return previousValue
            End If
        End Function

        ''' <summary>
        ''' Builds the same key map from the misc data and fills each color's level and capacity
        ''' from its supply entry. Colors with no entry keep their earlier values.
        ''' </summary>
        Private Sub dca3GetToner(ByVal EntireMiscData As String, ByRef TonerLevel_Black As String, ByRef TonerCapacity_Black As String, ByRef TonerLevel_Cyan As String, ByRef TonerCapacity_Cyan As String, ByRef TonerLevel_Magenta As String, ByRef TonerCapacity_Magenta As String, ByRef TonerLevel_Yellow As String, ByRef TonerCapacity_Yellow As String)
            ' Dissects the Entire EntireMiscData into a dictionary object
            Dim tmpDic As New Dictionary(Of String, String)

            Try
                If Not IsNothing(EntireMiscData) Then
                    Dim sSegment() As String = Split(EntireMiscData, ";")
                    If Not IsNothing(sSegment) Then

                        ' Use each segment to add to the dictionary
                        For Each i As String In sSegment
                            Try
                                If Not String.IsNullOrEmpty(i) Then
                                    ' As in dca3GetMeters, a repeated key keeps its first value
                                    ' and a segment without "=" is dropped.
                                    tmpDic.Add(i.Split("=")(0), i.Split("=")(1))
                                End If
                            Catch
                            End Try
                        Next

                        ' Semi-Dynamically run the toner values
                        inputTonerValue(tmpDic, "SUPPLY_BLACK", TonerLevel_Black, TonerCapacity_Black)
                        ' The keys are the misc data's own SUPPLY_ color names, not the SUPPLY_
                        ' keys that CreateScanDict builds from SupplyData.
                        inputTonerValue(tmpDic, "SUPPLY_CYAN", TonerLevel_Cyan, TonerCapacity_Cyan)
                        inputTonerValue(tmpDic, "SUPPLY_MAGENTA", TonerLevel_Magenta, TonerCapacity_Magenta)
                        inputTonerValue(tmpDic, "SUPPLY_YELLOW", TonerLevel_Yellow, TonerCapacity_Yellow)


                    End If
                End If
            Catch
                ' Most likely a cast error
            End Try
        End Sub
        ''' <summary>
        ''' Parses the "(current/total)" part of a supply value. For "12.5%(25/200)" it cuts from
        ''' "(" to get "(25/200)", removes the brackets, and splits on "/" to give a level of "25"
        ''' and a capacity of "200".
        ''' </summary>
        Private Sub inputTonerValue(ByVal dict As Dictionary(Of String, String), ByVal key As String, ByRef level As String, ByRef capacity As String)
            ' Code for inserting a value into a toner value
            Try
                If dict.ContainsKey(key) AndAlso dict(key) <> "" Then
                    Dim toner_value As String = dict(key)
                    ' With no "(" in the value, IndexOf returns -1 and Substring throws, so the
                    ' Catch leaves both values unchanged. Without a "/", level is set before
                    ' capacity throws, so only level changes.
                    toner_value = toner_value.Substring(toner_value.IndexOf("("), toner_value.Length - toner_value.IndexOf("("))
                    toner_value = toner_value.Replace("(", "")
                    toner_value = toner_value.Replace(")", "")
                    level = toner_value.Split("/")(0)
                    capacity = toner_value.Split("/")(1)
                End If
            Catch
                'We don't need to do anything here.
            End Try
        End Sub


        'Temporary function to return a value state for a scan value based on the key.
        Private Function getValueStateForKey(ByVal valueStateDict As Dictionary(Of String, ValueKinds.[Enum]), ByVal key As String) As ValueKinds.[Enum]
            ' A missing dictionary or key returns the enum's zero value, so every entry still gets
            ' a state.
            Dim state As ValueKinds.[Enum] = 0
            If valueStateDict IsNot Nothing AndAlso valueStateDict.ContainsKey(key) Then
                state = valueStateDict(key)
            End If
            Return state
        End Function
#End Region

#Region "Types"
        ''' <summary>
        ''' The elapsed time is measured from the worker's own start, not from the start of the
        ''' scan.
        ''' </summary>
        Public Delegate Sub ProgressChangedHandler(ByVal message As String, ByVal ipAddress As IPAddress, ByVal elapsedTime As TimeSpan)

        ''' <summary>
        ''' A value type that is fully reset by assigning Nothing. ValueStates and Errors are
        ''' references, so copies of a result share those collections.
        ''' </summary>
        Public Structure ScanResult
            Public ScanTime As String
            ''' <summary>
            ''' IpText is set on every path, including failures. IpAddress is filled only when a
            ''' community answered, and may then pass through StripInvalidChars.
            ''' </summary>
            Public IpText As String
            Public IpAddress As String
            Public MacAddress As String
            Public SubnetMask As String
            Public DeviceName As String
            Public Manufacturer As String
            Public IsColor As String
            Public SerialNumber As String
            Public LocalizedEncoding As String
            Public LifeCount As String
            Public LifeCountMono As String
            Public LifeCountColor As String
            Public CopierMono As String
            Public CopierColor As String
            Public PrintMono As String
            Public PrintColor As String
            Public FaxMono As String
            Public ScanCount As String
            Public Lcd As String
            Public TonerLevelBlack As String
            Public TonerLevelCyan As String
            Public TonerLevelMagenta As String
            Public TonerLevelYellow As String
            Public TonerCapacityBlack As String
            Public TonerCapacityCyan As String
            Public TonerCapacityMagenta As String
            Public TonerCapacityYellow As String
            Public Location As String
            Public AssetNumber As String
            Public ErrorState As String
            Public ServiceCodes As String
            Public MiscData As String
            Public Model As String
            Public SupplyData As String
            Public DeviceInfoData As String
            Public FirmwareData As String
            ''' <summary>
            ''' Maps dictionary labels to value states; CreateScanDict looks up each label it adds
            ''' here.
            ''' </summary>
            Public ValueStates As Dictionary(Of String, ValueKinds.[Enum])
            ''' <summary>
            ''' True for devices reached through the proxy; this decides LOCAL versus NETWORK and
            ''' whether the MAC and subnet are read.
            ''' </summary>
            Public IsLocal As Boolean
            ''' <summary>
            ''' Taken from nic's error list and wrapped in NetworkErrors under the ERRORS key.
            ''' </summary>
            Public Errors As List(Of Dictionary(Of String, String))
        End Structure

        Public Delegate Sub AddItemDictHandler(ByVal Scan_Item As Dictionary(Of String, CacheEntry))
        ''' <summary>
        ''' i_Index receives _ReturnIndex as it stands when the handler is raised.
        ''' </summary>
        Public Delegate Sub AddItemHandler(ByVal IP_Item As ScanResult, ByVal i_Index As Integer)
        Public Delegate Sub ScanCompleteHandler()
        Public Delegate Sub ItemStartedHandler(ByVal IP As IPAddress)
#End Region

    End Class

End Namespace
