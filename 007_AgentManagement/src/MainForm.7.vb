' Main window event handlers that sit between the user, the shared settings singleton and a
' background service reached over IPC remoting. Menu handlers for the read-only password, updates,
' profile switching, reactivation and config backup/restore read and change the shared settings.
' Before switching profiles or closing, they first flush pending form edits and ask whether to
' commit them. Timer ticks poll the service through GetRemoteService and redraw the scan and
' transmission labels, and both pollers share the _scanActive flag. A label fade timer and a few
' small cursor and context-menu handlers finish the file.
Imports DalmeBex.DCA
Imports DalmeBex.DCA.GUI
Imports System.Globalization

Partial Public Class MainForm
    Inherits Form
    Implements IMainView

    ''' <summary>
    ''' Changing the password first requires the current one. When no read-only password is set, the
    ''' click does nothing.
    ''' </summary>
    Private Sub ChangeReadOnlyPassword(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsReadonlyPassword.Click
        Dim settings As DCASettings = DCASettings.GetInstance()
        Dim locRM As Localizer = Localizer.GetTranslator()

        ' A wrong current password shows an error and stops. A matching one opens a second dialog
        ' for the new password.
        If settings.ReadonlyPass <> String.Empty Then
            Dim passDialog As New MessageDialog3(_images.KeyGoImage, locRM.GetString("Enter Password"), _images.KeyGoLargeImage, locRM.GetString("Please enter the password to unlock Read-Only mode."), True)
            Dim passDialogResult As DialogResult = passDialog.ShowDialog()

            If passDialog.ResultButton = MessageDialog3.MessageDialogAction.Ok Then
                If passDialog.PasswordString = settings.ReadonlyPass Then
                    passDialog = New MessageDialog3(_images.KeyAddImage, locRM.GetString("Set password"), _images.KeyAddLargeImage, locRM.GetString("Please enter the password you would like to use when enabling Read-Only mode."), True)
                    Dim secondPassDialogResult As DialogResult = passDialog.ShowDialog()

                    ' The new-password dialog is shown again until the user either types something
                    ' non-empty or presses Cancel, so a blank password is never stored.
                    While (passDialog.PasswordString = "") AndAlso (passDialog.ResultButton <> MessageDialog3.MessageDialogAction.Cancel)
                        passDialog = New MessageDialog3(_images.KeyAddImage, locRM.GetString("Set password"), _images.KeyAddLargeImage, locRM.GetString("Please enter the password you would like to use when enabling Read-Only mode."), True)
                        secondPassDialogResult = passDialog.ShowDialog()
                    End While

                    ' The new password is saved to the singleton, then committed, so it survives a
                    ' restart.
                    If passDialog.ResultButton = MessageDialog3.MessageDialogAction.Ok AndAlso passDialog.PasswordString <> "" Then
                        settings.ReadonlyPass = passDialog.PasswordString
                        DCASettings.Commit()
                        ShowStatusMessage(locRM.GetString("Password changed"))
                    ElseIf passDialog.ResultButton <> MessageDialog3.MessageDialogAction.Cancel Then
                        If passDialog.PasswordString = "" Then
                            Dim msgDialog As New MessageDialog(_images.ExclamationImage, locRM.GetString("Blank Password"), _images.ExclamationLargeImage, locRM.GetString("Read-only passwords cannot be blank"), MessageDialog.DialogButtons.OkOnly2)
                            Dim msgDialogResult As DialogResult = msgDialog.ShowDialog()
                        End If
                    End If
                Else
                    Dim msgDialog As New MessageDialog(_images.LockDeleteImage, locRM.GetString("Incorrect Password"), _images.LockDeleteLargeImage, locRM.GetString("The password you entered is incorrect"), MessageDialog.DialogButtons.OkOnly2)
                    Dim msgDialogResult As DialogResult = msgDialog.ShowDialog()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The chosen release type is stored in both the in-memory settings and the XML file before
    ''' checking, so later checks reuse it. Any exception from the dialog, connection or check is
    ''' logged rather than shown.
    ''' </summary>
    Private Sub CheckForUpdates(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpUpdates.Click
        Dim locRM As Localizer = Localizer.GetTranslator()
        Try
            Dim updateDiag As New ReleaseTypeDialog(_images.HelpImage, locRM.GetString("Choose Update Type"), _images.HelpLargeImage)
            Dim updateDiagResult As DialogResult = updateDiag.ShowDialog
            If Not updateDiag.WasCancelled Then
                Dim config As DCASettings = DCASettings.GetInstance
                config.ReleaseType = updateDiag.SelectedReleaseType
                ' The enum value is written as its name, not its number.
                DCASettings.WriteSingleXMLValue("ReleaseType", System.Enum.GetName(GetType(UpdateChecker.ReleaseType), updateDiag.SelectedReleaseType), "")

                ' The URL and accept-language passed to UpdateChecker come from the
                ' ConnectionTester built from the configured URL, timeout and proxy, not directly
                ' from the settings.
                Dim clientConfig As New ConnectionTester(config.WebServiceURL, config.WebServiceDiscoveryTimeout, config.ProxySettings())

                Dim versionCheck As New UpdateChecker(clientConfig.WebServiceURL, clientConfig.AcceptLanguage, _
                                                 "Printer DCA", CInt(updateDiag.SelectedReleaseType), _
                                                 config.ProxySettings())

                ' Any status other than UpdateAvailable or Current falls to the connection-error
                ' message.
                If versionCheck.Status = UpdateChecker.VersionStatus.UpdateAvailable Then
                    ShowUpdatePrompt(versionCheck)
                ElseIf versionCheck.Status = UpdateChecker.VersionStatus.Current Then
                    Dim msgDialog As New MessageDialog(_images.TickImage, locRM.GetString("Your {0} is up to date", New String() {DCABranding.GetInstance().DCAName}), _images.TickLargeImage, locRM.GetString("You have the newest version. Check often to be sure you have the latest version."), MessageDialog.DialogButtons.OkOnly2)
                    Dim msgDialogResult As DialogResult = msgDialog.ShowDialog()
                Else
                    Dim msgDialog As New MessageDialog(_images.ExclamationImage, locRM.GetString("Check for Updates"), _images.ExclamationLargeImage, locRM.GetString("An error occured while connecting to the update server."), MessageDialog.DialogButtons.OkOnly2)
                    Dim msgDialogResult As DialogResult = msgDialog.ShowDialog()
                End If
            End If
        Catch ex As Exception
            _log.WriteEventLogEntry(locRM.GetString("GUI: Failed to obtain new updates."), ex)
        End Try
        locRM = Nothing

    End Sub

    ''' <summary>
    ''' Each service-check tick refreshes the service state first and then the file status.
    ''' </summary>
    Private Sub RefreshPanels(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrServiceCheck.Tick
        RefreshServiceState()
        UpdateFileStatus()
    End Sub

    ''' <summary>
    ''' Returns a remoting proxy to the service at the fixed IPC endpoint. Reading ScanStatus makes
    ''' a remote call right away, so an unreachable service raises an exception here, and the timer
    ''' handlers catch it.
    ''' </summary>
    Private Function GetRemoteService() As IDcaService
        Dim dcaService As IDcaService

        dcaService = DirectCast(Activator.GetObject(GetType(IDcaService), "ipc://dcaserver/remote"), IDcaService)
        Dim state As IPFRemote.StateClass = dcaService.ScanStatus

        Return dcaService
    End Function

    Private Sub OpenLocalAgentManagement(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsLocalAgent.Click
        ' In read-only mode the pending-changes check is skipped, but the profile dialog still
        ' opens.
        If Not DCASettings.GetInstance.DCAReadOnly Then
            'Save config edit changes
            SaveConfigChanges(False)
            Dim locRM As Localizer = Localizer.GetTranslator()
            If DCASettings.ChangesMade() Then
                Dim changesDialog As MessageDialog = SettingsPrompts.BuildSaveChangesPrompt(_images)
                Dim changesDialogResult As DialogResult = changesDialog.ShowDialog()
                If changesDialog.Result = MessageDialog.ConfirmResult.Confirmed Then
                    'Commit and show changes
                    SaveFormToSettings()
                    DCASettings.Commit()
                    ' The committed config is pushed to the service, and the service is restarted
                    ' only if RestartServiceIfNeeded decides so.
                    ServiceRestarter.PushConfig()
                    RestartServiceIfNeeded()
                Else
                    ' Declining reloads the INI file from the data directory and refills the form,
                    ' which throws away the unsaved edits before another profile can be loaded.
                    DCASettings.GetInstance().ReadSettings(AppPaths.GetDataDirectory() & "\DCAService.ini")
                    LoadProfileIntoForm()
                    LoadAdvancedSettings()
                    PopulateStatusTree()
                End If
            End If
        End If

        Dim prevProfile As String = DCASettings.CurrentProfile
        Dim selProfile As New AgentManagementForm()
        Dim selProfileResult As DialogResult = selProfile.ShowDialog
        'Load selected profile.
        If Not String.IsNullOrEmpty(selProfile.OpenedProfile) Then
            If Not selProfile.OpenedProfile.Equals(prevProfile) Then
                DCASettings.LoadProfile(selProfile.OpenedProfile)
                LoadProfileIntoForm()
                PopulateStatusTree()
                ' The scan control is kept on the same profile as the settings.
                pcScan.SelectedProfile = DCASettings.CurrentProfile
            End If
        End If

    End Sub

    ''' <summary>
    ''' While closing, unsaved changes can be saved, discarded or the close cancelled. A close that
    ''' is not cancelled ends the whole process.
    ''' </summary>
    Private Sub OnMainFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim locRM As Localizer = Localizer.GetTranslator()
        If Not DCASettings.GetInstance().DCAReadOnly Then
            Dim urlValid As Boolean = ValidateServerUrl()
            SaveConfigChanges(False)
            If DCASettings.ChangesMade() Then
                Dim changesDialog As MessageDialog = SettingsPrompts.BuildSaveChangesPrompt(_images)
                Dim changesDialogResult As DialogResult = changesDialog.ShowDialog()
                If changesDialog.Result = MessageDialog.ConfirmResult.Confirmed Then
                    SaveFormToSettings()
                    DCASettings.Commit()
                    ServiceRestarter.PushConfig()
                    RestartServiceIfNeeded()
                ElseIf changesDialog.Result = MessageDialog.ConfirmResult.Cancel Then
                    e.Cancel = True
                End If
            End If
        End If
        ' End terminates the process at once, so nothing after this handler runs.
        If Not e.Cancel Then
            End
        End If
    End Sub

    ''' <summary>
    ''' Each tick lightens the status message colour by 2 on every channel. The fade ends once red
    ''' reaches 250. For example, if red starts at 200, the label hides after 25 ticks.
    ''' </summary>
    Private Sub FadeMessageLabel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLabelFade.Tick
        Me.tsMainMsg.Visible = True
        Dim R As Short = _fadeColor.R
        Dim G As Short = _fadeColor.G
        Dim B As Short = _fadeColor.B
        R += CShort(2)
        G += CShort(2)
        B += CShort(2)
        _fadeColor = Color.FromArgb(R, G, B)
        Me.tsMainMsg.ForeColor = _fadeColor
        ' Only the red channel is tested, so the stop point depends on red alone.
        If R >= CShort(250) Then
            Me.tmrLabelFade.Stop()
            Me.tsMainMsg.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Polls the service and rebuilds the scan label as a profile line followed by a state line. An
    ''' inactive scan clears the label. Any exception, including an unreachable service, is
    ''' swallowed, so the label keeps its last text.
    ''' </summary>
    Private Sub UpdateScanStatus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrScanWatcher.Tick
        Try
            Dim dcaService As IDcaService = GetRemoteService()
            If dcaService Is Nothing Then
                'Service is likely stopped
                Exit Sub
            End If

            Dim scanTimerState As IPFRemote.StateClass = dcaService.ScanStatus

            If scanTimerState.ScanState = ProgressState.Inactive Then
                lblStatusScanProgress.Text = ""
                _scanActive = False
            Else
                lblStatusScanProgress.Text = Localizer.GetTranslator().GetString("Profile: {0}", New String() {scanTimerState.Profile}) & vbCrLf
                If scanTimerState.ScanState = ProgressState.Failed Then
                    _scanActive = False
                    ' The timestamp uses the "g" pattern of the current culture, so it shows short
                    ' date plus short time.
                    lblStatusScanProgress.Text &= Localizer.GetTranslator().GetString("Scan: Failed @ {0}", New String() {scanTimerState.ScanStateUpdateTime.ToString("g", CultureInfo.CurrentCulture)})
                ElseIf scanTimerState.ScanState = ProgressState.Active Then
                    _scanActive = True
                    If Not scanTimerState.CURRENTIP Is Nothing Then
                        lblStatusScanProgress.Text &= Localizer.GetTranslator().GetString("Scan: {0} ({1}/{2})", New String() {scanTimerState.CURRENTIP.ToString, scanTimerState.INDEXIP, scanTimerState.TOTALIP})
                    Else
                        lblStatusScanProgress.Text &= Localizer.GetTranslator().GetString("Scan: ({0}/{1})", New String() {scanTimerState.INDEXIP, scanTimerState.TOTALIP})
                    End If
                ElseIf scanTimerState.ScanState = ProgressState.Completed Then
                    _scanActive = False
                    lblStatusScanProgress.Text &= Localizer.GetTranslator().GetString("Scan: Success @ {0}", New String() {scanTimerState.ScanStateUpdateTime.ToString("g", CultureInfo.CurrentCulture) & vbCrLf})
                End If
            End If

            ' Force Scan is disabled while a scan runs, so a second scan cannot be requested from
            ' here during that time.
            Me.tsMainForceScan.Enabled = Not (_scanActive)
            scanTimerState = Nothing

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows the transmission state from the same status object as the scan poller, and also
    ''' swallows every exception.
    ''' </summary>
    Private Sub UpdateTransmissionStatus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrTransmissionWatcher.Tick
        Try
            Dim dcaService As IDcaService = GetRemoteService()
            If dcaService Is Nothing Then
                'Service is likely stopped
                Exit Sub
            End If

            Dim transTimerState As IPFRemote.StateClass = dcaService.ScanStatus

            If transTimerState.TransmissionState = ProgressState.Inactive Then
                Me.lblTransProgress.Text = ""
            ElseIf transTimerState.TransmissionState = ProgressState.Active Then
                Me.lblTransProgress.Text = Localizer.GetTranslator().GetString("Transmission: Started @ {0}", New String() {transTimerState.TransmissionStateUpdateTime.ToString("g", CultureInfo.CurrentCulture) & vbCrLf})
            ElseIf transTimerState.TransmissionState = ProgressState.Failed Then
                ' A failed or completed transmission clears _scanActive, but the Force Scan button
                ' only changes on the next scan-watcher tick.
                _scanActive = False
                Me.lblTransProgress.Text = Localizer.GetTranslator().GetString("Transmission: Failed @ {0}", New String() {transTimerState.TransmissionStateUpdateTime.ToString("g", CultureInfo.CurrentCulture) & vbCrLf})
            ElseIf transTimerState.TransmissionState = ProgressState.Completed Then
                _scanActive = False
                Me.lblTransProgress.Text = Localizer.GetTranslator().GetString("Transmission: Success @ {0}", New String() {transTimerState.TransmissionStateUpdateTime.ToString("g", CultureInfo.CurrentCulture) & vbCrLf})
            End If
            transTimerState = Nothing

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The previous URL is captured before the dialog opens. The dialog may change the shared
    ''' settings, and only a non-empty, changed URL refreshes the text box and status tree.
    ''' </summary>
    Private Sub EditWebServiceUrl(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsReactivateDCA.Click
        Dim configuration As DCASettings = DCASettings.GetInstance()

        Dim existingPhoneHome As String = configuration.WebServiceURL

        Dim reactivateDCA As New ActivationDialog("")
        Dim reactivateDCAResult As DialogResult = reactivateDCA.ShowDialog()
        If configuration.WebServiceURL <> "" Then
            If existingPhoneHome <> configuration.WebServiceURL Then
                txtCommunicationServer.Text = configuration.WebServiceURL
                PopulateStatusTree()

            End If
        End If
        ' The communication worker is restarted whether or not the URL changed, and even if the
        ' dialog was cancelled.
        StartCommunicationWorker(True)

        configuration = Nothing
    End Sub

    Private Sub TabSelectedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcMain.SelectedIndexChanged
        ' The tab is matched by its control name with every "tp" removed and the rest lowercased,
        ' so "tpStatus" becomes "status". Tabs not listed here do nothing.
        Select Case tcMain.SelectedTab.Name.Replace("tp", "").ToLower
            Case "status"
                PopulateStatusTree()
            Case "troubleshooting"
                ' The archive and queue counts are refreshed each time the Troubleshooting tab is
                ' selected.
                lblTroubleshootingFilesInArchive.Text = CountLogFiles(AppPaths.GetDataDirectory() & "\data_archive", False)
                lblTroubleshootingFilesInQueue.Text = CountLogFiles(AppPaths.GetDataDirectory() & "\data_queue", False)
                OpenTroubleshootingLog()
        End Select
    End Sub

    Private Sub ToggleReadOnlyHotkey(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsMainUnlock.Click
        ' The toolbar unlock button reuses the read-only menu item's handler by simulating its
        ' click.
        Me.mnuOptionsReadOnly.PerformClick()
    End Sub

    Private Sub RestorePfcBackup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileConfigLoadBackup.Click
        ' The current config is copied aside before the restore. If RestoreBackup reports failure,
        ' that copy is put back and the default profile reloaded. The temporary copy is then
        ' deleted. Without a config file nothing happens.
        If IO.File.Exists(AppPaths.GetDataDirectory() & "\PrinterDCA.pfc") Then
            IO.File.Copy(AppPaths.GetDataDirectory() & "\PrinterDCA.pfc", AppPaths.GetDataDirectory() & "\PrinterDCA.pfc.bak", True)
            If Not RestoreBackup() Then
                IO.File.Copy(AppPaths.GetDataDirectory() & "\PrinterDCA.pfc.bak", AppPaths.GetDataDirectory() & "\PrinterDCA.pfc", True)
                ReloadDefaultProfile()
            End If
            IO.File.Delete(AppPaths.GetDataDirectory() & "\PrinterDCA.pfc.bak")
        End If
    End Sub

    Private Sub OnConfigBackupClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileConfigBackup.Click
        BackupConfig()
    End Sub

    Private Sub ShowStatusContextMenu(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles bDCAStatus.MouseUp
        ' Sender is accessed late-bound by its Name property.
        Me._serviceMenu.Name = sender.name
        If sender.name = "bDCAStatus" Then
            ' The menu opens at two-thirds of the button's size. For example, a 90×30 button shows
            ' it at (60, 20).
            Me._serviceMenu.Show(bDCAStatus, CInt(bDCAStatus.Width / 3 * 2), CInt(bDCAStatus.Height / 3 * 2))
        End If
    End Sub

    Private Sub ResetCursor(ByVal sender As Object, ByVal e As System.EventArgs) Handles bDCAStatus.MouseLeave
        Try
            Me.Cursor = Cursors.Arrow
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Any failure to set the pan cursor falls back to the arrow.
    ''' </summary>
    Private Sub SetPanCursor(ByVal sender As Object, ByVal e As System.EventArgs) Handles bDCAStatus.MouseEnter
        Try
            Me.Cursor = Cursors.PanSE
        Catch
            Me.Cursor = Cursors.Arrow
        End Try
    End Sub

End Class
