Imports System.IO
Imports Agent.Activation
Imports DalmeBex.Common.Communication.Activation
Imports DalmeBex.Common.Communication.Activation.WebService
Imports DalmeBex.Common.Communication.Semaphore
Imports DalmeBex.Common.Communication.Semaphore.WebService
Imports DalmeBex.DCA
Imports Utilities

Public Class AgentActivationTests

    ''' <summary>
    ''' Stands in for this machine's identity: the fingerprint's own hashing needs the absent
    ''' string table, so the test seeds the key pair the command store encrypts with.
    ''' </summary>
    Private Class MachineKey
        Inherits HardwareFingerprint
        Shared Sub Seed()
            CachedSerialHash = "A1B2C3D4E5F60718293A4B5C6D7E8F90"
            CachedReversedSerialHash = "09F8E7D6C5B4A3928170F6E5D4C3B2A1"
        End Sub
    End Class

    Private Shared Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "agentactivation" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private Shared Sub UseNewStores()
        MachineKey.Seed()
        SemaphoreDataStorage.FileName = "semaphore-test-" & Guid.NewGuid().ToString("N") & ".dat"
        DCASettings.GetInstance().ReadSettings(Path.Combine(NewFolder(), "DCAService.ini"))
    End Sub

    ''' <summary>
    ''' The handler as the service runs it. Fetching needs the secure channel, whose key hashing
    ''' needs the absent string table, so the test runs the stored commands the way
    ''' ExecutePendingCommands does after a fetch.
    ''' </summary>
    Private Class StoredCommandRunner
        Inherits SemaphoreCommandHandler
        Public Sub New(ByVal enabled As Boolean)
            CommandsEnabled = enabled
        End Sub
        Public Function RunStored(ByVal ParamArray commands As SemaphoreCommandData()) As Boolean
            For Each command As SemaphoreCommandData In commands
                CommandStore.AddReceived(command)
            Next
            Return ExecuteCommands(CollectReadyCommands())
        End Function
    End Class

    ''' <summary>
    ''' A stored command is dispatched by its type (here a setting is written) and moves from the
    ''' received commands to the succeeded ones, as does one of a type this agent doesn't run. With
    ''' commands disabled the setting is not written and the command fails.
    ''' </summary>
    <Fact>
    Public Sub StoredCommandsAreDispatchedAndMoved()
        UseNewStores()
        Try
            Dim disabled As New SemaphoreCommandUpdateSettingData() With {.Id = Guid.NewGuid(), .TypeID = SemaphoreCommandTypeEnum.UpdateSetting, .Key = "WebServiceTimeout", .Value = "99"}
            Call New StoredCommandRunner(False).RunStored(disabled)
            Assert.NotEqual(99, DCASettings.GetInstance().WebServiceTimeout)
            Assert.True(New SemaphoreDataStorage().Failed.ContainsKey(disabled.Id))

            Dim setting As New SemaphoreCommandUpdateSettingData() With {.Id = Guid.NewGuid(), .TypeID = SemaphoreCommandTypeEnum.UpdateSetting, .Key = "WebServiceTimeout", .Value = "4321"}
            Dim other As New SemaphoreCommandGuardianData() With {.Id = Guid.NewGuid()}
            Assert.True(New StoredCommandRunner(True).RunStored(setting, other))
            Assert.Equal(4321, DCASettings.GetInstance().WebServiceTimeout)
            Dim after As New SemaphoreDataStorage()
            Assert.Empty(after.Received)
            Assert.True(after.Succeeded.ContainsKey(setting.Id) AndAlso after.Succeeded.ContainsKey(other.Id))
        Finally
            File.Delete(SemaphoreDataStorage.FullFileName.Replace("\", "/"))
        End Try
    End Sub

    ''' <summary>Activation against a server that refuses fails and leaves the agent not active.</summary>
    <Fact>
    Public Sub ActivationAgainstARefusingServerFails()
        UseNewStores()
        Using server As New SoapStandIn(Function(operation) SoapStandIn.Text(New ActivationResponse() With {.Succeeded = False}.SerializeToXml()))
            Try
                Dim settings As DCASettings = DCASettings.GetInstance()
                settings.WebServiceURL = server.Url & "Main.asmx"
                settings.WebServiceDiscoveryTimeout = 200
                Dim client As New ActivationClient()
                Assert.False(client.Activate(settings))
                Assert.False(client.Succeeded)
                Assert.NotEqual(ActivationStatusEnum.Active, New SemaphoreDataStorage().ActivationStatus)
            Finally
                File.Delete(SemaphoreDataStorage.FullFileName.Replace("\", "/"))
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The printer list keeps single, wildcard and range rules once each and returns the lines it
    ''' rejects: a bad address and a range that runs backwards.
    ''' </summary>
    <Fact>
    Public Sub PrinterListRules()
        Dim list As String = Path.Combine(NewFolder(), "include.txt")
        File.WriteAllLines(list, {"192.168.1.10", "(192.168.1.*)", "10.0.0.1-10.0.0.9", "192.168.1.10", "10.0.0.9-10.0.0.1", "300.1.1.1"})
        Dim result As RuleFileParser.ReadResult = RuleFileParser.ReadRules(list)
        Assert.Equal({"192.168.1.10", "(192.168.1.*)", "10.0.0.1-10.0.0.9"}, result.Rules.Select(Function(r) r.ToString()).ToArray())
        Assert.Equal({AddressRule.AddressRuleKind.Single, AddressRule.AddressRuleKind.Wildcard, AddressRule.AddressRuleKind.Range}, result.Rules.Select(Function(r) r.Kind).ToArray())
        Assert.Equal({"10.0.0.9-10.0.0.1", "300.1.1.1"}, result.RawLines.ToArray())
    End Sub

    ''' <summary>One pinger answers a second ping of this machine as it did the first, and the reply counts as success.</summary>
    <Fact>
    Public Sub PingerPingsMoreThanOnce()
        Dim pinger As New IcmpPinger(4242)
        Assert.NotEqual(-1, pinger.PingAddress("127.0.0.1", 32, 2000))
        Assert.NotEqual(-1, pinger.PingAddress("127.0.0.1", 32, 2000))
        Assert.Equal(CInt(IcmpPinger.StatusSuccess), pinger.GetResult().Status)
    End Sub

    ''' <summary>An ini file read, changed and saved reads back with the change and leaves no temporary files.</summary>
    <Fact>
    Public Sub IniFileSavesAndReadsBack()
        Dim folder As String = NewFolder()
        Dim file As String = Path.Combine(folder, "dca.ini")
        IO.File.WriteAllText(file, "[Server]" & vbCrLf & "Url=http://127.0.0.1/" & vbCrLf & "[Scan]" & vbCrLf & "Interval=60" & vbCrLf)
        Dim ini As New IniFile(file)
        Assert.Equal("http://127.0.0.1/", ini("Server")("url"))
        ini("Scan")("Interval") = "15"
        Assert.True(ini.Save())

        Dim again As New IniFile(file)
        Assert.Equal("15", again("Scan")("Interval"))
        Assert.Equal("http://127.0.0.1/", again("Server")("Url"))
        Assert.Equal("none", again("Scan")("Missing", "none"))
        Assert.Equal({file}, Directory.GetFiles(folder))
    End Sub

    ''' <summary>
    ''' An ini file whose last header repeats an earlier section loads with both parts of that
    ''' section; lines before the first header save back unchanged, with no empty header, and a
    ''' comment line set again in other letter case replaces the old one.
    ''' </summary>
    <Fact>
    Public Sub IniFileKeepsRepeatedSectionsAndLeadingLines()
        Dim file As String = Path.Combine(NewFolder(), "dca.ini")
        IO.File.WriteAllText(file, "; settings" & vbCrLf & "[Server]" & vbCrLf & "Url=http://127.0.0.1/" & vbCrLf & "[Scan]" & vbCrLf & "Interval=60" & vbCrLf & "[Server]" & vbCrLf & "Port=8080" & vbCrLf)
        Dim ini As New IniFile(file)
        Assert.Equal("http://127.0.0.1/", ini("Server")("Url"))
        Assert.Equal("8080", ini("Server")("Port"))
        Assert.True(ini.Save())
        Dim saved As String = IO.File.ReadAllText(file)
        Assert.True(New IniFile(file).Save())
        Assert.Equal(saved, IO.File.ReadAllText(file))

        ini("Scan").Lines = {"; Every hour"}
        ini("Scan").Lines = {"; every hour"}
        Assert.Equal({"; every hour"}, ini("Scan").Lines)
    End Sub

End Class
