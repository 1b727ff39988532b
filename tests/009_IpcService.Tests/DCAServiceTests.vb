Imports System.IO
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

        ''' <summary>Writes the settings the service reads, then starts it.</summary>
        Public Sub Start(ByVal serverUrl As String, ByVal trap As Boolean, Optional ByVal push As Boolean = False)
            Hashing.SnmpAgentClient.SnmpPort = 16161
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

    Private Shared Function StartIn(ByVal domain As AppDomain, ByVal serverUrl As String, ByVal trap As Boolean, Optional ByVal push As Boolean = False) As ServiceRun
        Dim run As ServiceRun = CType(domain.CreateInstanceFromAndUnwrap(GetType(ServiceRun).Assembly.Location, GetType(ServiceRun).FullName), ServiceRun)
        run.Start(serverUrl, trap, push)
        Return run
    End Function

    ''' <summary>
    ''' Started with a settings file, the service listens for traps, scans the due profile
    ''' (127.0.0.1, the printer stand-in) and sends the scan file to the server; stopped, it
    ''' lets the trap port go. With traps switched off it leaves the port alone.
    ''' </summary>
    <Fact>
    Public Sub StartScansAndUploadsStopEnds()
        Dim uploads As New List(Of DCATransmission)
        Using server As New SoapStandIn(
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
    ''' the push account; here the host has no ADMIN$ share, so the service logs the refusal.
    ''' </summary>
    <Fact>
    Public Sub DuePushInstallsTheLocalAgent()
        Dim dataDir As String = Path.Combine(Path.GetTempPath(), "dcapush" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dataDir)
        Dim domain As AppDomain = AppDomain.CreateDomain("push", Nothing, New AppDomainSetup() With {.ApplicationBase = dataDir})
        Dim logged As Boolean
        Try
            Dim run As ServiceRun = StartIn(domain, "http://127.0.0.1:9/PFE_WS/Main.asmx", False, True)
            For i As Integer = 1 To 100
                Dim logs As String() = If(Directory.Exists(Path.Combine(dataDir, "Logs")), Directory.GetFiles(Path.Combine(dataDir, "Logs")), New String() {})
                logged = logs.Any(Function(f) File.ReadAllText(f).Contains("Local agent push to 127.0.0.1 failed"))
                If logged Then Exit For
                Threading.Thread.Sleep(100)
            Next
            run.Stop()
        Finally
            AppDomain.Unload(domain)
        End Try
        Assert.True(logged)
        Directory.Delete(dataDir, True)
    End Sub

End Class
