''' <summary>
''' Gathers one usable cached value per key from the results of RecordParser.ConvertValues. A fixed
''' map of lookup-table keys, each paired with one or more lookup-table strings, goes to that call
''' together with the address, community, port and resolver. The returned lists are then filtered:
''' per key, the first entry with Success status and a non-empty string value is kept.
''' </summary>
Public Class EntryFilter

    Shared Function SelectEnabledByKey( _
        ByVal Address As String, _
        ByVal Community As String, _
        ByVal UDPPort As Integer, _
        ByRef Resolver As ValueResolver) _
    As Dictionary(Of String, CacheEntry)
        ' Each key maps to an array of strings; Dictionary.Add throws ArgumentException if two
        ' lookups yield the same key.
        Dim map As New Dictionary(Of String, String())
        map.Add(StringTable.GetString(30096), _
            New String() {StringTable.GetString(51024)})
        map.Add(StringTable.GetString(43081), _
            New String() {StringTable.GetString(51099)})
        ' This key carries two strings, so its returned list may hold several candidates; only the
        ' first usable one survives the filter below.
        map.Add(StringTable.GetString(51174), _
            New String() {StringTable.GetString(51197), StringTable.GetString(51274)})
        map.Add(StringTable.GetString(51351), _
            New String() {StringTable.GetString(51392)})
        map.Add(StringTable.GetString(37823), _
            New String() {StringTable.GetString(51469)})
        map.Add(StringTable.GetString(51544), _
            New String() {StringTable.GetString(51553)})
        map.Add(StringTable.GetString(51628), _
            New String() {StringTable.GetString(51659)})
        map.Add(StringTable.GetString(51736), _
            New String() {StringTable.GetString(51753)})
        map.Add(StringTable.GetString(51830), _
            New String() {StringTable.GetString(51855)})
        map.Add(StringTable.GetString(51932), _
            New String() {StringTable.GetString(51947)})
        map.Add(StringTable.GetString(52024), _
            New String() {StringTable.GetString(52039)})
        map.Add(StringTable.GetString(52116), _
            New String() {StringTable.GetString(52143)})
        map.Add(StringTable.GetString(52220), _
            New String() {StringTable.GetString(52249)})
        map.Add(StringTable.GetString(52326), _
            New String() {StringTable.GetString(52359)})
        map.Add(StringTable.GetString(52436), _
            New String() {StringTable.GetString(52469)})
        map.Add(StringTable.GetString(52546), _
            New String() {StringTable.GetString(52579)})
        map.Add(StringTable.GetString(52656), _
            New String() {StringTable.GetString(52671)})
        map.Add(StringTable.GetString(52748), _
            New String() {StringTable.GetString(52773)})
        map.Add(StringTable.GetString(52850), _
            New String() {StringTable.GetString(52885)})

        ' Keys with no usable entry never appear here, so the result can be empty.
        Dim serials As New Dictionary(Of String, CacheEntry)

        For Each kvp As KeyValuePair(Of String, List(Of CacheEntry)) In _
            RecordParser.ConvertValues( _
                map, _
                Address, _
                Community, _
                UDPPort, _
                Resolver)
            For Each cr As CacheEntry In kvp.Value
                ' Example: a list of [failed, success with "", success "X", success "Y"] keeps the
                ' "X" entry; a Nothing value fails the check on the next line, since CStr gives
                ' Nothing.
                If cr.Status = ValueKinds.Success Then
                    If Not String.IsNullOrEmpty(CStr(cr.Value)) Then
                        ' This guard keeps the earliest usable entry if a key comes up again.
                        If Not serials.ContainsKey(kvp.Key) Then
                            serials.Add(kvp.Key, cr)
                        End If
                    End If
                End If
            Next
        Next

        Return serials
    End Function
End Class
