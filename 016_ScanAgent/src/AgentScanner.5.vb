' Post-processes scan results and builds per-device request lists for the agent scanner.
' ApplyScanLabels rewrites a label-keyed response dictionary in place. It turns device flags into
' readable values and expands semicolon-separated paper, tray and supply lists into one key per
' item. Only a combined impression count goes into the separate dictionary it returns.
' BuildDeviceRequests classifies each located printer by manufacturer and picks request builders
' and flags from its driver text and IEEE 1284 device ID, while the two small helpers choose a
' transport from the agent version and flatten the protocol catalog.
Imports System.Net.Sockets
Imports DalmeBex.DCA.ScanEngine.Local
Imports DalmeBex.DCA.ScanEngine.Local.LocalTransmission

Partial Public Class AgentScanner
    Implements IDisposable

#Region "Helper Methods"

    ''' <summary>
    ''' The caller's dictionary is changed in place: values are replaced, list keys are removed and
    ''' expanded keys are added. The returned dictionary holds at most the METER_INVALID_98 entry.
    ''' </summary>
    Private Function ApplyScanLabels(ByVal requestResponseData As Dictionary(Of String, List(Of String))) As Dictionary(Of String, List(Of String))
        Dim returnedData As New Dictionary(Of String, List(Of String))
        Dim colorimpressions As String = ""
        Dim fullcolorImps As String = ""
        Dim monocolorImps As String = ""

        Dim paperSizeNames As List(Of String) = Nothing
        Dim paperSizeValues As List(Of String) = Nothing
        Dim trayNames As List(Of String) = Nothing
        Dim trayLevels As List(Of String) = Nothing
        Dim trayMaxCapacities As List(Of String) = Nothing
        Dim supplyLevels As List(Of String) = Nothing

        ' The keys are copied first because the loop replaces and removes dictionary entries, and
        ' enumerating the dictionary directly while doing that would fail.
        Dim keys As New List(Of String)(requestResponseData.Keys)
        For count As Integer = keys.Count - 1 To 0 Step -1
            Dim meterKeyEnum As JalrovikScanLabels

            Try
                ' Keys that are not names of a JalrovikScanLabels member make Enum.Parse throw and
                ' are skipped untouched. The match is case-sensitive.
                meterKeyEnum = [Enum].Parse(GetType(JalrovikScanLabels), keys(count))

            Catch ex As Exception
                Continue For
            End Try

            Dim value As String = JoinValues(requestResponseData(keys(count)), False, True)
            ' Labels whose joined value is empty are left as they are, so no expansion list is
            ' captured for them.
            If String.IsNullOrEmpty(value) Then
                Continue For
            End If

            Select Case meterKeyEnum
                Case JalrovikScanLabels.METER_LIFECOUNTCOLOR_FULLCOLOR
                    fullcolorImps = value

                    ' Each meter branch also sets colorimpressions, so when only one count is
                    ' present that count is reported. Because the keys are walked backwards, the
                    ' later-visited key wins until both counts are combined below.
                    colorimpressions = fullcolorImps

                Case JalrovikScanLabels.METER_LIFECOUNTCOLOR_MONOCOLOR
                    monocolorImps = value

                    colorimpressions = monocolorImps

                Case JalrovikScanLabels.DEVICEINFO_ISCOLOR
                    ' A value of OFF maps to ColorCapable and anything else to MonoCapable. The
                    ' same OFF test drives the duplex value on the next branch.
                    requestResponseData(keys(count)) = New List(Of String)(New String() {IIf(value.Trim().ToUpper() = "OFF", "ColorCapable", "MonoCapable")})

                Case JalrovikScanLabels.DEVICEINFO_DUPLEX
                    requestResponseData(keys(count)) = New List(Of String)(New String() {IIf(value.Trim().ToUpper() = "OFF", "True", "False")})

                Case JalrovikScanLabels.DEVICEINFO_MEMORY
                    Dim bytesValue As Integer = 0
                    If Int32.TryParse(value, bytesValue) = True Then
                        If bytesValue <> 0 Then
                            ' Dividing by 1024.0 gives a Double that is converted back into the
                            ' Integer, so the result is rounded. For example, 2048 becomes "2mb"
                            ' and 1536 becomes "2mb". A zero or non-numeric value is kept
                            ' unchanged.
                            bytesValue /= 1024.0
                            requestResponseData(keys(count)) = New List(Of String)(New String() {CStr(bytesValue) & "mb"})
                        End If
                    End If

                Case JalrovikScanLabels.METER_PAPERSIZE_NAMES
                    ' Each list label is split on ';' and its original key removed; the pieces are
                    ' paired by index once the loop ends.
                    paperSizeNames = New List(Of String)(value.Split(";"c))
                    requestResponseData.Remove(keys(count))
                Case JalrovikScanLabels.METER_PAPERSIZE_VALUES
                    paperSizeValues = New List(Of String)(value.Split(";"c))
                    requestResponseData.Remove(keys(count))
                Case JalrovikScanLabels.DEVICEINFO_TRAYLEVEL_NAMES
                    trayNames = New List(Of String)(value.Split(";"c))
                    requestResponseData.Remove(keys(count))
                Case JalrovikScanLabels.DEVICEINFO_TRAYLEVEL_LEVELS
                    trayLevels = New List(Of String)(value.Split(";"c))
                    requestResponseData.Remove(keys(count))
                Case JalrovikScanLabels.DEVICEINFO_TRAYLEVEL_CAPACITIES
                    trayMaxCapacities = New List(Of String)(value.Split(";"c))
                    requestResponseData.Remove(keys(count))
                Case JalrovikScanLabels.SUPPLY_LEVELS
                    supplyLevels = New List(Of String)(value.Split(";"c))
                    requestResponseData.Remove(keys(count))
            End Select
        Next

        ' The two counts are summed only when both parse as integers. For example, full colour
        ' "1200" and mono "300" give "1500". Otherwise colorimpressions keeps whichever single
        ' value was assigned last.
        If String.IsNullOrEmpty(fullcolorImps) = False AndAlso String.IsNullOrEmpty(monocolorImps) = False AndAlso Integer.TryParse(fullcolorImps, 0) AndAlso Integer.TryParse(monocolorImps, 0) Then
            colorimpressions = CStr(Integer.Parse(fullcolorImps) + Integer.Parse(monocolorImps))
        End If
        If String.IsNullOrEmpty(colorimpressions) = False AndAlso Integer.TryParse(colorimpressions, 0) Then
            returnedData.Add("METER_INVALID_98", New List(Of String)(New String() {colorimpressions}))
        End If

        If paperSizeNames IsNot Nothing AndAlso paperSizeValues IsNot Nothing Then
            'paperSizeNames.Count = paperSizeValues.Count by normal activity
            For count As Integer = 0 To paperSizeNames.Count - 1
                ' Values are paired with names by position, so a names entry "A4" produces the key
                ' PAPERSIZENAME_A4. Dictionary.Add throws if two names repeat.
                requestResponseData.Add("PAPERSIZENAME_" & paperSizeNames(count), New List(Of String)(New String() {paperSizeValues(count)}))
            Next
        End If

        If trayNames IsNot Nothing AndAlso trayLevels IsNot Nothing Then
            For count As Integer = 0 To trayNames.Count - 1
                ' When no capacity list was received, every tray reports INVALID as its capacity.
                ' A capacity of NO-DATA is turned into IGNORE.
                Dim trayMaxCapcacity As String = "INVALID"
                If trayMaxCapacities IsNot Nothing Then
                    ' Capacities are read by the tray's index, so this list is expected to be at
                    ' least as long as the name list.
                    trayMaxCapcacity = trayMaxCapacities(count)

                    If trayMaxCapcacity.ToUpper().Trim() = "NO-DATA" Then
                        trayMaxCapcacity = "IGNORE"
                    End If
                End If


                Dim trayName As String = trayNames(count)

                If requestResponseData.ContainsKey("TRAYSTATUS_" + trayName) Then
                    ' A repeated tray name is made unique with its 1-based position. For example,
                    ' a second "Tray1" at index 1 becomes "Tray1(2)".
                    trayName += String.Format("({0})", count + 1)
                End If

                Dim temp As String = trayLevels(count)

                ' Levels other than the four listed pass through unchanged as the status text.
                Select Case temp.ToUpper().Trim()
                    Case "OK"
                        temp = "IGNORE"
                    Case "NO-DATA"
                        temp = "IGNORE"
                    Case "NO-PAPER"
                        temp = "PAPEREMPTY"
                    Case "UNIT-IS-MISSING"
                        temp = "TRAYREMOVED"

                End Select
                ' The stored value is status;100;capacity. For example, an empty tray holding 250
                ' sheets gives "PAPEREMPTY;100;250".
                requestResponseData.Add("TRAYSTATUS_" + trayName, New List(Of String)(New String() {String.Format("{0};100;{1}", temp, trayMaxCapcacity)}))
            Next
        End If

        If supplyLevels IsNot Nothing Then
            Dim labelsSize As Integer = supplyLevels.Count
            Dim tempCounterLabels As New List(Of String)()
            ' The expected label set is chosen from the number of supply entries. Two entries mean
            ' a black toner and a drum; any other count assumes cyan, magenta, yellow, black and a
            ' drum.
            If labelsSize = 2 Then
                tempCounterLabels.Add("Black")
                tempCounterLabels.Add("Drum")
            Else
                tempCounterLabels.Add("Cyan")
                tempCounterLabels.Add("Magenta")
                tempCounterLabels.Add("Yellow")
                tempCounterLabels.Add("Black")
                tempCounterLabels.Add("Drum")
            End If

            Dim tempSize As Integer = tempCounterLabels.Count
            ' Only an exact count match is mapped. For example, three entries are checked against
            ' five labels and produce only the logged error, with no supply keys added.
            If tempSize = labelsSize Then
                For count As Integer = 0 To labelsSize - 1
                    Dim supplyColor As String = tempCounterLabels(count)
                    Dim supplyLevelString As String = supplyLevels(count)

                    Dim temp As String = supplyLevelString.ToUpper().Trim()
                    Select Case temp
                        Case "EMPTY"
                            supplyLevelString = "TONEREMPTY"
                        Case "NO-PAPER"
                            supplyLevelString = "TONEREMPTY"
                        Case "NO-DATA"
                            supplyLevelString = "IGNORE"
                        Case "UNIT-IS-MISSING"
                            supplyLevelString = "TRAYREMOVED"
                        Case "NO-TONER"
                            supplyLevelString = "TONEREMPTY"
                    End Select


                    ' Toner colours get a status key and a level key fixed at 100. The drum goes
                    ' into a single TONER_ key formatted as status;100.
                    If supplyColor.ToUpper() = "BLACK" OrElse supplyColor.ToUpper() = "CYAN" OrElse supplyColor.ToUpper() = "MAGENTA" OrElse supplyColor.ToUpper() = "YELLOW" Then
                        requestResponseData.Add("CARTRIDGESTATUS_" + supplyColor, New List(Of String)(New String() {supplyLevelString}))
                        requestResponseData.Add("CARTRIDGELEVEL_" + supplyColor, New List(Of String)(New String() {CStr(100)}))
                    Else
                        requestResponseData.Add("TONER_" + supplyColor, New List(Of String)(New String() {String.Format("{0};{1}", supplyLevelString, 100)}))
                    End If
                Next
            Else
                _logger.LogError("Jalrovik Counter Labels Serious Error: Asking for " & labelsSize & " got " & tempSize & ".")
            End If
        End If

        Return returnedData
    End Function

    Private Function ResolveProtocolType(ByVal agentHostInfo As LocalTransmission.AgentHostInfo) As ProtocolType
        Dim UDPVersion As New Version(1, 0, 0, 1)

        If agentHostInfo Is Nothing OrElse UDPVersion.CompareTo(agentHostInfo.AgentVersion) >= 0 Then
            Return ProtocolType.Udp
        End If

        Return ProtocolType.Tcp
    End Function

    Private Function FilterByProtocol(ByVal codecProtocol As LocalTransmission.LocalCommunicationProtocol) As List(Of DeviceProtocolEntry)
        ' The catalog map is rebuilt on every call, and entries from all brands are flattened into
        ' one list.
        Dim data As Dictionary(Of String, List(Of DeviceProtocolEntry)) = PrinterProtocolCatalog.BuildProtocolMap()
        Dim filteredCodecs As New List(Of DeviceProtocolEntry)()

        Try
            For Each brandCodecSet As KeyValuePair(Of String, List(Of DeviceProtocolEntry)) In data
                For Each codec As DeviceProtocolEntry In brandCodecSet.Value
                    If codec.Protocol = codecProtocol Then
                        Select Case codecProtocol
                            ' The Select has only a Case Else, so every entry whose protocol
                            ' matches is added.
                            Case Else
                                filteredCodecs.Add(codec)
                        End Select
                    End If
                Next
            Next
        Catch
            ' Any exception during the scan discards partial matches and returns an empty list
            ' instead.
            filteredCodecs = New List(Of DeviceProtocolEntry)()
        End Try

        Return filteredCodecs
    End Function

