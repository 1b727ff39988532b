Imports System.Threading

''' <summary>
''' Runs local print agent commands for the Local Agent Management window: AgentScanner's own
''' steps (send a command and read the reply, find the .NET framework, check the host) for each
''' host, on up to the given number of threads, reporting every result as an event.
''' </summary>
Public Class AgentEngine

    ''' <summary>
    ''' The options of a run. With UseSNMP or DoOSDetect, located hosts also get their name, .NET
    ''' framework and system checked, with the account in SNMPSettings or WMICredentialVariables.
    ''' </summary>
    Public Structure ScanOptions
        Public UseICMP As Boolean
        Public UsePortScan As Boolean
        Public UseSNMP As Boolean
        Public OverrideOSDetect As Boolean
        Public NoDatabaseWrite As Boolean
        Public DoOSDetect As Boolean
        Public SNMPSettings As DirectoryAccount
        Public WMICredentialVariables As WindowsAccount
    End Structure

    Public Structure DirectoryAccount
        Public Username As String
        Public Password As String
        Public ADServer As String
    End Structure

    Public Structure WindowsAccount
        Public User As String
        Public Password As String
        Public Domain As String
    End Structure

    Public Event FoundPrintDevice As AgentScanner.LocateHandler
    Public Event IPScanFailed As AgentScanner.LocateHandler
    Public Event HostnameResolved As AgentScanner.HostNameHandler
    Public Event OsInfoResolved As AgentScanner.OsInfoHandler
    Public Event FrameworkResolved As AgentScanner.DisableHandler
    Public Event ConfigurationSaved As AgentScanner.ConfigurationSaveHandler
    Public Event ConfigurationReceived As AgentScanner.ConfigurationHandler
    Public Event LogInformationReceived As AgentScanner.AgentLogHandler
    Public Event LocalAgentDone As AgentScanner.PrinterDataHandler
    Public Event ResolvingHostnames As AgentScanner.ReadyHandler
    Public Event GoingToGetFrameworkName As AgentScanner.ReadyHandler
    Public Event GoingToGetDescriptionFromFramework As AgentScanner.ReadyHandler
    Public Event ScanFinished As AgentScanner.CompletedHandler

    Public Shared Property IsScanning As Boolean
    Private _scanner As New AgentScanner()
    Private _running As Integer

    Public ReadOnly Property IsBusy As Boolean
        Get
            Return _running > 0
        End Get
    End Property

    Public ReadOnly Property ServiceActiveScanning As Boolean
        Get
            Return IsBusy
        End Get
    End Property

    Public Function SendMultiRequest(ByVal command As AgentScanner.AgentCommands, ByVal addresses As List(Of String), ByVal options As ScanOptions, ByVal timeout As Integer, ByVal threads As Integer, ByVal background As Boolean) As List(Of AgentScanner.AgentInfo)
        Return getDeviceList(command, addresses.ConvertAll(Function(a) New AgentScanner.AgentInfo With {.RequestText = a}), options, timeout, threads, background)
    End Function

    Public Function getDeviceList(ByVal command As AgentScanner.AgentCommands, ByVal addresses As List(Of String), ByVal options As ScanOptions, ByVal timeout As Integer, ByVal threads As Integer, ByVal background As Boolean) As List(Of AgentScanner.AgentInfo)
        Return SendMultiRequest(command, addresses, options, timeout, threads, background)
    End Function

    ''' <summary>Sends the command to each agent and raises the event that reports its answer.</summary>
    Public Function getDeviceList(ByVal command As AgentScanner.AgentCommands, ByVal agents As List(Of AgentScanner.AgentInfo), ByVal options As ScanOptions, ByVal timeout As Integer, ByVal threads As Integer, ByVal background As Boolean) As List(Of AgentScanner.AgentInfo)
        For Each agent As AgentScanner.AgentInfo In agents
            agent.Commands = command
        Next
        Run(agents, options, timeout, threads, background)
        Return agents
    End Function

    ''' <summary>Scans the printers the agents located.</summary>
    Public Function locateDevices(ByVal agents As List(Of AgentScanner.AgentInfo), ByVal timeout As Integer, ByVal threads As Integer, ByVal background As Boolean) As List(Of AgentScanner.AgentInfo)
        Return getDeviceList(AgentScanner.AgentCommands.Scan, agents, New ScanOptions, timeout, threads, background)
    End Function

    ''' <summary>Sends each agent the configuration its entry holds.</summary>
    Public Function setDeviceList(ByVal agents As List(Of AgentScanner.AgentInfo), ByVal timeout As Integer, ByVal threads As Integer) As List(Of AgentScanner.AgentInfo)
        Return getDeviceList(AgentScanner.AgentCommands.SetConfigure, agents, New ScanOptions, timeout, threads, True)
    End Function

    Public Sub CancelScan()
        _scanner.Cancel()
    End Sub

    Public Sub StopScan()
        CancelScan()
    End Sub

    Private Sub Run(ByVal agents As List(Of AgentScanner.AgentInfo), ByVal options As ScanOptions, ByVal timeout As Integer, ByVal threads As Integer, ByVal background As Boolean)
        _scanner = New AgentScanner()
        IsScanning = True
        Dim slots As New SemaphoreSlim(Math.Max(1, threads))
        Dim worker As New Thread(Sub()
                                     Dim hosts As New List(Of Thread)
                                     For Each agent As AgentScanner.AgentInfo In agents
                                         slots.Wait()
                                         Dim host As New Thread(Sub()
                                                                    Try
                                                                        Process(agent, options, timeout)
                                                                    Finally
                                                                        slots.Release()
                                                                    End Try
                                                                End Sub) With {.IsBackground = True}
                                         hosts.Add(host)
                                         host.Start()
                                     Next
                                     hosts.ForEach(Sub(h) h.Join())
                                     Interlocked.Decrement(_running)
                                     IsScanning = False
                                     RaiseEvent ScanFinished()
                                 End Sub) With {.IsBackground = True}
        Interlocked.Increment(_running)
        worker.Start()
        If Not background Then worker.Join()
    End Sub

    Private Sub Process(ByVal agent As AgentScanner.AgentInfo, ByVal options As ScanOptions, ByVal timeout As Integer)
        Dim address As String = agent.RequestText
        _scanner.ProcessRequest(agent, timeout)
        Select Case agent.Commands
            Case AgentScanner.AgentCommands.GetConfigure
                RaiseEvent ConfigurationReceived(address, agent.Configuration)
            Case AgentScanner.AgentCommands.SetConfigure
                RaiseEvent ConfigurationSaved(address, agent.Configuration)
            Case AgentScanner.AgentCommands.GetLog
                RaiseEvent LogInformationReceived(address, agent.LogInformation)
            Case AgentScanner.AgentCommands.Scan
                If agent.Records IsNot Nothing AndAlso agent.Records.Count > 0 Then
                    RaiseEvent LocalAgentDone(agent.Records)
                Else
                    RaiseEvent IPScanFailed(agent)
                End If
            Case Else
                RaiseEvent FoundPrintDevice(agent)
                If Not (options.UseSNMP OrElse options.DoOSDetect) Then Return
                Dim account As New AgentScanner.RequestOptions.Credentials
                If options.UseSNMP Then
                    account.UserName = options.SNMPSettings.Username : account.Password = options.SNMPSettings.Password : account.Domain = options.SNMPSettings.ADServer
                Else
                    account.UserName = options.WMICredentialVariables.User : account.Password = options.WMICredentialVariables.Password : account.Domain = options.WMICredentialVariables.Domain
                End If
                RaiseEvent ResolvingHostnames()
                Try
                    agent.Hostname2 = Net.Dns.GetHostEntry(address).HostName
                Catch ex As Exception
                    agent.Hostname2 = ""
                End Try
                RaiseEvent HostnameResolved(address, agent.Hostname2)
                RaiseEvent GoingToGetFrameworkName()
                _scanner.InvokeScanWithTimeout(agent, address, account.UserName, account.Password, account.Domain, timeout)
                RaiseEvent FrameworkResolved(address, agent.Result)
                RaiseEvent GoingToGetDescriptionFromFramework()
                _scanner.InvokeLocalWithTimeout(agent, timeout, account)
                RaiseEvent OsInfoResolved(address, agent.Device)
        End Select
    End Sub

End Class
