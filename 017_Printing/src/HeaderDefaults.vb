''' <summary>
''' Fills Entries by running eight table queries through the supplied ValueResolver against one
''' address, community and port, each filed under a key read from StringTable. AddFirstValue keeps
''' only the first pair the returned dictionary enumerates and ignores the rest. If that pair's
''' value is Nothing, it stores a Missing entry with no text; otherwise it stores a Text entry. A
''' query that returns Nothing or an empty dictionary adds no key. Keys compare case-insensitively
''' under the current culture, and Add throws if a key repeats, so the eight keys must stay distinct
''' ignoring case.
''' </summary>
Public Class HeaderDefaults

    Public Entries As New Dictionary(Of String, CacheEntry)(StringComparer.CurrentCultureIgnoreCase)

    Public Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef QueryClient As ValueResolver)

        AddFirstValue(StringTable.GetString(38015), QueryClient.GetSnmpTable(address, StringTable.GetString(38038), community, port, True, False))
        AddFirstValue(StringTable.GetString(38089), QueryClient.GetSnmpTable(address, StringTable.GetString(38116), community, port, True, False))
        AddFirstValue(StringTable.GetString(38167), QueryClient.GetSnmpTable(address, StringTable.GetString(38196), community, port, True, False))
        AddFirstValue(StringTable.GetString(38247), QueryClient.GetSnmpTable(address, StringTable.GetString(38280), community, port, True, False))
        AddFirstValue(StringTable.GetString(38331), QueryClient.GetSnmpTable(address, StringTable.GetString(38336), community, port, True, False))
        AddFirstValue(StringTable.GetString(26999), QueryClient.GetSnmpTable(address, StringTable.GetString(38389), community, port, True, False))
        AddFirstValue(StringTable.GetString(38440), QueryClient.GetSnmpTable(address, StringTable.GetString(38449), community, port, True, False))
        AddFirstValue(StringTable.GetString(38500), QueryClient.GetSnmpTable(address, StringTable.GetString(38513), community, port, True, False))
    End Sub

    Private Sub AddFirstValue(ByVal key As String, ByVal values As Dictionary(Of String, String))
        Dim entry As CacheEntry
        If values IsNot Nothing Then
            For Each pair As KeyValuePair(Of String, String) In values
                If pair.Value Is Nothing Then
                    entry = New CacheEntry(ValueKinds.[Enum].Missing, Nothing)
                Else
                    entry = New CacheEntry(ValueKinds.[Enum].Text, pair.Value)
                End If
                Entries.Add(key, entry)
                Return
            Next
        End If
    End Sub
End Class
