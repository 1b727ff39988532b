' Maps printer port text to a named protocol group, where each group holds the local communication
' protocols and address strings that can serve it. BuildProtocolMap fills a shared dictionary on
' its first call, using string-table lookups and entries generated by AddProtoPort, and returns
' that same instance on every call. FindProtocolGroup trims the incoming port, walks the map group
' by group and returns the first key whose entry addresses contain the port text. If nothing
' matches, it logs a warning and returns an empty string. No setup call is needed, because
' FindProtocolGroup triggers the build itself.
Imports DalmeBex.DCA.ScanEngine.Local.LocalTransmission

Public Class PrinterProtocolCatalog
    ''' <summary>
    ''' Relative to the local-machine hive, this is the registry key under which Windows keeps one
    ''' subkey per installed print queue.
    ''' </summary>
    Private Const csSpoolerRegistryPath As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers"
    ''' <summary>
    ''' Cache of group key to protocol entries. It stays Nothing until the first BuildProtocolMap
    ''' call and is assigned nowhere else in this class, so all callers share the one instance.
    ''' </summary>
    Private Shared mdicPorts As Dictionary(Of String, List(Of AgentScanner.DeviceProtocolEntry))
    ''' <summary>
    ''' Shared trace sink, created once when the class is first used. In this class only the
    ''' no-match warning in FindProtocolGroup writes to it.
    ''' </summary>
    Private Shared ReadOnly moTrace As New DiagnosticLog(StringTable.GetString(8674), StringTable.GetString(411))
    ''' <summary>
    ''' Returns the group key for a port text, matched by substring against every entry address. It
    ''' returns String.Empty when the input is missing or no address contains it. Only the group
    ''' name comes back, so a caller that needs the protocols must read that group's list from
    ''' BuildProtocolMap.
    ''' </summary>
    Friend Shared Function FindProtocolGroup(ByVal arsPort As String) As String
        ' A missing port exits before trimming, map building or logging, so it never produces the
        ' warning below.
        If CollectionExtensions.IsNothing(arsPort) Then Return String.Empty
        ' Padding is dropped, so " P1 " searches for "P1"; case is not folded, because Contains
        ' compares ordinally. An all-space input becomes empty, and Contains of an empty string is
        ' True, so it returns the first group that has any non-null address.
        arsPort = arsPort.Trim

        'Loop through the full list of DCA printer ports
        Dim colPorts As Dictionary(Of String, List(Of AgentScanner.DeviceProtocolEntry)) = BuildProtocolMap()

        ' These loop variables are declared up front because the For Each statements below reuse
        ' them by name instead of declaring their own.
        Dim sKey As String
        Dim lProto As List(Of AgentScanner.DeviceProtocolEntry)
        Dim oProto As AgentScanner.DeviceProtocolEntry
        ' Keys are visited in the dictionary's enumeration order and the first hit wins. If one
        ' port text is contained in addresses from two groups, the group reached first is
        ' returned.
        For Each sKey In colPorts.Keys
            'If we've got a valid port, compare the port display to the passed in port display.  With this
            'we will find matches like 6343/TCP vs 6343/UDP
            If CollectionExtensions.IsNothing(sKey) Then GoTo NextPort
            ' The key comes from this same dictionary's Keys collection, so the indexer always
            ' finds it here.
            lProto = colPorts.Item(sKey)
            For Each oProto In lProto
                ' An entry without an address can never match, so it is skipped through NextProto,
                ' which only advances the inner loop.
                If CollectionExtensions.IsNothing(oProto.Address) Then GoTo NextProto
                ' This is a substring test, not equality: an address that embeds the port text
                ' anywhere matches. For example, a query "P1" matches both "P1" and "XP1Y".
                If oProto.Address.Contains(arsPort) Then Return sKey
NextProto:
            Next
