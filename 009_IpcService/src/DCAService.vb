Imports System.ServiceProcess
Imports System.Threading
Imports DalmeBex.Common
Imports DalmeBex.DCA.ScanEngine.Network
Imports DalmeBex.DCA.Transmission
Imports FirmwareUpdate

''' <summary>
''' The agent's Windows service, "Printer DCA" (PrinterDCA.Service.exe): it reads the settings,
''' starts the parts they switch on and runs each profile's scan when the scheduler calls it.
''' </summary>
Public Class DCAService
    Inherits ServiceBase

    Private Const SemaphoreIntervalMs As Integer = 300000
    ''' <summary>The time between migration checks: hourly, as the scheduler checks the web service.</summary>
    Private Shared ReadOnly MigrationHibernation As TimeSpan = TimeSpan.FromHours(1)

    Private _settings As DCASettings
    Private WithEvents _scheduler As SyncScheduler
    Private _semaphoreTimer As Timer
    Private _migrationTimer As Timer
    Private ReadOnly _log As New Logger(My.Resources.LogSourceName, My.Resources.LogFileName)

    Public Sub New()
        ServiceName = "Printer DCA"
    End Sub

    Public Shared Sub Main()
        ServiceBase.Run(New DCAService)
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        _settings = DCASettings.GetInstance()
        _settings.ReadSettings(ServiceStatus.GetInstance().GetSettingsSource())
        If _settings.StartMessageServer Then RemoteService.GetInstance().StartService()
        If _settings.SNMPTrap Then TrapReceiver.GetInstance().Start()
        _scheduler = SyncScheduler.GetInstance(_settings)
        ActivationMonitor.GetInstance()
        If _settings.EnableSemaphore Then _semaphoreTimer = New Timer(AddressOf RunSemaphoreCommands, Nothing, 0, SemaphoreIntervalMs)
        _migrationTimer = New Timer(Sub(state) PulseUpgrader.RunPulseUpgrade(_settings, MigrationHibernation), Nothing, TimeSpan.Zero, MigrationHibernation)
    End Sub

    Protected Overrides Sub OnStop()
        If _semaphoreTimer IsNot Nothing Then _semaphoreTimer.Dispose()
        If _migrationTimer IsNot Nothing Then _migrationTimer.Dispose()
        If _scheduler IsNot Nothing Then _scheduler.StopMonitor()
        TrapReceiver.GetInstance().Stop()
        RemoteService.GetInstance().StopChannel()
    End Sub

    ''' <summary>The URL of a service beside the configured web service (same folder).</summary>
    Private Function ServiceUrl(ByVal page As String) As String
        Return _settings.WebServiceURL.Substring(0, _settings.WebServiceURL.LastIndexOf("/"c) + 1) & page
    End Function

    Private Sub RunSemaphoreCommands(ByVal state As Object)
        Try
            ' An Update command's UpdateChecker gets the addresses the console gives its own: the
            ' web service as the base of FindUpdates, its folder for the downloads.
            Dim handler As New SemaphoreCommandHandler(ServiceUrl("DCASemaphore.asmx"), ServiceUrl(""), _settings.EncryptionKey, _settings.WebServiceURL, _settings.EnableSemaphore)
            handler.ExecutePendingCommands()
        Catch ex As Exception
            _log.LogError("Remote commands failed: {0}", ex)
        End Try
    End Sub

    Private Sub OnScanStarted(ByVal profileName As String) Handles _scheduler.ScanStarted
        Dim worker As New Thread(Sub() ScanProfile(profileName))
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>
    ''' Installs the local print agent on the profile's hosts with the profile's push account; each
    ''' host that refuses is logged.
    ''' </summary>
    Private Sub OnLocalPushed(ByVal profileName As String) Handles _scheduler.LocalPushed
        Dim profile As DCASettings.Profile = _settings.Profiles(profileName)
        Dim worker As New Thread(Sub()
                                     For Each address As String In TargetList(profile, False)
                                         Dim result As ScanAgent.PushInstallService.InstallResult = New ScanAgent.PushInstallService.ComponentSelection(profile.LocalUser, profile.LocalPass, "", profile.LocalDomain, address).InstallAgent(Nothing)
                                         If result.Message <> "" Then _log.LogError("Local agent push to {0} failed: {1}", address, result.Message)
                                     Next
                                 End Sub)
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>
    ''' Scans the profile's targets, over the network (SNMP) and through their local print agents
    ''' as the profile's scan modes say, writes the scan file into the transmit folder and sends
    ''' the queued files.
    ''' </summary>
    Public Sub ScanProfile(ByVal profileName As String)
        Dim client As DeltaTransmitter = _scheduler.GetProfileClient(profileName)
        Dim state As StateClass = RemoteService.GetInstance().State
        Try
            Dim profile As DCASettings.Profile = _settings.Profiles(profileName)
            state.Profile = profileName
            Dim targets As String() = TargetList(profile, True)
            If profile.PerformNetworkScan Then
                Dim scanner As New cls_ScanController(targets, profile.SNMPTimeout, profile.MaxThreads, profile.CommunityStrings, profile.EnablePJL, profile.SNMPRetries, profile.MaskPhoneNumber, profile.WebPageTimeout, profile.SNMP3Enabled, profile.SNMP3Context, profile.SNMP3Authentication, profile.SNMP3Hash, profile.SNMP3Privacy, profile.SNMP3Encryption, profile.SNMP3User, profile.SNMP3UserPassword, profile.SNMP3EncryptionPassword)
                Dim done As New ManualResetEvent(False)
                AddHandler scanner.Scan_AddItem_Dict, Sub(item) client.Outgoing.AddScanItem(New DeviceMetricCollection(item))
                AddHandler scanner.ScanComplete, Sub() done.Set()
                scanner.StartScan()
                done.WaitOne()
            End If
            If profile.PerformLocalScan Then ScanLocalAgents(profile, targets, client.Outgoing)
            state.ScanState = SyncState.Completed
            client.RemoteState.ScanState = SyncState.Completed

            Dim queue As String = AppPaths.GetExecutablePath() & My.Resources.DirMarker
            IO.Directory.CreateDirectory(queue)
            IO.File.WriteAllText(queue & "\" & profileName & Now.ToString("yyyyMMddHHmmssfff") & ".pfd", client.Outgoing.FileContents(True, _settings.EncryptionKey, False))
            client.Outgoing.NewScan(_settings.WebServiceURL, profile.MaskHostPrivateInfo)

            state.TransmissionState = SyncState.Active
            Dim ok As Boolean = New TransferManager(_settings).UploadPendingFiles().Values.All(Function(r) r IsNot Nothing AndAlso r.Status = DCAResponse.TransferResultStatus.OK)
            state.TransmissionState = If(ok, SyncState.Completed, SyncState.Failed)
            If ok Then client.LastSuccess = Now
        Catch ex As Exception
            _log.LogError("Scan of profile {0} failed: {1}", profileName, ex)
            state.ScanState = SyncState.Failed
            client.RemoteState.ScanState = SyncState.Failed
        Finally
            client.LastAttempt = Now
            client.IsPaused = False
        End Try
    End Sub

    ''' <summary>
    ''' Asks the local print agent on each target for its printers, as the console's Local Agent
    ''' window does: Locate, then the Scan command to an agent that located printers, both with the
    ''' profile's local agent timeout; each printer returned goes into the scan file.
    ''' </summary>
    Private Sub ScanLocalAgents(ByVal profile As DCASettings.Profile, ByVal targets As String(), ByVal scanFile As DeltaFile)
        Using scanner As New ScanAgent.AgentScanner()
            Parallel.ForEach(targets, New ParallelOptions With {.MaxDegreeOfParallelism = Math.Max(1, profile.MaxThreads)},
                Sub(address)
                    Dim agent As New ScanAgent.AgentScanner.AgentInfo With {.Commands = ScanAgent.AgentScanner.AgentCommands.Locate, .RequestText = address}
                    scanner.ProcessRequest(agent, profile.LocalAgentTimeout)
                    If agent.Status <> ScanAgent.Support.RingBuffer.ScanStatus.Found Then Return
                    If agent.Locate2 IsNot Nothing AndAlso agent.Locate2.isLocated AndAlso agent.Locate2.DeviceCount >= 1 Then
                        agent.Commands = ScanAgent.AgentScanner.AgentCommands.Scan
                        scanner.ProcessRequest(agent, profile.LocalAgentTimeout)
                    End If
                    Dim added As Integer
                    SyncLock scanFile
                        For Each record As Dictionary(Of String, String) In If(agent.Records, New List(Of Dictionary(Of String, String)))
                            If scanFile.AddAgentRecord(record) Then added += 1
                        Next
                    End SyncLock
                    _log.LogInfo("Local agent at {0} answered ({1}): {2} printers", address, agent.Status, added)
                End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' The profile's scan list as addresses (ExpandAddresses); for a scan, with the addresses that
    ''' sent traps (taken, so the next scan doesn't ask them again).
    ''' </summary>
    Private Shared Function TargetList(ByVal profile As DCASettings.Profile, ByVal takeTrapSenders As Boolean) As String()
        Return ExpandAddresses(If(takeTrapSenders, profile.MainIPList.Concat(AddressCollector.TakeAddresses().Select(Function(a) a.ToString)), profile.MainIPList)).ToArray()
    End Function

    ''' <summary>
    ''' A scan list (the service's and the console's Local Agent window's) as addresses: single
    ''' addresses and host names as they are, ranges (a-b) and wildcards (a.b.c.*) spelled out,
    ''' entries in parentheses left out.
    ''' </summary>
    Public Shared Function ExpandAddresses(ByVal entries As IEnumerable(Of String)) As List(Of String)
        Dim targets As New List(Of String), excluded As New List(Of String)
        For Each rule As AddressRule In AddressRule.ParseAll(entries.ToList())
            Dim addresses As New List(Of String)
            Dim net As String = rule.Value.Substring(0, rule.Value.LastIndexOf("."c) + 1)
            Select Case rule.Kind
                Case AddressRule.AddressRuleKind.Range
                    addresses.AddRange(New Utilities.IPAddressRange(rule.Value.Split("-"c)(0), rule.Value.Split("-"c)(1)).Cast(Of Object).Select(Function(a) a.ToString))
                Case AddressRule.AddressRuleKind.Wildcard
                    addresses.AddRange(New Utilities.IPAddressRange(net & "0", net & "255").Cast(Of Object).Select(Function(a) a.ToString))
                Case Else
                    addresses.Add(rule.Value)
            End Select
            If rule.IsParenthesized Then excluded.AddRange(addresses) Else targets.AddRange(addresses)
        Next
        Return targets.Except(excluded).Distinct().ToList()
    End Function

End Class
