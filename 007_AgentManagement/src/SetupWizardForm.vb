' A setup wizard form that takes the user through welcome, activation, scan-range, update and
' completion pages, all held on one tab control whose tab strip is pushed out of view on load.
' Navigation is driven by a record of current, next and previous step names. Each Load* method
' fills that record and sets the buttons, and LoadStep selects the matching tab before calling
' that loader. The activation control's events decide how the flow leaves the activation page:
' either activated, or by the user choosing to continue unactivated. Choices are written into the
' shared DCASettings instance as each step is left and are committed when the form closes, while
' changing the language re-applies translated text to the controls.
Imports System.IO
Imports DalmeBex.DCA.GUI
Imports DalmeBex.DCA

Public Class SetupWizardForm
    Implements IMainView

    Public Event Ready As ReadyHandler

#Region "Members"

    Dim _scanCompleted As Boolean  'Specifies whether a complete network scan has ever been completed
    Dim _installSelected As Boolean
    Dim _startSelected As Boolean
	''' <summary>
	''' Reset to Deactivated on load and moved to Activated_Once or Unactivated only by the
	''' activation handlers. FormClosing copies it into the settings.
	''' </summary>
	Dim _activationState As DalmeBex.DCA.DCASettings.ActivationState = DCASettings.ActivationState.Deactivated
	Dim _encryptionKey As String
	Dim _serverUrl As String
    Dim _languages As New Generic.Dictionary(Of String, String)
    Dim _lang As Localizer = Localizer.GetTranslator
    ''' <summary>
    ''' Step names are upper-case strings that LoadStep matches against tab names and the Select
    ''' Case branches. Next and Back read NextStep and PreviousStep from here.
    ''' </summary>
    Dim _wizardStep As WizardState
    ''' <summary>
    ''' Holds the Default profile's own list object once LoadScanRanges finds that profile.
    ''' Otherwise it keeps whatever it held before.
    ''' </summary>
    Dim _mainIPList As List(Of String)
    Dim _branding As DCABranding

    ''' <summary>
    ''' Navigation record rewritten by each Load* method. Fields that a loader does not set keep
    ''' their earlier values.
    ''' </summary>
    Private Structure WizardState
        Public CurrentStep As String
        Public NextStep As String
        Public PreviousStep As String
    End Structure

    Public Delegate Sub ReadyHandler()

#End Region

