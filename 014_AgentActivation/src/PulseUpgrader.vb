Imports System.Text.RegularExpressions
Imports System.Web.Services.Protocols
Imports DalmeBex.DCA

Public Class PulseUpgrader

    Private Const DcaServiceName As String = "Printer DCA"
    Private Const PulseServiceName As String = "DalmeBex DCA Pulse"

    Private Const DefaultInstallTimeoutSeconds As Integer = 2 * 60

    Private Shared ReadOnly Log As EventLogger = New EventLogger(ResourceStrings.GetResourceString(25636), ResourceStrings.GetResourceString(1096))
    ' Migration mutex
    Private Shared ReadOnly MigrationLock As Object = New Object
    ' Migration failure control
    Private Shared MigrationFailureLogged As Object = False

#Region "Migration"

    Public Shared Sub RunPulseUpgrade(ByRef settings As DCASettings, ByVal hibernation As TimeSpan)
        SyncLock MigrationLock

            Try


                ' First, see if pulse deployment is enabled. Pass no upgrade ExitCode and no upgrade results.
                Dim pulseResp As PFE_WS.Dca4ToPulseResponse = RequestPulseMigration(settings, hibernation)

                If pulseResp IsNot Nothing Then

                    If Not TextHelper.IsNullOrEmpty(pulseResp.PulseDownloadUrl) Then
                        ' Perform installation of pulse

                        Log.LogInfo(ResourceStrings.GetResourceString(20781))

                        Dim install As PFE_WS.PulseInstallResponse = InstallPulse(settings, pulseResp.PulseDownloadUrl, pulseResp.PulseInstallTimeoutInSeconds)
                        If install IsNot Nothing Then

                            ' Try to re-register after installing.

                            RequestPulseMigration(settings, hibernation, , install)


                        End If

                    End If

                    If pulseResp.UninstallRequested Then

                        ' Perform the uninstall
                        ' Notify PFE that we have uninstalled
                        ' Let the next cycles or the reboot on the client handle everything else.
                        Log.LogInfo(ResourceStrings.GetResourceString(20874))
                        RequestPulseMigration(settings, hibernation, RunDcaUninstall(), Nothing)

                    End If

                End If

            Catch ex As Exception

                Log.LogError(String.Format(ResourceStrings.GetResourceString(20969), ex))

            End Try

        End SyncLock
    End Sub

    ''' <summary>
    ''' Use the exit code of the last known upgrade attempt (if specified) along with the time since
    ''' the last migration to determine which type of response to return.
    ''' </summary>
    ''' <param name="settings">Settings of the DCA.</param>
    ''' <param name="hibernation">Time between migration checks.</param>
    ''' <param name="uninstallExitCode">Exit code of the uninstall, if any.</param>
    ''' <param name="installResponse">Results of the pulse install, if any.</param>
    ''' <returns>The server's response, or Nothing on failure.</returns>
    ''' <remarks></remarks>
    Private Shared Function RequestPulseMigration(ByRef settings As DCASettings, ByVal hibernation As TimeSpan, Optional ByVal uninstallExitCode As System.Nullable(Of Integer) = Nothing, Optional ByVal installResponse As PFE_WS.PulseInstallResponse = Nothing) As PFE_WS.Dca4ToPulseResponse

        ' If the exit code has a value, then we know we probably need to uninstall this time.

        Try

            Log.LogInfo(ResourceStrings.GetResourceString(21016))

            Dim sync As New UpdateService(settings)

            Dim result As PFE_WS.WebResultOfDca4ToPulseResponse = sync.UpgradeToPulse( _
                     New PFE_WS.Dca4MigrationInfo() With { _
                     .HibernationInMinutes = Convert.ToInt32(hibernation.TotalMinutes), _
                     .InstanceId = settings.InstanceID, _
                     .UninstallExitCode = uninstallExitCode}, installResponse)

            If result Is Nothing Then
                Throw New Exception(ResourceStrings.GetResourceString(21111))
            ElseIf Not result.Success Then
                Throw New Exception(String.Format(ResourceStrings.GetResourceString(21188), result.ErrorMessage))
            Else
                Return result.Result
            End If

        Catch webEx As SoapException
            If webEx.Code.Name.ToUpper = ResourceStrings.GetResourceString(21291) Then
                ' Log this failure only once.
                If Not MigrationFailureLogged Then
                    Log.LogDebug(ResourceStrings.GetResourceString(21304))
                    Log.LogWarning(ResourceStrings.GetResourceString(21560), webEx)
                    MigrationFailureLogged = True
                End If
            Else
                Log.LogError(ResourceStrings.GetResourceString(21599), webEx)
            End If
        Catch ex As Exception
            Log.LogError(ResourceStrings.GetResourceString(21676), ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Create a pulse install status object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ReadPulseInstallStatus() As PFE_WS.PulseInstallResponse

        Dim edgeResp As New PFE_WS.PulseInstallResponse()

        Try

            ' Get the status of the Pulse service.
            edgeResp.ServiceStatus = ServiceManager.GetServiceStatus(ResourceStrings.GetResourceString(21749))

            If edgeResp.ServiceStatus Is Nothing Then
                Return Nothing
            End If

            ' Get the version of pulse installed.
            edgeResp.Version = RegistryReader.ReadValue(ResourceStrings.GetResourceString(21749), ResourceStrings.GetResourceString(21790))

            ' Get the EdgeId from the config file written when it was installed.
            Dim cfg As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ResourceStrings.GetResourceString(21749))
            cfg = IO.Path.Combine(cfg, ResourceStrings.GetResourceString(21819))

            ' Abort if config file not installed.
            If Not IO.File.Exists(cfg) Then
                Return Nothing
            End If

            ' Open the config file for read since pulse is likely running.

            Using fs As IO.Stream = New IO.FileStream(cfg, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)

                Using sr As IO.StreamReader = New IO.StreamReader(fs)

                    ' Read the config line by line.
                    Dim ln As String = sr.ReadLine()

                    While ln IsNot Nothing

                        Dim m As Match = Regex.Match(ln, ResourceStrings.GetResourceString(21850))

                        If m IsNot Nothing Then

                            If m.Success Then

                                If m.Groups.Count = 2 Then

                                    edgeResp.EdgeId = m.Groups(1).Value
                                    ln = Nothing

                                End If


                            End If


                        End If

                        If ln IsNot Nothing Then
                            ln = sr.ReadLine()
                        End If

                    End While

                End Using


            End Using

        Catch ex As Exception
            Log.LogError(String.Format(ResourceStrings.GetResourceString(21909), ex))
        End Try

        Return edgeResp

    End Function


    ''' <summary>
    ''' Download and install pulse, but do not proceed if pulse is already installed.
    ''' </summary>
    ''' <param name="settings">Settings of the DCA.</param>
    ''' <param name="downloadUrl">Where to download the pulse msi.</param>
    ''' <param name="installTimeoutSeconds">Timeout of the install.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function InstallPulse(ByRef settings As DCASettings, ByVal downloadUrl As String, ByVal installTimeoutSeconds As Integer) As PFE_WS.PulseInstallResponse

        Dim edgeResp As PFE_WS.PulseInstallResponse = Nothing

        Try

            edgeResp = ReadPulseInstallStatus()

            ' If PULSE is already installed with an edge id, then do not install again.
            If Not edgeResp Is Nothing _
               AndAlso TextHelper.IsNullOrEmpty(edgeResp.EdgeId) = False Then

                Log.LogInfo(String.Format(ResourceStrings.GetResourceString(21956), edgeResp.EdgeId))
                Return edgeResp

            End If

            edgeResp = New PFE_WS.PulseInstallResponse

            ' Download pulse msi from PFE.
            Using tempDir As New TempFile(ResourceStrings.GetResourceString(22057))

                ' Get the pulse msi and save it to a temporary directory.
                ' Return the path of the download and perform the migration.
                Dim proxy As System.Net.WebProxy = ProxyFactory.GetWebProxy(settings.ServerURL, settings.ProxySettings())
                Dim msiPath As String = FileDownloader.DownloadToDirectory(downloadUrl, proxy, tempDir)
                If TextHelper.IsNullOrEmpty(msiPath) Then
                    Return Nothing
                End If

                Log.LogDebug(String.Format(ResourceStrings.GetResourceString(22074), msiPath))

                ' Install Pulse silently and return the results.

                'Use the interval assigned from PFE, or 2 minutes.
                Dim interval As Object = IIf(installTimeoutSeconds > 0, installTimeoutSeconds, DefaultInstallTimeoutSeconds)

                ' Execute MSI but pass LP_CALLER as future reference.
                Dim exitCode As Integer = ServiceManager.RunInstaller(msiPath, interval, Log, ResourceStrings.GetResourceString(22151))

                edgeResp = ReadPulseInstallStatus()
                If edgeResp Is Nothing Then
                    edgeResp = New PFE_WS.PulseInstallResponse
                End If
                edgeResp.ExitCode = exitCode

                If exitCode = 0 Then

                    edgeResp.InstallDetail = ResourceStrings.GetResourceString(22206)
                    Log.LogDebug(edgeResp.InstallDetail)

                Else

                    ServiceManager.RemoveService(ResourceStrings.GetResourceString(21749))

                    ' Silent Case - Expected return value, service has not been installed.
                    If exitCode = ServiceManager.TimeoutExitCode Then
                        Throw New Exception(String.Format(ResourceStrings.GetResourceString(22263), DefaultInstallTimeoutSeconds))
                    End If

                End If

            End Using

        Catch ex As Exception
            edgeResp.InstallDetail = String.Format(ResourceStrings.GetResourceString(22346), ex)
            Log.LogError(edgeResp.InstallDetail)
        End Try

        Return edgeResp

    End Function

    ''' <summary>
    ''' Write a temporary BAT file that runs the uninstall of the DCA and execute it.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Function RunDcaUninstall() As Integer

        Log.LogDebug(ResourceStrings.GetResourceString(22399))

        Dim commandLine As String = RegistryReader.ReadValue(ResourceStrings.GetResourceString(22456), ResourceStrings.GetResourceString(22479))
        If commandLine Is Nothing Then
            Return 1604
        End If

        ' We have to bypass the service killer because otherwise we'll kill the DCP (which it is set to do,
        ' since it runs an installation from the running service).
        commandLine += ResourceStrings.GetResourceString(22510)

        Log.LogDebug(String.Format(ResourceStrings.GetResourceString(22547), commandLine))

        ' Write a temporary BAT file that we will execute from the temp folder.
        Dim tempDir As New TempFile(ResourceStrings.GetResourceString(22604))

        Dim batchText As String = _
            String.Format(ResourceStrings.GetResourceString(22613), ResourceStrings.GetResourceString(22456),
                          ResourceStrings.GetResourceString(22456), commandLine, tempDir)


        Dim batchPath As String = IO.Path.Combine(tempDir.ToString(), ResourceStrings.GetResourceString(25601))

        IO.File.WriteAllText(batchPath, batchText)

        Return ServiceManager.RunInstaller(batchPath, DefaultInstallTimeoutSeconds, Log, "")

    End Function

#End Region

End Class
