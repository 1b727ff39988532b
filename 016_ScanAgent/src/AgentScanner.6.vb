Imports DalmeBex.DCA.ScanEngine.Local.LocalTransmission

Partial Public Class AgentScanner
    Implements IDisposable

#Region "Jalrovik Based Device Addresses"

    ''' <summary>
    ''' Gets a list of SNMP addresses to query for Jalrovik-based devices.
    ''' </summary>
    ''' <param name="jalrovikInfo">The <see cref="JalrovikBasedLocalInfo"/> to query.</param>
    ''' <returns>The populated address list for a Jalrovik-based device.</returns>
    Private Function BuildJalrovikRequests(ByVal jalrovikInfo As JalrovikBasedLocalInfo) As List(Of RequestResponse)
        'initialize list
        Dim addresses As New List(Of RequestResponse)

        'create command codec collection needed for non-vanilla Jalrovik commands
        If _labelLookup Is Nothing Then _labelLookup = New DeviceRegistry.CommandCodecCollection

        'load initialization string into codec collection
        _labelLookup.AddEntry(jalrovikInfo.InitializationString)

        'grab jalrovik scan labels using init string
        Dim labelMap As Dictionary(Of JalrovikScanLabels, List(Of DeviceProtocolEntry)) = _
            BuildLabelMap(jalrovikInfo.InitializationString)

        'add address for jalrovik scan labels
        If _jalrovikScanLabelsByInfo Is Nothing Then
            _jalrovikScanLabelsByInfo = New Dictionary(Of JalrovikBasedLocalInfo, Dictionary(Of Integer, JalrovikScanLabels))
        End If
        ' If the same info is built again, entries are overwritten by index rather than
        ' cleared first.
        If Not _jalrovikScanLabelsByInfo.ContainsKey(jalrovikInfo) Then
            'add device
            _jalrovikScanLabelsByInfo.Add(jalrovikInfo, New Dictionary(Of Integer, JalrovikScanLabels))
        End If
        'add addresses for scan labels
        Dim count As Integer = 0
        ' loop through scan template initialization type
        For Each jalrovikScanLabel As KeyValuePair(Of JalrovikScanLabels, List(Of DeviceProtocolEntry)) In labelMap
            Dim initializationValue As DeviceProtocolEntry
            ' loop through scan template initialization
            For Each initializationValue In jalrovikScanLabel.Value
                ' store type
                _jalrovikScanLabelsByInfo(jalrovikInfo)(count) = jalrovikScanLabel.Key
                'add address
                addresses.Add(New RequestResponse(count, LocalCommunicationProtocol.Jalrovik, initializationValue.Address))
                ' The count is shared across all labels, so request indices run contiguously
                ' over every entry, and the registry requests continue from the last one. For
                ' example, two labels with 3 and 2 entries give indices 0 to 4, and the
                ' registry requests start at 5.
                count += 1
            Next
        Next

        ' add generic SNMP
        addresses.AddRange(AppendRegistryRequests(count))
        ' The order is the Jalrovik label requests followed by the registry requests, matching
        ' the indices stored above.
        Return addresses
    End Function

    ''' <summary>
    ''' Gets a standard set of SNMP addresses.
    ''' </summary>
    ''' <param name="startCount">The index of the first address.</param>
    ''' <returns>The populated address list.</returns>
    Private Function AppendRegistryRequests(ByVal startCount As Integer) As List(Of RequestResponse)
        'initialize list
        Dim addresses As New List(Of RequestResponse)
        Dim oids As New List(Of DeviceProtocolEntry)

        Try
            ' RFC-3805
            oids.AddRange(FilterByProtocol(LocalCommunicationProtocol.Registry))
            ' Add address for public OIDs
            Dim lblOid As DeviceProtocolEntry
            For Each lblOid In oids

                ' Indices continue from the caller's last index. Because startCount is ByVal,
                ' the increments below are not seen by the caller.
                addresses.Add(New RequestResponse(startCount, lblOid.Protocol, lblOid.Address))
                startCount += 1
            Next
        Catch ex As Exception
            ' Any failure discards the partly built list. Callers then append nothing for the
            ' registry but keep their own requests.
            _logger.Debug(StringTable.GetString(10734), ex)
            Return New List(Of RequestResponse)
        End Try

        Return addresses

    End Function

    ''' <summary>
    ''' Gets a standard set of SNMP addresses.
    ''' </summary>
    ''' <param name="pmlAndPjl">Determines whether the request is serialized as a combined PML and PJL request.</param>
    ''' <param name="pjl">Determines whether the list includes PJL addresses.</param>
    ''' <param name="pml">Determines whether the list includes PML addresses.</param>
    ''' <returns>The populated address list.</returns>
    Private Function BuildPmlAndPjlRequests(ByVal pmlAndPjl As Boolean, Optional ByVal pjl As Boolean = True, Optional ByVal pml As Boolean = True) As List(Of RequestResponse)
        'initialize list
        Dim count As Integer = 0

        Dim addresses As New List(Of RequestResponse)

        Try
            'create vendor destination lists
            Dim pmlVendorDestinations As New List(Of DeviceProtocolEntry)
            If pml Then
                ' PML
                pmlVendorDestinations.AddRange(FilterByProtocol(LocalCommunicationProtocol.PML))
            End If

            Dim pjlVendorDestinations As New List(Of DeviceProtocolEntry)
            If pjl Then
                ' PJL
                pjlVendorDestinations.AddRange(FilterByProtocol(LocalCommunicationProtocol.PJL))
            End If

            'if PML...
            If pml Then
                ' Add address for PML
                Try
                    Dim eioInitList As New Config.Buffers.PayloadBuffer(Of String)
                    Dim vendorDestination As DeviceProtocolEntry

                    For Each vendorDestination In pmlVendorDestinations
                        Dim result As String =
                            New Config.Codecs.PmlEncoder(vendorDestination.Address, Config.Codecs.PmlEncoder.KonicaOidStatus.Registry, "").PmlSetCommand
                        ' An encoder that yields no command contributes nothing to the bundle.
                        If Not String.IsNullOrEmpty(result) Then
                            eioInitList.Add(result)
                        End If
                    Next

                    ' PJL
                    For Each vendorDestination In pjlVendorDestinations
                        eioInitList.Add(vendorDestination.Address)
                    Next

                    ' This is always one PML request at index 0, even when the buffer is
                    ' empty. It bundles every PML set command and then every PJL address; the
                    ' PJL list is empty when pjl is False.
                    addresses.Add(New RequestResponse(count, LocalCommunicationProtocol.PML, eioInitList.Serialize(pmlAndPjl)))
                Catch ex As Exception
                    ' When the build fails, the count still advances below. The registry
                    ' requests then start at 1 and no request has index 0.
                    _logger.Debug(StringTable.GetString(10734), ex)
                End Try

                ' increase count
                count += 1

                'otherwise, if just PJL...
            ElseIf pjl Then
                Try
                    'get initialization list
                    Dim eioInitList As New Config.Buffers.PayloadBuffer(Of String)

                    ' PJL
                    For Each vendorDestination In pjlVendorDestinations
                        eioInitList.Add(vendorDestination.Address)
                    Next
                    'add address for PJL
                    If eioInitList IsNot Nothing AndAlso eioInitList.Count > 0 Then
                        ' A PJL request is added only when at least one PJL entry exists.
                        ' Otherwise the registry requests start at 0.
                        addresses.Add(New RequestResponse(count, LocalCommunicationProtocol.PJL, eioInitList.Serialize(pmlAndPjl)))
                        count += 1
                    End If
                Catch ex As Exception
                    _logger.Debug(StringTable.GetString(10734), ex)
                End Try
            End If

            ' add generic SNMP
            addresses.AddRange(AppendRegistryRequests(count))
        Catch
            ' A failure outside the inner handlers discards every request built so far,
            ' including the PML or PJL one.
            Return New List(Of RequestResponse)
        End Try

        Return addresses
    End Function

    ''' <summary>
    ''' Gets a list of SNMP addresses specific to NPAP devices.
    ''' </summary>
    ''' <returns>A NPAP-populated address list.</returns>
    Private Function BuildNpapRequest() As List(Of RequestResponse)
        'initialize list
        Dim count As Integer = 0
        Dim addresses As New List(Of RequestResponse)

        Try
            ' NPAP
            Try
                ' The NPAP payload comes from the string table rather than the protocol entry
                ' lookup.
                addresses.Add(New RequestResponse(count, LocalCommunicationProtocol.NPAP, StringTable.GetString(10841)))
            Catch ex As Exception
                _logger.Debug(StringTable.GetString(10734), ex)
            End Try
            ' The count advances even if adding the NPAP request failed, so the registry
            ' requests always start at 1.
            count += 1

            ' add generic SNMP
            addresses.AddRange(AppendRegistryRequests(count))
        Catch
            ' This discards the NPAP request too, so the caller gets an empty list.
            Return New List(Of RequestResponse)
        End Try

        Return addresses
    End Function

    ''' <summary>
    ''' Gets a list of SNMP addresses specific to OKI devices.
    ''' </summary>
    ''' <param name="skipPJL">Determines whether the OKI resource addresses should be skipped.</param>
    ''' <returns>An OKI-populated address list.</returns>
    Private Function BuildOkiRequests(ByVal skipPJL As Boolean) As List(Of RequestResponse)
        'initialize list
        Dim count As Integer = 0
        Dim addresses As New List(Of RequestResponse)
        Dim tempVendorDestinations As New List(Of DeviceProtocolEntry)

        Try
            ' OKI
            If Not skipPJL Then

                Try
                    ' All OKI resource addresses are bundled into a single status request.
                    tempVendorDestinations.AddRange(FilterByProtocol(LocalCommunicationProtocol.OKIResource))

                    Dim vendorStrings As New List(Of String)
                    For Each vendorDest As DeviceProtocolEntry In tempVendorDestinations
                        vendorStrings.Add(vendorDest.Address)
                    Next
                    Dim pjlCommand As New Config.Commands.CommandPayload(vendorStrings)
                    ' The count advances only when this request was added. A failure is
                    ' logged, and the registry requests then start at 0.
                    addresses.Add(New RequestResponse(count, LocalCommunicationProtocol.OKIResource, pjlCommand.ScanLabelOkiSnmpStatus))

                    count += 1
                Catch ex As Exception
                    _logger.Debug(StringTable.GetString(10734), ex)
                End Try

            End If

            ' add generic SNMP
            addresses.AddRange(AppendRegistryRequests(count))
        Catch
            ' This discards any OKI request already added.
            Return New List(Of RequestResponse)
        End Try

        Return addresses
    End Function

    ''' <summary>
    ''' Gets a list of SNMP addresses for the given vendor protocol.
    ''' </summary>
    ''' <param name="pmlAndPjl">Determines whether the request is serialized as a combined PML and PJL request.</param>
    ''' <param name="pjl">Determines whether PJL-based addresses are included.</param>
    ''' <param name="vendorDest">The <see cref="LocalCommunicationProtocol"/> specifying the vendor to query.</param>
    ''' <returns>The populated address list.</returns>
    Private Function BuildProtocolRequests(ByVal pmlAndPjl As Boolean, ByVal pjl As Boolean, ByVal vendorDest As LocalCommunicationProtocol) As List(Of RequestResponse)
        'initialize list
        Dim count As Integer = 0
        Dim addresses As New List(Of RequestResponse)

        Try
            ' KM-500
            If pjl Then
                Dim vendorDestinations As New List(Of DeviceProtocolEntry)
                Try
                    vendorDestinations.AddRange(FilterByProtocol(vendorDest))
                    'Add Km-500 specific PJL
                    If vendorDest = LocalCommunicationProtocol.BrotherBasedKonica OrElse vendorDest = LocalCommunicationProtocol.KonicaPjl Then
                        ' Konica variants also get the standard PJL entries, appended after
                        ' the vendor-specific ones.
                        vendorDestinations.AddRange(FilterByProtocol(LocalCommunicationProtocol.PJL))
                    Else
                        ' Other vendors are never serialized as combined PML and PJL. The
                        ' parameter is ByVal, so the caller's value is unchanged.
                        pmlAndPjl = False
                    End If

                    Dim pjlInitList As New Config.Buffers.PayloadBuffer(Of String)
                    ' PJL
                    Dim vendorDestination As DeviceProtocolEntry
                    For Each vendorDestination In vendorDestinations
                        pjlInitList.Add(vendorDestination.Address)
                    Next
                    ' A request is added only when there is at least one entry. The count
                    ' advances only then.
                    If pjlInitList IsNot Nothing AndAlso pjlInitList.Count > 0 Then
                        addresses.Add(New RequestResponse(count, vendorDest, pjlInitList.Serialize(pmlAndPjl)))
                        count += 1
                    End If
                Catch ex As Exception
                    _logger.Debug(StringTable.GetString(10734), ex)
                End Try
            End If

            ' add generic SNMP
            addresses.AddRange(AppendRegistryRequests(count))
        Catch ex As Exception
            ' This discards any vendor request already added.
            Return New List(Of RequestResponse)
        End Try

        Return addresses
    End Function

    ''' <summary>
    ''' Gets a list of SNMP addresses for PJL-based devices.
    ''' </summary>
    ''' <param name="pmlAndPjl">Determines whether the request is serialized as a combined PML and PJL request.</param>
    ''' <param name="pjl">Determines whether PJL-based addresses are included.</param>
    ''' <returns>The populated address list for a PJL-based device.</returns>
    Private Function BuildPjlRequests(ByVal pmlAndPjl As Boolean, Optional ByVal pjl As Boolean = True) As List(Of RequestResponse)
        Dim count As Integer = 0
        Dim addresses As New List(Of RequestResponse)

        Try
            'add PJL
            If pjl Then
                Dim tempVendorDestinations As New List(Of DeviceProtocolEntry)
                Try
                    tempVendorDestinations.AddRange(FilterByProtocol(LocalCommunicationProtocol.PJL))

                    Dim eioInitList As New Config.Buffers.PayloadBuffer(Of String)
                    ' PJL
                    Dim vendorDestination As DeviceProtocolEntry
                    For Each vendorDestination In tempVendorDestinations
                        eioInitList.Add(vendorDestination.Address)
                    Next

                    If eioInitList IsNot Nothing AndAlso eioInitList.Count > 0 Then
                        ' All PJL entries are sent as one request at index 0. Its
                        ' serialization follows pmlAndPjl.
                        addresses.Add(New RequestResponse(count, LocalCommunicationProtocol.PJL, eioInitList.Serialize(pmlAndPjl)))
                        count += 1
                    End If
                Catch ex As Exception
                    _logger.Debug(StringTable.GetString(10734), ex)
                End Try
            End If

            ' add generic SNMP
            addresses.AddRange(AppendRegistryRequests(count))
        Catch ex As Exception
            ' This discards any PJL request already added.
            Return New List(Of RequestResponse)
        End Try

        Return addresses
    End Function

#End Region

End Class
