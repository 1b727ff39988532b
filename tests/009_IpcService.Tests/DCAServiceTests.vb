Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Serialization
Imports DalmeBex.Common
Imports DalmeBex.DCA

Public Class DCAServiceTests

    ''' <summary>
    ''' Runs the service in a domain of its own whose base folder is a new data folder, as
    ''' mono-service runs it from the program's folder.
    ''' </summary>
    Public Class ServiceRun
        Inherits MarshalByRefObject

        Private Class Service
            Inherits DCAService
            Public Sub Start()
                OnStart(Nothing)
            End Sub
            Public Sub Halt()
                OnStop()
            End Sub
        End Class

        Private ReadOnly _service As New Service

        ''' <summary>
        ''' Writes the settings the service reads, then starts it. With localScan, the profile
        ''' scans through the local agents (on agentPort) instead of the network.
        ''' </summary>
        Public Sub Start(ByVal serverUrl As String, ByVal trap As Boolean, Optional ByVal push As Boolean = False, Optional ByVal localScan As Boolean = False, Optional ByVal snmpPort As Integer = 16161, Optional ByVal agentPort As Integer = 5656)
            Hashing.SnmpAgentClient.SnmpPort = snmpPort
            ScanAgent.AgentConfig.Port = agentPort
            Dim settings As DCASettings = DCASettings.GetInstance()
            settings.ReadSettings(AppPaths.GetDataDirectory() & "\DCAService.ini")
            settings.WebServiceURL = serverUrl
            ' Md5Hasher writes bytes below 16 without their leading 0 (that digit is in the absent
            ' string table), so the scan file's key derivation only takes keys whose MD5 has none.
            settings.EncryptionKey = "testkey0"
            settings.StartMessageServer = False
            settings.EnableSemaphore = False
            settings.SNMPTrap = trap
            settings.Profiles("Default").MainIPList = New List(Of String) From {"127.0.0.1"}
            settings.Profiles("Default").PerformLocalPush = push
            settings.Profiles("Default").PerformNetworkScan = Not localScan
            settings.Profiles("Default").PerformLocalScan = localScan
            settings.Profiles("Default").LocalAgentTimeout = 2000
            settings.Profiles("Default").LocalCycle = Utilities.MonthlyRecurrence2.RuleFormat
            settings.Profiles("Default").LocalStartDate = "2026-01-01"
            DCASettings.Commit()
            _service.Start()
        End Sub

        Public Sub [Stop]()
            _service.Halt()
        End Sub
    End Class

    ''' <summary>Whether a socket of this machine is bound to UDP port 162 (from the kernel's table).</summary>
    Private Shared Function TrapPortInUse() As Boolean
        Return File.ReadAllText("/proc/net/udp").Contains(":00A2 ")
    End Function

    Private Shared Function StartIn(ByVal domain As AppDomain, ByVal serverUrl As String, ByVal trap As Boolean, Optional ByVal push As Boolean = False, Optional ByVal localScan As Boolean = False, Optional ByVal snmpPort As Integer = 16161, Optional ByVal agentPort As Integer = 5656) As ServiceRun
        Dim run As ServiceRun = CType(domain.CreateInstanceFromAndUnwrap(GetType(ServiceRun).Assembly.Location, GetType(ServiceRun).FullName), ServiceRun)
        run.Start(serverUrl, trap, push, localScan, snmpPort, agentPort)
        Return run
    End Function

    ''' <summary>The server's stand-in: keeps each scan file uploaded and answers OK.</summary>
    Private Shared Function UploadServer(ByVal uploads As List(Of DCATransmission)) As SoapStandIn
        Return New SoapStandIn(
            Function(operation)
                If operation.Name.LocalName = "DetailedUpload" Then
                    SyncLock uploads
                        uploads.Add(CType(New XmlSerializer(GetType(DCATransmission)).Deserialize(New StringReader(operation.Value)), DCATransmission))
                    End SyncLock
                End If
                Dim writer As New StringWriter()
                Call New XmlSerializer(GetType(DCAResponse)).Serialize(writer, New DCAResponse() With {.statusEnum = DCAResponse.TransferResultStatus.OK})
                Return SoapStandIn.Text(writer.ToString())
            End Function)
    End Function

    ''' <summary>
    ''' Started with a settings file, the service listens for traps, scans the due profile
    ''' (127.0.0.1, the printer stand-in) and sends the scan file to the server; stopped, it
    ''' lets the trap port go. With traps switched off it leaves the port alone.
    ''' </summary>
    <Fact>
    Public Sub StartScansAndUploadsStopEnds()
        Dim uploads As New List(Of DCATransmission)
        Using server As SoapStandIn = UploadServer(uploads)
            Dim dataDir As String = Path.Combine(Path.GetTempPath(), "dcaservice" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dataDir)
            Dim domain As AppDomain = AppDomain.CreateDomain("service", Nothing, New AppDomainSetup() With {.ApplicationBase = dataDir})
            Try
                Dim run As ServiceRun = StartIn(domain, server.Url & "Main.asmx", True)
                Dim trapping As Boolean
                For i As Integer = 1 To 600
                    trapping = trapping OrElse TrapPortInUse()
                    If uploads.Count > 0 Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Assert.True(trapping)
                run.Stop()
                Assert.False(TrapPortInUse())
            Finally
                AppDomain.Unload(domain)
            End Try
            Dim upload As DCATransmission = Assert.Single(uploads)
            Assert.StartsWith("Default", upload.FileName)
            ' Its contents stay empty here: the encryption salt comes from the machine's fingerprint,
            ' which reads the absent string table.

            domain = AppDomain.CreateDomain("service", Nothing, New AppDomainSetup() With {.ApplicationBase = dataDir})
            Try
                Dim run As ServiceRun = StartIn(domain, server.Url & "Main.asmx", False)
                Threading.Thread.Sleep(1000)
                Assert.False(TrapPortInUse())
                run.Stop()
            Finally
                AppDomain.Unload(domain)
            End Try
            Directory.Delete(dataDir, True)
        End Using
    End Sub

    ''' <summary>
    ''' With local push on, a due push cycle installs the local agent on the profile's hosts with
    ''' the push account; here the host has no ADMIN$ share, so the service logs the refusal. The
    ''' test lets the due scan's upload end first: under Mono, AppDomain.Unload can hang on a web
    ''' request still under way.
    ''' </summary>
    <Fact>
    Public Sub DuePushInstallsTheLocalAgent()
        Dim uploads As New List(Of DCATransmission)
        Dim dataDir As String = Path.Combine(Path.GetTempPath(), "dcapush" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dataDir)
        Dim domain As AppDomain = AppDomain.CreateDomain("push", Nothing, New AppDomainSetup() With {.ApplicationBase = dataDir})
        Dim logged As Boolean
        Using server As SoapStandIn = UploadServer(uploads)
            Try
                Dim run As ServiceRun = StartIn(domain, server.Url & "Main.asmx", False, True)
                For i As Integer = 1 To 300
                    Dim logs As String() = If(Directory.Exists(Path.Combine(dataDir, "Logs")), Directory.GetFiles(Path.Combine(dataDir, "Logs")), New String() {})
                    logged = logs.Any(Function(f) File.ReadAllText(f).Contains("Local agent push to 127.0.0.1 failed"))
                    If logged AndAlso uploads.Count > 0 Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Threading.Thread.Sleep(500)
                run.Stop()
            Finally
                AppDomain.Unload(domain)
            End Try
        End Using
        Assert.True(logged)
        Directory.Delete(dataDir, True)
    End Sub

    ''' <summary>
    ''' A profile with the network scan off and the local scan on: the printer (a stand-in on the
    ''' SNMP port) is not asked; the local agent on 127.0.0.1 is, as the console asks it: Locate
    ''' with the profile's timeout, then Scan, as it located a printer. The stand-in answers in the
    ''' locate reply's form ("name:vVERSION$PRINTERS"). Its Scan reply can't be read into printers
    ''' here (the reply markers are in the scan agent's absent string table), so a printer an agent
    ''' returns is put into the scan file as the service puts it there.
    ''' </summary>
    <Fact>
    Public Sub LocalScanAsksTheAgentNotThePrinter()
        Dim uploads As New List(Of DCATransmission), asked As New List(Of String)
        Using server As SoapStandIn = UploadServer(uploads), printer As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0)), agent As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim answering As New Threading.Thread(
                Sub()
                    Dim sender As New IPEndPoint(IPAddress.Any, 0)
                    Dim reply As Byte() = Text.Encoding.ASCII.GetBytes("Agent:v1.0.0.1$1")
                    Try
                        Do
                            asked.Add(Text.Encoding.ASCII.GetString(agent.Receive(sender)))
                            agent.Send(reply, reply.Length, sender)
                        Loop
                    Catch ex As SocketException
                    End Try
                End Sub) With {.IsBackground = True}
            answering.Start()
            Dim dataDir As String = Path.Combine(Path.GetTempPath(), "dcalocal" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dataDir)
            Dim domain As AppDomain = AppDomain.CreateDomain("local", Nothing, New AppDomainSetup() With {.ApplicationBase = dataDir})
            Try
                Dim run As ServiceRun = StartIn(domain, server.Url & "Main.asmx", False, False, True, CType(printer.Client.LocalEndPoint, IPEndPoint).Port, CType(agent.Client.LocalEndPoint, IPEndPoint).Port)
                For i As Integer = 1 To 300
                    If uploads.Count > 0 Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                run.Stop()
            Finally
                AppDomain.Unload(domain)
            End Try
            Assert.Single(uploads)
            Assert.Equal(0, printer.Available)
            Assert.Equal({"2000", ""}, asked)
            Directory.Delete(dataDir, True)
        End Using

        Dim scanFile As New Transmission.DeltaFile("", "", "", False)
        Assert.True(scanFile.AddAgentRecord(New Dictionary(Of String, String) From {{"SCANTIME", "20260101120000"}, {"DEVICEID", "1"}, {"DEVICEINFO_IPADDRESS", "127.0.0.1"}, {"DEVICEINFO_OSPRINTERNAME", "Printer1"}}))
        Assert.False(scanFile.AddAgentRecord(New Dictionary(Of String, String) From {{"SCANTIME", "20260101120000"}, {"DEVICEID", "2"}, {"DEVICEINFO_OSPRINTERNAME", "Printer2"}}))
        Dim contents As String = scanFile.FileContents(False, "", False)
        Assert.Contains("Printer1", contents)
        Assert.DoesNotContain("Printer2", contents)
    End Sub

    ''' <summary>
    ''' An update check, as the service's Update command makes it, tells the server the product's
    ''' version as that of the part that asks.
    ''' </summary>
    <Fact>
    Public Sub UpdateCheckReportsTheProductVersion()
        Using server As New SoapStandIn(Function(operation) "")
            Dim check As New Agent.Activation.UpdateChecker(server.Url & "Main.asmx", server.Url, "Printer DCA")
            Assert.Contains("<version>4.4.15.30611</version>", Assert.Single(server.Requests))
        End Using
        Assert.Equal(New Version(4, 4, 15, 30611), GetType(DCAService).Assembly.GetName().Version)
    End Sub

End Class
