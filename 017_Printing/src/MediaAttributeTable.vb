''' <summary>
''' Builds a table of seven values for one device: the constructor asks the ValueResolver for each
''' one with the same address, community and port, and AddEntry stores each one in a CacheEntry
''' under a fixed key.
''' </summary>
Public Class MediaAttributeTable
    Public Entries As New Dictionary(Of String, CacheEntry)(StringComparer.CurrentCultureIgnoreCase)

    Public Sub New(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer, ByRef QueryClient As ValueResolver)
        AddEntry(AttributeKeys.Start, QueryClient.GetStart(ipAddress, community, port))
        AddEntry(AttributeKeys.Documents, QueryClient.GetDocuments(ipAddress, community, port))
        AddEntry(AttributeKeys.Copy, QueryClient.GetCopy(ipAddress, community, port))
        AddEntry(AttributeKeys.Device, QueryClient.GetDevice(ipAddress, community, port))
        AddEntry(AttributeKeys.Fax, QueryClient.GetFax(ipAddress, community, port))
        AddEntry(AttributeKeys.Scan, QueryClient.GetScan(ipAddress, community, port))
        AddEntry(AttributeKeys.ResetDevice, QueryClient.GetResetDevice(ipAddress, community, port))
    End Sub

    Private Sub AddEntry(ByVal key As String, ByVal rawValue As String)

        Dim entry As CacheEntry

        ' A Nothing result marks the entry Error; every non-null string is marked Empty and keeps
        ' its raw text.
        If rawValue Is Nothing Then
            entry = New CacheEntry(ValueKinds.[Enum].Error, rawValue)
        Else
            entry = New CacheEntry(ValueKinds.[Enum].Empty, rawValue)
        End If

        ' Add throws if the key is already present, ignoring letter case.
        Entries.Add(key, entry)

    End Sub

End Class
