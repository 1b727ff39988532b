''' <summary>
''' Reads a device's alert table through seven column walks and turns it into DeviceAlertRecord
''' entries, one per severity entry. The severity walk drives the rows, and every other column is
''' matched by rebuilding its key from that column's prefix and the row suffix, with absent keys
''' giving empty strings.
''' </summary>
Public Class DeviceAlertList
    Inherits List(Of DeviceAlertRecord)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub Load( _
        address As String, _
        community As String, _
        timeout As Integer, _
        ByRef resolver As ValueResolver)

        ' Load replaces the contents, so calling it twice leaves only the latest walk's records.
        MyBase.Clear()

        With resolver
            ' Build the Dictionaries of Responses.
            Dim severities = _
                .Walk(address, StringTable.GetString(22749), community, timeout, True, False)
            Dim codes = _
                .Walk(address, StringTable.GetString(22800), community, timeout, True, False)
            Dim descriptions = _
                .Walk(address, StringTable.GetString(22851), community, timeout, True, False)
            Dim tableNodes = _
                .Walk(address, StringTable.GetString(22902), community, timeout, True, False)
            Dim tableIndexes = _
                .Walk(address, StringTable.GetString(22953), community, timeout, True, False)
            Dim alertData = _
                .Walk(address, StringTable.GetString(23004), community, timeout, True, False)
            Dim times = _
                .Walk(address, StringTable.GetString(23055), community, timeout, True, False)

            ' Entries present only in other columns never become records; records follow the
            ' severity walk's order.
            For Each entry In severities
                ' Stripping the severity prefix leaves the row suffix, which is appended to each
                ' other column's prefix to find the same row there.
                Dim suffix As String = Replace(entry.Key, StringTable.GetString(22749), "")
                Dim record As New DeviceAlertRecord
                record.DeviceAlertSeverity = entry.Value
                record.DeviceAlertCode = Lookup(codes, StringTable.GetString(22800) & suffix)
                record.DeviceAlertDescription = Lookup(descriptions, StringTable.GetString(22851) & suffix)
                record.DeviceAlertConfigTableNode = Lookup(tableNodes, StringTable.GetString(22902) & suffix)
                record.DeviceAlertConfigTableIndex = Lookup(tableIndexes, StringTable.GetString(22953) & suffix)
                record.DeviceAlertData = Lookup(alertData, StringTable.GetString(23004) & suffix)
                record.DeviceAlertTime = Lookup(times, StringTable.GetString(23055) & suffix)
                MyBase.Add(record)
            Next
        End With
    End Sub

    ''' <summary>
    ''' A missing key gives String.Empty instead of throwing, so a record with a gap in one column
    ''' is still added.
    ''' </summary>
    Private Shared Function Lookup(ByRef table As Dictionary(Of String, String), ByVal key As String) As String
        Return If(table.ContainsKey(key), table(key), String.Empty)
    End Function
End Class
