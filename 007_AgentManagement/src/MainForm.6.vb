' Wires the main form's toolbar and menu images, its service context menu and the handlers for
' profiles, language, saving, test scans and read-only mode. Working settings live in the
' DCASettings singleton. Handlers edit that state, call DCASettings.Commit, and then either push
' the config or ask to restart the service. Several handlers first call SaveFormSettings(False)
' and then DCASettings.ChangesMade to decide whether to ask about unsaved edits. The shared
' _isLoading flag marks programmatic profile changes, and while it is raised
' RestartServiceIfNeeded and SwitchProfile skip their prompts.
Imports System.ServiceProcess
Imports System.Globalization
Imports DalmeBex.DCA

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IMainView

#Region "Private Methods"
    ''' <summary>
    ''' Assigns the shared images held by _images to toolbar buttons, menu items and panel buttons,
    ''' reusing one image for several controls (for example CogImage for six of them).
    ''' </summary>
    Private Sub ApplyToolbarImages()
        With _images
            bDCAStatus.Image = .CogImage
            tsMainSave.Image = .DiskImage
            tsMainForceScan.Image = .CogImage
            tsMainUnlock.Image = .LockOpenImage

            mnuFileSave.Image = .DiskImage
            mnuFileExit.Image = .DoorOutImage
            mnuFileConfiguration.Image = .CogImage
            mnuFileConfigBackup.Image = .CogImage
            mnuFileConfigLoadBackup.Image = .CogImage
            mnuToolsLocalAgent.Image = .CogImage
            mnuToolsReactivateDCA.Image = .CogImage
            mnuHelpAbout.Image = .HelpImage
            mnuHelpUpdates.Image = .HelpImage
            mnuHelpEULA.Image = .HelpImage
            mnuOptionsLanguage.Image = .WrenchOrangeImage
            mnuOptionsReadOnlyDD.Image = .LockAddImage

            'Troubleshooting
            bTroubleshootingOpenArchiveFolder.Image = .FolderImage
            bTroubleshootingOpenLogFolder.Image = .FolderImage
            bTroubleshootingOpenQueue.Image = .FolderImage

            'Advanced
            bAdvancedCredChange.Image = .KeyGoImage
            bScanLocalClearCreds.Image = .DoorOutImage
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds _serviceMenu from scratch with four labels. Tag keeps the untranslated name while
    ''' Text carries the caption from the current locale. _contextMenuSecond is only created here,
    ''' with no items.
    ''' </summary>
    Private Sub BuildStatusMenu()
        Dim dt As Localizer = Localizer.GetTranslator

        'Service menu items
        _serviceMenu = New ContextMenuStrip

        With _serviceMenu
            .Items.Add(CreateMenuLabel("Install", dt.Translate("Install"), New EventHandler(AddressOf SrvInstall)))

            .Items.Add(CreateMenuLabel("Uninstall", dt.Translate("Uninstall"), _
             New EventHandler(AddressOf SrvUninstall)))

            .Items.Add(CreateMenuLabel("Start", dt.Translate("Start"), _
             New EventHandler(AddressOf SrvStart)))

            .Items.Add(CreateMenuLabel("Stop", dt.Translate("Stop"), _
             New EventHandler(AddressOf SrvStop)))
        End With

        _contextMenuSecond = New ContextMenuStrip
    End Sub

    ''' <summary>
    ''' Builds a ToolStripLabel rather than a menu item and attaches the given handler to its Click
    ''' event, so the caller decides what each label does.
    ''' </summary>
    Private Function CreateMenuLabel(ByVal name As String, _
     ByVal text As String, ByVal clickEvent As EventHandler) As ToolStripLabel

        Dim tsl As New ToolStripLabel
        tsl.Text = text
        tsl.Tag = name
        AddHandler tsl.Click, clickEvent

        Return tsl
    End Function

    ''' <summary>
    ''' The remote GetSettings call is a probe of the service over the IPC channel: if it throws, or
    ''' it succeeds but StartMessageServer is False, control reaches the Catch. If the call succeeds
    ''' and the message server is enabled, nothing happens.
    ''' </summary>
    Private Sub RestartServiceIfNeeded()
        Try
            'If start message server is false, then an exception will be thrown.
            CType(Activator.GetObject(GetType(IDcaService), "ipc://dcaserver/remote"), IDcaService).GetSettings()

            If DCASettings.GetInstance().StartMessageServer = False Then
                Throw New Exception
            End If

        Catch
            Dim T As Localizer = Localizer.GetTranslator()
            ' _isLoading is True while a profile is being added or deleted, which suppresses this
            ' prompt.
            If Not _isLoading Then
                ' The restart prompt appears only for a service reported as Running; a stopped or
                ' missing service is left alone.
                If WindowsServiceHelper.GetServiceStatus(WindowsServiceHelper.ServiceName) = ServiceControllerStatus.Running Then
                    Dim om As New MessageDialog(_images.ExclamationImage, T.Translate("Save Settings?"), _
                                                _images.ExclamationLargeImage, _
                                                T.Translate("Would you like to restart the Service to make your settings take effect?"), _
                                                MessageDialog.DialogButtons.YesNo)
                    Dim rs As DialogResult = om.ShowDialog
                    If om.ButtonClicked = MessageDialog.ConfirmResult.Confirmed Then
                        ' The restart is a stop followed by a start, each given 10000 as its wait
                        ' limit. The start is attempted even if the stop returned False.
                        Dim stopped As Boolean = WindowsServiceHelper.StopService(WindowsServiceHelper.ServiceName, 10000)
                        Dim started As Boolean = WindowsServiceHelper.StartService(WindowsServiceHelper.ServiceName, 10000)
                    End If
                End If
            End If
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Before adding a profile, pending edits to the current one are resolved. Confirming commits
    ''' them and pushes the config; declining rereads DCAService.ini from the data directory,
    ''' discarding the edits.
    ''' </summary>
    Private Sub AddProfile(ByVal sender As ProfileControl, ByVal profileName As String, ByVal cloneCurrent As Boolean) Handles pcScan.ProfileCreated
        SaveFormSettings(False)
        If DCASettings.ChangesMade() Then
            _log.LogLine("Profile addition detected.")
            Dim T As Localizer = Localizer.GetTranslator()
            Dim om As MessageDialog = SettingsPrompts.BuildSaveChangesPrompt(_images)
            Dim rs As DialogResult = om.ShowDialog()

            If om.ButtonClicked = MessageDialog.ConfirmResult.Confirmed Then
                Dim saved As Boolean = DCASettings.Commit
                ServiceRestarter.PushConfig()
            Else
                DCASettings.GetInstance().ReadSettings(AppPaths.GetDataDirectory() & "\DCAService.ini")
            End If
        End If

        ' Because _isLoading stays True until the end, the RestartServiceIfNeeded call below never
        ' shows its prompt. If setting SelectedProfile raises ProfileSelected, SwitchProfile also
        ' skips its save prompt.
        _isLoading = True
        If cloneCurrent Then
            ' Cloning copies the current profile under the new name; otherwise a new profile is
            ' added by name.
            DCASettings.GetInstance().Profiles(DCASettings.CurrentProfile).Clone(profileName)
        Else
            DCASettings.AddProfile(profileName)
        End If
        Dim committed As Boolean = DCASettings.Commit
        RestartServiceIfNeeded()
        PopulateStatusTree()
        ' The list is reloaded before selecting profileName so that the new name is present among
        ' the control's entries.
        pcScan.LoadProfiles(DCASettings.ProfileNameList)
        pcScan.SelectedProfile = profileName
        SaveFormSettings(True)
        LogSettings()
        _isLoading = False
    End Sub

    ''' <summary>
    ''' When the user picks a profile, unsaved edits are offered for saving (log, commit, push,
    ''' restart check) or discarded by rereading the ini file. Programmatic switches made while
    ''' _isLoading is True skip this.
    ''' </summary>
    Private Sub SwitchProfile(ByVal sender As ProfileControl, ByVal profileName As String) Handles pcScan.ProfileSelected
        If Not _isLoading Then
            SaveFormSettings(False)
            If DCASettings.ChangesMade() Then
                _log.LogLine("Profile change detected.")
                Dim T As Localizer = Localizer.GetTranslator()
                Dim om As MessageDialog = SettingsPrompts.BuildSaveChangesPrompt(_images)
                Dim rs As DialogResult = om.ShowDialog()

                If om.ButtonClicked = MessageDialog.ConfirmResult.Confirmed Then
                    LogSettings()
                    Dim saved As Boolean = DCASettings.Commit
                    ServiceRestarter.PushConfig()
                    RestartServiceIfNeeded()
                Else
                    DCASettings.GetInstance().ReadSettings(AppPaths.GetDataDirectory() & "\DCAService.ini")
                End If
            End If
        End If

        ' LoadProfile runs before the form is refilled, so LoadProfileIntoForm reads the newly
        ' selected profile.
        DCASettings.LoadProfile(profileName)
        ' The previous flag value is restored rather than set to False, so a switch triggered from
        ' AddProfile or DeleteCurrentProfile leaves their raised flag in place until they lower it
        ' themselves.
        Dim oldlog As Boolean = _isLoading
        _isLoading = True
        ' With the flag raised, code guarded by _isLoading does not prompt while the form controls
        ' are refilled from the loaded profile.
        LoadProfileIntoForm()
        _isLoading = oldlog
        PopulateStatusTree()
        pcScan.SelectedProfile = DCASettings.CurrentProfile
    End Sub

