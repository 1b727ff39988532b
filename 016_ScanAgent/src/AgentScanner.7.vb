' Builds the command text for a local agent, sends it through the shared ring buffer and writes
' the reply back into the AgentInfo it was given. ProcessRequest first calls BuildCommandPayload,
' which picks the payload by the agent's command. For Scan, that payload is either a serialized
' list of base64 strings from CollectEncodedPayloads or a serialized LocalTransmission of device
' requests. The reply is decoded and routed by marker strings to XML deserialization or to one of
' two LocalTransmissionParser methods. The _cancelled flag is checked between steps, so a cancel
' stops work before serializing or sending. ResolveHostNameWithTimeout runs a name lookup under a
' timeout and uses EndQuietly and EndWhenDone to finish lookups whose result is no longer wanted.
Imports System.Collections.Generic
Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports System.Xml.Serialization
Imports DalmeBex.DCA.ScanEngine.Local
Imports DalmeBex.DCA.ScanEngine.Local.LocalTransmission

Imports DalmeBex.Common.Diagnostics
Imports DalmeBex.Common.Net.SnmpConstants

Imports DalmeBex.Common
Imports DalmeBex.DCA.Helpers
Imports DalmeBex.DCA.SNMP.Mibs
Imports DalmeBex.Common.Net
Imports DalmeBex.DCA.ScanEngine.Common

Imports DalmeBex.DCA.ScanEngine.Common.AgentServices


