''' <summary>
''' Queries a fixed set of thirteen values from one device through the resolver and stores each as a
''' cache entry under a display key. Every lookup uses the same address, community, version and flag
''' arguments, so the lookups differ only in the identifier requested and the key it is stored
''' under. All requests run in order inside the constructor, so building the object performs all
''' thirteen at once.
''' </summary>
Public Class ProfileCatalog

#Region " Attributes "

    ''' <summary>
    ''' Filled once by the constructor; ReadOnly fixes only the reference, so callers can still
    ''' change the dictionary's contents.
    ''' </summary>
    Public ReadOnly Profiles As New Dictionary(Of String, CacheEntry)

#End Region

#Region " Constructors "

    ''' <summary>
    ''' resolver is passed ByRef but is never reassigned here; only its GetValue method is called.
    ''' </summary>
    Public Sub New(ByVal address As String, ByVal community As String, ByVal version As Integer, ByRef resolver As ValueResolver)
        ' Each entry wraps the GetValue result with CacheEntry.Create and the same True flag.
        ' Dictionary.Add throws if two string-table keys resolve to equal text, and an exception
        ' from any lookup ends the constructor, so no catalog is produced.
        Me.Profiles.Add(StringTable.GetString(169), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25255), community, version, False, True, False, False, ValueKinds.Enum.None), True))
        Me.Profiles.Add(StringTable.GetString(188), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25306), community, version, False, True, False, False, ValueKinds.Enum.None), True))
        Me.Profiles.Add(StringTable.GetString(215), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25357), community, version, False, True, False, False, ValueKinds.Enum.None), True))
        Me.Profiles.Add(StringTable.GetString(24162), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25408), community, version, False, True, False, False, ValueKinds.Enum.None), True))
        Me.Profiles.Add(StringTable.GetString(24233), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25459), community, version, False, True, False, False, ValueKinds.Enum.None), True))
        Me.Profiles.Add(StringTable.GetString(10086), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25510), community, version, False, True, False, False, ValueKinds.Enum.None), True))
        Me.Profiles.Add(StringTable.GetString(8456), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25561), community, version, False, True, False, False, ValueKinds.Enum.None), True))
        Me.Profiles.Add(StringTable.GetString(8371), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25612), community, version, False, True, False, False, ValueKinds.Enum.None), True))
        Me.Profiles.Add(StringTable.GetString(8494), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25663), community, version, False, True, False, False, ValueKinds.Enum.None), True))
        Me.Profiles.Add(StringTable.GetString(13514), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25714), community, version, False, True, False, False, ValueKinds.Enum.None), True))
        Me.Profiles.Add(StringTable.GetString(25767), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25800), community, version, False, True, False, False, ValueKinds.Enum.None), True))
        Me.Profiles.Add(StringTable.GetString(25853), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25884), community, version, False, True, False, False, ValueKinds.Enum.None), True))
        ' Another value would follow this same key and identifier pattern; the order only decides
        ' which request runs first.
        Me.Profiles.Add(StringTable.GetString(25937), CacheEntry.Create(resolver.GetValue(address, StringTable.GetString(25962), community, version, False, True, False, False, ValueKinds.Enum.None), True))
    End Sub

#End Region

End Class