#Region "UpdateProfileLists"
    ''' <summary>
    ''' Deletes the current profile, refreshes the profile list, falls back to "Default" and
    ''' commits. The flag also keeps RestartServiceIfNeeded from prompting.
    ''' </summary>
    Private Sub DeleteCurrentProfile() Handles pcScan.ProfileDeleted
        _isLoading = True
        DCASettings.DeleteProfile(DCASettings.CurrentProfile)

        pcScan.RemoveProfile(DCASettings.CurrentProfile)
        pcScan.LoadProfiles(DCASettings.ProfileNameList)

        ' _isLoading is still True, so the ProfileChanged handler loads "Default" without a save
        ' prompt.
        pcScan.SelectedProfile = "Default"
        Dim i As Boolean = DCASettings.Commit
        RestartServiceIfNeeded()
        _isLoading = False
    End Sub

    ''' <summary>
    ''' Builds the estimate from two halves. Each half is empty when its checkbox is unchecked or
    ''' its result text is empty, and a newline always separates them. Example: network checked with
    ''' "5 min" and local unchecked gives the network caption, a newline, "5 min", a newline and
    ''' nothing after. IIf evaluates both branches before choosing one.
    ''' </summary>
    Private Sub UpdateScanTimeEstimate() Handles networkTransmissionControl.ScanCompleted

        Dim T As Localizer = Localizer.GetTranslator()

        With networkTransmissionControl
            .EstimateText = IIf(Not chkNetworkNetworkScan.Checked OrElse .ScanResultText.Equals(String.Empty), "", _
                                T.Translate("Estimated Network Device scan time:") & " " & vbNewLine & .ScanResultText) & vbNewLine & _
                            IIf(Not chkNetworkLocalScan.Checked OrElse .LocalResultText.Equals(String.Empty), "", _
                                T.Translate("Estimated Local Device scan time:") & " " & vbNewLine & .LocalResultText)
        End With

    End Sub

    ''' <summary>
    ''' Uses late binding on sender, so the sender must expose a BackColor property. A control whose
    ''' colour is exactly ARGB 255,178,180,191 keeps it; any other goes back to 224,226,235.
    ''' </summary>
    Private Sub ResetButtonBackColor(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not CType(sender.backcolor, Color) = Color.FromArgb(255, 178, 180, 191) Then
            sender.BackColor = Color.FromArgb(255, 224, 226, 235)
        End If
    End Sub


    ''' <summary>
    ''' Same late-bound check as ResetButtonBackColor. The 178,180,191 colour is kept, and every
    ''' other colour becomes white.
    ''' </summary>
    Private Sub SetButtonHoverColor(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not CType(sender.backcolor, Color) = Color.FromArgb(255, 178, 180, 191) Then
            sender.backcolor = Color.White
        End If
    End Sub

#End Region

#Region "Menu Items"

    ''' <summary>
    ''' Routes the menu command through the toolbar button, so both run OnSaveSettingsClick.
    ''' </summary>
    Private Sub OnSaveClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileSave.Click
        tsMainSave.PerformClick()
    End Sub

    Private Sub OnExitClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reuses the splash form as the About box, with CanClose set so the user can dismiss it.
    ''' </summary>
    Private Sub OnAboutClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        Dim av As New SplashForm
        av.CanClose = True
        Dim rs As DialogResult = av.ShowDialog
    End Sub

    Private Sub OnEulaClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpEULA.Click
        Dim ef As New EulaForm(True)
        Dim rs As DialogResult = ef.ShowDialog
    End Sub

    ''' <summary>
    ''' Changes locale only when the locale list exists and has entries. Any exception, such as a
    ''' selected item that is not a LanguageItem, falls back to en-US.
    ''' </summary>
    Private Sub OnLanguageSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles tscbLanguage.SelectedIndexChanged
        Dim dt As Localizer = Localizer.GetTranslator
        Try
            If Not dt.LocaleList Is Nothing Then
                If dt.LocaleList.Count > 0 Then
                    dt.ChangeLocale(CType(CType(sender, ToolStripComboBox).SelectedItem, Localizer.LanguageItem).Locale)
                End If
            End If
        Catch
            dt.ChangeLocale("en-US")
        End Try
        ' The handler is detached while ApplyLocalization runs, so any SelectedIndexChanged it
        ' raises on the combo box does not re-enter this method.
        RemoveHandler tscbLanguage.SelectedIndexChanged, AddressOf OnLanguageSelected
        ApplyLocalization()
        AddHandler tscbLanguage.SelectedIndexChanged, AddressOf OnLanguageSelected
    End Sub

    ''' <summary>
    ''' Returns True for anything other than the four input types, including Nothing, because TypeOf
    ''' Nothing Is X is False for every X.
    ''' </summary>
    Private Function IsNotTextInput(ByVal c As Object) As Boolean
        Return Not TypeOf c Is DateTimePicker AndAlso _
                Not TypeOf c Is NumericUpDown AndAlso _
                Not TypeOf c Is TextBox AndAlso _
                Not TypeOf c Is DomainUpDown
    End Function

    ''' <summary>
    ''' Scans the combo items for one equal to the current locale. On a match, currentlanguage
    ''' becomes the locale's string. If the text still equals currentlanguage afterwards, for
    ''' example when no item matched, the combo shows the English name of en-US, "English (United
    ''' States)". Otherwise it shows the matched locale string.
    ''' </summary>
    Private Sub RestoreLanguageSelection(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLanguageWindowsDefault.Click

        Dim currentlanguage As String = tscbLanguage.Text

        For Each L As Localizer.LanguageItem In tscbLanguage.Items
            If L.Equals(Localizer.GetTranslator.CurrentLocale) Then
                currentlanguage = Localizer.GetTranslator.CurrentLocale.ToString
                mnuLanguageWindowsDefault.Checked = True

            End If

        Next

        ' The Windows-default menu item is checked in this branch and may also be checked in the
        ' loop; the Else branch does not change it.
        If (tscbLanguage.Text = currentlanguage) Then
            tscbLanguage.Text = (New CultureInfo("en-US")).EnglishName
            mnuLanguageWindowsDefault.Checked = True
        Else


            tscbLanguage.Text = currentlanguage
        End If



    End Sub

    ''' <summary>
    ''' The form is written back with SaveFormSettings(False), and only if that reports changes is
    ''' it saved with True and logged. The config push, communication worker start and status
    ''' message happen on every click.
    ''' </summary>
    Private Sub OnSaveSettingsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsMainSave.Click
        SaveFormSettings(False)
        If DCASettings.ChangesMade() Then
            SaveFormSettings(True)
            LogSettings()

        End If


        ServiceRestarter.PushConfig()
        StartCommunicationWorker(True)
        ShowStatusMessage(Localizer.GetTranslator().Translate("Settings Saved"))


    End Sub

    ''' <summary>
    ''' A function to display a non modal message on an info label.  The text is displayed and begins to fade away slowly.
    ''' </summary>
    ''' <param name="txt">A string of text to display on the message label.</param>
    ''' <remarks></remarks>
    Private Sub ShowStatusMessage(ByVal txt As String)
        ' Resetting _fadeColor to black makes each new message start fully visible before
        ' tmrLabelFade is started.
        _fadeColor = Color.Black
        tsMainMsg.ForeColor = _fadeColor
        tsMainMsg.Text = txt
        Me.tmrLabelFade.Start()
    End Sub

    ''' <summary>
    ''' A scan is refused with a dialog unless the activation state is Activated. Otherwise unsaved
    ''' settings are checked, the Status tab is shown and the service is asked over IPC to scan the
    ''' current profile.
    ''' </summary>
    Private Sub OnTestScanClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsMainForceScan.Click
        Dim dt As Localizer = Localizer.GetTranslator
        Try

            If DCASettings.GetInstance.DCAActivationState <> DCASettings.ActivationState.Activated Then
                Dim om As MessageDialog
                om = New MessageDialog(_images.ExclamationImage, dt.Translate("DCA Not Active"), _
                                   _images.ExclamationLargeImage, _
                                   dt.Translate("Your DCA has not been activated. Please activate using ""Tools->Reactivate DCA"" if you wish to enable scanning functionality."), _
                                   MessageDialog.DialogButtons.OkOnly2)
                Dim rs As DialogResult = om.ShowDialog
                Exit Sub
            End If

            CheckForUnsavedSettings()
            Me.tcMain.SelectedTab = Me.tpStatus

            Dim started As Boolean = CType(Activator.GetObject(GetType(IDcaService), "ipc://dcaserver/remote"), IDcaService).LaunchScan(DCASettings.CurrentProfile)

        Catch ex As Exception

            Dim msg As String
            ' The error text is chosen from the last known _serviceStatus. Anything other than
            ' Running is blamed on the service, and a running service points to a communication
            ' failure.
            If _serviceStatus <> ServiceControllerStatus.Running Then

                msg = dt.Translate("The test scan could not be started because the service is not installed or is not running. Be sure to install and start the service using the options button in the status panel.")

            Else
                msg = dt.Translate("There was a problem with the communication between the DCA GUI and Service.")

            End If

            Dim om As MessageDialog = New MessageDialog(_images.ExclamationImage, _
                                                dt.Translate("Test scan failed"), _
                                                _images.ExclamationLargeImage, _
                                                msg, _
                                                MessageDialog.DialogButtons.OkOnly2)

            Dim rs As DialogResult = om.ShowDialog
        End Try

    End Sub

    ''' <summary>
    ''' An unchecked menu item means read-only is being turned on, and a checked one means it is
    ''' being turned off.
    ''' </summary>
    Private Sub OnReadOnlyToggleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsReadOnly.Click
        Dim ds As DCASettings = DCASettings.GetInstance

        Dim T As Localizer = Localizer.GetTranslator

        With ds
            If Not mnuOptionsReadOnly.Checked Then
                ' With no stored password, the user must set one first. Cancelling or entering an
                ' empty password leaves read-only off and commits nothing.
                If .ReadonlyPass = String.Empty Then
                    Dim P As New MessageDialog3(_images.KeyAddImage, _
                                                T.Translate("Set Password"), _
                                                _images.KeyAddLargeImage, _
                                                T.Translate("Please enter the password you would like to use when enabling Read-Only mode."), True)
                    Dim rs As DialogResult = P.ShowDialog
                    If P.ButtonClicked = MessageDialog3.MessageDialogAction.Ok Then
                        If Not P.Password = "" Then
                            .ReadonlyPass = P.Password
                            .DCAReadOnly = True
                            Dim rv As Boolean = DCASettings.Commit
                            EnableReadOnlyPass(True)
                            mnuOptionsReadonlyPassword.Enabled = True
                        End If
                    End If
                Else
                    ' With a password already stored, read-only is turned on without asking for
                    ' it.
                    .DCAReadOnly = True
                    Dim rv As Boolean = DCASettings.Commit
                    EnableReadOnlyPass(True)
                End If
            Else
                Dim P As New MessageDialog3(_images.KeyGoImage, _
                                            T.Translate("Enter Password"), _
                                            _images.KeyGoLargeImage, _
                                            T.Translate("Please enter the password to unlock Read-Only mode."), True)
                Dim rs As DialogResult = P.ShowDialog
                If P.ButtonClicked = MessageDialog3.MessageDialogAction.Ok Then
                    ' Leaving read-only requires the entered text to equal the stored password
                    ' exactly. A mismatch shows an error dialog and changes nothing.
                    If P.Password = .ReadonlyPass Then
                        .DCAReadOnly = False
                        Dim rv As Boolean = DCASettings.Commit
                        EnableReadOnlyPass(False)
                    Else
                        Dim om As MessageDialog = New MessageDialog(_images.LockDeleteImage, _
                                                            T.Translate("The password you entered is incorrect"), _
                                                            _images.LockDeleteLargeImage, _
                                                            T.Translate("The password you entered is incorrect"), _
                                                            MessageDialog.DialogButtons.OkOnly2)
                        Dim res As DialogResult = om.ShowDialog
                    End If
                End If
            End If
        End With
    End Sub
#End Region

End Class