#Region "Verified Request Constructors"

    ''' <summary>
    ''' Each located device yields one DeviceSpecificRequest. A Nothing location or an empty device
    ''' list returns an empty list.
    ''' </summary>
    Private Function BuildDeviceRequests(ByVal locationData As LocalTransmission.AgentLocate) As List(Of DataRequests.DeviceSpecificRequest)
        Dim generatedRequests As New List(Of DataRequests.DeviceSpecificRequest)()
        If locationData IsNot Nothing Then
            With locationData
                If .DeviceInformation IsNot Nothing AndAlso .DeviceInformation.Count > 0 Then
                    For Each deviceInfoFromLocal As LocalTransmission.GeneralLocalInfo In locationData.DeviceInformation
                        Dim manufacturer As String = ClassifyDeviceModel(deviceInfoFromLocal.Manufacturer)
                        ' The printer name is used to classify the device only when the
                        ' manufacturer field gives nothing or NO-DATA.
                        If String.IsNullOrEmpty(manufacturer) OrElse manufacturer.Equals("NO-DATA") Then manufacturer = ClassifyDeviceModel(deviceInfoFromLocal.PrinterName)

                        Dim requestSpecificInfo As New DeviceIdParser(deviceInfoFromLocal.IEEE1284DeviceId)

                        Dim newRequest As List(Of LocalTransmission.RequestResponse) = Nothing
                        Select Case manufacturer.ToUpper()
                            Case "XEROX"
                                Dim useSnmp As Boolean = PatternMatcher.IsExcludedText(deviceInfoFromLocal.PrinterName)
                                ' For this brand, supply-page and PJL queries are enabled whenever
                                ' no IEEE 1284 ID is present. Otherwise they follow the ID and
                                ' name checks.
                                Dim useSupplyPage As Boolean = (Not requestSpecificInfo.HasIeee1284DeviceId) OrElse requestSpecificInfo.SingleDelimitedString() OrElse PatternMatcher.MatchesModelPattern(deviceInfoFromLocal.PrinterName)
                                Dim showPjl As Boolean = (Not requestSpecificInfo.HasIeee1284DeviceId) OrElse requestSpecificInfo.CheckIfFXPrinter()
                                newRequest = BuildPmlAndPjlRequests(useSnmp, useSupplyPage, showPjl)
                            Case "BROTHER"
                                ' The NPAP path is taken only when an ID exists and identifies an
                                ' NPAP printer. Every other device of this brand gets the
                                ' PJL-based builder.
                                If requestSpecificInfo.HasIeee1284DeviceId AndAlso requestSpecificInfo.CheckIfNpapPrinter() Then
                                    newRequest = BuildNpapRequest()
                                Else
                                    Dim useSnmp As Boolean = PatternMatcher.IsExcludedText(deviceInfoFromLocal.DriverInfo)
                                    Dim usePjl As Boolean = (Not requestSpecificInfo.HasIeee1284DeviceId) OrElse requestSpecificInfo.SingleDelimitedString()
                                    newRequest = BuildPjlRequests(useSnmp, usePjl)
                                End If
                            Case "IBM"
                                newRequest = BuildOkiRequests(PatternMatcher.MatchesLegacyPatterns(deviceInfoFromLocal.DriverInfo))
                            Case "JALROVIK"
                                ' BuildJalrovikRequests takes the Jalrovik-specific info type.
                                ' Other info objects go to AppendRegistryRequests(0).
                                If TypeOf deviceInfoFromLocal Is LocalTransmission.JalrovikBasedLocalInfo Then
                                    newRequest = BuildJalrovikRequests(DirectCast(deviceInfoFromLocal, LocalTransmission.JalrovikBasedLocalInfo))
                                Else
                                    newRequest = AppendRegistryRequests(0)
                                End If

                            Case "KONICA MINOLTA", "KONICA", "MINOLTA"
                                Dim localProtocol As LocalCommunicationProtocol = PatternMatcher.DetectProtocol(deviceInfoFromLocal.DriverInfo)
                                Dim usePjl As Boolean = (Not requestSpecificInfo.HasIeee1284DeviceId) OrElse requestSpecificInfo.SingleDelimitedString()
                                Dim useSnmp As Boolean = PatternMatcher.IsExcludedText(deviceInfoFromLocal.DriverInfo)

                                Select Case localProtocol
                                    Case LocalCommunicationProtocol.Konica, LocalCommunicationProtocol.KonicaPjl, LocalCommunicationProtocol.BrotherBasedKonica
                                        ' A plain Konica protocol forces PJL on and SNMP off,
                                        ' whatever the driver text suggested. The two other Konica
                                        ' variants keep the computed flags.
                                        If localProtocol = LocalCommunicationProtocol.Konica Then
                                            useSnmp = False
                                            usePjl = True
                                        End If
                                        newRequest = BuildProtocolRequests(useSnmp, usePjl, localProtocol)
                                    ' If the detected protocol is none of the listed values,
                                    ' newRequest stays Nothing and is passed on that way in the
                                    ' device request.
                                    Case LocalCommunicationProtocol.PJL
                                        newRequest = BuildPjlRequests(useSnmp, usePjl)
                                End Select
                            Case "HEWLETT-PACKARD"
                                ' The flag passed to the builder comes from whether the raw device
                                ' ID contains HEWLETTPACKARD.
                                Dim hpCodecLoaded As Boolean = requestSpecificInfo.RawDeviceId.Contains("HEWLETTPACKARD")
                                newRequest = CollectSamsungRequests(hpCodecLoaded)
                            Case Else
                                ' Unrecognised manufacturers fall back to PJL, using the same flag
                                ' rules as the other PJL branches.
                                Dim useSnmp As Boolean = PatternMatcher.IsExcludedText(deviceInfoFromLocal.DriverInfo)
                                Dim usePjl As Boolean = (Not requestSpecificInfo.HasIeee1284DeviceId) OrElse requestSpecificInfo.SingleDelimitedString()
                                newRequest = BuildPjlRequests(useSnmp, usePjl)
                        End Select

                        ' The device's own identity fields and scanning switch are carried along
                        ' with whichever request list was chosen above.
                        generatedRequests.Add(New DataRequests.DeviceSpecificRequest(deviceInfoFromLocal.PrinterName, deviceInfoFromLocal.Manufacturer, deviceInfoFromLocal.DriverInfo, deviceInfoFromLocal.PhysicalPort, deviceInfoFromLocal.IEEE1284DeviceId, deviceInfoFromLocal.ScanningEnabled, newRequest))
                    Next
                End If
            End With
        End If
        Return generatedRequests
    End Function

#End Region

#End Region

End Class