NextPort:
        Next

        ' Reached only after every entry of every group failed to match. The message joins two
        ' string-table fragments around the trimmed port.
        moTrace.TraceWarning(StringTable.GetString(455) & arsPort & StringTable.GetString(486))
        ' The same empty result is returned for missing input, so callers cannot tell the two
        ' cases apart from the return value.
        Return String.Empty
    End Function
    ''' <summary>
    ''' Builds the group-to-protocols table on the first call and returns the cached dictionary
    ''' itself every time. A caller that edits the result changes what FindProtocolGroup searches
    ''' afterwards.
    ''' </summary>
    Friend Shared Function BuildProtocolMap() As Dictionary(Of String, List(Of AgentScanner.DeviceProtocolEntry))
        ' Once the field is set, this whole block is skipped on later calls, even if an earlier
        ' build stopped partway.
        If (mdicPorts Is Nothing) Then
            ' The field is assigned before it is filled. If any Add below throws, for example on a
            ' duplicate or Nothing key, the partly filled dictionary stays cached and later calls
            ' return it without retrying.
            mdicPorts = New Dictionary(Of String, List(Of AgentScanner.DeviceProtocolEntry))
            Dim lPort As List(Of AgentScanner.DeviceProtocolEntry)
            ' Every hand-written group follows one pattern: add the key with a new empty list,
            ' fetch that list back through the indexer, then append entries. The fetched list is
            ' the object stored in the dictionary, so appending through lPort fills the map entry
            ' directly.
            mdicPorts.Add(StringTable.GetString(523), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(523))
            ' Each entry pairs a protocol value with an address string. FindProtocolGroup reads
            ' only the address; the protocol value is for callers that take the list from the map.
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.KonicaPjl, StringTable.GetString(568)))
            ' Clearing lPort only drops the local reference, and the list stays in the dictionary.
            ' It closes one group before lPort is pointed at the next.
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(607), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(607))
            ' This group and the next three each hold a single Registry entry.
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Registry, StringTable.GetString(650)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(844), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(844))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Registry, StringTable.GetString(895)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(1091), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(1091))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Registry, StringTable.GetString(1140)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(1350), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(1350))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Registry, StringTable.GetString(1397)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(1603), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(1603))
            ' Here two protocols share one address. A lookup that hits this address resolves to
            ' this group, and its list offers both protocols as candidates.
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(1646)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(1646)))
            lPort = Nothing
            ' This is the largest hand-written group, with seven entries. Lists keep insertion
            ' order, so a caller walking it in order sees PML first and Brother last.
            mdicPorts.Add(StringTable.GetString(1695), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(1695))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(1742)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PJL, StringTable.GetString(1793)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(1844)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(1879)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(1954)))
            ' BrotherBasedKonica and Brother share the same address string within this group.
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.BrotherBasedKonica, StringTable.GetString(2013)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(2013)))
            lPort = Nothing
            ' This group mixes five protocols, including Registry, so Registry entries are not
            ' limited to single-entry groups.
            mdicPorts.Add(StringTable.GetString(2066), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(2066))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(2097)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PJL, StringTable.GetString(2170)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Registry, StringTable.GetString(2209)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(2429)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(2468)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(2527), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(2527))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(2566)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(2639)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(2708)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(2759)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(2820)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(2879), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(2879))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(2920)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(2993)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(3062)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(3113)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(3174)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(3233), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(3233))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(3262)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(3262)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(3317), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(3317))
            ' KonicaPjl and Samsung are registered against one shared address.
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.KonicaPjl, StringTable.GetString(3352)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Samsung, StringTable.GetString(3352)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(3385), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(3385))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(3432)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(3487)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(3564)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.BrotherBasedKonica, StringTable.GetString(3623)))
            lPort = Nothing
            ' This group and the next two each hold PML, OKIResource and Konica, in that order.
            mdicPorts.Add(StringTable.GetString(3674), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(3674))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(3719)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(3774)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(3851)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(3910), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(3910))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(3961)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(4016)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(4093)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(4152), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(4152))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(4201)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(4256)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(4333)))
            lPort = Nothing
            ' This group and the following ones, down to the key read from string 4949, each hold
            ' exactly PML then OKIResource.
            mdicPorts.Add(StringTable.GetString(4392), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(4392))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(4445)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(4500)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(4577), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(4577))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(4628)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(4683)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(4760), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(4760))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(4817)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(4872)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(4949), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(4949))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(5004)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(5059)))
            lPort = Nothing

            ' Seven helper calls merge 21 generated groups, three per call. Each call passes a
            ' description and an integer pair that go unchanged into the generated keys and
            ' addresses.
            For Each oEntry As KeyValuePair(Of String, List(Of AgentScanner.DeviceProtocolEntry)) In AddProtoPort(StringTable.GetString(5136), 4, 1)
                ' The helper's list objects are stored as they are, and the helper's own
                ' dictionary is dropped after the loop. A generated key equal to one already in
                ' the map makes this Add throw.
                mdicPorts.Add(oEntry.Key, oEntry.Value)
            Next
            For Each oEntry As KeyValuePair(Of String, List(Of AgentScanner.DeviceProtocolEntry)) In AddProtoPort(StringTable.GetString(5173), 4, 2)
                mdicPorts.Add(oEntry.Key, oEntry.Value)
            Next
            For Each oEntry As KeyValuePair(Of String, List(Of AgentScanner.DeviceProtocolEntry)) In AddProtoPort(StringTable.GetString(5208), 4, 3)
                mdicPorts.Add(oEntry.Key, oEntry.Value)
            Next
            For Each oEntry As KeyValuePair(Of String, List(Of AgentScanner.DeviceProtocolEntry)) In AddProtoPort(StringTable.GetString(5249), 4, 4)
                mdicPorts.Add(oEntry.Key, oEntry.Value)
            Next
            ' From here only the first integer varies while the second stays 1, giving pairs 5/1,
            ' 6/1 and 8/1 after the 4/1 to 4/4 run above.
            For Each oEntry As KeyValuePair(Of String, List(Of AgentScanner.DeviceProtocolEntry)) In AddProtoPort(StringTable.GetString(5288), 5, 1)
                mdicPorts.Add(oEntry.Key, oEntry.Value)
            Next
            For Each oEntry As KeyValuePair(Of String, List(Of AgentScanner.DeviceProtocolEntry)) In AddProtoPort(StringTable.GetString(5297), 6, 1)
                mdicPorts.Add(oEntry.Key, oEntry.Value)
            Next
            For Each oEntry As KeyValuePair(Of String, List(Of AgentScanner.DeviceProtocolEntry)) In AddProtoPort(StringTable.GetString(5308), 8, 1)
                mdicPorts.Add(oEntry.Key, oEntry.Value)
            Next

            ' Hand-written groups resume here, using the same add, fetch and append pattern as
            ' before the generated ones.
            mdicPorts.Add(StringTable.GetString(5331), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(5331))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(5370)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(5370)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(5405), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(5405))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PML, StringTable.GetString(5438)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(5438)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(5487)))
            lPort = Nothing
            ' A single-entry group like this one ties its address to exactly one protocol.
            mdicPorts.Add(StringTable.GetString(5546), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(5546))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.PJL, StringTable.GetString(5577)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(5610), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(5610))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Samsung, StringTable.GetString(5643)))
            lPort = Nothing
            ' This group and the one read from string 5954 each carry Konica, BrotherBasedKonica
            ' and Samsung with three separate addresses.
            mdicPorts.Add(StringTable.GetString(5692), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(5692))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(5727)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.BrotherBasedKonica, StringTable.GetString(5786)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Samsung, StringTable.GetString(5839)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(5886), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(5886))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Samsung, StringTable.GetString(5907)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(5954), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(5954))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(5983)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.BrotherBasedKonica, StringTable.GetString(6042)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Samsung, StringTable.GetString(6093)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(6138), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(6138))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Samsung, StringTable.GetString(6173)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(6224), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(6224))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.BrotherBasedKonica, StringTable.GetString(6253)))
            lPort = Nothing
            ' This Konica-only group and the following ones, through the key read from string
            ' 7036, each have a single address.
            mdicPorts.Add(StringTable.GetString(6304), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(6304))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(6343)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(6402), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(6402))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(6457)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(6516), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(6516))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(6571)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(6630), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(6630))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(6669)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(6728), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(6728))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(6777)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(6836), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(6836))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(6881)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(6940), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(6940))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(6977)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(7036), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(7036))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Konica, StringTable.GetString(7087)))
            lPort = Nothing
            ' Brother and Samsung share one address, the same two-protocols-one-address pattern
            ' used earlier.
            mdicPorts.Add(StringTable.GetString(7146), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(7146))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(7169)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Samsung, StringTable.GetString(7169)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(7194), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(7194))
            ' Two Brother entries with different addresses, so a port contained in either address
            ' resolves to this group.
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(7245)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(7292)))
            lPort = Nothing
            ' From here to the end, apart from the last key, Brother is the only protocol used.
            mdicPorts.Add(StringTable.GetString(7337), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(7337))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(7386)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(7433), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(7433))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(7488)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(7535), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(7535))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(7588)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(7635), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(7635))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(7692)))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(7741)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(7788), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(7788))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(7843)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(7892), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(7892))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(7953)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(8002), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(8002))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(8061)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(8110), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(8110))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(8173)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(8222), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(8222))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(8251)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(8282), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(8282))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(8317)))
            lPort = Nothing
            mdicPorts.Add(StringTable.GetString(8354), New List(Of AgentScanner.DeviceProtocolEntry))
            lPort = mdicPorts.Item(StringTable.GetString(8354))
            lPort.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.Brother, StringTable.GetString(8403)))
            lPort = Nothing
            ' The final key gets an empty list and nothing is appended. FindProtocolGroup can
            ' therefore never return it, though it still appears among the keys of the returned
            ' map.
            mdicPorts.Add(StringTable.GetString(8454), New List(Of AgentScanner.DeviceProtocolEntry))

        End If
        ' The If block runs only on the first call, because the field is set at its start, so this
        ' returns the same instance every time.
        Return mdicPorts
    End Function
    ''' <summary>
    ''' Builds three related groups from one description and an integer pair. Each key is a
    ''' different string-table prefix joined to arsDesc. Each group gets one OKIResource entry whose
    ''' address is a common prefix, then aiPort, then a separator specific to that group, then
    ''' aiProto.
    ''' </summary>
    Private Shared Function AddProtoPort(ByVal arsDesc As String, ByVal aiPort As Integer, ByVal aiProto As Integer) As Dictionary(Of String, List(Of AgentScanner.DeviceProtocolEntry))
        ' A fresh dictionary is made per call, so the helper never touches the shared map. Key
        ' collisions only show up when the caller merges the result.
        Dim dic As Dictionary(Of String, List(Of AgentScanner.DeviceProtocolEntry)) = New Dictionary(Of String, List(Of AgentScanner.DeviceProtocolEntry))
        ' The same concatenation rebuilds this key on the next line. The two expressions must stay
        ' identical, or the indexer lookup throws KeyNotFoundException.
        dic.Add(StringTable.GetString(8487) & arsDesc, New List(Of AgentScanner.DeviceProtocolEntry))
        Dim l As List(Of AgentScanner.DeviceProtocolEntry) = dic.Item(StringTable.GetString(8487) & arsDesc)
        ' Worked example: AddProtoPort(d, 4, 1) gives the 8514 string, then "4", then the 8573
        ' string, then "1". The & operator turns each Integer into its decimal text.
        l.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(8514) & aiPort & StringTable.GetString(8573) & aiProto))
        ' This drops only the local reference; the list remains held by dic.
        l = Nothing
        dic.Add(StringTable.GetString(8588) & arsDesc, New List(Of AgentScanner.DeviceProtocolEntry))
        l = dic.Item(StringTable.GetString(8588) & arsDesc)
        ' The port and protocol numbers are the same as above and only the separator string
        ' differs. The three addresses from one call are therefore distinct only if those
        ' separator strings are.
        l.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(8514) & aiPort & StringTable.GetString(8621) & aiProto))
        l = Nothing
        dic.Add(StringTable.GetString(8636) & arsDesc, New List(Of AgentScanner.DeviceProtocolEntry))
        l = dic.Item(StringTable.GetString(8636) & arsDesc)
        ' Third variant, with its own separator. Because FindProtocolGroup matches substrings, a
        ' query holding only the port number text can match all three generated groups, and groups
        ' from other calls too, and the first one enumerated wins.
        l.Add(New AgentScanner.DeviceProtocolEntry(LocalCommunicationProtocol.OKIResource, StringTable.GetString(8514) & aiPort & StringTable.GetString(8659) & aiProto))
        l = Nothing
        ' The caller copies these three pairs into the shared map, and this dictionary is not
        ' kept.
        Return dic
    End Function
End Class
