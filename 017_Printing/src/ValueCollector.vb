''' <summary>
''' Fills Entries by running four single-value queries through the supplied ValueResolver against
''' one address, community and port, each filed under a key read from StringTable. AddValue stores a
''' Text entry only when the query returns a value. A Nothing result leaves that key out entirely
''' rather than recording it as missing. Keys compare case-insensitively, and a repeated key makes
''' Add throw during construction.
''' </summary>
Public Class ValueCollector

    Public Entries As New Dictionary(Of String, CacheEntry)(StringComparer.CurrentCultureIgnoreCase)

    Public Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef QueryClient As ValueResolver)

        AddValue(StringTable.GetString(30096), QueryClient.GetSnmpValue(address, StringTable.GetString(37772), community, port, False, True, False, False, ValueKinds.[Enum].None))

        AddValue(StringTable.GetString(37823), QueryClient.GetSnmpValue(address, StringTable.GetString(37836), community, port, False, True, False, False, ValueKinds.[Enum].None))

        AddValue(StringTable.GetString(37887), QueryClient.GetSnmpValue(address, StringTable.GetString(37896), community, port, False, True, False, False, ValueKinds.[Enum].None))

        AddValue(StringTable.GetString(37949), QueryClient.GetSnmpValue(address, StringTable.GetString(37962), community, port, False, True, False, False, ValueKinds.[Enum].None))
    End Sub

    Private Sub AddValue(ByVal key As String, ByVal value As String)
        If value IsNot Nothing Then
            Entries.Add(key, New CacheEntry(ValueKinds.[Enum].Text, value))
        End If
    End Sub
End Class
