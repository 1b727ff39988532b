' Manages local print agents from one form. It locates the agent installer and scans the current
' profile's address ranges into the list view. The user checks rows there and runs install,
' uninstall, get-data or re-scan on them. The checked or selected rows decide which toolbar
' buttons and context-menu items are enabled, through UpdateToolbarState. The ItemChecked handler
' is detached during bulk check changes, sorts and scans, then rebound, so programmatic changes
' skip the Shift-range logic. The credential fields _userName, _password and _domain feed the SNMP
' scan options, push installs and LDAP validation, and _profileSettingsMap keeps one credential
' entry per profile.
Imports DalmeBex.DCA
Imports System.Threading
Imports System.DirectoryServices

Partial Public Class AgentManagementForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets _installerPath to the installer under the data directory's support folder, or to an
    ''' empty string when the file is missing. The status strip label reports which case applied.
    ''' </summary>
    Private Sub LoadInstallerStatus()
        Dim lang As Translator = Translator.GetTranslator()
        'Finds the Local Print Agent install file
        _installerPath = AppPaths.GetDataDirectory() & "\support\Local Print Agent.msi"
        If Not System.IO.File.Exists(_installerPath) Then
            Log.LogError("Local Print Agent install file not found!")
            ' An empty path, rather than a stale one, is left for later install calls to test.
            _installerPath = "" 'clear out path (found nothing)
            tsBottomCurrentMSI.Text = lang.TranslateString("None found")
        Else 'found file
            Log.LogLine("Found Local Print Agent install file.")
            tsBottomCurrentMSI.Text = lang.TranslateString("Default")
            tsBottomCurrentMSI.ToolTipText = lang.TranslateString("Default")
        End If
        lang = Nothing
    End Sub

    Private Sub ResizeProgressBar(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps the progress bar 285 pixels narrower than the form so the other status items stay
        ' visible; for example, a form 800 wide gives a bar 515 wide.
        tsProgressBar.Size = New Size(Me.Width - 285, tsProgressBar.Size.Height)
    End Sub

    ''' <summary>
    ''' Scans all saved IP ranges for local print agents.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ScanAllAgents(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsTopScanAll.Click
        Dim DCASettings As DCASettings = DCASettings.GetInstance()
        ' Re-reads the settings file into the shared settings instance before each scan, so ranges
        ' saved since the form opened are used.
        DCASettings.ReadSettings(AppPaths.GetDataDirectory() & "\DCAService.ini")
        Dim allRangesList As String() = DCASettings.Profiles.Item(DCASettings.CurrentProfile).IPList
        Dim lang As Translator = Translator.GetTranslator()
        ' A profile with no IP list shows a warning dialog instead of scanning, and leaves the
        ' toolbar unchanged.
        If allRangesList IsNot Nothing Then
            ' Cancel is enabled and Scan All disabled for the duration of the scan, so a second
            ' scan cannot be started on top of this one.
            tsTopCancel.Enabled = True
            tsTopScanAll.Enabled = False
            ' Ranges and wildcards are spelled out and exclusions left out, as the service's scan
            ' reads the list; the other commands work on the rows this one fills.
            Dim ipList As List(Of String) = IpcService.DCAService.ExpandAddresses(allRangesList)

            lblStatus.Text = ""
            tsProgressBar.Value = 0
            _completedCount = 0
            ' The bar's maximum is four times the expanded address count; for example, 10
            ' addresses give a maximum of 40.
            tsProgressBar.Maximum = ipList.Count * 4
            'Clear all items from list
            lvData.Items.Clear()
            Dim scanSettings As AgentScanModels.ScanOptions
            scanSettings.UseICMP = True
            scanSettings.UsePortScan = True
            ' SNMP is used only when OS detection is checked, and the credential fields are copied
            ' into its settings only in that case.
            scanSettings.UseSNMP = chkDoOSDetect.Checked
            If scanSettings.UseSNMP = True Then
                With scanSettings.SNMPSettings
                    .Username = _userName
                    .Password = _password
                    .ADServer = _domain
                End With
            End If
            Log.LogLine("Locating All Local Print Agents")
            ' Detached so rows added or checked while results arrive do not run the Shift-range
            ' logic in HandleItemChecked.
            RemoveHandler lvData.ItemChecked, AddressOf HandleItemChecked
            ' The timeout comes from the current profile's LocalAgentTimeout, and _maxThreads
            ' bounds the parallel requests.
            Dim LpaFound As List(Of AgentScanner.AgentInfo) = engine.SendMultiRequest(AgentScanner.AgentCommands.Locate, ipList, scanSettings, DCASettings.Profiles.Item(DCASettings.CurrentProfile).LocalAgentTimeout, _maxThreads, True)
            ' The bottom toolbar and the context menu stay disabled until a later check change
            ' re-runs UpdateToolbarState.
            SetBottomToolbarEnabled(False)
            _cancelRequested = False
            ' Menu items are found by their translated captions, so these lookups depend on the
            ' menu having been built with the same translated text.
            FindMenuItem(_contextMenu, lang.TranslateString("Install")).Enabled = False
            FindMenuItem(_contextMenu, lang.TranslateString("Uninstall")).Enabled = False
            FindMenuItem(_contextMenu, lang.TranslateString("Get Data")).Enabled = False
            FindMenuItem(_contextMenu, lang.TranslateString("Re-Scan")).Enabled = False
            FindMenuItem(_contextMenu, lang.TranslateString("Configure")).Enabled = False
            FindMenuItem(_contextMenu, lang.TranslateString("Get Log Files")).Enabled = False
        Else
            Dim dr As DialogResult = New MessageDialog(ImageResources.IPRanges, lang.TranslateString("No ranges loaded"), _
                                        ImageResources.Warning, lang.TranslateString("There are no IP ranges currently loaded. To load an IP range, switch back to the main configuration window and use the ""scan"" panel."), MessageDialog.DialogButtons.OkOnly2).ShowDialog()
        End If
        lang = Nothing
    End Sub

    ''' <summary>
    ''' Enables or disables the bottom toolbar buttons.
    ''' </summary>
    ''' <param name="State">the state we set the toolstripstate to.</param>
    ''' <remarks></remarks>
    Private Sub SetBottomToolbarEnabled(ByVal State As Boolean)
        tsBottomGetData.Enabled = State
        tsBottomInstall.Enabled = State
        tsBottomUninstall.Enabled = State
        tsBottomRescan.Enabled = State
    End Sub

    ''' <summary>
    ''' Cancels the running scan
    ''' </summary>
    Private Sub CancelScan(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsTopCancel.Click
        ' The flag is set before the engine is told to cancel, so code that checks
        ' _cancelRequested already sees the request while the engine stops.
        _cancelRequested = True
        engine.CancelScan()
    End Sub

    ''' <summary>
    ''' Installs LPA MSI to selected IP
    ''' </summary>
    Private Sub InstallSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsBottomInstall.Click
        ' Each of these button handlers does nothing when no rows are checked; otherwise it passes
        ' the checked rows to its worker.
        If lvData.CheckedItems IsNot Nothing Then
            If lvData.CheckedItems.Count > 0 Then
                InstallAgents(lvData.CheckedItems)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Retrieves LPA Data
    ''' </summary>
    Private Sub GetDataSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsBottomGetData.Click
        If lvData.CheckedItems IsNot Nothing Then
            If lvData.CheckedItems.Count > 0 Then
                StartLocalScan(lvData.CheckedItems)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-scans the checked LPA's
    ''' </summary>
    Private Sub RescanSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsBottomRescan.Click
        If lvData.CheckedItems IsNot Nothing Then
            If lvData.CheckedItems.Count > 0 Then
                StartRelocate(lvData.CheckedItems)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uninstalls LPA
    ''' </summary>
    Private Sub UninstallSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsBottomUninstall.Click
        If lvData.CheckedItems IsNot Nothing Then
            If lvData.CheckedItems.Count > 0 Then
                StartUninstall(lvData.CheckedItems)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Push-installs the agent to the specified IP.
    ''' </summary>
    ''' <param name="installerPath">Local Print Agent installer (MSI) path</param>
    ''' <param name="ipList">IP list</param>
    ''' <param name="resultsList">IP's that returned errors</param>
    ''' <remarks></remarks>
    Private Sub PushInstallAgents(ByVal installerPath As String, ByVal ipList As List(Of String), Optional ByVal resultsList As List(Of String) = Nothing)
        Dim DCASettings As DCASettings = DCASettings.GetInstance()
        ' Addresses that reported errors are sent a Locate request first, using default scan
        ' options and a 500 timeout. They are then appended to ipList so they are installed along
        ' with the rest.
        If resultsList IsNot Nothing Then   'If Results List is NOT empty
            If resultsList.Count > 0 Then  'If Results List contains items
                Dim LpaFound As List(Of AgentScanner.AgentInfo) = engine.SendMultiRequest(AgentScanner.AgentCommands.Locate, resultsList, New AgentScanModels.ScanOptions, 500, _maxThreads, True) 'push agent install to ip's with errors
                ' ipList is a reference to the caller's list, so the caller's list also grows by
                ' these addresses.
                ipList.AddRange(resultsList)
            End If
        End If

        ' Each address gets its own thread running RunPushInstall. The threads are foreground
        ' threads by default, so a running install keeps the process alive.
        For Each ip As String In ipList
            Try
                ' The argument order matches ValidateCredentials: _userName as user,
                ' _password as password, _domain as server.
                Dim ipData As New PushInstallService.ComponentSelection(_userName, _password, _domain, installerPath, ip)
                Dim installThread As New Thread(AddressOf RunPushInstall)
                installThread.Start(ipData)
            Catch ex As Exception
                ' A failure to start one address's thread is logged, and the loop continues with
                ' the next address.
                Log.LogError("setupPushInstall Error", ex)
            End Try
        Next
    End Sub

    Private Sub ChangePushCredentials(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsTopSpecify.Click
        Dim changeCreds As New CustomLoginForm(ImageResources.PasswordNoSize, _
                                                      Translator.GetTranslator.TranslateString("Change Push Install Credentials"), ImageResources.PasswordLarge, "")
        Dim dr As DialogResult
        dr = changeCreds.ShowDialog()
        ' The dialog's Canceled property is checked rather than its DialogResult; on cancel,
        ' nothing changes.
        If changeCreds.Canceled = False Then
            Dim DCASettings As DCASettings = DCASettings.GetInstance()
            SetCredentials(changeCreds.UserName, changeCreds.Password, changeCreds.Domain)
            ' Validation runs on a background thread so the LDAP round trip does not block the
            ' form; ValidateCredentials marshals its result back to the UI thread.
            Dim validateCreds As New Thread(AddressOf RunCredentialValidation)
            validateCreds.IsBackground = True
            validateCreds.Start()
            ' The neutral password icon is shown until validation replaces it with the valid or
            ' invalid status.
            tsTopAuthentication.Image = ImageResources.Password  'set status bar to password icon
            If Not _profileSettingsMap.ContainsKey(DCASettings.CurrentProfile) Then
                ' Stores the credentials under the current profile. The password and domain are
                ' joined by a CRLF into one value; for example, password "p" and domain "d" are
                ' stored as "p" CRLF "d".
                _profileSettingsMap.Add(DCASettings.CurrentProfile, New KeyValuePair(Of String, String)(changeCreds.UserName, changeCreds.Password & vbCrLf & changeCreds.Domain))
            Else
                _profileSettingsMap.Item(DCASettings.CurrentProfile) = New KeyValuePair(Of String, String)(changeCreds.UserName, changeCreds.Password & vbCrLf & changeCreds.Domain)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Verifies if LDAP domain contains valid credentials for services
    ''' </summary>
    Private Function ValidateCredentials() As Boolean
        Log.LogLine("Attempting to validate credentials")
        Dim result As Boolean
        ' Binds to LDAP at _domain with the current user name and password.
        Dim validate As DirectoryServices.DirectoryEntry = _
            New DirectoryServices.DirectoryEntry("LDAP://" & _domain, _userName, _password)
        Dim search As DirectorySearcher = New DirectorySearcher(validate)
        search.SearchScope = SearchScope.OneLevel
        Try
            ' The bind only happens when the search runs, so bad credentials or an unreachable
            ' domain surface here as an exception. A non-null first child entry counts as valid.
            result = search.FindOne IsNot Nothing
            Log.LogLine("Credentials have been validated")
        Catch ex As Exception
            ' Any exception counts as not validated, which is why the log message says the
            ' credentials may still be good.
            result = False
            Log.LogError("Credentials have failed validation. This does not necessarily mean they are invalid.", ex)
        End Try
        ' The status icon and dialog are updated only when this runs off the UI thread. Invoke is
        ' synchronous, so the update finishes before the result is returned; a caller on the UI
        ' thread only gets the return value.
        If Me.InvokeRequired Then
            Dim giv As New CompletionHandler(AddressOf UpdateAuthenticationStatus)
            Me.Invoke(giv, result)
        End If
        Return result
    End Function

    ''' <summary>
    ''' A failed validation shows the password icon and an informational dialog that lets the user
    ''' carry on. A success shows the valid-credentials icon.
    ''' </summary>
    Private Sub UpdateAuthenticationStatus(ByVal result As Boolean)
        If result = False Then
            tsTopAuthentication.Image = ImageResources.Password
            Dim tLang As Translator = Translator.GetTranslator
            Dim dr As DialogResult = New MessageDialog(ImageResources.Password, tLang.TranslateString("Unable to validate credentials"), _
                                        ImageResources.Information, tLang.TranslateString("The username and password could not be validated. Check the spelling of each and try again. If you have entered your credentials correctly, you may ignore this message. This may cause the loss of some of the functionality of the Local Agent Management form."), MessageDialog.DialogButtons.OkOnly2).ShowDialog()
            tLang = Nothing
        Else
            tsTopAuthentication.Image = ImageResources.ValidCredentials
        End If
    End Sub

    ''' <summary>
    ''' Sorts columns based on click of the header
    ''' </summary>
    Private Sub SortByColumn(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvData.ColumnClick
        ' Detached because sorting can raise check events that would otherwise run the Shift-range
        ' logic against moved rows.
        RemoveHandler lvData.ItemChecked, AddressOf HandleItemChecked
        ' The IP address column gets its own sorter; every other column uses the general sorter.
        ' Both receive the sort order in effect before the toggle below.
        If e.Column = 0 Then 'IP Address column
            lvData.ListViewItemSorter = New NameColumnSorter(e.Column, lvData.Sorting)
        Else
            lvData.ListViewItemSorter = New GeneralColumnSorter(e.Column, lvData.Sorting)
        End If

        ' Toggles the order: Ascending becomes Descending, while Descending or None becomes
        ' Ascending.
        Select Case lvData.Sorting
            Case Windows.Forms.SortOrder.Ascending
                lvData.Sorting = Windows.Forms.SortOrder.Descending
            Case Windows.Forms.SortOrder.Descending
                lvData.Sorting = Windows.Forms.SortOrder.Ascending
            Case Windows.Forms.SortOrder.None
                lvData.Sorting = Windows.Forms.SortOrder.Ascending
        End Select
        lvData.Sort()
        ' The custom sorter is used for this one sort only.
        lvData.ListViewItemSorter = Nothing
        RebindItemChecked()
    End Sub

    ''' <summary>
    ''' Allows the shift key to select multiple checkboxes of LPA's
    ''' </summary>
    Public Sub HandleItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs)
        ' Detached because setting Checked inside the loops raises ItemChecked again, which would
        ' re-enter this handler for every item in the range.
        RemoveHandler lvData.ItemChecked, AddressOf HandleItemChecked
        If lvData.IsShiftDown Then
            Try
                ' This runs on every check change while Shift is held down.
                ' Every item from the previous anchor (_selectedItem) to the clicked item,
                ' both ends included, takes the clicked item's state. For example, anchor at 2 and
                ' click at 5 sets items 2 through 5.
                If e.Item.Index - lvData._selectedItem.Index > 0 Then
                    For x As Integer = lvData._selectedItem.Index To e.Item.Index
                        lvData.Items.Item(x).Checked = lvData.Items.Item(e.Item.Index).Checked
                    Next
                Else
                    For x As Integer = lvData._selectedItem.Index To e.Item.Index Step -1
                        lvData.Items.Item(x).Checked = lvData.Items.Item(e.Item.Index).Checked
                    Next
                End If
            Catch
                'item was NOT selected...
            End Try
        End If
        ' The clicked item becomes the anchor for the next Shift-click, whether or not Shift was
        ' held.
        lvData._selectedItem = e.Item
        Dim results As Boolean = UpdateToolbarState()
        RebindItemChecked()
    End Sub

    ''' <summary>
    ''' Places toolstrip based on the current state of the listview
    ''' </summary>
    Private Function UpdateToolbarState(Optional ByVal selectItems As Boolean = False) As Boolean
        ' While the service is actively scanning, the buttons and menu are left exactly as they
        ' are.
        If engine.ServiceActiveScanning Then
            Return False
        End If
        Try
            'sets tool strip pop-up menu items (right-click capability while over listview control)
            Dim installMenuItem As ToolStripItem = FindMenuItem(_contextMenu, _
                                Translator.GetTranslator.TranslateString("Install"))
            Dim unInstallMenuItem As ToolStripItem = FindMenuItem(_contextMenu, _
                                Translator.GetTranslator.TranslateString("Uninstall"))
            Dim getDataMenuItem As ToolStripItem = FindMenuItem(_contextMenu, _
                                Translator.GetTranslator.TranslateString("Get Data"))
            Dim reScanMenuItem As ToolStripItem = FindMenuItem(_contextMenu, _
                                Translator.GetTranslator.TranslateString("Re-Scan"))
            Dim configureMenuItem As ToolStripItem = FindMenuItem(_contextMenu, _
                                Translator.GetTranslator.TranslateString("Configure"))
            Dim getLogsMenuItem As ToolStripItem = FindMenuItem(_contextMenu, _
                                Translator.GetTranslator.TranslateString("Get Log Files"))
            Dim listedItems As ICollection
            ' With selectItems True, the selected rows drive the state; otherwise the checked rows
            ' do. If the chosen collection is empty, everything below is disabled.
            If selectItems Then
                If lvData.SelectedItems IsNot Nothing Then
                    If lvData.SelectedItems.Count > 0 Then
                        listedItems = lvData.SelectedItems
                    End If
                End If
            End If
            If selectItems = False Then
                If lvData.CheckedItems IsNot Nothing Then
                    If lvData.CheckedItems.Count > 0 Then
                        listedItems = lvData.CheckedItems
                    End If
                End If
            End If
            ' Configure starts disabled and is enabled only by a row that has an agent installed.
            configureMenuItem.Enabled = False
            If listedItems IsNot Nothing Then
                If listedItems.Count > 0 Then
                    tsBottomInstall.Enabled = True
                    tsBottomRescan.Enabled = True
                    ' Rows whose status column contains the translated "Not Installed" text,
                    ' compared without case, disable Uninstall and Get Data and move on. The first
                    ' row without it enables them, sets Configure and Get Log Files from that
                    ' row's agent version alone, and ends the loop. For example, rows [Not
                    ' Installed, agent 4.0.9] enable Uninstall, Get Data and Get Log Files, but
                    ' leave Configure off because 4.0.9 is below 4.1.2.
                    For Each lvLine As AgentListItem In listedItems
                        If lvLine.SubItems(1).Text.ToUpper.Contains(Translator.GetTranslator.TranslateString("Not Installed").ToUpper) Then
                            tsBottomUninstall.Enabled = False
                            tsBottomGetData.Enabled = False
                        Else
                            tsBottomUninstall.Enabled = True
                            tsBottomGetData.Enabled = True
                            configureMenuItem.Enabled = lvLine.Entry.HostInfo.AgentVersion >= New Version(4, 1, 2)
                            getLogsMenuItem.Enabled = lvLine.Entry.HostInfo.AgentVersion >= New Version(4, 0, 5)
                            Exit For
                        End If
                    Next
                Else
                    tsBottomInstall.Enabled = False
                    tsBottomUninstall.Enabled = False
                    tsBottomGetData.Enabled = False
                    tsBottomRescan.Enabled = False
                    getLogsMenuItem.Enabled = False
                End If
            Else
                tsBottomInstall.Enabled = False
                tsBottomUninstall.Enabled = False
                tsBottomGetData.Enabled = False
                tsBottomRescan.Enabled = False
                getLogsMenuItem.Enabled = False
            End If
            ' The context menu mirrors the bottom toolbar, so both always offer the same actions.
            installMenuItem.Enabled = tsBottomInstall.Enabled
            unInstallMenuItem.Enabled = tsBottomUninstall.Enabled
            getDataMenuItem.Enabled = tsBottomGetData.Enabled
            reScanMenuItem.Enabled = tsBottomRescan.Enabled
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Clears any stored credentials.
    ''' </summary>
    Private Sub ClearCredentials(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsTopCurrentUser.Click
        ' Removes the current profile's stored credentials, if any, before reverting to the
        ' defaults.
        If _profileSettingsMap.ContainsKey(DCASettings.CurrentProfile) Then
            Dim bool As Boolean = _profileSettingsMap.Remove(DCASettings.CurrentProfile)
        End If
        SetDefaultCredentials()
        ' Shows the valid-credentials icon directly, without running a validation.
        tsTopAuthentication.Image = ImageResources.ValidCredentials
    End Sub

    ''' <summary>
    ''' Raised when the OS detection checkbox has been modified.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnOSDetectChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDoOSDetect.CheckedChanged
    End Sub

    ''' <summary>
    ''' If the configuration profile has changed, change the values on this form as well.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ProfileSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboProfiles.SelectedIndexChanged
        ' The comparison is case-sensitive, and re-selecting the current profile does nothing.
        If DCASettings.CurrentProfile.Equals(cboProfiles.SelectedItem.ToString) = False Then
            Log.LogLine(String.Format("Changing to profile: ""{0}""", cboProfiles.SelectedItem.ToString))
            DCASettings.LoadProfile(cboProfiles.SelectedItem.ToString)
            ' Credentials are reloaded after the profile loads, so the push and SNMP credentials
            ' follow the newly chosen profile.
            LoadCredentials() ' since the D.C.A. settings have effected this form, be sure to refresh with the new settings
        End If
    End Sub

    ''' <summary>
    ''' Allows the link lables at the bottom of the listview control to work properly.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SelectByLinkLabel(ByVal sender As Object, ByVal e As System.EventArgs) Handles AllLinkLabel.Click, NoneLinkLabel.Click, InstalledLinkLabel.Click, NotInstalledLinkLabel.Click
        ' Does nothing on an empty list, so there are no rows to change and no toolbar update.
        If lvData.Items.Count > 0 Then 'ensures list has contents - otherwise, you get errors
            ' Detached so the bulk check changes below neither run the Shift-range logic nor
            ' update the toolbar once per row; the toolbar is updated once at the end instead.
            RemoveHandler lvData.ItemChecked, AddressOf HandleItemChecked
            For Each objItm As AgentListItem In lvData.Items
                ' Every row is unchecked first, so the None label needs no further step, and the
                ' other labels start from a clean state.
                objItm.Checked = False
            Next
            ' "Not Installed" checks everything and then unchecks the installed and completed items.
            If sender.Equals(AllLinkLabel) OrElse sender.Equals(NotInstalledLinkLabel) Then
                For Each objItm As AgentListItem In lvData.Items
                    objItm.Checked = True
                Next
                If sender.Equals(NotInstalledLinkLabel) Then
                    For Each subItm As AgentListItem In lvData.GetInstalledItems
                        subItm.Checked = False
                    Next
                    For Each subItm As AgentListItem In lvData.GetCompletedItems
                        subItm.Checked = False
                    Next
                End If
            ElseIf sender.Equals(InstalledLinkLabel) Then
                ' Installed checks only the rows the list reports as installed; every other row
                ' stays unchecked from the reset above.
                For Each subItm As AgentListItem In lvData.GetInstalledItems
                    subItm.Checked = True
                Next
            End If
            ' Recomputes the buttons and menu from the new checked rows, then restores the
            ' ItemChecked handler.
            Dim results As Boolean = UpdateToolbarState()
            RebindItemChecked()
        End If
    End Sub

End Class
