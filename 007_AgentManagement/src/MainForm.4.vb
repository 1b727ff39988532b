' Runs the agent management window's startup, then fills its controls from the saved DCA settings.
' The Load handler works through a fixed sequence: paths and logging, language, a pending activate
' event, removal of a DCA 3 install, reading DCAService.ini, an admin check, activation, the EULA,
' credentials, controls, a communication test, the background service, config sync and the
' language box. A background worker runs with a splash form while the shared _progressValue and
' _progressText fields advance. The Shown handler then applies the current profile's local
' schedule.
#Region "Imports"
Imports System.ComponentModel
Imports System.ServiceProcess
Imports DalmeBex.DCA
Imports DalmeBex.DCA.GUI
Imports DalmeBex.DCA.GUI.GUIImages
#End Region

Partial Class MainForm
   Inherits Form

#Region "Main Events"

#Region "Form Load"

   ''' <summary>
   ''' Order matters here: the language is set before the first Translate call, and settings are
   ''' read before the activation and EULA checks consult them. Declining the admin prompt, a failed
   ''' activation, or closing the wizard without a start request ends the process through End.
   ''' </summary>
   Private Sub RunStartup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      AppPaths.Initialize()
      LogFactory.Configure(_log)
      AppState.IsInteractive = True
      AppState.IsServiceMode = False
      Dim translator As Localizer = Localizer.GetTranslator()
      Dim installService As Boolean = False

#Region "Set Language"

      Try
         ' If the stored culture can't be read or applied, the catch falls back to en-US so that
         ' later Translate calls still have a language.
         Dim cultureCode As String = DCASettings.ReadSingleXMLValue("CultureCode")
         If Not translator.CurrentCulture.Name.Equals(cultureCode) Then
            translator.SetLanguage(cultureCode)
         End If
      Catch ex As Exception
         translator.SetLanguage("en-US")
      End Try

#End Region
      ' check for activate command
      If StartupEvents.CheckForStartupEvent("PrinterDCA.Activate") Then
         Dim activateTranslator As Localizer = Localizer.GetTranslator()
         ' The activate event is consumed, settings are marked read-only, and the form closes
         ' before any later startup step runs.
         StartupEvents.ClearStartupEvent("PrinterDCA.Activate")
         DCASettings.GetInstance().DCAReadOnly = True
         Me.Close()
         Exit Sub
      End If
      ' One time migration
      Dim installKeys As List(Of String) = Utilities.RegistryScanner.GetMatchingValues("Data Collector Agent")
      ' Any matching registry value triggers an uninstall of the DCA 3 install. An error message
      ' is only logged, and startup carries on.
      If installKeys IsNot Nothing AndAlso installKeys.Count >= 1 Then
         Dim errorMessage As String = UninstallRunner.Uninstall(AppPaths.GetDataDirectory())
         If Not String.IsNullOrEmpty(errorMessage) Then
            _log.WriteError("Error Uninstalling DCA 3: {0} ", errorMessage)
         End If
      End If

      Dim activation As New ActivationHelper()
      Dim dcaSetting As DCASettings = DCASettings.GetInstance
      ' The ActivationHelper is created first, but these settings must be loaded before
      ' ShouldActivate, the EULA check and the credential checks below use dcaSetting.
      dcaSetting.ReadSettings(AppPaths.GetDataDirectory() & "\DCAService.ini")

      ' The progress fields are reset before the worker starts. After that they advance at each
      ' milestone: 15, 20, 30, 35, 70, 75, 80, 85, 90, 95 and 100.
      _progressValue = New Decimal
      _progressText = ""


      Dim _progressForm As New SplashForm
      _progressForm.Text = ""
      _progressForm.Icon = Nothing
      Dim bwProgressWindow As New BackgroundWorker
      bwProgressWindow.WorkerSupportsCancellation = True
      AddHandler bwProgressWindow.DoWork, AddressOf OnProgressDoWork

      ' Each modal dialog below attaches SuppressProgress to one of its events, and afterwards
      ' either calls ResumeProgress or resets _hideProgress to False.
      ResumeProgress()

      ' The splash form is the worker's argument. The only stop request is CancelAsync at the end
      ' of this method, which relies on WorkerSupportsCancellation being set above.
      bwProgressWindow.RunWorkerAsync(_progressForm)
      ' Warn if the user doesn't have administration privileges.
      If Not IsCurrentUserAdmin() Then
         Dim adminDialog As New MessageDialog(_images.ExclamationImage, translator.Translate("Current user is not an administrator"), _
                                              _images.ExclamationLargeImage, _
                                              translator.Translate("The current user is not an administrator. It is recommended to run the {0} using an account with administrator level privileges. Running without these privileges can cause very undesirable behaviour. Would you like to run the {0} anyway?", DCABranding.GetInstance().DCAName), _
                                              MessageDialog.DialogButtons.YesNo)
         Dim result As DialogResult = adminDialog.ShowDialog()
         ' Any result other than Confirmed, including closing the dialog, terminates the
         ' application.
         If adminDialog.Result <> MessageDialog.ConfirmResult.Confirmed Then
            End
         End If
      End If

      _progressText = translator.Translate("Reading settings.")
      _isLoading = True
      _progressValue = New Decimal(15)

      ' On success, the client key from activation becomes the encryption key and the state is set
      ' to Activated. Otherwise the state is Failed. Either outcome is committed.
      If activation.ShouldActivate Then
         _progressText = translator.Translate("Activating DCA.")
         If activation.Activate(dcaSetting) Then
            dcaSetting.DCAActivationState = DCASettings.ActivationState.Activated
            dcaSetting.EncryptionKey = activation.ClientKey
         Else
            dcaSetting.DCAActivationState = DCASettings.ActivationState.Failed
         End If
         Dim activationCommitted As Boolean = DCASettings.Commit()
      End If

#Region "EULA Check"

      ' Check if the eula has had changes that must be accepted
      If Not StringEncrypter.MD5StringCompare(dcaSetting.MD5Eula) Then
         ' The EULA is shown only when the stored MD5 doesn't match. Progress is resumed once the
         ' dialog closes, whether or not it was accepted.
         Dim tmpEula As New EulaForm(False)
         AddHandler tmpEula.Accepted, AddressOf SuppressProgress
         Dim tmpDg As DialogResult = tmpEula.ShowDialog
         ResumeProgress()
         tmpEula.Dispose()
         Dim eulaCommitted As Boolean = DCASettings.Commit()
      End If

#End Region

      ApplyToolbarImages()

      ' Start Getting app ready for user
      _progressValue = New Decimal(20)
      _progressText = translator.Translate("Checking activation.")

      ' Check Activation
      Dim credentialsForm As SetupWizardForm
      ' There are three cases: a PendingUser state gets the skippable activation dialog; a blank
      ' encryption key or web service URL opens the setup wizard; any other state shows nothing.
      If DCASettings.GetInstance.DCAActivationState = DCASettings.ActivationState.PendingUser Then
         _progressText = translator.Translate("Waiting for user.")
         Dim userTmp As New ActivationDialog(translator.Translate("Your {0} has not yet been activated. Please input your activation credentials. You may close this window if you wish to skip activation", DCABranding.GetInstance().DCAName))
         AddHandler userTmp.OnCloseForm, AddressOf SuppressProgress
         Dim userTmpResult As DialogResult = userTmp.ShowDialog
         _hideProgress = False
      ElseIf String.IsNullOrEmpty(dcaSetting.EncryptionKey.Trim) OrElse String.IsNullOrEmpty(dcaSetting.WebServiceURL.Trim) Then
         Using tmpFrmActivateCredentials As New SetupWizardForm
            credentialsForm = tmpFrmActivateCredentials
            AddHandler credentialsForm.Ready, AddressOf SuppressProgress
            Dim _dialogResultt As DialogResult = credentialsForm.ShowDialog()
            ' A PendingUser outcome always continues. Any other outcome ends the application if
            ' activation failed or no start was requested. An install is queued only when the
            ' settings read Activated and the wizard asked for one.
            If credentialsForm.CurrentActivation <> DCASettings.ActivationState.PendingUser Then
               If credentialsForm.CurrentActivation = DCASettings.ActivationState.Failed OrElse Not credentialsForm.StartRequested Then
                  End
               End If
            End If
            If DCASettings.GetInstance.DCAActivationState = DCASettings.ActivationState.Activated Then
               If credentialsForm.InstallRequested Then
                  installService = True
               End If
            End If
            credentialsForm = Nothing
         End Using
         _hideProgress = False
      End If

      _progressValue = New Decimal(30)
      ApplyBranding()

      _progressValue = New Decimal(35)
      PopulateControls()

      _progressText = translator.Translate("Applying settings.")
      _progressValue = New Decimal(70)
      LoadScanSettings()

      _progressText = translator.Translate("Testing communication.")
      _progressValue = New Decimal(75)

      ' _isLoading was set True at the 15% step and stays True through this communication test. It
      ' is cleared right after the form is marked complete.
      RefreshCommunicationStatus(_isLoading)
      SetLoadingFormComplete(True)
      _isLoading = False

      tmrServiceCheck.Start()

      _progressText = translator.Translate("Checking for background service.")
      _progressValue = New Decimal(80)

      ' This prompt appears only when the wizard didn't already queue an install, the agent is
      ' Activated, and the service isn't Running. Answering Yes queues the install step below.
      If Not installService Then
         If DCASettings.GetInstance.DCAActivationState = DCASettings.ActivationState.Activated Then
            If WindowsServiceHelper.GetServiceStatus(WindowsServiceHelper.DcaServiceName) <> ServiceControllerStatus.Running Then
               Dim tmpActivateServiceAI As New MessageDialog(_images.HelpImage, translator.Translate("Start Service"), _
                                  _images.HelpLargeImage, _
                                  translator.Translate("The {0} background service is not running, would you like to start this now?", DCABranding.GetInstance().DCAName) & vbNewLine & vbNewLine & translator.Translate("NOTE: If you are unsure, please select 'Yes'"), _
                                  MessageDialog.DialogButtons.YesNo)
               AddHandler tmpActivateServiceAI.OnCloseForm, AddressOf SuppressProgress
               Dim tempDialogResult As DialogResult = tmpActivateServiceAI.ShowDialog()
               _hideProgress = False
               If tmpActivateServiceAI.Result = MessageDialog.ConfirmResult.Confirmed Then
                  installService = True
               End If
            End If
         End If
      End If

      _progressValue = New Decimal(85)
      ' Check if service needs to be installed
      If installService Then
         _progressText = translator.Translate("Installing service")
         ' StartPending takes no action. Status value 0 installs PrinterDCA.Service.exe from the
         ' data directory, and value -1 starts the service with a 10000 timeout. Any other status
         ' retries the start, and its exceptions are swallowed.
         Select Case WindowsServiceHelper.GetServiceStatus(WindowsServiceHelper.DcaServiceName)
            Case ServiceControllerStatus.StartPending
            Case CType(0, ServiceControllerStatus)
               Dim installed As Boolean = WindowsServiceHelper.InstallService(WindowsServiceHelper.DcaServiceName, AppPaths.GetDataDirectory() & "\PrinterDCA.Service.exe")
            Case CType(-1, ServiceControllerStatus)
               Dim started As Boolean = WindowsServiceHelper.StartService(WindowsServiceHelper.DcaServiceName, 10000)
            Case Else
               Try
                  Dim startedAgain As Boolean = WindowsServiceHelper.StartService(WindowsServiceHelper.DcaServiceName, 10000)
               Catch
               End Try
         End Select
      End If

      _progressValue = New Decimal(90)
      _progressText = translator.Translate("Attempting to sync configuration")
      CheckServerAndLoadConfig()
      _progressValue = New Decimal(95)
      _progressText = translator.Translate("Finalizing")

      ' Set language to the current User Culture
      Dim tmpLang As Localizer = Localizer.GetTranslator()
      ' The current culture's name is compared with each combobox entry. For example, a culture
      ' missing from CultureNames falls back to en-US, and the Windows default item is checked.
      Dim matched As Boolean = False
      For Each item As Object In tscbLanguage.Items
         If tmpLang.CurrentCulture.ToString.Equals(item.ToString) Then
            matched = True
            If item.Equals(Localizer.GetTranslator().CurrentLanguage) Then
               mnuLanguageWindowsDefault.Checked = True
            End If
         End If
      Next
      ' Set the text of the combobox
      If matched Then
         tscbLanguage.Text = tmpLang.CurrentCulture.ToString
      Else
         tmpLang.SetLanguage("en-US")
         tscbLanguage.Text = tmpLang.CurrentCulture.ToString
         mnuLanguageWindowsDefault.Checked = True
      End If

      _progressValue = New Decimal(100)
      _progressText = translator.Translate("Complete.")
      ' The worker is asked to stop only once everything is done. ApplyLocalization runs last, so
      ' the texts reflect the language chosen just above.
      bwProgressWindow.CancelAsync()
      ApplyLocalization()

   End Sub

   ''' <summary>
   ''' The profile reload is attempted even when the server can't be reached. Its errors are
   ''' logged rather than thrown, so _isLoading is always reset to False.
   ''' </summary>
   Private Sub CheckServerAndLoadConfig()
      ' A failed sync only shows a message box, and the local profile is still reloaded.
      If Not ServiceRestarter.SyncRemoteConfig() Then
         Dim result As MsgBoxResult = MsgBox(Localizer.GetTranslator().Translate("Failed to communicate with PFO server.  DCA settings may be out of date."), MsgBoxStyle.OkOnly)
      End If

      ' _isLoading is raised just for the profile reload, and is lowered again even when the
      ' reload throws.
      _isLoading = True

      Try
         ReloadDefaultProfile()
      Catch exx As Exception
         _log.WriteError("Error [LoadConfigOnGuiStart] {0}.", exx)
      End Try

      _isLoading = False
   End Sub

#End Region

#Region "Form Loaded"

   ''' <summary>
   ''' Shown fires after the Load sequence has finished. An empty LocalStartDate keeps the control's
   ''' current start. A value CDate can't parse, or a rejected cycle, is ignored, and LoadSettings
   ''' still runs.
   ''' </summary>
   Private Sub LoadProfileSchedule(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
      PopulateStatusTree()
      Dim dcaSettingsProfile As DCASettings.Profile = DCASettings.GetInstance().Profiles(DCASettings.CurrentProfile)

      Try
         If dcaSettingsProfile.LocalStartDate <> "" Then
            drcLocalRepeat.StartDateTime = CDate(dcaSettingsProfile.LocalStartDate)
         End If
         drcLocalRepeat(True) = dcaSettingsProfile.LocalCycle
      Catch ex As Exception
         ' Ignore if can not set it
      End Try
      dcaSettingsProfile = Nothing
      LoadSettings()
   End Sub

   Private Sub ApplyBranding()
      Dim branding As DCABranding = DCABranding.GetInstance()
      ' The title joins the brand name, " v. " and the assembly version, and is also stored in
      ' _titleText.
      _titleText = branding.DCAName & " v. " & New AppVersion().Version.ToString()
      Me.Text = _titleText
      Me.Icon = branding.MainIcon
      tsMainMsg.ForeColor = Color.FromArgb(250, 250, 250)
      BuildStatusMenu()
      branding = Nothing
   End Sub

#End Region

#Region "Form Setup"

   Private Sub PopulateControls()

#Region "Setup Form Elements"

      Dim tmpTextBlock As Localizer = Localizer.GetTranslator()

      ' Items.Add returns each entry's position. On an empty list these are 0, 1 and 2, in the
      ' order Minutes, Hours, Days.
      Dim minutesIndex As Integer = dudAdvancedFocusUnit.Items.Add(tmpTextBlock.Translate("Minutes"))
      Dim hoursIndex As Integer = dudAdvancedFocusUnit.Items.Add(tmpTextBlock.Translate("Hours"))
      Dim daysIndex As Integer = dudAdvancedFocusUnit.Items.Add(tmpTextBlock.Translate("Days"))

#End Region

#Region "Set Troubleshooting"

      ' Set open log date as today
      dtpTroubleshootingOpenLogDate.Value = DateTime.Today

      UpdateFileStatus()

#End Region

      ApplyTexts()

#Region "Set Language"
      tscbLanguage.Items.Clear()
      ' The list is rebuilt from CultureNames, and RunStartup's language-matching loop later
      ' checks the culture against exactly these entries.
      tscbLanguage.Items.AddRange(tmpTextBlock.CultureNames.ToArray)

#End Region

#Region "Set Advanced TextBoxes"

      ' The Active Directory entry is inserted at index 0 so it comes before the discovered
      ' computers. If discovery or name lookup throws, the list keeps only that entry and nothing
      ' is selected.
      cboNetworkDevice.Items.Insert(0, tmpTextBlock.Translate("From Active Directory"))
      tmpTextBlock = Nothing
      Try
         cboNetworkDevice.Items.AddRange(New NetworkDeviceLocator().GetNetworkComputers())
         cboNetworkDevice.SelectedItem = New NetworkDeviceLocator().GetComputerName()
      Catch : End Try

      lblStatusScanProgress.Text = ""
      lblTransProgress.Text = ""
      drcLocalRepeat.ShowNeverOption = False
      fvTroubleshooting.SetWindowMode(FileViewer.WindowMode.Docked)
      lblAdvancedRecomThreadsVal.Text = CStr(DCASettings.MemorySignature)

#End Region


   End Sub

   ''' <summary>
   ''' Only the data_queue count with the True argument drives the warning icon. The labels show the
   ''' two counts taken with False. For example, 0 from that first count and 12 archived files shows
   ''' the tick, and both at 0 shows the help icon.
   ''' </summary>
   Private Sub UpdateFileStatus()
      Dim dataArchiveCount As Integer = CInt(CountLogFiles(AppPaths.GetDataDirectory() & "\data_archive", False))
      Dim dataQueueScannerCount As Integer = CInt(CountLogFiles(AppPaths.GetDataDirectory() & "\data_queue", True))
      Dim dataQueueNonScannerCount As Integer = CInt(CountLogFiles(AppPaths.GetDataDirectory() & "\data_queue", False))
      lblTroubleshootingFilesInArchive.Text = CStr(dataArchiveCount)
      lblTroubleshootingFilesInQueue.Text = CStr(dataQueueNonScannerCount)

      If dataQueueScannerCount > 0 Then
         pbStatusQueue.Image = _images.ExclamationImage
      ElseIf dataArchiveCount > 0 Then
         pbStatusQueue.Image = _images.TickImage
      Else
         pbStatusQueue.Image = _images.HelpImage
      End If
   End Sub

#End Region

   Private Sub LoadScanSettings()
      ' The same ini file is read again here, so the profiles and flags reflect the file after
      ' activation, the EULA and the wizard may have committed changes.
      Dim filepath As String = AppPaths.GetDataDirectory() & "\DCAService.ini"
      Dim dcasetting As DCASettings = DCASettings.GetInstance()
      dcasetting.ReadSettings(filepath)
      Dim listprofile As New List(Of String)
      ' Duplicate profile names are dropped and the first occurrence keeps its order. Two profiles
      ' both named Default give a single entry.
      For Each profile As DCASettings.Profile In dcasetting.Profiles.Values
         If (listprofile.Contains(profile.Name)) Then Continue For
         listprofile.Add(profile.Name)
      Next
      If listprofile IsNot Nothing Then
         Me.pcScan.LoadProfiles(listprofile)
      End If
      SetReadOnly(dcasetting.DCAReadOnly)
      ' With no read-only password stored, the menu for it is disabled. It is never re-enabled in
      ' this method.
      If dcasetting.ReadonlyPass = String.Empty Then
         Me.mnuOptionsReadonlyPassword.Enabled = False
      End If
      LoadAdvancedSettings()
      ' "Default" is selected after the advanced settings load, so the scan panel opens on that
      ' profile.
      Me.pcScan.SelectedProfile = "Default"
      dcasetting = Nothing
   End Sub

   Private Sub LoadAdvancedSettings()
      Dim dcaSetting As DCASettings = DCASettings.GetInstance()
      Me.LoadSettings()
      Me.chkAdvancedEnableSNMPTrap.Checked = dcaSetting.SNMPTrap

      Me.chkAdvancedMsgSvr.Checked = dcaSetting.StartMessageServer
      ' The lifetimes are clamped into each spin box's range, because assigning an out-of-range
      ' Value to a NumericUpDown throws. With a range of 1 to 30, a stored 45 shows as 30 and a
      ' stored 0 shows as 1.
      If dcaSetting.ArchiveLifetime < nudTroubleshootingArchiveKeep.Minimum Then
         Me.nudTroubleshootingArchiveKeep.Value = nudTroubleshootingArchiveKeep.Minimum
      ElseIf dcaSetting.ArchiveLifetime > nudTroubleshootingArchiveKeep.Maximum Then
         Me.nudTroubleshootingArchiveKeep.Value = nudTroubleshootingArchiveKeep.Maximum
      Else
         Me.nudTroubleshootingArchiveKeep.Value = dcaSetting.ArchiveLifetime
      End If
      If dcaSetting.LogFileLifetime < nudTroubleshootingLogKeep.Minimum Then
         Me.nudTroubleshootingLogKeep.Value = nudTroubleshootingLogKeep.Minimum
      ElseIf dcaSetting.LogFileLifetime > nudTroubleshootingLogKeep.Maximum Then
         Me.nudTroubleshootingLogKeep.Value = nudTroubleshootingLogKeep.Maximum
      Else
         Me.nudTroubleshootingLogKeep.Value = dcaSetting.LogFileLifetime
      End If

      dcaSetting = Nothing
   End Sub

#End Region


End Class
