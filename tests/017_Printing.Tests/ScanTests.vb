Imports System.Net
Imports System.Threading
Imports DalmeBex.DCA.Common.ScanData
Imports DalmeBex.DCA.ScanEngine.Common
Imports DalmeBex.DCA.ScanEngine.Network
Imports Printing

''' <summary>
''' The scan jobs against the printer stand-in (stubs/snmpd, 127.0.0.1:16161, community public),
''' through the engine's own classes as cls_ScanController joins them.
''' </summary>
Public Class ScanTests

    Shared Sub New()
        Hashing.SnmpAgentClient.SnmpPort = 16161
    End Sub

    Private Shared Function Session() As ReportBuilder2
        Dim nic As New ReportBuilder2(True, 1, 2000)
        Assert.NotNull(nic.Parser.CheckQuickConnectionSetup("127.0.0.1", 2000, False, "", False, "", False, "", "", "", "", "public"))
        Return nic
    End Function

    ''' <summary>
    ''' Each address runs on the pool and comes back as one scan dictionary, then ScanComplete.
    ''' Without the string table the device is not recognised, so it has no DEVICEID.
    ''' </summary>
    <Fact>
    Public Sub StartScan_ScansEachAddressOnThePoolAndCompletes()
        Dim items As New List(Of Dictionary(Of String, CacheEntry))
        Dim started As New List(Of IPAddress)
        Dim done As New ManualResetEvent(False)
        Using scan As New cls_ScanController(New String() {"127.0.0.1"}, 2000, 2, New String() {"public"}, False, 1, False, 2000, False, "", False, "", False, "", "", "", "")
            AddHandler scan.Scan_ItemStarted, Sub(ip) started.Add(ip)
            AddHandler scan.Scan_AddItem_Dict, Sub(item) items.Add(item)
            AddHandler scan.ScanComplete, Sub() done.Set()
            scan.StartScan()
            Assert.True(done.WaitOne(120000))
        End Using
        Assert.Equal(IPAddress.Loopback, Assert.Single(started))
        Dim result As Dictionary(Of String, CacheEntry) = Assert.Single(items)
        Assert.Equal("NETWORK", result("DEVICEINFO_TYPE").Value)
        Assert.Equal(ValueKinds.[Enum].NotPresent, result("DEVICEID").Kind)
        Assert.True(result.ContainsKey("ERRORS"))
    End Sub

    <Fact>
    Public Sub Open_IdentifiesThePrinter()
        Using nic As ReportBuilder2 = Session()
            nic.Open(IPAddress.Loopback, "public", 2000)
            Assert.Equal("Stand-in Laser Printer LP-4200 (snmpd)", nic.Channel.Description)
            Assert.Equal("printer-standin", nic.Channel.HostName)
            Assert.Contains(8072, nic.Channel.EnterpriseIds)
            Dim location As String = "", asset As String = "", serial As String = ""
            nic.GetLocationAndAsset("127.0.0.1", "public", 2000, "", location, asset, serial)
            Assert.Equal("Floor 2, copy room", location)
            Assert.Equal("SN-0042-7731", serial)
            Assert.Equal(ValueKinds.[Enum].Ok, nic.Statuses("DEVICEINFO_LOCATION"))
        End Using
    End Sub

    <Fact>
    Public Sub MeterSummary_ReadsTheLifeCountAndSuppliesAreRead()
        Using nic As ReportBuilder2 = Session()
            Assert.Contains("123456", New MeterSummary(False, "127.0.0.1", False, nic.Parser, "public").BuildReport())
            Dim supplies As New PageRequest("LP-4200", False, AddressOf nic.Parser.GetValue, AddressOf nic.Parser.GetCount, "public")
            supplies.Execute()
            Assert.Equal(80, supplies(FieldKind.Primary).Current)
            Assert.Equal(100, supplies(FieldKind.Primary).Total)
            Assert.Equal(15.0, supplies(FieldKind.Quaternary).Percent)
        End Using
    End Sub

    ''' <summary>A value the device lacks is Text with no characters; a device that is silent gives NoValue.</summary>
    <Fact>
    Public Sub ConvertValues_MarksEachRead()
        Using nic As ReportBuilder2 = Session()
            Dim map As New Dictionary(Of String, String) From {{"NAME", "1.3.6.1.2.1.1.5.0"}, {"NONE", "1.3.6.1.2.1.1.99.0"}}
            Dim read As Dictionary(Of String, CacheEntry) = RecordParser.ConvertValues(map, "127.0.0.1", "public", 2000, nic.Parser)
            Assert.Equal("printer-standin", read("NAME").Value)
            Assert.Equal(ValueKinds.[Enum].Text, read("NAME").Kind)
            Assert.Equal("", read("NONE").Value)
        End Using
    End Sub

    ''' <summary>The report's misc, supply, device-info and firmware texts become prefixed keys.</summary>
    <Fact>
    Public Sub CreateScanDict_PrefixesEachPart()
        Dim result As New cls_ScanController.ScanResult With {
            .MacAddress = "00:1a:2B:3c:4d:5e", .IpAddress = "127.0.0.1",
            .MiscData = "LFTOTALCOUNT=1234;HOSTNAME=lp;LFTOTALCOUNT=99",
            .SupplyData = "BLACK=80.0%(80/100);BLACK=1;",
            .DeviceInfoData = "SYSNAME=lp;DEVICEINFO_SYSCONTACT=desk;",
            .FirmwareData = "MAIN=1.0;"}
        Using scan As New cls_ScanController(New String() {}, 1, 1, New String() {"public"}, False, 1, False, 1, False, "", False, "", False, "", "", "", "")
            Dim dict As Dictionary(Of String, CacheEntry) = scan.CreateScanDict(result)
            Assert.Equal("001A2B3C4D5E", dict("DEVICEID").Value)
            Assert.Equal("99", dict("METER_LFTOTALCOUNT").Value)
            Assert.Equal("lp", dict("DEVICEINFO_HOSTNAME").Value)
            Assert.Equal("80.0%(80/100)", dict("SUPPLY_BLACK").Value)
            Assert.Equal("lp", dict("DEVICEINFO_SYSNAME").Value)
            Assert.Equal("desk", dict("DEVICEINFO_SYSCONTACT").Value)
            Assert.Equal("1.0", dict("DEVICEINFO_FIRMWARE_MAIN").Value)
            Assert.True(dict.ContainsKey("ERRORS"))
        End Using
    End Sub

End Class