Partial Public Class AgentScanner
    Implements IDisposable

    ''' <summary>
    ''' Merges the Brother and PJL entries into one request tagged Brother at index 0, then appends
    ''' registry requests numbered from the next free index. When includeProtocols is False, or the
    ''' inner block fails, the registry requests start at index 0.
    ''' </summary>
    Private Function CollectBrotherAndPjlRequests(ByVal useGbt As Boolean, Optional ByVal includeProtocols As Boolean = True) As List(Of RequestResponse)

        ' Sequence number for each RequestResponse; it advances only when the merged request is
        ' added, so AppendRegistryRequests continues from 1 or from 0.
        Dim index As Integer = 0
        Dim requests As New List(Of RequestResponse)
        Try
            If includeProtocols Then

                'get the configured protocols
                Dim protocols As New List(Of DeviceProtocolEntry)
                ' Errors while filtering or gathering addresses are swallowed here, so the
                ' registry requests are still appended.
                Try
                    ' PJL entries share the address list, so they go out under the Brother tag
                    ' together with the Brother entries.
                    protocols.AddRange(Me.FilterByProtocol(LocalCommunicationProtocol.Brother))
                    protocols.AddRange(Me.FilterByProtocol(LocalCommunicationProtocol.PJL))

                    'create a list of strings based on the addresses of the protocols
                    Dim addresses As New Config.Buffers.PayloadBuffer(Of String)
                    For Each proto In protocols
                        addresses.Add(proto.Address)
                    Next


                    ' No request is added when no entries were found, so an empty address array is
                    ' never sent.
                    If addresses IsNot Nothing AndAlso addresses.Count > 0 Then
                        requests.Add(New RequestResponse(index, LocalCommunicationProtocol.Brother, addresses.ToArray(useGbt)))
                        index += 1
                    End If
                Catch ex As Exception
                End Try

            End If
            requests.AddRange(Me.AppendRegistryRequests(index))
        Catch ex As Exception
            ' A failure here discards any requests already collected and returns an empty list
            ' rather than Nothing.
            Return New List(Of RequestResponse)
        End Try
        Return requests
    End Function

    ''' <summary>
    ''' Same shape as CollectBrotherAndPjlRequests. SamsungMPS entries (only when includeMps is
    ''' True), then Samsung, then PJL entries are merged in that order into one Samsung-tagged
    ''' request at index 0, followed by registry requests.
    ''' </summary>
    Private Function CollectSamsungRequests(ByVal includeMps As Boolean) As List(Of RequestResponse)

        Dim index As Integer = 0
        Dim requests As New List(Of RequestResponse)
        Try
            'get the configured protocols
            Dim protocols As New List(Of DeviceProtocolEntry)
            Try
                If includeMps Then
                    protocols.AddRange(Me.FilterByProtocol(LocalCommunicationProtocol.SamsungMPS))
                End If
                protocols.AddRange(Me.FilterByProtocol(LocalCommunicationProtocol.Samsung))
                protocols.AddRange(Me.FilterByProtocol(LocalCommunicationProtocol.PJL))

                'create a list of strings based on the addresses of the protocols
                Dim addresses As New Config.Buffers.PayloadBuffer(Of String)
                For Each proto In protocols
                    addresses.Add(proto.Address)
                Next

                If addresses IsNot Nothing AndAlso addresses.Count > 0 Then
                    requests.Add(New RequestResponse(index, LocalCommunicationProtocol.Samsung, addresses.ToArray(False))) 'False is used here because samsung UDP does not respond to GBT
                    index += 1
                End If
            Catch ex As Exception
            End Try

            requests.AddRange(Me.AppendRegistryRequests(index))
        Catch ex As Exception
            Return New List(Of RequestResponse)
        End Try
        Return requests
    End Function

    ''' <summary>
    ''' Returns String.Empty for commands not listed below, on cancellation and on any failure
    ''' outside the inner Scan block. A failure inside that block is logged, and the payload stays
    ''' empty.
    ''' </summary>
    Private Function BuildCommandPayload(ByVal agentInfo As AgentInfo, ByVal timeout As Integer) As String
        Dim payload As String = String.Empty
        Try
            Select Case agentInfo.Commands
                Case AgentCommands.Locate
                    ' The timeout goes in as decimal text between two table strings. For example,
                    ' a timeout of 5000 gives the prefix, then "5000", then the suffix.
                    payload = StringTable.GetString(11081) + CStr(timeout) + StringTable.GetString(11084)
                Case AgentCommands.Uninstall
                    payload = StringTable.GetString(11125)
                Case AgentCommands.Disable
                    payload = StringTable.GetString(11156)
                Case AgentCommands.GetConfigure
                    payload = StringTable.GetString(11183)
                Case AgentCommands.SetConfigure
                    Dim serializer As New XmlSerializer(GetType(LocalTransmission))
                    Dim writer As New StringWriter
                    ' Cancellation is checked after the transmission is built but before the
                    ' costlier XML serialization.
                    Dim transmission As New LocalTransmission(agentInfo.Configuration)
                    If _cancelled Then
                        Return String.Empty
                    End If
                    serializer.Serialize(writer, transmission)
                    payload = writer.ToString()
                Case AgentCommands.GetLog
                    ' The log date is formatted with a table format string, given the same prefix
                    ' used by Locate and placed into a table template.
                    payload = String.Format(StringTable.GetString(11220), StringTable.GetString(11081) + agentInfo.LogInformation.LogDate.ToString(StringTable.GetString(11251)))
                Case AgentCommands.Scan
                    ' Version gate. The list-of-strings form is used when HostInfo or its
                    ' AgentVersion is missing, or when the version is lower than the table
                    ' version. For example, an agent that was never located has no HostInfo and
                    ' gets the list form.
                    If agentInfo.HostInfo Is Nothing OrElse agentInfo.HostInfo.AgentVersion Is Nothing OrElse agentInfo.HostInfo.AgentVersion.CompareTo(New Version(StringTable.GetString(11272))) < 0 Then
                        Dim serializer As New XmlSerializer(GetType(List(Of String)))
                        Dim writer As New StringWriter

                        Dim encodedPayloads As List(Of String) = Me.CollectEncodedPayloads()
                        If _cancelled Then
                            Return String.Empty
                        End If
                        serializer.Serialize(writer, encodedPayloads)
                        ' The same table string opens the payload and separates the timeout from
                        ' the serialized list.
                        payload = StringTable.GetString(11081) + CStr(timeout) + StringTable.GetString(11081) + writer.ToString()
                    Else
                        Try
                            ' When a locate result exists, Requests is rebuilt from it with this
                            ' timeout. Otherwise whatever Requests already holds is serialized.
                            If agentInfo.Locate2 IsNot Nothing Then
                                agentInfo.Requests = New LocalTransmission.DataRequests(Me.BuildDeviceRequests(agentInfo.Locate2), timeout)
                            End If

                            Dim serializer As New XmlSerializer(GetType(LocalTransmission))
                            Dim writer As New StringWriter
                            Dim transmission As New LocalTransmission(agentInfo.Requests)
                            If _cancelled Then
                                Return String.Empty
                            End If
                            serializer.Serialize(writer, transmission)
                            payload = writer.ToString()
                        Catch ex As Exception
                            _logger.LogAgentError(StringTable.GetString(11287), ex.Message)
                            _logger.LogAgentDiagnostics(ex.StackTrace)
                        End Try
                    End If
            End Select
        Catch
            Return String.Empty
        End Try
        Return payload
    End Function

    ''' <summary>
    ''' The agent is passed ByRef and receives the Status, Payload and parsed results. The steps run
    ''' in order: build the payload, pick the protocol, send through the ring buffer, then parse the
    ''' reply. Any exception is logged, and fields set before it stay on the agent.
    ''' </summary>
    Public Sub ProcessRequest(ByRef agent As AgentInfo, ByVal timeout As Integer)
        Try
            If _cancelled Then
                Return
            End If

            Dim payload As String = Me.BuildCommandPayload(agent, timeout)
            If _cancelled Then
                Return
            End If

            Dim protocol As ProtocolType = Me.ResolveProtocolType(agent.HostInfo)

            Dim request As New Support.TransportRequest(payload, agent.RequestText, protocol)

            ' Stays 0 when no locate result exists; SendRequest receives it together with the
            ' timeout.
            Dim deviceCount As Integer = 0
            If Not agent.Locate2 Is Nothing Then
                deviceCount = agent.Locate2.DeviceCount
            End If

            Dim result As Support.RingBuffer.ScanStatus = Me._ringBuffer.SendRequest(request, timeout, deviceCount)

            ' The status is stored for every outcome, even when no bytes come back.
            agent.Status = result
            If result = Support.RingBuffer.ScanStatus.Found AndAlso request.ResponseBytes IsNot Nothing Then
                agent.Payload = New List(Of Byte)(request.ResponseBytes)
                ' Decoding uses code page 1252, the same code page CollectEncodedPayloads uses to
                ' encode outgoing strings.
                Dim textEncoding As Encoding = Encoding.GetEncoding(1252)
                Dim response As String = textEncoding.GetString(agent.Payload.ToArray)
                _logger.LogAgentDiagnostics(String.Format(StringTable.GetString(11372), StringTable.GetString(450), response))

                ' Three branches. A reply with the first marker and without the second is
                ' deserialized directly as LocalTransmission XML. A reply with the third marker is
                ' parsed as a locate reply. Anything else is parsed as a data reply.
                If response.Contains(StringTable.GetString(11429)) AndAlso Not response.Contains(StringTable.GetString(11456)) Then

                    ' NUL characters at both ends are stripped so the end-marker test and the XML
                    ' reader see only the text.
                    Dim trimmed As String = response.Trim(Chr(0))
                    If trimmed.EndsWith(StringTable.GetString(11491)) Then
                        Dim serializer As New XmlSerializer(GetType(LocalTransmission))
                        Dim reader As New XmlTextReader(New StringReader(trimmed))
                        ' DTD processing is prohibited, so a reply cannot bring in a document type
                        ' definition.
                        reader.DtdProcessing = DtdProcessing.Prohibit
                        Try
                            Dim transmission As LocalTransmission = DirectCast(serializer.Deserialize(reader), LocalTransmission)
                            With transmission
                                If .TransmissionObject IsNot Nothing Then
                                    ' Dispatches on the runtime type of the transmitted object.
                                    ' Any other type leaves the agent with only its Status and raw
                                    ' Payload.
                                    If TypeOf (.TransmissionObject) Is AgentLocate Then

                                        agent.HostInfo = transmission.AgentHostInformation
                                        agent.Locate2 = DirectCast(.TransmissionObject, AgentLocate)

                                        'Set devices as located from the device response
                                        agent.Locate2.isLocated = True
                                    ElseIf TypeOf (.TransmissionObject) Is DataResponses Then
                                        agent.Responses = DirectCast(.TransmissionObject, DataResponses)
                                        ' Records are built with the HostInfo already on the
                                        ' agent, because this branch does not replace it.
                                        agent.Records = Me.BuildDeviceRecords(agent.Responses, agent.HostInfo, agent.RequestText)
                                    ElseIf TypeOf (.TransmissionObject) Is AgentConfiguration Then
                                        agent.Configuration = DirectCast(.TransmissionObject, AgentConfiguration)
                                        agent.HostInfo = transmission.AgentHostInformation
                                    ElseIf TypeOf (.TransmissionObject) Is AgentLogInformation Then
                                        agent.HostInfo = transmission.AgentHostInformation
                                        agent.LogInformation = DirectCast(.TransmissionObject, AgentLogInformation)
                                    End If
                                End If
                            End With
                        Catch ex As Exception
                            ' A deserialization failure is logged, and the raw Payload is kept.
                            _logger.LogAgentError(StringTable.GetString(11645), ex)
                        End Try
                    Else
                        ' Without the end marker the raw bytes are dropped, so callers see an
                        ' empty payload.
                        agent.Payload = New List(Of Byte)
                        _logger.LogAgentError(StringTable.GetString(11532))
                    End If
                ElseIf response.Contains(StringTable.GetString(11692)) Then
                    'locate has been used, standard locate response received 
                    Dim located As LocalTransmission = LocalTransmissionParser.ParseLocalTransmission(response)
                    agent.HostInfo = located.AgentHostInformation
                    ' DirectCast throws if the object is not an AgentLocate; the outer handler
                    ' then logs it.
                    agent.Locate2 = DirectCast(located.TransmissionObject, AgentLocate)
                Else

                    'locate has not been used, standard data response received 
                    If _cancelled Then
                        Return
                    End If
                    ' When this returns Nothing, the agent gets no host information or records
                    ' from the reply.
                    Dim dataTransmission As LocalTransmission = LocalTransmissionParser.ParseTransmission(response)
                    If dataTransmission IsNot Nothing Then
                        agent.HostInfo = dataTransmission.AgentHostInformation
                        agent.Responses = DirectCast(dataTransmission.TransmissionObject, DataResponses)

                        agent.Records = Me.BuildDeviceRecords(agent.Responses, agent.HostInfo, agent.RequestText)
                    End If
                End If

            Else
                ' No response, or a status other than Found, leaves an empty list rather than
                ' Nothing.
                agent.Payload = New List(Of Byte)
            End If

        Catch ex As Exception
            _logger.LogAgentError(StringTable.GetString(11707), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Walks every entry under every key of the protocol map. PJL and Registry addresses are used
    ''' as they are, and PML addresses are encoded as a get-agent command. Each string is turned
    ''' into code-page-1252 bytes and then into base64.
    ''' </summary>
    Private Function CollectEncodedPayloads() As List(Of String)

        Dim payloads As New List(Of String)
        Dim protocolMap As Dictionary(Of String, List(Of DeviceProtocolEntry)) = PrinterProtocolCatalog.BuildProtocolMap()

        Dim key As String
        For Each key In protocolMap.Keys
            For Each entry As DeviceProtocolEntry In protocolMap(key)
                Dim ProtocolString As String = ""
                Select Case entry.Protocol
                    Case LocalCommunicationProtocol.PJL, LocalCommunicationProtocol.Registry
                        ProtocolString = entry.Address
                    Case LocalCommunicationProtocol.PML
                        ProtocolString = _
                        (New Config.Codecs.PmlEncoder(entry.Address, Config.Codecs.PmlEncoder.Request.GetAgentCommand, "")).EncodedText
                End Select
                ' Any other protocol leaves ProtocolString empty, and base64 of an empty array is
                ' empty, so the check below skips those entries.
                ProtocolString = Convert.ToBase64String(Encoding.GetEncoding(1252).GetBytes(ProtocolString))
                If Not String.IsNullOrEmpty(ProtocolString) Then
                    payloads.Add(ProtocolString.Trim)
                End If
            Next
        Next

        Return payloads

    End Function

    ''' <summary>
    ''' Runs SocketSender.ResolveHostName asynchronously and waits up to timeout milliseconds.
    ''' Hostname2 gets the result, or "" on a timeout or error. On a cancel after completion, the
    ''' result is discarded and Hostname2 is left unchanged.
    ''' </summary>
    Private Sub ResolveHostNameWithTimeout(ByRef agent As AgentInfo, ByRef timeout As Integer)
        Try
            Dim resolver As New IpResolver(AddressOf SocketSender.ResolveHostName)
            If _cancelled Then
                Return
            End If
            Dim asyncResult As IAsyncResult = resolver.BeginInvoke(agent.RequestText, timeout, Nothing, Nothing)
            ' True only when the lookup finished within the timeout; the False argument skips
            ' leaving a synchronization context before the wait.
            If asyncResult.AsyncWaitHandle.WaitOne(timeout, False) Then
                If _cancelled Then
                    ' Every BeginInvoke still needs a matching EndInvoke; EndQuietly makes that
                    ' call and ignores any error from the lookup.
                    EndQuietly(asyncResult, AddressOf resolver.EndInvoke)
                    Return
                End If
                agent.Hostname2 = resolver.EndInvoke(asyncResult)
            Else
                ' The lookup is still running, so calling EndInvoke now would block. EndWhenDone
                ' defers it until the wait handle signals.
                EndWhenDone(asyncResult, AddressOf resolver.EndInvoke)
                agent.Hostname2 = ""
            End If
        Catch ex As Exception
            agent.Hostname2 = ""
        End Try
    End Sub

    ''' <summary>
    ''' Ends an asynchronous call whose result is no longer wanted, ignoring its error, and
    ''' releases its wait handle.
    ''' </summary>
    Private Shared Sub EndQuietly(ByVal asyncResult As IAsyncResult, ByVal endCall As Action(Of IAsyncResult))
        Try
            ' The result is unwanted, so any exception from the ended call, including one raised
            ' by the lookup itself, is swallowed.
            endCall(asyncResult)
        Catch
        End Try
        ' The handle is closed only after endCall returns, so the call has finished before its
        ' handle is released.
        asyncResult.AsyncWaitHandle.Close()
    End Sub

    ''' <summary>
    ''' Ends, once it finishes, a call that outlived the wait for it.
    ''' </summary>
    Private Shared Sub EndWhenDone(ByVal asyncResult As IAsyncResult, ByVal endCall As Action(Of IAsyncResult))
        ' The timeout of -1 waits without limit, and executeOnlyOnce True fires the callback once,
        ' on a pool thread, when the call completes; that callback then ends the call and closes
        ' its handle.
        ThreadPool.RegisterWaitForSingleObject(asyncResult.AsyncWaitHandle, Sub(state As Object, timedOut As Boolean) EndQuietly(asyncResult, endCall), Nothing, -1, True)
    End Sub

End Class
