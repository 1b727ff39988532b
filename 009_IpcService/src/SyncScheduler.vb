Imports DalmeBex.Common.DCAResponse
Imports DalmeBex.DCA

''' <summary>
''' Main class for software. Controls the main application flow.
''' </summary>
''' <remarks></remarks>
Public Class SyncScheduler
    Dim ProfileCollections As New Dictionary(Of String, DeltaTransmitter)
    ''' <summary>
    ''' Holds only profiles with local push enabled and a non-blank LocalCycle. Entries are
    ''' added lazily each tick and dropped when the profile disappears.
    ''' </summary>
    Dim ProfileLocalCollections As New Dictionary(Of String, ScheduleClock)
    Dim Settings As DCASettings
    WithEvents _scheduleMonitor As New Timers.Timer
    Public WithEvents MessagingServer As RemoteService = RemoteService.GetInstance()

    Private Defer As Threading.Timer
    Private WithEvents _webServiceCheckTimer As New Timers.Timer

    Private WebServiceError As ServiceStatus

    Private Property Log As Logger = New Logger(My.Resources.LogSourceName, My.Resources.LogFileName)

    ''' <summary>
    ''' Base retry delay, used first and restored after any successful check.
    ''' </summary>
    Private Const WEBSERVICECHECK_FAILURE_RETRY_INTERVAL_MS As Integer = 5000
    Private Const WEBSERVICECHECK_CONNECTION_SUCCESS_INTERVAL_MS As Integer = 3600000

    Public ReadOnly Property ProfileClients As Dictionary(Of String, DeltaTransmitter)
        Get
            Return ProfileCollections
        End Get
    End Property

    ''' <summary>
    ''' True while the service status reports the web service as disabled; scheduling then
    ''' pauses until a check succeeds.
    ''' </summary>
    Public ReadOnly Property IsLocalOnly As Boolean
        Get
            Return WebServiceError.IsWebServiceDisabled
        End Get
    End Property

    Public Delegate Sub LocalPushedHandler(ByVal ProfileName As String)
    Public Delegate Sub ScanStartedHandler(ByVal ProfileName As String)

    ''' <summary>
    ''' Event that fires when a profile is triggered to begin scanning.
    ''' </summary>
    ''' <param name="ProfileName">The name of the profile that is being acted upon.</param>
    ''' <remarks></remarks>
    Public Event ScanStarted As ScanStartedHandler
    ''' <summary>
    ''' Event that fires when a profile's local push schedule comes due.
    ''' </summary>
    ''' <param name="ProfileName">The name of the profile that is being acted upon.</param>
    ''' <remarks></remarks>
    Public Event LocalPushed As LocalPushedHandler

    Private Shared _instance As SyncScheduler = Nothing

    ''' <summary>
    ''' Initializes the objects necessary to perform all scheduled operations.
    ''' </summary>
    ''' <param name="dcaConfig">DCASettings object in use by the DCA.</param>
    ''' <remarks></remarks>
    Private Sub New(dcaConfig As DCASettings)
        Settings = dcaConfig

        ' Keys are copied to an array so the loop does not enumerate the dictionary directly.
        Dim allKeys As String() = New String(Settings.Profiles.Count - 1) {}
        Settings.Profiles.Keys.CopyTo(allKeys, 0)

        For Each item As String In allKeys
            ProfileCollections.Add(item, New DeltaTransmitter(Settings.WebServiceURL, Settings, item))

            If Settings.Profiles(item).PerformLocalPush Then
                If Settings.Profiles(item).LocalCycle.Trim() <> "" Then
                    ProfileLocalCollections.Add(item, New ScheduleClock())
                End If
            End If
        Next

        ' The schedule is evaluated once per second, which bounds how late a due scan or push
        ' can start.
        _scheduleMonitor.Interval = 1000
        _scheduleMonitor.Enabled = True

        WebServiceError = ServiceStatus.GetInstance()

        'This is where we initiate the webservice check processes.
        If WebServiceError.IsWebServiceDisabled = False Then
            ' An infinite period makes this a one-shot timer. InititateWebServiceCheck creates the next
            ' one, forming a self-rescheduling chain. Keeping it in Defer holds a reference to
            ' the live timer.
            Defer = New Threading.Timer(AddressOf InititateWebServiceCheck, Nothing, WEBSERVICECHECK_FAILURE_RETRY_INTERVAL_MS, Threading.Timeout.Infinite)

            Dim tempProfile As DCASettings.Profile = Settings.GetDefaultProfile()

            If tempProfile IsNot Nothing Then
                ' ScanInterval is in minutes, so 60 becomes 3600000 ms.
                _webServiceCheckTimer.Interval = tempProfile.ScanInterval * 60000
            Else
                _webServiceCheckTimer.Interval = WEBSERVICECHECK_CONNECTION_SUCCESS_INTERVAL_MS
            End If
        Else
            Log.LogToFile(My.Resources.NoticeDisabledWebServ)
            ' While disabled, the first check waits the full expire time instead of the 5000
            ' ms used when enabled.
            Dim interval As Integer = WebServiceError.GetTransmissionExpireTimeMs()
            Defer = New Threading.Timer(AddressOf InititateWebServiceCheck, Nothing, interval, Threading.Timeout.Infinite)
            _webServiceCheckTimer.Interval = interval

            If interval > 0 Then
                Log.LogMessageToApplicationLog(String.Format(My.Resources.WSCheckNext, interval))

                ' Clients see the transmission as failed from startup until a check succeeds.
                If GetProfileClient(My.Resources.DefaultProfileName) IsNot Nothing Then GetProfileClient(My.Resources.DefaultProfileName).RemoteState.TransmissionState = SyncState.Failed
                MessagingServer.State.TransmissionState = SyncState.Failed
            End If
        End If

        AddHandler _webServiceCheckTimer.Elapsed, AddressOf CheckWebService
        _webServiceCheckTimer.Start()
    End Sub

    ''' <summary>
    ''' Returns the single scheduler instance, creating it on first use.
    ''' </summary>
    ''' <param name="dcaConfig">DCASettings object in use by the DCA.</param>
    Public Shared Function GetInstance(dcaConfig As DCASettings) As SyncScheduler
        ' dcaConfig is used only on the first call; later calls return the existing instance
        ' unchanged.
        If IsNothing(_instance) Then
            _instance = New SyncScheduler(dcaConfig)
        End If

        Return _instance
    End Function

    ''' <summary>
    ''' Event to handle the firing of the main scheduler timer.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _scheduleMonitor_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _scheduleMonitor.Elapsed
        Try
            ' Stops further ticks while a pass runs so passes cannot overlap. The Finally
            ' block turns it back on even after an exception.
            _scheduleMonitor.Enabled = False

            ' ToList takes a snapshot so entries can be removed while iterating.
            For Each profileName As String In ProfileCollections.Keys.ToList()
                If Not Settings.Profiles.ContainsKey(profileName) Then
                    ProfileCollections.Remove(profileName)
                    Log.LogMessageToApplicationLog(String.Format(My.Resources.ProcRemoveProf, profileName))
                End If
            Next

            For Each profileName As String In ProfileLocalCollections.Keys.ToList()
                If Not Settings.Profiles.ContainsKey(profileName) Then
                    ProfileLocalCollections.Remove(profileName)
                    Log.LogMessageToApplicationLog(String.Format(My.Resources.RemovingLocalX, profileName))
                End If
            Next

            'WS - If we are not supposed to renew based on a new settings file do not refresh the settings during the cycle
            If Not WebServiceError.IsWebServiceDisabled Then
                For Each foundProfile As KeyValuePair(Of String, DCASettings.Profile) In Settings.Profiles
                    Dim ProfileName As String = foundProfile.Key

                    If Not ProfileCollections.ContainsKey(ProfileName) Then
                        ProfileCollections.Add(ProfileName, New DeltaTransmitter(Settings.WebServiceURL, Settings, ProfileName))
                        Log.LogMessageToApplicationLog(String.Format(My.Resources.WSNewProfileSet, ProfileName))
                    End If

                    Dim Bundle As DeltaTransmitter = ProfileCollections(ProfileName)

                    If Not Bundle.IsPaused Then
                        Dim TempTime As Date = Bundle.LastAttempt

                        'If the scan interval has passed and the current state of the scanner is 0, 2 or 3... set the state to 1 to permit the transmission operations to commence.
                        If TempTime.AddMinutes(Settings.Profiles(ProfileName).ScanInterval) <= Now() And (Bundle.RemoteState.ScanState = SyncState.Inactive Or Bundle.RemoteState.ScanState = SyncState.Failed Or Bundle.RemoteState.ScanState = SyncState.Completed) Then
                            ' Pausing blocks this profile from being triggered again on later
                            ' ticks until it is unpaused elsewhere. Until then only the log
                            ' line below runs.
                            Bundle.IsPaused = True
                            Bundle.RemoteState.ScanState = SyncState.Active

                            MessagingServer.State.ScanState = SyncState.Active

                            'Raise the scan commencement event.
                            RaiseEvent ScanStarted(ProfileName)

                            Log.LogMessageToApplicationLog(String.Format(My.Resources.WSComenceData, ProfileName))
                        End If
                    Else
                        Log.LogMessageToApplicationLog(My.Resources.WSRequestSentThisCycle)
                    End If


                    If Settings.Profiles(ProfileName).PerformLocalPush Then
                        If Settings.Profiles(ProfileName).LocalCycle.Trim() <> "" Then
                            If Not ProfileLocalCollections.ContainsKey(ProfileName) Then
                                ProfileLocalCollections.Add(ProfileName, New ScheduleClock)

                                Log.LogMessageToApplicationLog(String.Format(My.Resources.LocalInitiateProf, ProfileName))
                            End If

                            Dim profObj As ScheduleClock = ProfileLocalCollections(ProfileName)

                            ' Any of these values means no checkpoint exists yet, so the first
                            ' one is computed from LocalStartDate.
                            If IsNothing(profObj.LastCheckpoint) OrElse _
                            String.IsNullOrEmpty(profObj.LastCheckpoint) OrElse _
                            profObj.LastCheckpoint.Equals(DateTime.Parse(My.Resources.DefaultDateTime)) OrElse _
                            profObj.LastCheckpoint = My.Resources.EmptyDateTime Then 'Ensure nextscan is not uninitialized.
                                profObj.LastCheckpoint = ProfileLocalCollections(ProfileName).NextOccurrence(Settings.Profiles(ProfileName).LocalCycle, CDate(Settings.Profiles(ProfileName).LocalStartDate))
                                Log.LogMessageToApplicationLog(String.Format(My.Resources.NoScheduleKnownGenerateOne, ProfileName))
                            Else
                                Log.LogMessageToApplicationLog(String.Format(My.Resources.WorkingOnTheSameCycle, ProfileName))
                            End If

                            Log.LogMessageToApplicationLog(String.Format(My.Resources.ProfXTo, ProfileName, profObj.LastCheckpoint))

                            If profObj.LastCheckpoint <= Now() Then
                                ' The checkpoint is advanced before the event is raised. If a
                                ' handler throws, the same occurrence is not pushed again on
                                ' the next tick.
                                profObj.LastCheckpoint = ProfileLocalCollections(ProfileName).NextOccurrence(Settings.Profiles(ProfileName).LocalCycle, profObj.LastCheckpoint)
                                RaiseEvent LocalPushed(ProfileName)

                                Log.LogMessageToApplicationLog(String.Format(My.Resources.AssumedToBeDueScheduleNext, ProfileName))
                            Else
                                Log.LogMessageToApplicationLog(String.Format(My.Resources.LocalNotYetDue, ProfileName))
                            End If

                            profObj = Nothing
                        Else
                            Log.LogMessageToApplicationLog(String.Format(My.Resources.JobLocalCycleEmpty, ProfileName))
                        End If
                    End If

                    Bundle = Nothing
                Next
            End If

        Catch ex As Exception
            ' An exception here abandons the remaining profiles for this tick; they are
            ' retried on the next one-second tick.
            Log.LogError(My.Resources.ExOnSelect, ex)
        Finally
            _scheduleMonitor.Enabled = True
        End Try
    End Sub

    Private Sub InititateWebServiceCheck(ByVal state As Object)
        Dim checkResult As TransferResultStatus?

        Log.LogMessageToApplicationLog(My.Resources.InitCheckWS)

        Dim msToWait As Integer

        Try
            'If the webservice is not disabled and new work exists, retrieve a new set of profiles and settings for the new scan cycle.
            If Not WebServiceError.IsWebServiceDisabled AndAlso IO.Directory.GetFiles(AppPaths.GetExecutablePath() & My.Resources.DirMarker).Length > 0 Then
                Dim Client As TransferClient = GetWebServiceManagerObject()
                ' Stops at the first non-success. checkResult ends as Success only if every
                ' profile succeeded. With no results it stays empty, and the retry falls back
                ' to 5000 ms.
                For Each kvp As KeyValuePair(Of String, TransferClient.ProfileTransferResult) In Client.CheckForNewWork(False)
                    checkResult = kvp.Value.GetTransmissionResult
                    If kvp.Value.GetTransmissionResult <> TransferResultStatus.Success Then
                        Exit For
                    End If
                Next
            ElseIf WebServiceError.IsWebServiceDisabled Then

                Dim Client As TransferClient = GetWebServiceManagerObject()

                Log.LogTransmissionInfoText(My.Resources.WSTryGetMessage)

                'Request an update on the current settings from the web-service.
                checkResult = Client.CheckForSettings().GetTransmissionResult
            End If
        Catch
            ' Any exception counts as an ordinary Failure, so it takes the growing back-off
            ' rather than the critical path.
            checkResult = TransferResultStatus.Failure
        End Try

        'Complete wrangling here.
        If checkResult.HasValue Then
            'Based on the result of the check... set pertinent settings as appropriate.
            If checkResult = TransferResultStatus.Success Then
                'Enable the web-services as no errors were encountered.
                If GetProfileClient(My.Resources.DefaultProfileName) IsNot Nothing Then GetProfileClient(My.Resources.DefaultProfileName).RemoteState.TransmissionState = SyncState.Completed
                MessagingServer.State.TransmissionState = SyncState.Completed

                If WebServiceError.IsWebServiceDisabled Then Log.LogTransmissionInfoText(My.Resources.WSReestablish)

                WebServiceError.ResetErrorStatus()
            Else
                'An error was encountered and we need to determine how to proceed.
                If checkResult = TransferResultStatus.CriticalFailure Then
                    ' Only critical failures advance the retry counter. Ordinary failures just
                    ' lengthen the interval.
                    WebServiceError.TickRetryAttempt()
                End If

                If GetProfileClient(My.Resources.DefaultProfileName) IsNot Nothing Then GetProfileClient(My.Resources.DefaultProfileName).RemoteState.TransmissionState = SyncState.Failed
                MessagingServer.State.TransmissionState = SyncState.Failed
            End If

            ' Must run after ResetErrorStatus or TickRetryAttempt, because the critical path
            ' reads the expire time those calls update.
            msToWait = DetermineAppropriateRetryTime(checkResult.Value)
        Else
            msToWait = WEBSERVICECHECK_FAILURE_RETRY_INTERVAL_MS
        End If

        'Setup the retry timer.
        Defer = New Threading.Timer(AddressOf InititateWebServiceCheck, Nothing, msToWait, Threading.Timeout.Infinite)
        Log.LogMessageToApplicationLog(String.Format(My.Resources.WSCheckNext, msToWait))
    End Sub

    ''' <summary>
    ''' Reloads the settings from the web service when the check timer elapses.
    ''' </summary>
    Friend Sub CheckWebService()
        Try
            ' Disabled during the reload so a slow load cannot overlap the next Elapsed.
            ' Finally re-enables it on every path.
            _webServiceCheckTimer.Enabled = False
            Log.LogInfo(My.Resources.CheckingWebService)

            Dim currentSettings As DCASettings = DCASettings.GetInstance()
            Dim status As ServiceStatus = ServiceStatus.GetInstance()
            ' Reloads the shared DCASettings instance from whichever source the service status
            ' reports. Profiles added or removed there are picked up by the next schedule
            ' tick.
            SettingsStore.LoadSettings(currentSettings, status.GetSettingsSource())

            TransferClient.CheckConnection()
        Catch ex As Exception
            Log.LogToFile(String.Format(My.Resources.WSCheckFailed, ex.Message))
            Log.LogMessageToApplicationLog(ex.StackTrace)
        Finally
            _webServiceCheckTimer.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Gets the delay that should be used for the next interval before initiating a new web request.
    ''' </summary>
    ''' <param name="transmissionResult">Result of the last transmission denoting the type of errors encountered.</param>
    ''' <returns>Integer representing the number of milliseconds to wait for transmission retry.</returns>
    Private Function DetermineAppropriateRetryTime(ByVal transmissionResult As TransferResultStatus) As Integer
        ' Static local keeps its value between calls and is shared by the retry chain and the
        ' shutdown handler. Success resets it to 5000 ms. Critical failure sets it to the
        ' service's expire time. Any other failure adds 30000 ms plus or minus 0 to 4000 ms,
        ' capped at 300000. For example 5000 becomes somewhere in 31000 to 39000, and about
        ' ten straight failures reach the cap.
        Static Dim nextTryInterval As Integer = WEBSERVICECHECK_FAILURE_RETRY_INTERVAL_MS
        Dim random As Integer = New Random(Now.Millisecond).Next(0, 5) * 1000

        ' Next(1, 3) returns 1 or 2, so the jitter is negated about half the time.
        If New Random(Now.Millisecond).Next(1, 3) = 1 Then random = random * -1

        If transmissionResult = TransferResultStatus.Success Then
            nextTryInterval = WEBSERVICECHECK_FAILURE_RETRY_INTERVAL_MS
        ElseIf transmissionResult = TransferResultStatus.CriticalFailure Then
            nextTryInterval = WebServiceError.GetTransmissionExpireTimeMs()
        Else
            nextTryInterval += 30000 + random

            If nextTryInterval > 300000 Then
                nextTryInterval = 300000
            End If
        End If

        Return nextTryInterval
    End Function

    ''' <summary>
    ''' Gets a TransferClient object configured to use the current settings.
    ''' </summary>
    ''' <returns>TransferClient object.</returns>
    ''' <remarks></remarks>
    Private Function GetWebServiceManagerObject() As TransferClient
        'Configure a new client object with current settings.
        Return New TransferClient(Settings)
    End Function

    ''' <summary>
    ''' Subroutine stops the scheduling timer cleanly.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StopMonitor()
        Try
            _scheduleMonitor.Stop()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Function returns the transmitter object of the selected profile.
    ''' </summary>
    ''' <param name="ProfileName">String containing the profile name.</param>
    ''' <returns>The profile's transmitter, or Nothing when the profile is unknown.</returns>
    ''' <remarks></remarks>
    Public Function GetProfileClient(ByVal ProfileName As String) As DeltaTransmitter
        ' Returns Nothing rather than throwing, so callers must check the result.
        If ProfileCollections.ContainsKey(ProfileName) = False Then
            Return Nothing
        Else
            Return ProfileCollections(ProfileName)
        End If
    End Function

    Private Sub MessagingServer_ProfileChanged(ProfileName As String) Handles MessagingServer.ProfileChanged
        ' Assigning a WithEvents field moves these handlers onto the instance now returned.
        MessagingServer = RemoteService.GetInstance()

        ' On-demand scan starts only when both scan and transmission are idle, failed or
        ' completed. ProfileName must already be in ProfileCollections. Unlike the scheduled
        ' path, IsPaused is neither checked nor set.
        If (ProfileCollections(ProfileName).RemoteState.ScanState = SyncState.Inactive Or ProfileCollections(ProfileName).RemoteState.ScanState = SyncState.Failed Or ProfileCollections(ProfileName).RemoteState.ScanState = SyncState.Completed) And (ProfileCollections(ProfileName).RemoteState.TransmissionState = SyncState.Inactive Or ProfileCollections(ProfileName).RemoteState.TransmissionState = SyncState.Failed Or ProfileCollections(ProfileName).RemoteState.TransmissionState = SyncState.Completed) Then
            ProfileCollections(ProfileName).RemoteState.ScanState = SyncState.Active

            MessagingServer.State.ScanState = SyncState.Active

            RaiseEvent ScanStarted(ProfileName)
        End If
    End Sub

    Private Sub MessagingServer_Refreshed() Handles MessagingServer.Refreshed
        MessagingServer = RemoteService.GetInstance()
    End Sub

    Private Sub MessagingServer_ShutdownRequested() Handles MessagingServer.ShutdownRequested
        ' The key is captured before the reload so a changed key can be detected afterwards.
        Dim ek As String = Settings.EncryptionKey

        DCASettings.GetInstance() _
            .ReadSettings(AppPaths.GetExecutablePath() & My.Resources.SettingsFileName)

        If ek <> Settings.EncryptionKey Then
            Log.LogMessageToApplicationLog(My.Resources.MgrHandlerForReciprocalKeyInstall)

            ' Settings are requested at once rather than waiting for the current retry delay.
            Dim settingsResult As TransferResultStatus = GetWebServiceManagerObject().CheckForSettings().GetTransmissionResult
            If settingsResult = TransferResultStatus.Success Then
                If WebServiceError.IsWebServiceDisabled Then
                    Log.LogTransmissionInfoText(My.Resources.WSReestablish)
                    WebServiceError.ResetErrorStatus()
                End If
            End If

            ' Feeds the shared back-off, so this result also shifts the interval used by later
            ' retries.
            Dim msToWait As Integer = DetermineAppropriateRetryTime(settingsResult)

            ' Overwrites Defer with a new one-shot timer that restarts the check chain.
            Defer = New Threading.Timer(AddressOf InititateWebServiceCheck, Nothing, msToWait, Threading.Timeout.Infinite)

            Log.LogMessageToApplicationLog(String.Format(My.Resources.WSCheckNext, msToWait))
        End If
    End Sub
End Class
