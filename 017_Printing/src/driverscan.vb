''' <summary>
''' Gathers a fixed set of values for one address, community and port through a ValueResolver and
''' stores each value under a name taken from StringTable. ParameterSet keeps each resolved string
''' exactly as it is returned, in its public Values dictionary. TokenParameterSet passes the
''' resolver to its RecordParser base, trims each result through ExtractValue, and adds it to the
''' inherited Cache. Both constructors do every lookup at once: 13 resolver calls for ParameterSet
''' and 14 for TokenParameterSet. An exception from any call therefore stops the object from being
''' built.
''' </summary>
Public Class ParameterSet
  ''' <summary>
  ''' Each key is a name from StringTable, and each entry holds the resolver's answer unchanged.
  ''' </summary>
  Public Values As Dictionary(Of String, String) = New Dictionary(Of String, String)

  ''' <summary>
  ''' Each line pairs a result name with a different query name. The address, community, port and
  ''' flags are the same on every call, so only the query changes. Dictionary.Add throws
  ''' ArgumentException if two names come out as the same text, which aborts construction.
  ''' </summary>
  Public Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)
    Me.Values.Add(StringTable.Get(34013), resolver.Resolve(address, StringTable.Get(34034), community, port, False, True, False, False, ValueKinds.None))
    Me.Values.Add(StringTable.Get(34101), resolver.Resolve(address, StringTable.Get(34130), community, port, False, True, False, False, ValueKinds.None))
    Me.Values.Add(StringTable.Get(34197), resolver.Resolve(address, StringTable.Get(34242), community, port, False, True, False, False, ValueKinds.None))
    Me.Values.Add(StringTable.Get(34309), resolver.Resolve(address, StringTable.Get(34352), community, port, False, True, False, False, ValueKinds.None))
    Me.Values.Add(StringTable.Get(34419), resolver.Resolve(address, StringTable.Get(34462), community, port, False, True, False, False, ValueKinds.None))
    Me.Values.Add(StringTable.Get(34529), resolver.Resolve(address, StringTable.Get(34570), community, port, False, True, False, False, ValueKinds.None))
    Me.Values.Add(StringTable.Get(34637), resolver.Resolve(address, StringTable.Get(34684), community, port, False, True, False, False, ValueKinds.None))
    Me.Values.Add(StringTable.Get(34751), resolver.Resolve(address, StringTable.Get(34796), community, port, False, True, False, False, ValueKinds.None))
    Me.Values.Add(StringTable.Get(34863), resolver.Resolve(address, StringTable.Get(34910), community, port, False, True, False, False, ValueKinds.None))
    Me.Values.Add(StringTable.Get(34977), resolver.Resolve(address, StringTable.Get(35022), community, port, False, True, False, False, ValueKinds.None))
    Me.Values.Add(StringTable.Get(22070), resolver.Resolve(address, StringTable.Get(35089), community, port, False, True, False, False, ValueKinds.None))
    Me.Values.Add(StringTable.Get(35156), resolver.Resolve(address, StringTable.Get(35183), community, port, False, True, False, False, ValueKinds.None))
    Me.Values.Add(StringTable.Get(33762), resolver.Resolve(address, StringTable.Get(35250), community, port, False, True, False, False, ValueKinds.None))
  End Sub
End Class

Public Class TokenParameterSet
  Inherits RecordParser

  ''' <summary>
  ''' Follows the same pattern as ParameterSet, except that each raw result passes through
  ''' ExtractValue before it is cached.
  ''' </summary>
  Public Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)
    ' The base constructor receives the resolver and runs before any Cache entry is added.
    MyBase.New(resolver)
    Me.Cache.Add(StringTable.Get(35323), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(35328), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(35395), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(35402), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(35469), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(35476), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(35543), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(35554), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(35621), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(35634), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(35701), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(35710), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(35777), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(35786), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(35853), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(35864), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(35931), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(35940), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(36007), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(36014), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(36081), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(36086), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(36153), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(36160), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(10095), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(36219), community, port, False, True, False, False, ValueKinds.None)))
    Me.Cache.Add(StringTable.Get(36296), Me.ExtractValue(resolver.Resolve(address, StringTable.Get(36311), community, port, False, True, False, False, ValueKinds.None)))
  End Sub

  ''' <summary>
  ''' When the value contains the first marker string, this returns the text after the first '='
  ''' with a second marker string removed; any other value comes back unchanged. For a value that
  ''' has the marker and reads k=v=w, element 1 of the split is v, so everything after a second '='
  ''' is dropped.
  ''' </summary>
  Private Function ExtractValue(ByVal value As String) As String
    If value.Contains(StringTable.Get(35317)) Then
      ' Index 1 exists only if the value holds at least one '='; otherwise this line throws
      ' IndexOutOfRangeException.
      Return value.Split("="c)(1).Replace(StringTable.Get(35320), "")
    Else
      Return value
    End If
  End Function
End Class
