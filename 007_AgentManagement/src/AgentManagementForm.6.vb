' Runs agent operations on the entries selected in the list view: relocating, local device scans,
' reading and pushing configuration, installing or upgrading, fetching logs and uninstalling. Most
' start methods follow the same pattern. They collect IPs or entries, reset _completedCount and
' the progress bar, disable the toolbar buttons, detach HandleItemChecked, and pass the work to
' engine with the current profile's LocalAgentTimeout. Credentials set by LoadCredentials,
' SetCredentials or SetDefaultCredentials feed the WMI options used by StartRelocate. An uninstall
' caches its items and relocates them on the first tick of a two-second timer.
Imports DalmeBex.DCA
Imports LocalTransmission = DalmeBex.DCA.ScanEngine.Local.LocalTransmission

Partial Public Class AgentManagementForm
    Inherits Form
    Implements IMainView

#Region " Private Methods "

    ''' <summary>
    ''' Sends a Locate command to every IP in the selection. The items are read only for their Text,
    ''' so any ListViewItem collection works, including the _itemCache handed over by
    ''' OnUninstallTimerTick.
    ''' </summary>
    Private Sub StartRelocate(ByVal listItems As ICollection)

        Dim iplist As New List(Of String)
        For Each item As ListViewItem In listItems
            iplist.Add(item.Text)
        Next

        Dim updateGUI As Boolean = UpdateToolbarState(False)
        lblStatus.Text = ""
        _completedCount = 0
        tsProgressBar.Value = 0
        ' The progress bar allows four steps per IP, so three selected agents give a maximum of
        ' 12.
        tsProgressBar.Maximum = iplist.Count * 4

        Dim configData As New AgentEngine.ScanOptions()
        ' Forcing the override means chkDoOSDetect alone decides whether OS detection runs, and
        ' NoDatabaseWrite keeps this locate from writing results.
        configData.OverrideOSDetect = True
        configData.NoDatabaseWrite = True
        configData.DoOSDetect = chkDoOSDetect.Checked
        ' WMI credentials are copied only when OS detection is ticked. _userName holds the user,
        ' _password the password and _domain the domain, as SetCredentials stores
        ' them.
        If configData.DoOSDetect Then
            configData.WMICredentialVariables.User = _userName
            configData.WMICredentialVariables.Password = _password
            configData.WMICredentialVariables.Domain = _domain
        End If

        If iplist IsNot Nothing Then
            Log.writeToLog("Started Relocate")
            SetBottomToolbarEnabled(False)
            tsTopScanAll.Enabled = False
            tsTopCancel.Enabled = True
            ' Detaching the check handler stops check-box changes from reaching HandleItemChecked
            ' while the operation is running.
            RemoveHandler lvData.ItemChecked, AddressOf HandleItemChecked

            Dim devList As List(Of AgentScanner.AgentInfo) = _
                    engine.getDeviceList(AgentScanner.AgentCommands.Locate, _
                    iplist, configData, _
                    DCASettings.GetInstance().Profiles(DCASettings.CurrentProfile).LocalAgentTimeout, _
                    _maxThreads, True)
        End If
    End Sub

    ''' <summary>
    ''' Resets _deviceXmlParts to a new empty list, then scans only the agents whose last locate
    ''' found them with at least one device.
    ''' </summary>
    Private Sub StartLocalScan(ByVal listItems As ICollection)

        Dim devList As New List(Of AgentScanner.AgentInfo)

        _deviceXmlParts = New List(Of String)

        For Each item As AgentListItem In listItems
            ' Entries with no Locate2 result, or whose locate did not succeed, are skipped without
            ' changing their status text.
            If item.Entry.Locate2 IsNot Nothing Then
                If item.Entry.Locate2.isLocated Then
                    If item.Entry.Locate2.DeviceCount >= 1 Then
                        devList.Add(item.Entry)
                        item.TertiaryText = _
                            Localizer.GetTranslator().getTranslation("Performing Local Device Scan", New String() {})
                        Log.writeToLog(String.Format( _
                                item.TertiaryText & ", IP: {0}", item.Text))
                    Else
                        item.TertiaryText = Localizer.GetTranslator().getTranslation("There are no printers at this IP", New String() {})
                        Log.writeWarningToLog( _
                        String.Format(item.TertiaryText & ", IP: {0}", _
                                      item.Text))
                    End If
                End If
            End If
        Next

        Dim CurrentProfile As DCASettings.Profile = DCASettings.GetInstance().Profiles(DCASettings.CurrentProfile)
        ' This call takes its thread count from the profile's MaxThreads rather than _maxThreads.
        Dim devResult As List(Of AgentScanner.AgentInfo) = _
                        engine.locateDevices(devList, _
                        CurrentProfile.LocalAgentTimeout, _
                        CurrentProfile.MaxThreads, True)
        CurrentProfile = Nothing

    End Sub

    ''' <summary>
    ''' Sends GetConfigure to each selected IP with default scan options, so no WMI credentials are
    ''' attached.
    ''' </summary>
    Private Sub StartConfigurationGet(ByVal listItems As ICollection)

        Dim iplist As New List(Of String)
        For Each item As ListViewItem In listItems
            iplist.Add(item.Text)
        Next

        Dim updateGUI As Boolean = UpdateToolbarState(False)
        lblStatus.Text = ""
        _completedCount = 0
        tsProgressBar.Value = 0
        tsProgressBar.Maximum = iplist.Count * 4
        If iplist IsNot Nothing Then
            Log.writeToLog("Starting Configuration Get")
            SetBottomToolbarEnabled(False)
            tsTopScanAll.Enabled = False
            tsTopCancel.Enabled = True
            RemoveHandler lvData.ItemChecked, AddressOf HandleItemChecked
            Dim devicelist As List(Of AgentScanner.AgentInfo) = _
                    engine.getDeviceList(AgentScanner.AgentCommands.GetConfigure, _
                    iplist, New AgentEngine.ScanOptions(), _
                    DCASettings.GetInstance().Profiles(DCASettings.CurrentProfile).LocalAgentTimeout, _
                    _maxThreads, True)
        End If
    End Sub

    ''' <summary>
    ''' Pushes a configuration to the single agent whose list key equals Text.
    ''' </summary>
    Private Sub StartConfigurationSet(ByVal Text As String, ByVal config As LocalTransmission.AgentConfiguration)

        Dim listItems As New List(Of AgentScanner.AgentInfo)

        ' ContainsKey and the indexer look items up by their key (Name), not their display text,
        ' so the agent must have been added under this key. An unknown key returns before any
        ' toolbar or progress state is touched.
        If lvData.Items.ContainsKey(Text) Then
            Dim configItem As AgentListItem = CType(lvData.Items(Text), AgentListItem)
            ' The configuration is stored on the entry itself, and setDeviceList sends the
            ' configuration carried by each entry.
            configItem.Entry.configuration = config
            listItems.Add(configItem.Entry)
        Else
            Exit Sub
        End If

        Dim updateGUI As Boolean = UpdateToolbarState(False)
        lblStatus.Text = ""
        _completedCount = 0
        tsProgressBar.Value = 0
        ' There is only one entry here and no four-step factor, so the progress maximum is 1.
        tsProgressBar.Maximum = listItems.Count
        If listItems IsNot Nothing Then
            Log.writeToLog("Starting Configuration Set")
            tsTopScanAll.Enabled = False
            tsTopCancel.Enabled = True
            RemoveHandler lvData.ItemChecked, AddressOf HandleItemChecked
            Dim devicelist As List(Of AgentScanner.AgentInfo) = _
                    engine.setDeviceList(listItems, _
                    DCASettings.GetInstance().Profiles(DCASettings.CurrentProfile).LocalAgentTimeout, _
                    _maxThreads)
        End If
    End Sub

    ''' <summary>
    ''' Sorts the selection into fresh installs and upgrades and passes both lists to
    ''' PushInstallAgents.
    ''' </summary>
    Private Sub InstallAgents(ByVal listItems As ICollection)
        ' Activation is checked before the installer path is requested, so an inactive
        ' installation shows a translated error and never opens the browse dialog.
        If Not DCASettings.GetInstance().DCAActivationState = DCASettings.ActivationState.Activated Then
            Dim tmpStrings As Localizer = Localizer.GetTranslator()
            Dim tmpbox As New MessageDialog(MessageDialogKind.OkButton, tmpStrings.getTranslation("DCA not activated", New String() {}), MessageDialogKind.ErrorIcon, tmpStrings.getTranslation("Your DCA has not been activated. Please activate it by clicking ""Tools"", then ""Reactivate DCA"" in the main interface to enable full functionality.", New String() {}), MessageDialog.DialogButtons.OkOnly2)
            tmpbox.ShowDialog()
            tmpStrings = Nothing
            Exit Sub
        End If

        Dim ipstoinstall As New List(Of String)
        Dim ipstoupgrade As New List(Of String)
        ' The installer path is asked for only once and is then reused from _installerPath.
        ' Cancelling the dialog leaves it empty and aborts.
        If String.IsNullOrEmpty(_installerPath) Then
            _installerPath = BrowseForInstaller()
            If String.IsNullOrEmpty(_installerPath) Then
                Exit Sub
            End If
        End If
        Dim mycurrentversion As Version
        ' The running assembly's version is the reference for deciding whether an agent is out of
        ' date.
        mycurrentversion = New Version(New AssemblyVersionInfo().AssemblyVersion.ToString())

        For Each item As AgentListItem In listItems
            ' An item with no Locate2 result is treated as having no agent and gets a fresh
            ' install.
            If item.Entry.Locate2 Is Nothing Then
                ipstoinstall.Add(item.Text)
            Else
                If mycurrentversion > _
                item.Entry.HostInfo.AgentVersion Then
                    ipstoupgrade.Add(item.Text)
                End If
            End If
        Next
        If ipstoinstall IsNot Nothing Then
                PushInstallAgents(_installerPath, ipstoinstall, ipstoupgrade)
        End If
    End Sub

    ''' <summary>
    ''' Requests one agent's log for date1.
    ''' </summary>
    Private Sub StartGetLog(ByVal agentItem As AgentListItem, ByVal date1 As Date)

        Dim devList As New List(Of AgentScanner.AgentInfo)
        Dim myLog As New LocalTransmission.AgentLogInformation
        ' Attaching the log request to the entry before sending means the engine receives the date
        ' together with the agent it belongs to.
        agentItem.Entry.LogInformation = myLog
        myLog.LogDate = date1
        devList.Add(agentItem.Entry)
        Dim updateGUI As Boolean = UpdateToolbarState(False)
        lblStatus.Text = ""
        _completedCount = 0
        tsProgressBar.Value = 0
        tsProgressBar.Maximum = devList.Count * 4

        If devList IsNot Nothing Then
            Log.writeToLog("Starting Get Log")
            SetBottomToolbarEnabled(False)
            tsTopScanAll.Enabled = False
            tsTopCancel.Enabled = True
            RemoveHandler lvData.ItemChecked, AddressOf HandleItemChecked
            ' This overload receives AgentInfo entries rather than IP strings.
            Dim devListing As List(Of AgentScanner.AgentInfo) = _
                engine.getDeviceList(AgentScanner.AgentCommands.GetLog, devList, _
                New AgentEngine.ScanOptions(), _
                DCASettings.GetInstance().Profiles(DCASettings.CurrentProfile).LocalAgentTimeout, _
                _maxThreads, True)
        End If
    End Sub

    ''' <summary>
    ''' Returns the chosen MSI path, or Nothing if the dialog is cancelled.
    ''' </summary>
    Private Function BrowseForInstaller() As String

        Using dlgBrowse As New OpenFileDialog
            ' A Static local is initialised only once. It starts at the data directory's support
            ' subfolder when that folder exists, otherwise at the data directory itself, and then
            ' follows the user's last choice.
            Static lastFolder As String = CStr(IIf(Not IO.Directory.Exists(AppPaths.GetDataDirectory() & "\support"), AppPaths.GetDataDirectory(), AppPaths.GetDataDirectory() & "\support"))

            dlgBrowse.InitialDirectory = lastFolder
            dlgBrowse.Filter = "Local Print Agent MSI (*.MSI)|*.MSI"
            dlgBrowse.FileName = "Local Print Agent.MSI"
            dlgBrowse.DefaultExt = ".MSI"
            dlgBrowse.Title = Localizer.GetTranslator().getTranslation("Locate Local Print Agent Installer", New String() {})
            Dim lang As Localizer = Localizer.GetTranslator()
            Dim dlgResult As DialogResult = dlgBrowse.ShowDialog()
            If dlgResult <> DialogResult.Cancel Then
                If Not String.IsNullOrEmpty(dlgBrowse.FileName) Then
                    ' The bottom toolbar label changes to "User Specified", with the full path in
                    ' its tooltip, only when the chosen file differs from the current
                    ' _installerPath.
                    If Not dlgBrowse.FileName.Equals(_installerPath) Then
                        tsBottomCurrentMSI.Text = lang.getTranslation("User Specified", New String() {})
                        tsBottomCurrentMSI.ToolTipText = _
                            lang.getTranslation("Full Path: {0}", New String() {dlgBrowse.FileName})
                    End If
                End If
                ' Keeps the folder part of the chosen path, so "C:\a\b\Agent.MSI" leaves
                ' lastFolder as "C:\a\b" for the next browse.
                lastFolder = dlgBrowse.FileName.Remove(dlgBrowse.FileName.LastIndexOf("\"))

                Return dlgBrowse.FileName
            End If
            lang = Nothing
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Marks each selected item as uninstalling and caches it in _itemCache so the later relocate
    ''' can check the same items again.
    ''' </summary>
    Private Sub StartUninstall(ByVal listItems As ICollection)

        Dim ips As New List(Of String)
        _itemCache = New List(Of ListViewItem)
        For Each item As ListViewItem In listItems
            ips.Add(item.Text)
            _itemCache.Add(item)
            UpdateListItem(AgentStatus.Running, item.Text, Localizer.GetTranslator().getTranslation("Uninstalling, this may take a few minutes", New String() {}))
            Log.writeCustomToLog(String.Format("Starting Uninstall for IP: {0}", item.Text))
        Next

        If ips IsNot Nothing Then
            Dim objResults As List(Of AgentScanner.AgentInfo) = _
            engine.getDeviceList(AgentScanner.AgentCommands.Uninstall, ips, New AgentEngine.ScanOptions(), 500, _maxThreads, True)

            ' After two seconds the tick handler relocates the cached items to refresh their
            ' state.
            _refreshTimer = New System.Windows.Forms.Timer()
            _refreshTimer.Interval = 2000
            AddHandler _refreshTimer.Tick, AddressOf OnUninstallTimerTick
            _refreshTimer.Start()

        End If

    End Sub

    ''' <summary>
    ''' Returns the first menu item whose Text equals name exactly, or Nothing if none matches.
    ''' </summary>
    Private Function FindMenuItem(ByVal menu As ContextMenuStrip, ByVal name As String) As ToolStripItem
        For Each item As ToolStripItem In menu.Items
            If item.Text = name Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Credentials stored on the profile win when both user and password are non-empty. Otherwise a
    ''' per-profile entry in _profileSettingsMap is used, and failing both the current Windows
    ''' identity is shown.
    ''' </summary>
    Private Sub LoadCredentials()
        Dim profile As DCASettings.Profile = DCASettings.GetInstance().Profiles(DCASettings.CurrentProfile)
        If Not String.IsNullOrEmpty(profile.LocalPass) AndAlso _
           Not String.IsNullOrEmpty(profile.LocalUser) Then

            SetCredentials(profile.LocalUser, profile.LocalPass, profile.LocalDomain)

        Else
            If Not _profileSettingsMap.ContainsKey(DCASettings.CurrentProfile) Then
                SetDefaultCredentials()
            Else
                Dim port As KeyValuePair(Of String, String) = _
                    _profileSettingsMap(DCASettings.CurrentProfile)
                ' The Key holds the user, and the Value holds the password and domain separated by
                ' a line break. Splitting on the carriage return and trimming the leftover line
                ' feed turns "pw" CR LF "corp" into "pw" and "corp". The Value must contain a
                ' carriage return, or index 1 does not exist.
                SetCredentials(port.Key, port.Value.Split(CChar(vbCrLf))(0).Trim, _
                                    port.Value.Split(CChar(vbCrLf))(1).Trim)
                port = Nothing
            End If
        End If
        profile = Nothing
    End Sub


    Private Sub SetCredentials(ByVal user As String, ByVal pass As String, ByVal domain As String)
        _userName = user
        _password = pass
        _domain = domain
        If Not String.IsNullOrEmpty(_domain) Then
            Me.tsTopUser.Text = _domain & "\" & _userName
        Else
            Me.tsTopUser.Text = _userName
        End If

    End Sub

    ''' <summary>
    ''' The toolbar shows the logged-on Windows account, but the stored fields are emptied, so a
    ''' relocate with OS detection copies empty strings into the WMI credentials.
    ''' </summary>
    Private Sub SetDefaultCredentials()
        Log.writeToLog("Setting default credentials")
        Me.tsTopUser.Text = System.Environment.UserDomainName & "\" & _
          System.Environment.UserName
        _userName = String.Empty
        _domain = String.Empty
        _password = String.Empty
    End Sub

    ''' <summary>
    ''' Relocation runs before the timer is stopped and unhooked, so the tick handler acts only once
    ''' per uninstall.
    ''' </summary>
    Private Sub OnUninstallTimerTick(ByVal sender As Object, ByVal e As EventArgs)
        StartRelocate(_itemCache)
        Dim tickTimer As System.Windows.Forms.Timer = CType(sender, System.Windows.Forms.Timer)
        tickTimer.Stop()
        RemoveHandler tickTimer.Tick, AddressOf OnUninstallTimerTick
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Fills a Static list with the three toolbar labels on the first call and returns that same
    ''' list on every later call.
    ''' </summary>
    Public Function GetTopToolItems() As List(Of Object) _
        Implements IMainView.GetLocalizableControls
        Static _cachedItems As New List(Of Object)

        If _cachedItems IsNot Nothing Then
            If _cachedItems.Count > 0 Then
                Return _cachedItems
            End If
        End If

        With _cachedItems
            .Add(tsTopUser)
            .Add(tsBottomCurrentMSI)
            .Add(lblStatus)
        End With

        If _cachedItems Is Nothing Then
            _cachedItems = New List(Of Object)
        End If
        Return _cachedItems
    End Function

    Public Function GetListColumns() As List(Of Object) Implements IMainView.GetExtraLocalizable
        ' Each column header is given a Name before being cached, and the list is built only once,
        ' like the toolbar items.
        Static _cachedEntries As New List(Of Object)

        If _cachedEntries IsNot Nothing Then
            If _cachedEntries.Count > 0 Then
                Return _cachedEntries
            End If
        End If

        With _cachedEntries
            Me.chIPAddress.Name = "chIPAddress"
            .Add(chIPAddress)
            Me.chHostname.Name = "chHostname"
            .Add(chHostname)
            Me.chMessages.Name = "chMessages"
            .Add(chMessages)
            Me.chFramework.Name = "chFramework"
            .Add(chFramework)
            Me.chStatus.Name = "chStatus"
            .Add(chStatus)
            Me.chDescription.Name = "chDescription"
            .Add(chDescription)
        End With

        If _cachedEntries Is Nothing Then
            _cachedEntries = New List(Of Object)
        End If
        Return _cachedEntries
    End Function

    ''' <summary>
    ''' Gathers the components of the four tool strips and passes them, the form's Name and both
    ''' cached lists to updateDCAStrings. Any exception is caught and ignored, so this call never
    ''' throws to its caller.
    ''' </summary>
    Public Sub SaveLayout() Implements IMainView.ApplyLocalization
        Try 'Attempt to update translations
            Dim controls As New List(Of Object)
            controls.AddRange(Localizer.getComponentsByType(Me.tsTop))
            controls.AddRange(Localizer.getComponentsByType(Me.tsBottom))
            controls.AddRange(Localizer.getComponentsByType(Me.tsProgress))
            controls.AddRange(Localizer.getComponentsByType(Me.tsSelect))

            Localizer.GetTranslator().updateDCAStrings(controls, Me.Name, GetTopToolItems(), GetListColumns())

        Catch ex As Exception
        End Try
    End Sub

    Public Sub ApplyResourceText(ByVal caller As Object, ByVal text As String, Optional ByVal suppressLogging As Boolean = True) Implements IMainView.SetLocalizedText

    End Sub

#End Region

End Class
