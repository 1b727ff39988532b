Imports System.Text.RegularExpressions
Imports DalmeBex.DCA.ScanEngine.Common
Imports DalmeBex.DCA.Transmission

Public Class ScanFileTests

    Private Shared Function Reading(ByVal deviceId As String, ByVal lifeCount As String) As DeviceMetricCollection
        Dim item As New DeviceMetricCollection()
        item.Add("DEVICEID", CacheEntry.Create(ValueKinds.[Enum].Ok, deviceId))
        item.Add("SCANTIME", CacheEntry.Create(ValueKinds.[Enum].Ok, "20261215T120000"))
        item.Add("METER_LIFECOUNT", CacheEntry.Create(ValueKinds.[Enum].Ok, lifeCount))
        Return item
    End Function

    ''' <summary>
    ''' A scan file built by DeltaFile reads back with its devices and host; with the host's
    ''' private details masked none are written. A differential file of the next scan sends an
    ''' unchanged device with its id and time only, and a changed one in full.
    ''' </summary>
    <Fact>
    Public Sub ScanFileReadsBack()
        Const server As String = "http://127.0.0.1/PFE_WS/Main.asmx"
        Dim delta As New DeltaFile("4.0", "4.1", server, True)
        delta.AddScanItem(Reading("0011AABBCC", "1234"))
        delta.AddScanItem(Reading("0011AABBDD", "10"))

        Dim full As ScanData = ScanData.Deserialize(delta.FileContents(False, "", False))
        Assert.Equal({"0011AABBCC", "0011AABBDD"}, full.Devices.Select(Function(d) d.DeviceID).ToArray())
        Assert.Equal("1234", CStr(full.Devices(0).Data("METER_LIFECOUNT").Value))
        Assert.Equal("4.0", full.HostInfo.DCABaseVersion)
        Assert.Equal(server, full.HostInfo.ServerURL)
        Assert.Null(full.HostInfo.MachineName)

        delta.NewScan(server, True)
        delta.AddScanItem(Reading("0011AABBCC", "1234"))
        delta.AddScanItem(Reading("0011AABBDD", "11"))
        Dim diff As ScanData = ScanData.Deserialize(delta.FileContents(False, "", True))
        Assert.Empty(diff.Devices(0).Data)
        Assert.Equal("11", CStr(diff.Devices(1).Data("METER_LIFECOUNT").Value))
    End Sub

    ''' <summary>A differential file asked for before any earlier scan sends every device in full.</summary>
    <Fact>
    Public Sub FirstDifferentialFileSendsEveryDevice()
        Dim delta As New DeltaFile("4.0", "4.1", "http://127.0.0.1/PFE_WS/Main.asmx", True)
        delta.AddScanItem(Reading("0011AABBCC", "1234"))
        Dim diff As ScanData = ScanData.Deserialize(delta.FileContents(False, "", True))
        Assert.Equal("1234", CStr(Assert.Single(diff.Devices).Data("METER_LIFECOUNT").Value))
    End Sub

    ''' <summary>A scan file written without indentation reads back with all of its values.</summary>
    <Fact>
    Public Sub UnindentedScanFileKeepsEveryValue()
        Dim delta As New DeltaFile("4.0", "4.1", "http://127.0.0.1/PFE_WS/Main.asmx", True)
        Dim item As DeviceMetricCollection = Reading("0011AABBCC", "1234")
        item.Add("METER_COLORCOUNT", CacheEntry.Create(ValueKinds.[Enum].Ok, "56"))
        delta.AddScanItem(item)
        Dim text As String = Regex.Replace(delta.FileContents(False, "", False), ">\s+<", "><")
        Dim device = Assert.Single(ScanData.Deserialize(text).Devices)
        Assert.Equal("1234", CStr(device.Data("METER_LIFECOUNT").Value))
        Assert.Equal("56", CStr(device.Data("METER_COLORCOUNT").Value))
    End Sub

End Class
