' Converts the per-device replies gathered by the local scanning component into flat string
' dictionaries, one per printer. For each device it first adds identity fields from the device and
' the agent host. It then sends each reply to a parser chosen by its protocol, merges the parsed
' value lists by key, and records which protocols were seen. Next it runs a fill step that depends
' on the protocol family and joins each key's values into one string. Jalrovik replies depend on
' shared instance state: a reply with request ID 0 stores the request text that later replies for
' the same device are matched against, so reply order matters.
Imports System.Text
Imports DeviceAccessor
Imports DalmeBex.DCA.Helpers
Imports DalmeBex.DCA.SNMP
Imports DalmeBex.DCA.ScanEngine.Local.LocalTransmission

Partial Public Class AgentScanner
    Implements IDisposable

#Region "Members"
#End Region

#Region "Methods"

#Region "Local/Network"
    ''' <summary>
    ''' Compares the reply exactly against nine string table entries and returns the matching
    ''' numeric code as text. The codes are 0 or powers of two from 1 to 128.
    ''' </summary>
    Private Shared Function ResolveFlagCode(ByVal reply As String) As String
        Select Case reply
            Case StringTable.GetString(9256)
                Return "0"
            Case StringTable.GetString(9267)
                Return "4"
            Case StringTable.GetString(9286)
                Return "8"
            Case StringTable.GetString(9307)
                Return "16"
            Case StringTable.GetString(9326)
                Return "64"
            Case StringTable.GetString(9345)
                Return "1"
            Case StringTable.GetString(9376)
                Return "32"
            Case StringTable.GetString(9395)
                Return "128"
            Case StringTable.GetString(9414)
                Return "2"
        End Select

        ' Any reply that matches none of the entries falls through to here and gets an empty code,
        ' not an exception.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns one dictionary per device. Devices that report no replies still get a record with
    ''' their identity and protocol fields, unless a fill step yields Nothing.
    ''' </summary>
    Private Function BuildDeviceRecords(ByVal data As DataResponses, ByVal agentHost As AgentHostInfo, ByVal scanPrefix As String) As List(Of Dictionary(Of String, String))
        Dim responses As New List(Of Dictionary(Of String, String))

        For Each device As DataResponses.DeviceSpecificResponse In data.DeviceSpecificResponses
            Dim formattedDeviceResponse As Dictionary(Of String, String) = New ResponseDictionary(Of String)()
            ' The time is captured once so that all seven formatted pieces below describe the same
            ' instant; separate Now calls could straddle a second or day boundary.
            Dim recordTime As DateTime = Now
            ' The timestamp is assembled from seven separately formatted parts of recordTime, with
            ' literal pieces taken from the string table.
            formattedDeviceResponse.Add(StringTable.GetString(9429), Format(recordTime, StringTable.GetString(9446)) & Format(recordTime, StringTable.GetString(9455)) & Format(recordTime, StringTable.GetString(9460)) & StringTable.GetString(9465) & Format(recordTime, StringTable.GetString(9468)) & Format(recordTime, StringTable.GetString(9473)) & Format(recordTime, StringTable.GetString(9478)) & StringTable.GetString(9483))

            Dim localAgentInfo As AgentHostInfo = agentHost
            ' The hash input is the Windows ID followed by the printer name, so the same printer
            ' name on two hosts yields different values.
            formattedDeviceResponse.Add(StringTable.GetString(9486), New Md5Hasher().ComputeHash(localAgentInfo.WindowsID & device.PrinterName))
            formattedDeviceResponse.Add(StringTable.GetString(9503), scanPrefix)
            formattedDeviceResponse.Add(StringTable.GetString(9544), device.PrinterName)
            formattedDeviceResponse.Add(StringTable.GetString(9593), device.DeviceHandle)
            formattedDeviceResponse.Add(StringTable.GetString(9628), localAgentInfo.WindowsID)
            formattedDeviceResponse.Add(StringTable.GetString(9671), StringTable.GetString(9702))
            formattedDeviceResponse.Add(StringTable.GetString(9713), localAgentInfo.SystemInfo)
            formattedDeviceResponse.Add(StringTable.GetString(9750), localAgentInfo.AgentVersion.ToString())
            formattedDeviceResponse.Add(StringTable.GetString(9807), device.IEEE1284DeviceId)
            formattedDeviceResponse.Add(StringTable.GetString(9868), CStr(device.DataRetrieved))
            ' The error key is present only when an error was reported, so consumers can test for
            ' its absence.
            If Not String.IsNullOrEmpty(device.DeviceError) Then
                formattedDeviceResponse.Add(StringTable.GetString(9905), device.DeviceError)
            End If
            ' This clears only the local alias; the caller's agentHost object is untouched.
            localAgentInfo = Nothing

            Dim deviceInfo As New Dictionary(Of String, List(Of String))
            Dim isJalrovik As Boolean = False
            Dim deviceProtocols As New List(Of LocalCommunicationProtocol)
            ' Registry is always listed first, even when no registry reply arrived.
            deviceProtocols.Add(LocalCommunicationProtocol.Registry)

            ' Extract the info out of the responses
            For Each response As RequestResponse In device.Responses
                ' This starts empty so that Unknown, or an ID-0 or unregistered Jalrovik reply,
                ' contributes no keys.
                Dim results As New Dictionary(Of String, List(Of String))

                ' Check where this driver can query from
                Select Case response.Protocol
                    Case LocalCommunicationProtocol.Registry
                        results = ParseRecords(response.RequestOrResponse)
                    Case LocalCommunicationProtocol.OKIResource
                        results = ParseCounterReport(response.RequestOrResponse)
                    Case LocalCommunicationProtocol.PML
                        results = ReadGroupedEntries(response.RequestOrResponse)
                    Case LocalCommunicationProtocol.PJL
                        results = ReadGroupedReport(response.RequestOrResponse)
                    Case LocalCommunicationProtocol.Unknown
                        Exit Select
                    Case LocalCommunicationProtocol.Jalrovik
                        isJalrovik = True

                        ' An ID-0 reply carries the request text, which is kept for the replies
                        ' that follow. Its own results stay empty.
                        If response.RequestID = 0 Then
                            _jalrovikPendingRequest = response.RequestOrResponse
                        Else
                            ' The lookup below succeeds only if the label dictionary's key
                            ' comparison treats this newly built instance as equal to a stored
                            ' one.
                            Dim hostInfo As New JalrovikBasedLocalInfo(device.PrinterName, device.Manufacturer, _
                                                                      device.DriverInfo, device.PhysicalPort, _
                                                                      _jalrovikPendingRequest)
                            If _jalrovikScanLabelsByInfo.ContainsKey(hostInfo) Then
                                results = ReadLabelValue(hostInfo, _jalrovikPendingRequest, response.RequestOrResponse, _
                                                         response.RequestID)
                            End If
                        End If
                    Case LocalCommunicationProtocol.NPAP
                        Dim npapExtractor As New NPAPExtractor()

                        results = npapExtractor.GetBasicDeviceInfo(response.RequestOrResponse)
                    ' All three Konica variants share one parser, which is given the protocol so
                    ' that it can tell them apart.
                    Case LocalCommunicationProtocol.Konica, LocalCommunicationProtocol.KonicaPjl, LocalCommunicationProtocol.BrotherBasedKonica
                        results = ReadCountersByProtocol(response.RequestOrResponse, response.Protocol)
                    Case LocalCommunicationProtocol.Brother
                        results = ReadCountersFromDocument(response.RequestOrResponse)
                    Case LocalCommunicationProtocol.Samsung
                        results = ContentParser.ParseDocument(response.RequestOrResponse)
                    ' Legacy tries three parsers in turn and keeps the first non-empty result;
                    ' later parsers run only when earlier ones return Nothing or no entries.
                    Case LocalCommunicationProtocol.Legacy
                        results = ParseRecords(response.RequestOrResponse)
                        If results Is Nothing OrElse results.Count <= 0 Then
                            results = ReadGroupedEntries(response.RequestOrResponse)
                        End If
                        If results Is Nothing OrElse results.Count <= 0 Then
                            results = ReadGroupedReport(response.RequestOrResponse)
                        End If
                End Select
                ' This de-duplicates the list, so repeated replies on one protocol, including
                ' Registry, are listed once.
                If Not deviceProtocols.Contains(response.Protocol) Then
                    deviceProtocols.Add(response.Protocol)
                End If
                ' Add it to the dictionary
                For Each result As KeyValuePair(Of String, List(Of String)) In results
                    ' The first list for a key is stored by reference, and later lists are
                    ' appended to it. For example, K = ["a"] from PML followed by K = ["b"] from
                    ' PJL gives K = ["a", "b"].
                    If Not deviceInfo.ContainsKey(result.Key) Then
                        deviceInfo.Add(result.Key, result.Value)
                    Else
                        deviceInfo(result.Key).AddRange(result.Value)
                    End If
                Next
            Next

            ' DeviceBased is appended without a duplicate check, after all reply protocols.
            If device.ScanningEnabled Then
                'the scanning component reported that it should be able to scan on this device
                deviceProtocols.Add(LocalCommunicationProtocol.DeviceBased)
            End If

            Dim deviceProtocolStrings As New List(Of String)
            For Each protocol As LocalCommunicationProtocol In deviceProtocols
                ' Enum.GetName yields the member name, for example "Registry", not its numeric
                ' value.
                deviceProtocolStrings.Add(System.Enum.GetName(GetType(LocalCommunicationProtocol), protocol))
            Next

            formattedDeviceResponse.Add(StringTable.GetString(9940), String.Join(StringTable.GetString(9981), deviceProtocolStrings.ToArray()))

            If isJalrovik Then
                ' When any reply was Jalrovik, only the scan labels are applied, and the Konica
                ' and Brother fills are skipped.
                Dim jalrovikAdditionalLabels As Dictionary(Of String, List(Of String)) = ApplyScanLabels(deviceInfo)

                ' The labels are inserted with Add, which throws on a duplicate key, so every
                ' returned label must be absent from deviceInfo.
                If jalrovikAdditionalLabels IsNot Nothing AndAlso Not jalrovikAdditionalLabels.Count < 1 Then
                    For Each Label As KeyValuePair(Of String, List(Of String)) In jalrovikAdditionalLabels
                        deviceInfo.Add(Label.Key, Label.Value)
                    Next
                End If
            Else
                ' Jalrovik handling takes priority. The Konica family is checked before
                ' Brother, so a device reporting both only gets the Konica fill.
                If deviceProtocols.Contains(LocalCommunicationProtocol.Konica) OrElse _
                    (deviceProtocols.Contains(LocalCommunicationProtocol.KonicaPjl) OrElse _
                     deviceProtocols.Contains(LocalCommunicationProtocol.BrotherBasedKonica)) Then
                    ' The fill step's result replaces the merged dictionary rather than being
                    ' merged into it.
                    deviceInfo = FillMissingValues(deviceInfo)
                ElseIf (deviceProtocols.Contains(LocalCommunicationProtocol.Brother)) Then
                    deviceInfo = ApplyDerivedValues(deviceInfo)
                End If
            End If

            ' If a fill step returned Nothing, the whole device record is dropped, including the
            ' identity fields added above.
            If deviceInfo IsNot Nothing Then
                For Each result As KeyValuePair(Of String, List(Of String)) In deviceInfo
                    ' The filter flag passed to JoinValues is true only for keys listed by
                    ' GetDefaultFilters. Keys or joined values that are blank after trimming are
                    ' left out.
                    Dim resultValue As String = Me.JoinValues(result.Value, GetDefaultFilters().Contains(result.Key), True)
                    If (resultValue.Trim() <> "" AndAlso result.Key.Trim() <> "") Then
                        formattedDeviceResponse.Add(result.Key, resultValue)
                    End If
                Next

                responses.Add(formattedDeviceResponse)
            End If

            ' This pass runs inside the device loop over every record built so far, so earlier
            ' records are revisited each time another device is added.
            If Not responses Is Nothing AndAlso responses.Count > 0 Then
                For Each response As Dictionary(Of String, String) In responses
                    Dim spoofedSerial As String = ""
                    Dim position As String = ""

                    If (response.ContainsKey(StringTable.GetString(1350))) Then
                        spoofedSerial = response(StringTable.GetString(1350))
                    End If
                    If (response.ContainsKey(StringTable.GetString(607))) Then
                        ' The position value is converted to Unicode before it is compared, and
                        ' stays empty when its key is absent.
                        position = TextConverter.ConvertToUnicode(response(StringTable.GetString(607)))
                    End If

                    ' When RemoveAfterSubstring yields nothing, the target key keeps whatever
                    ' value it already had or stays absent.
                    Dim serial As String = RemoveAfterSubstring(position, spoofedSerial)

                    If Not String.IsNullOrEmpty(serial) Then
                        response(StringTable.GetString(9984)) = serial
                    End If
                Next
            End If
        Next

        ' The result is empty when there are no devices or when every device's record was dropped.
        Return responses
    End Function
#End Region

#End Region

End Class
