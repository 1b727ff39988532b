''' <summary>
''' Fills the inherited cache with five values while it is being constructed. Each value is fetched
''' through the resolver using the same address, community and port, and is stored unchanged under
''' its own cache key.
''' </summary>
Public Class DocumentSettings
    Inherits RecordParser

    Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)

        MyBase.New(resolver)

        Cache.Add(StringTable.GetString(41538), resolver.getValue(address, StringTable.GetString(41579), community, port, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(41640), resolver.getValue(address, StringTable.GetString(41679), community, port, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(41740), resolver.getValue(address, StringTable.GetString(41763), community, port, False, False, False, False, Nothing))
        Cache.Add(StringTable.GetString(41824), resolver.getValue(address, StringTable.GetString(41841), community, port, False, False, False, False, Nothing))
        ' Uses the same lookup string as the line above, so these two cache keys hold the results
        ' of identical requests.
        Cache.Add(StringTable.GetString(41902), resolver.getValue(address, StringTable.GetString(41841), community, port, False, False, False, False, Nothing))

    End Sub


End Class