#Region "Properties"

    ''' <summary>
    ''' Holds the value copied from chkInstall when the form closes on the COMPLETE step, and False
    ''' until then.
    ''' </summary>
    Public ReadOnly Property InstallRequested() As Boolean
        Get
            Return _startSelected
        End Get
    End Property

    ''' <summary>
    ''' Holds the value copied from chkStart when the form closes on the COMPLETE step or while
    ''' unactivated.
    ''' </summary>
    Public ReadOnly Property StartRequested() As Boolean
        Get
            Return _installSelected
        End Get
    End Property

	''' <summary>
	''' Gets the activation state of this particular DCA
	''' </summary>
	Public ReadOnly Property CurrentActivation() As DalmeBex.DCA.DCASettings.ActivationState
		Get
			Return _activationState
		End Get
	End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' The activation state is copied into the settings before any check, so it is stored even when
    ''' the user cancels the close. Unless the state is Unactivated, changes are committed only from
    ''' the COMPLETE step. An unactivated close always captures chkStart and commits.
    ''' </summary>
    Private Sub SetupWizardForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

		DCASettings.GetInstance.DCAActivationState = _activationState

		Dim translator As Localizer = Localizer.GetTranslator
        If _activationState <> DCASettings.ActivationState.Unactivated Then
            If _wizardStep.CurrentStep = "COMPLETE" Then
                _installSelected = chkStart.Checked
                _startSelected = chkInstall.Checked

                Dim saveRes As Boolean = DalmeBex.DCA.DCASettings.Commit
            Else
                ' Warns that leaving before COMPLETE discards the configuration and asks the user
                ' to confirm the close.
                Dim msgFrm As New MessageDialog(ResourceLoader.getImage("exclamation.png"), translator.GetMessage("Setup Incomplete"), ResourceLoader.getImage("exclamation_large.png"), translator.GetMessage("The {0} setup wizard is not complete.", _branding.DCAName) & " " & translator.GetMessage("If you choose to close the wizard, you will lose any configuration changes you have made and you will have to manually configure them at a later time. Are you sure you wish to close?"), MessageDialog.DialogButtons.YesNo)
                Dim res As DialogResult = msgFrm.ShowDialog
                ' Choice 0 keeps the wizard open. Any other choice closes without committing
                ' what has been set so far.
                If msgFrm.Choice = 0 Then
                    e.Cancel = True
                End If
            End If
        Else
            _installSelected = chkStart.Checked
            Dim saveRes As Boolean = DalmeBex.DCA.DCASettings.Commit
		End If
		translator = Nothing
    End Sub

    ''' <summary>
    ''' Hides the tab headers by moving the tab control 25 pixels up. It then shrinks the form by 24
    ''' and moves the buttons, label, separator and split container up by the same amount so the
    ''' layout stays aligned.
    ''' </summary>
    Private Sub SetupWizardForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        _branding = DCABranding.GetInstance
        Me.Icon = _branding.MainIcon

        ' Set tab locations and size
        tcMain.Location = New System.Drawing.Point(-3, -25)
        Me.Size = New System.Drawing.Point(Me.Size.Width, Me.Size.Height - 24)

        ' Set button location and sizes
        cmdNext.Top = cmdNext.Top - 24
        cmdBack.Top = cmdBack.Top - 24
        cmdFinish.Top = cmdFinish.Top - 24

        ' Set the splitcontainer location and size
        scMain.Height = scMain.Height - 24

        ' Set the step label's location
        lblStepCnt.Top = lblStepCnt.Top - 24

        ' Set the separation panel's location
        SeparatorPanel.Top = SeparatorPanel.Top - 24

        LoadWelcome()

        ' Add the languages to the combo box
        cboLanguages.Items.Clear()
        ' The combo holds LanguageItem objects, and the loop below compares them against the
        ' translator's current and default languages.
        cboLanguages.Items.AddRange(_lang.Languages.ToArray)

        ' Set the current language to the combo box
        Dim langIndex As Integer = -1
        ' Example: with items [en, fr, de], default en and current fr, en first sets langIndex 0,
        ' then fr overrides it to 1 and ends the loop. If neither language is listed, langIndex
        ' stays -1 and nothing is selected.
        For Each folder As Localizer.LanguageItem In cboLanguages.Items
            ' The current language wins. The default language is used only when the current one
            ' is not listed.
            If folder.Equals(_lang.CurrentLanguage) = True Then
                langIndex = cboLanguages.Items.IndexOf(folder)
                Exit For
            ElseIf folder.Equals(_lang.DefaultLanguage) Then
                langIndex = cboLanguages.Items.IndexOf(folder)
            End If
        Next
        ' Changing SelectedIndex raises SelectedIndexChanged, which saves the chosen language
        ' through the handler below.
        cboLanguages.SelectedIndex = langIndex

		' Load the start screen
		LoadStep(Localizer.GetTranslator.GetMessage("WELCOME"))

        ' Set label texts and image to blank
        lblStepCnt.Text = ""
        pbMainImg.Image = _branding.WizardLogo
        pbMainImg.SizeMode = PictureBoxSizeMode.StretchImage
        cmdBack.Visible = False
        cmdNext.Visible = True
        cmdFinish.Visible = False

        ' Activation to false
        _activationState = DCASettings.ActivationState.Deactivated

        ' Applies the translated texts once the language has been selected above. The activation
        ' control refreshes its own texts.
        ApplyLocalization()
        ActivationControl.ApplyLocalization()

        ' Signals listeners that the form has finished setting itself up.
        RaiseEvent Ready()

    End Sub

#Region "Button Clicks"

    ''' <summary>
    ''' Acts on the step being left and then loads NextStep. On ACTIVATION before a successful
    ''' activation, it disables both buttons, starts the activation and returns. The page then
    ''' advances only through RunActivation or ContinueWithAnUnactivatedDCA.
    ''' </summary>
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
		Dim ds As DCASettings = DalmeBex.DCA.DCASettings.GetInstance
		cmdBack.Enabled = True
		Select Case _wizardStep.CurrentStep.ToUpper
			Case "ACTIVATION"
                If _activationState <> DCASettings.ActivationState.Activated_Once Then
                    cmdNext.Enabled = False
                    cmdBack.Enabled = False
                    ActivationControl.StartActivation()
                    Exit Sub
                Else
                    ' Once activated, Back stays disabled so the user cannot return to the
                    ' activation page.
                    cmdBack.Enabled = False
                End If
			Case "RANGES"
				' Save settings here
				Dim defProfile As DCASettings.Profile = ds.Profiles("Default")
                ' An empty list box leaves the Default profile's existing list untouched, but the
                ' network scan flag below is set in either case.
                If lstRanges.Items.Count > 0 Then
                    defProfile.MainIPList = New Generic.List(Of String)
                    For Each itm As String In lstRanges.Items
                        defProfile.MainIPList.Add(itm)
                    Next
                End If
                defProfile.PerformNetworkScan = True

			' The updates checkbox is stored in EnableSemaphore.
			Case "UPDATES"
				' Save settings here
                ds.EnableSemaphore = chkUpdates.Checked
        End Select
        ' On COMPLETE, NextStep is empty, but Next is hidden there, so only Finish is reachable.
        LoadStep(_wizardStep.NextStep)
    End Sub

    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        LoadStep(_wizardStep.PreviousStep)
    End Sub

    ''' <summary>
    ''' Closing runs FormClosing, which decides whether to commit.
    ''' </summary>
    Private Sub cmdFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFinish.Click
        Me.Close()
    End Sub

#End Region

    ''' <summary>
    ''' A proxy can be set up only after the activation control holds a server URL. The 2000 is
    ''' passed to ProxySetupForm as given.
    ''' </summary>
    Private Sub lnkProxy_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkProxy.LinkClicked
        If Not String.IsNullOrEmpty(ActivationControl.ServerUrl) Then
            Dim proxyForm As New ProxySetupForm(ActivationControl.ServerUrl, 2000)
            Dim dlgRes As DialogResult = proxyForm.ShowDialog
        Else
            Dim translator As Localizer = Localizer.GetTranslator
            Dim msgFrm As New MessageDialog(ResourceLoader.getImage("exclamation.png"), translator.GetMessage("No server URL entered"), ResourceLoader.getImage("exclamation_large.png"), translator.GetMessage("You have not entered a server URL into the server box. Please enter a server before configuring a proxy connection."), MessageDialog.DialogButtons.OkOnly2)
            Dim dlgRes As DialogResult = msgFrm.ShowDialog
            translator = Nothing
        End If
    End Sub

    Private Sub scMain_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles scMain.GotFocus

        ' Moves focus back to the form whenever the split container receives it.
        Me.Focus()

    End Sub

    Private Sub cboLanguages_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLanguages.SelectedIndexChanged

        ' Save the language
        Dim lang_pack As Localizer.LanguageItem = DirectCast(DirectCast(sender, ComboBox).SelectedItem, Localizer.LanguageItem)

        Localizer.GetTranslator.SaveLanguage(lang_pack.Language)

        ' ApplyLocalization clears and refills the combo and restores its index, which would raise
        ' this event again. The handler is detached until that is done.
        RemoveHandler cboLanguages.SelectedIndexChanged, AddressOf cboLanguages_SelectedIndexChanged

        ApplyLocalization()

        ActivationControl.ApplyLocalization()

        AddHandler cboLanguages.SelectedIndexChanged, AddressOf cboLanguages_SelectedIndexChanged

    End Sub

    Private Sub SetupWizardForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Brings the wizard window above other windows once it is shown.
        NativeMethods.SetTopMost(Me.Handle)

    End Sub

#End Region

#Region "Methods"

#Region "Extentions"

    Public Function ExpandSubnets(ByVal ipList() As String) As String()

        Dim ipRange As New ArrayList
        Dim s() As String = Nothing
        Dim range As String

        Dim count As Long
        Try
            'Enum each IP
            If ipList Is Nothing Then Return Nothing
            For count = 0 To ipList.Length - 1
                s = ipList(count).Split(CType(".", Char))
                range = s(0) & "." & s(1) & "." & s(2) & ".1-" & s(0) & "." & s(1) & "." & s(2) & ".254"
                If Not ipRange.Contains(range) Then
                    ipRange.Add(range)
                End If
            Next
            Return DirectCast(ipRange.ToArray(GetType(System.String)), String())

        Catch
            Return Nothing
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Selects the first tab whose upper-cased name contains the step name, so the step name should
    ''' be upper-case to match. It then runs that step's loader. An unknown name leaves the tab and
    ''' the record unchanged.
    ''' </summary>
    Private Sub LoadStep(ByVal sender As String)

        Dim TabPage As TabPage

        For Each TabPage In tcMain.TabPages
            If InStr(TabPage.Name.ToUpper, sender) > 0 Then ' In vb, don't use Case InStr because it expects string constants.
                tcMain.SelectTab(TabPage)
                Exit For
            End If
        Next

        ' Back is shown by default here, and LoadWelcome hides it again for the first page.
        cmdBack.Visible = True

        Select Case sender.ToUpper
            Case "WELCOME"
                LoadWelcome()
            Case "ACTIVATION"
                LoadActivation()
            Case "RANGES"
                LoadRanges()
            Case "UPDATES"
                LoadUpdates()
            Case "COMPLETE"
                LoadComplete()
        End Select

    End Sub

    ''' <summary>
    ''' The counter runs from 1 to 4 across the activation, ranges, updates and complete pages. The
    ''' welcome page clears it instead.
    ''' </summary>
    Private Sub LoadStepCount(ByVal Count As Integer)

        lblStepCnt.Text = _lang.GetMessage("Step {0} of 4", Count)

    End Sub

    Private Sub LoadWelcome()

        _wizardStep.CurrentStep = "WELCOME"
        _wizardStep.NextStep = "ACTIVATION"

        cmdBack.Visible = False
        lblStepCnt.Text = ""

        cmdNext.Enabled = True

    End Sub

    ''' <summary>
    ''' NextStep becomes RANGES only once activation has succeeded. Otherwise it keeps the value
    ''' ACTIVATION from LoadWelcome, so Next on this page starts activation rather than advancing.
    ''' RaiseReadyChanged makes the control report readiness, which sets whether Next is enabled.
    ''' </summary>
    Private Sub LoadActivation()

        LoadStepCount(1)

        _wizardStep.CurrentStep = "ACTIVATION"
        _wizardStep.PreviousStep = "WELCOME"

        If _activationState = DCASettings.ActivationState.Activated_Once Then
            _wizardStep.NextStep = "RANGES"
        Else
            ActivationControl.RaiseReadyChanged()
        End If

    End Sub

    Private Sub LoadRanges()

        LoadStepCount(2)

        With _wizardStep
            .PreviousStep = "ACTIVATION"
            .CurrentStep = "RANGES"
            .NextStep = "UPDATES"
        End With

        ' Back would lead to the activation page, so it is disabled once activation has succeeded.
        If _activationState = DCASettings.ActivationState.Activated_Once Then
            cmdBack.Enabled = False
        End If

        ' Set the scan range data into the list box
        LoadScanRanges()

        ' Set the next and back buttons to visible
        cmdBack.Visible = True
        cmdNext.Visible = True

    End Sub

    Private Sub LoadUpdates()

        LoadStepCount(3)

        With _wizardStep
            .CurrentStep = "UPDATES"
            .PreviousStep = "RANGES"
            .NextStep = "COMPLETE"
        End With

        cmdFinish.Visible = False
        cmdNext.Visible = True

    End Sub

    ''' <summary>
    ''' Finish takes Next's position so the same spot completes the wizard on the last page.
    ''' </summary>
    Private Sub LoadComplete()

        LoadStepCount(4)

        With _wizardStep
            .CurrentStep = "COMPLETE"
            .PreviousStep = "UPDATES"
            .NextStep = ""
        End With

        cmdFinish.Location = cmdNext.Location
        cmdFinish.Visible = True
        cmdNext.Visible = False

    End Sub

    ''' <summary>
    ''' Fills the list box from the Default profile's scan ranges when that profile exists. Any
    ''' error is swallowed and may leave the list partly filled.
    ''' </summary>
    Private Sub LoadScanRanges()

        lstRanges.Items.Clear()

        Try
            Dim ds As DalmeBex.DCA.DCASettings
            ds = DCASettings.GetInstance
            If ds IsNot Nothing Then
                If DCASettings.ProfileNameList.Contains("Default") Then
                    _mainIPList = ds.Profiles("Default").MainIPList
                End If
            End If

            If _mainIPList IsNot Nothing Then
                ' Lists of 512 entries or more are shown unsorted. The sort runs in place on the
                ' profile's own list.
                If (_mainIPList.Count < 512) Then
                    _mainIPList.Sort()
                End If
                For Each Line As String In _mainIPList
                    lstRanges.Items.Add(Line)
                Next
            End If

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' A status message from the activation control is treated as a failed attempt. It re-enables
    ''' the buttons and offers to continue without activation.
    ''' </summary>
    Private Sub ActivationControl_StatusMessage(ByVal message As String) Handles ActivationControl.StatusMessage
        cmdNext.Enabled = True
        cmdBack.Enabled = True
        ContinueWithAnUnactivatedDCA(message)
    End Sub

    ''' <summary>
    ''' Success is judged from the stored settings: both the encryption key and the web service URL
    ''' must be non-blank after trimming. On success, the wizard jumps straight to RANGES with Back
    ''' disabled.
    ''' </summary>
    Private Sub RunActivation(ByVal succeeded As Boolean) Handles ActivationControl.ActivationSucceeded
        Dim ds As DalmeBex.DCA.DCASettings = DalmeBex.DCA.DCASettings.GetInstance
        cmdNext.Enabled = True
        cmdBack.Enabled = True
        If Not String.IsNullOrEmpty(ds.EncryptionKey.Trim) AndAlso Not String.IsNullOrEmpty(ds.WebServiceURL.Trim) Then
            ' Activation is complete and successful
            _activationState = DCASettings.ActivationState.Activated_Once
            _wizardStep.NextStep = "RANGES"
            LoadStep(_wizardStep.NextStep)
            cmdBack.Enabled = False
        Else
            ContinueWithAnUnactivatedDCA(Localizer.GetTranslator.GetMessage("Your activation has failed."))
        End If
    End Sub

	''' <summary>
	''' Shows the error followed by the offer to continue unactivated. Confirming marks the state
	''' Unactivated and moves to RANGES. Declining keeps the user on the activation page with both
	''' buttons enabled.
	''' </summary>
	Private Sub ContinueWithAnUnactivatedDCA(ByVal ErrorMessage As String)
		Dim translator As Localizer = Localizer.GetTranslator
		Dim finalMessage As String = ErrorMessage & vbCrLf & vbCrLf & translator.GetMessage("Would you like to move on to the {0} configuration interface? If you choose to do so, you will be able to configure your {0}, but you will not be able to perform scans until you re-activate. Would you like to move on?", _branding.DCAName)
		Dim msgFrm As New MessageDialog(ResourceLoader.getImage("exclamation.png"), translator.GetMessage("Continue Unactivated?"), ResourceLoader.getImage("exclamation_large.png"), finalMessage, MessageDialog.DialogButtons.YesNo)
		Dim msgFrmResult As DialogResult = msgFrm.ShowDialog
		If msgFrm.Choice = MessageDialog.ConfirmResult.Confirmed Then
			' The user has chosen that they would like to continue the setup wizard now
			_activationState = DCASettings.ActivationState.Unactivated
			_wizardStep.NextStep = "RANGES"
			LoadStep(_wizardStep.NextStep)
		Else
			' The user has chosen to remain on the activation step and remain unactivated.
			cmdNext.Enabled = True
			cmdBack.Enabled = True
		End If
		translator = Nothing
	End Sub

    ''' <summary>
    ''' Readiness changes affect Next only while the activation page is current.
    ''' </summary>
    Private Sub ActivationControl_ReadyForActivationChanged(ByVal isReady As Boolean) Handles ActivationControl.ReadyForActivationChanged

        If _wizardStep.CurrentStep.ToUpper = "ACTIVATION" Then
            cmdNext.Enabled = isReady
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Lists the base names of the *.resources files in the Languages folder beside the executable.
    ''' Example: "fr.resources" gives "fr".
    ''' </summary>
    Private Function GetSupportedLanguagesDirectories() As List(Of String)

        Dim supportedLanguages As New List(Of String)
        Dim dirLanguages As New DirectoryInfo(Application.StartupPath & "\Languages")
        Dim files() As FileInfo = dirLanguages.GetFiles("*.resources")
        For Each fi As FileInfo In files
            supportedLanguages.Add(fi.Name.Replace(fi.Extension, ""))
        Next
        Return supportedLanguages

    End Function

    ''' <summary>
    ''' Unchecking asks for confirmation, and choice 0 re-checks the box. That raises this event
    ''' again, but with Checked True, so no second prompt appears.
    ''' </summary>
    Private Sub chkUpdates_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUpdates.CheckedChanged

        If chkUpdates.Checked = False Then
			Dim translator As Localizer = Localizer.GetTranslator
            Dim msgFrm As New MessageDialog(ResourceLoader.getImage("help.png"), translator.GetMessage("Intelligent Updates"), ResourceLoader.getImage("help_large.png"), translator.GetMessage("Are you sure you wish to disable intelligent updates? You will not receive notification when new {0} upgrades are available. It is strongly recommended to allow intelligent updates.", DCABranding.GetInstance.DCAName), MessageDialog.DialogButtons.YesNo)
            Dim res As DialogResult = msgFrm.ShowDialog
            If msgFrm.Choice = 0 Then
                chkUpdates.Checked = True
            End If
			translator = Nothing
        End If

    End Sub

#Region "Localization"

    Public Function GetLocalizableControls() As List(Of Object) Implements IMainView.GetLocalizableControls
        ' The Static list lives with this instance and is filled on the first call only. Later
        ' calls return the same list.
        Static controls As New List(Of Object)

        If controls IsNot Nothing AndAlso controls.Count > 0 Then
            Return controls
        End If

        With controls
            .Add(lblStepCnt)
            .Add(cboLanguages)
            .Add(ActivationControl)
            .Add(chkStart)
            .Add(lblMainMessage)
            .Add(lblSetupCompleteMsg)
            .Add(lblScanMessage)
            .Add(chkStart)
            .Add(chkInstall)
            .Add(lblMainTitle)
            .Add(lblActTitle)
            .Add(lblUpdatesMessage)
            .Add(Me)
            For Each ctrl As Object In ActivationControl.Controls
                .Add(ctrl)
            Next
        End With

        If controls Is Nothing Then
            controls = New List(Of Object)
        End If
        Return controls
    End Function

    Public Function GetExtraLocalizable() As List(Of Object) Implements IMainView.GetExtraLocalizable
        ' No extra items are ever added, so this always returns the same empty list.
        Static extras As New List(Of Object)

        If extras IsNot Nothing AndAlso extras.Count > 0 Then
            Return extras
        End If

        If extras Is Nothing Then
            extras = New List(Of Object)
        End If
        Return extras
    End Function

    Public Sub ApplyLocalization() Implements IMainView.ApplyLocalization
        ' The title template is used both as the default text and as part of the lookup key. Its
        ' {0} is filled with the DCA name.
        Me.Text = "{0} - Setup Wizard"
        Me.Text = _lang.TranslateText(Me.Name & "_" & Me.Text, Me.Text, _branding.DCAName)

        SetLocalizedText(chkStart, "Open the {0} Interface", True)
        SetLocalizedText(lblMainMessage, "This wizard will guide you through the configuration process, which consists of four steps, to setup your {0}. Start by selecting your preferred language at the bottom of this window.", True)
        SetLocalizedText(lblSetupCompleteMsg, "Congratulations! you've successfully configured your {0}.If you'd like to change any of these settings, you can do so by running the {0}.", True)
        SetLocalizedText(lblScanMessage, "The following scan ranges have been pre-configured to match your network settings. You can edit these ranges after the setup is complete by opening the {0} and navigating to the ""Scan"" tab.", True)
        SetLocalizedText(chkStart, "Start the {0} Service", True)
        SetLocalizedText(chkInstall, "Open the {0} Interface", True)
        SetLocalizedText(lblMainTitle, "Welcome to the {0} Setup Wizard!", True)
        SetLocalizedText(lblActTitle, "{0} Activation", True)
        SetLocalizedText(lblUpdatesMessage, "Intelligent updates allow your server to send commands to this {0} to notify it that an update is available. This option is strongly recommended.", True)

        ' Translates every control collected from the form, together with the listed localizable
        ' controls, under the form's name.
        With Localizer.GetTranslator
            .TranslateControls(Localizer.CollectControls(Me), Me.Name, GetLocalizableControls(), GetExtraLocalizable())
            .TranslateText(Me.Name & "_" & Me.Name, Me.Text, DCABranding.GetInstance.DCAName)
        End With

        ' The combo is refilled so the language entries show text in the new language, and the
        ' previous selection index is restored afterwards.
        Dim selectedIndex As Integer = cboLanguages.SelectedIndex
        cboLanguages.Items.Clear()
        cboLanguages.Items.AddRange(_lang.Languages.ToArray)
        cboLanguages.SelectedIndex = selectedIndex
    End Sub

    ''' <summary>
    ''' The control is late-bound, so it needs Text and Name members at run time. With useKey set,
    ''' the lookup key is the form name, "_" and the control name, with defaultText as the fallback.
    ''' Otherwise defaultText itself is the message key.
    ''' </summary>
    Public Sub SetLocalizedText(ByVal control As Object, ByVal defaultText As String, Optional ByVal useKey As Boolean = True) Implements IMainView.SetLocalizedText
        Dim branding As DCABranding = DCABranding.GetInstance
        Dim translator As Localizer = Localizer.GetTranslator
        With branding
            If useKey Then
                control.Text = translator.TranslateText(Me.Name & "_" & control.Name, defaultText, .DCAName)
            Else
                control.Text = translator.GetMessage(defaultText, .DCAName)
            End If
        End With
    End Sub

#End Region

End Class
