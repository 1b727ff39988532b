''' <summary>
''' Application updater class
''' </summary>
Public Class UpdateChecker
    ''' <summary>
    ''' Base address handed to UpdateService in GetUpdateInfo to query for updates; the download
    ''' methods use strUpdatesURL instead.
    ''' </summary>
    Dim strBaseURL As String = ""
    Dim strUpdatesURL As String = ""
    Dim strApp As String = ""
    Dim verCurrent As System.Version
    Dim verLatest As System.Version
    Dim updateStatus As VersionStatus = VersionStatus.ServerError
    ''' <summary>
    ''' Held as an Integer, not as the enum, so it can be compared directly with each result's
    ''' numeric ReleaseType in GetUpdateInfo.
    ''' </summary>
    Dim releaseTypePref As Integer = ReleaseType.Stable
    Dim strChanges As String = ""
    ''' <summary>
    ''' Stays Nothing unless the caller supplies settings; it is passed unchanged to UpdateService
    ''' and to ProxyFactory.GetWebProxy.
    ''' </summary>
    Dim objProxySettings As NetworkSettings.ProxySettings = Nothing

    ''' <summary>
    ''' Update status types
    ''' </summary>
    Public Enum VersionStatus
        ''' <summary>
        ''' Current is set only after a successful server reply. Every Download/Run/Install method
        ''' refuses to proceed in this state, except DownloadInstaller with bForce.
        ''' </summary>
        Current
        UpdateAvailable
        ServerError
    End Enum
    ''' <summary>
    ''' Release Types
    ''' </summary>
    Public Enum ReleaseType
        ''' <summary>
        ''' Higher numbers admit less stable releases: with a preference of Beta (20), entries typed
        ''' 10 or 20 are accepted and entries typed 30 are skipped.
        ''' </summary>
        Stable = 10
        Beta = 20
        Alpha = 30
    End Enum

    ''' <summary>
    ''' The server is queried right here, so Status, LatestVersion and Message are fixed once the
    ''' object exists; getting fresh data means constructing a new instance.
    ''' </summary>
    Public Sub New(ByVal baseURL As String, ByVal updatesURL As String, ByVal appName As String, _
                   Optional ByVal int32ReleaseType As Integer = ReleaseType.Stable, _
                   Optional ByVal objProxySettings As NetworkSettings.ProxySettings = Nothing)

        strBaseURL = baseURL
        strUpdatesURL = updatesURL
        strApp = appName
        releaseTypePref = int32ReleaseType
        Me.objProxySettings = objProxySettings
        GetUpdateInfo()

    End Sub

    Public ReadOnly Property Status() As VersionStatus
        Get
            Return updateStatus
        End Get
    End Property

    Public ReadOnly Property LatestVersion() As System.Version
        Get
            Return verLatest
        End Get
    End Property

    Public ReadOnly Property Message() As String
        Get
            Return strChanges
        End Get
    End Property

    ''' <summary>
    ''' Retrieves update status info from the update web server
    ''' </summary>
    Private Sub GetUpdateInfo()
        Try
            ' Reset first so that any failure further down, caught or not reported by the server,
            ' leaves the status at ServerError.
            updateStatus = VersionStatus.ServerError
            Dim fileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
            ' The current version comes from the four file-version parts of the executing
            ' assembly's file, not from its assembly version.
            verCurrent = New System.Version(fileVersion.FileMajorPart, fileVersion.FileMinorPart, fileVersion.FileBuildPart, fileVersion.FilePrivatePart)
            Dim objUpdateService As New UpdateService(strBaseURL, objProxySettings)
            Dim objResults As New DalmeBex.DCA.PFE_WS.WebResultOfUpdateInformationCollection
            'Ask the webserver for updates 
            objResults = objUpdateService.FindUpdates(strApp, verCurrent.ToString)
            'Check for webserver/internet not working/down etc
            If (objResults.Success) Then
                'Set the status as up to date
                updateStatus = VersionStatus.Current
                ' An empty result array leaves the status at Current with verLatest still Nothing.
                If objResults.Result.Length <> 0 Then
                    'There is at least one dataset, check each one to see if we want to show it
                    For i As Integer = 0 To objResults.Result.Length - 1
                        'Check to see if the release type of this dataset is within our release type
                        If (objResults.Result(i).ReleaseType <= releaseTypePref) Then
                            ' A server version string that Version cannot parse throws, landing in
                            ' the Catch and turning the whole check into ServerError.
                            Dim verServer As New Version(objResults.Result(i).Version)
                            ' Only the first result that passes the release-type filter sets
                            ' verLatest; later qualifying entries don't replace it, so result
                            ' order decides which version is downloaded.
                            If IsNothing(verLatest) Then verLatest = verServer
                            If verServer > verCurrent Then
                                'There is a newer version, add its changes to the message
                                updateStatus = VersionStatus.UpdateAvailable
                                ' Entries are appended in result order. A separator goes in front
                                ' only when some text is already present, and resource 35219
                                ' inside the server's change text is replaced by resource 1260
                                ' before appending.
                                strChanges = IIf(strChanges.Trim <> "", strChanges + ResourceStrings.GetResourceString(35174), strChanges) & ResourceStrings.GetResourceString(35183) & verServer.ToString & ResourceStrings.GetResourceString(35210) & ResourceStrings.GetResourceString(1260) & objResults.Result(i).Changes.Replace(ResourceStrings.GetResourceString(35219), ResourceStrings.GetResourceString(1260))
                            End If
                        End If
                        'elseIf it's not within our release type don't get it
                    Next
                End If
            Else
                ' A reply that arrives but reports failure is handled the same way as an
                ' exception.
                updateStatus = VersionStatus.ServerError
            End If
        Catch
            updateStatus = VersionStatus.ServerError
        End Try

    End Sub

    ''' <summary>
    ''' Downloads the update installer and the updater from the updates server
    ''' </summary>
    ''' <returns>True/False depending on success</returns>
    Public Function DownloadUpdateFiles() As Boolean
        ' Stays True unless the Catch runs; the early Returns below give False directly.
        Dim bResult As Boolean = True
        Try
            ' Only Current blocks the download. With ServerError the code continues, and verLatest
            ' may be Nothing, which throws below and ends in the logged False path.
            If (updateStatus = VersionStatus.Current) Then
                Return False
            End If

            Dim strInstaller As String = Application.StartupPath + ResourceStrings.GetResourceString(35222) + strApp + ResourceStrings.GetResourceString(35241)
            Dim strUpdater As String = Application.StartupPath + ResourceStrings.GetResourceString(35250)
            ' Existing copies are deleted first, so the existence check after the downloads shows
            ' whether these calls actually produced the files.
            If IO.File.Exists(strInstaller) Then
                IO.File.Delete(strInstaller)
            End If
            If IO.File.Exists(strUpdater) Then
                IO.File.Delete(strUpdater)
            End If

            Dim objClient As New Net.WebClient
            ' The proxy is chosen from the installer URL, and the same WebClient then also fetches
            ' the updater from a different URL.
            objClient.Proxy = ProxyFactory.GetWebProxy(strUpdatesURL + ResourceStrings.GetResourceString(35291) + strApp + ResourceStrings.GetResourceString(35310) + verLatest.ToString, objProxySettings)
            ' The installer URL is built as updates URL, resource text, application name, resource
            ' text and the latest version string, so it depends on verLatest being set.
            objClient.DownloadFile(strUpdatesURL + ResourceStrings.GetResourceString(35291) + strApp + ResourceStrings.GetResourceString(35310) + verLatest.ToString, strInstaller)
            objClient.DownloadFile(strUpdatesURL + ResourceStrings.GetResourceString(35329), strUpdater)
            objClient = Nothing

            ' Both checks are evaluated, because Or does not short-circuit; either file missing
            ' makes the result False.
            If Not IO.File.Exists(strInstaller) Or Not IO.File.Exists(strUpdater) Then
                Return False
            End If
        Catch ex As Exception
            Logger.Write2(ResourceStrings.GetResourceString(35356) + strApp, True, 0)
            bResult = False
        End Try
        Return bResult

    End Function

    ''' <summary>
    ''' Downloads the update installer from the updates server
    ''' </summary>
    ''' <param name="bForce">Downloads the installer even when the application is up to date</param>
    ''' <returns>True/False depending on success</returns>
    Public Function DownloadInstaller(Optional ByVal bForce As Boolean = False) As Boolean
        ' Same flow as DownloadUpdateFiles, but it fetches only the installer, and bForce lets it
        ' run even when the status is Current.
        Dim bResult As Boolean = True
        Try
            If (updateStatus = VersionStatus.Current) Then
                If Not bForce Then
                    Return False
                End If
            End If

            Dim strInstaller As String = Application.StartupPath + ResourceStrings.GetResourceString(35222) + strApp + ResourceStrings.GetResourceString(35241)
            If IO.File.Exists(strInstaller) Then
                IO.File.Delete(strInstaller)
            End If

            Dim objClient As New Net.WebClient
            ' In a forced download after an empty server reply, verLatest is Nothing, so this line
            ' throws and the method returns False after logging.
            objClient.Proxy = ProxyFactory.GetWebProxy(strUpdatesURL + ResourceStrings.GetResourceString(35291) + strApp + ResourceStrings.GetResourceString(35310) + verLatest.ToString, objProxySettings)
            objClient.DownloadFile(strUpdatesURL + ResourceStrings.GetResourceString(35291) + strApp + ResourceStrings.GetResourceString(35310) + verLatest.ToString, strInstaller)
            objClient = Nothing

            If Not IO.File.Exists(strInstaller) Then
                Return False
            End If
        Catch ex As Exception
            Logger.Write2(ResourceStrings.GetResourceString(35356) + strApp, True, 0)
            bResult = False
        End Try
        Return bResult

    End Function

    ''' <summary>
    ''' Launches the updater into auto-download mode
    ''' </summary>
    ''' <param name="boolWithConfig">Determines whether or not to tell the updater to configure the DCA upon updating</param>
    ''' <returns>True/False depending on success of process</returns>
    Public Function RunInstaller(ByVal boolWithConfig As Boolean) As Boolean
        Dim bResult As Boolean = True
        Try
            If (updateStatus = VersionStatus.Current) Then
                Return False
            End If

            'Launch
            Dim UpdateProcess As Process = Diagnostics.Process.Start(Application.StartupPath + ResourceStrings.GetResourceString(35250), IIf(boolWithConfig, ResourceStrings.GetResourceString(35429), ResourceStrings.GetResourceString(35432)))

            ' Building this message needs both verCurrent and verLatest; a Nothing verLatest
            ' throws here after the updater has already been started.
            Logger.Write2(ResourceStrings.GetResourceString(35435) + strApp + ResourceStrings.GetResourceString(35476) + verCurrent.ToString + ResourceStrings.GetResourceString(35505) + verLatest.ToString, True, 0)

            'wait till done
            While (UpdateProcess.HasExited = False)
                ' Polls every 10 ms and pumps the message queue with DoEvents, so a calling UI
                ' thread keeps responding while it waits for the updater.
                Threading.Thread.Sleep(10)
                Application.DoEvents()
            End While
            UpdateProcess.Dispose()

            Logger.Write2(ResourceStrings.GetResourceString(35514) + strApp + ResourceStrings.GetResourceString(35531), True, 0)
        Catch ex As Exception
            Logger.Write2(ResourceStrings.GetResourceString(35514) + strApp + ResourceStrings.GetResourceString(35552), True, 0)
            bResult = False
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Runs the downloaded installer and waits for it to finish
    ''' </summary>
    ''' <returns>True/False depending on success</returns>
    Public Function InstallUpdate() As Boolean
        Dim bResult As Boolean = True
        Try
            If (updateStatus = VersionStatus.Current) Then
                Return False
            End If

            Logger.Write2(ResourceStrings.GetResourceString(35435) + strApp + ResourceStrings.GetResourceString(35476) + verCurrent.ToString + ResourceStrings.GetResourceString(35505) + verLatest.ToString, True, 0)
            Dim strInstaller As String = Application.StartupPath + ResourceStrings.GetResourceString(35222) + strApp + ResourceStrings.GetResourceString(35241)
            ' InstallUpdate runs the installer downloaded earlier by DownloadUpdateFiles or
            ' DownloadInstaller, at the same path under the startup folder.
            Dim strInstallerParams As String = ResourceStrings.GetResourceString(35581)
            Dim UpdateChkProcess As New Process

            Try
                Try
                    ' Milliseconds, so 180000 is three minutes.
                    Dim Timeout As Integer = 180000

                    Dim thisProc As New Process

                    thisProc = Process.Start(strInstaller, strInstallerParams)
                    Dim Exited As Boolean
                    Do
                        thisProc.Refresh()
                        ' WaitForExit returns False when the timeout passes, and the loop then
                        ' waits again. The net effect is to wait for as long as the installer
                        ' runs, checking again every three minutes.
                        Exited = thisProc.WaitForExit(Timeout)
                    Loop Until Exited

                    ' The installer's exit code is only logged; it doesn't change the return
                    ' value.
                    Logger.Write2(ResourceStrings.GetResourceString(35658) + CStr(thisProc.ExitCode), True, 0)
                Catch ex As Exception
                    ' A failure to start or wait on the installer is logged with the full
                    ' exception text and makes the result False, but the method still goes on to
                    ' the process-name wait below.
                    Logger.Write2(ResourceStrings.GetResourceString(35514) + ex.ToString, True, 0)
                    bResult = False
                End Try

                'wait till done
                While (UpdateChkProcess.HasExited = False)
                    Threading.Thread.Sleep(10)
                End While
            Catch ex As Exception
            End Try

            'wait till all processes are done
            While (Diagnostics.Process.GetProcessesByName(ResourceStrings.GetResourceString(35713)).Length > 1)
                Threading.Thread.Sleep(1)
            End While

            ' The completion message is logged even when the inner block has already set the
            ' result to False.
            Logger.Write2(ResourceStrings.GetResourceString(35514) + strApp + ResourceStrings.GetResourceString(35531), True, 0)
        Catch ex As Exception
            ' Reached only for errors outside the inner blocks, such as building the log message
            ' when verLatest is Nothing.
            Logger.Write2(ResourceStrings.GetResourceString(35514) + strApp + ResourceStrings.GetResourceString(35552), True, 0)
            bResult = False
        End Try
        Return bResult
    End Function

End Class
