' Partial form logic that copies the current settings profile into the option controls, clamping
' stored numbers to each control's range. It also keeps the service status display, the
' scan-target count and the server URL check in step with the UI. LoadProfileIntoForm is the
' central step: ReloadDefaultProfile calls it after clearing and reloading settings, and
' RestoreBackup calls ReloadDefaultProfile after copying a chosen backup over the default profile
' file. UpdatePendingCount turns a list of address rules into a target count for
' networkTransmissionControl; its input comes either from the profile's IP list or, through
' SyncEnabledRanges, from the list box. The shared _isLoading flag makes ValidateServerUrl skip
' its protocol check while a reload fills the form.
#Region "Imports"
Imports DalmeBex.DCA
Imports DalmeBex.DCA.GUI
Imports DalmeBex.DCA.GUI.GUIImages
#End Region

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Private Members"

    '================
    'ContextMenuStrips
    '================

#End Region

#Region "Profile Management Routines"

    ''' <summary>
    ''' Fills the controls from the current profile section by section. An exception from any step
    ''' is logged and rethrown, so the controls stay filled up to the failing step and the caller
    ''' must handle the failure.
    ''' </summary>
    Private Sub LoadProfileIntoForm()
        'Load the current profile into the forms
        Try
            ' Profiles is indexed by CurrentProfile, and every member written with a leading dot
            ' below reads from that one profile object.
            With DCASettings.GetInstance().Profiles(DCASettings.CurrentProfile)
                'Network
                chkNetworkBroadcast.Checked = .Broadcast
                chkNetworkPJL.Checked = .EnablePJL
                chkNetworkRapidScan.Checked = .RapidScanEnabled

                'Network IP Ranges
                lstNetworkIPRanges.Items.Clear()
                ' ParseAll may give Nothing, so the list box is filled only when it does not.
                ' UpdatePendingCount accepts Nothing and then reports a count of zero.
                Dim items As List(Of DeviceInfo) = DeviceInfo.ParseAll(.MainIPList)
                If Not items Is Nothing Then lstNetworkIPRanges.Items.AddRange(items.ToArray)
                UpdatePendingCount(items)

                'Scan Interval/SNMP Retries/Timeouts
                'Scan interval can be over range with older interval limits.
                'Adjust interval limit to maximum if so.
                If CDec(.ScanInterval) > networkTransmissionControl.nudScanInterval.Maximum Then
                    ' Example: if the stored interval were 2000 and the control's maximum 1440,
                    ' the control would get 1440. Only the control is changed here; the profile
                    ' keeps its stored value.
                    networkTransmissionControl.ScanIntervalMinutes = CInt(networkTransmissionControl.nudScanInterval.Maximum)
                Else
                    networkTransmissionControl.ScanIntervalMinutes = .ScanInterval
                End If

                'SNMP Retries can be over range with older Network Retry limits.
                'Adjust the retry limit to maximum if so.
                If CDec(.SNMPRetries) > networkTransmissionControl.nudSNMPRetries.Maximum Then
                    ' Same upper-bound clamp as the scan interval. Values at or below the maximum
                    ' are passed straight to SnmpRetryCount.
                    networkTransmissionControl.SnmpRetryCount = CInt(networkTransmissionControl.nudSNMPRetries.Maximum)
                Else
                    networkTransmissionControl.SnmpRetryCount = .SNMPRetries
                End If

                'SNMP Timeout can be over range with older Network Timeout limits. Adjust limit to maximum if so.
                If CDec(.SNMPTimeout) > networkTransmissionControl.nudNetworkTimeout.Maximum Then
                    ' Upper-bound clamp on the SNMP timeout, applied only to the control value.
                    networkTransmissionControl.NetworkTimeoutMs = CInt(networkTransmissionControl.nudNetworkTimeout.Maximum)
                Else
                    networkTransmissionControl.NetworkTimeoutMs = .SNMPTimeout
                End If

                'Local Agent Timeout can be over range with older Network Timeout limits. Adjust limit to maximum if so.
                If CDec(.LocalAgentTimeout) > networkTransmissionControl.nudLocalTimeout.Maximum Then
                    ' Upper-bound clamp on the local agent timeout, again leaving the profile
                    ' value as stored.
                    networkTransmissionControl.LocalTimeoutMs = CInt(networkTransmissionControl.nudLocalTimeout.Maximum)
                Else
                    networkTransmissionControl.LocalTimeoutMs = .LocalAgentTimeout
                End If

                'Threads/WebTimeout
                'The user may have upgraded to a new version and these settings 
                'could have been reduced. They must be validated against
                'maximum values.
                If CDec(.MaxThreads) > nudAdvancedThreads.Maximum Then
                    ' Thread count is clamped at both ends. Unlike the other clamps, a value below
                    ' the minimum is reset to 20 in the control and in the profile itself, so a
                    ' later save keeps 20.
                    nudAdvancedThreads.Value = nudAdvancedThreads.Maximum
                ElseIf CDec(.MaxThreads) < nudAdvancedThreads.Minimum Then
                    nudAdvancedThreads.Value = 20
                    .MaxThreads = 20
                Else
                    nudAdvancedThreads.Value = .MaxThreads
                End If
                ' ScanMultiplier follows the clamped control value, not the raw profile value, so
                ' both controls agree after clamping.
                networkTransmissionControl.ScanMultiplier = CDbl(nudAdvancedThreads.Value)

                ' The web page timeout is clamped at both ends, but only the control changes; the
                ' profile keeps its stored value.
                If CDec(.WebPageTimeout) > nudAdvancedWebTimeout.Maximum Then
                    nudAdvancedWebTimeout.Value = nudAdvancedWebTimeout.Maximum
                ElseIf CDec(.WebPageTimeout) < nudAdvancedWebTimeout.Minimum Then
                    nudAdvancedWebTimeout.Value = nudAdvancedWebTimeout.Minimum
                Else
                    nudAdvancedWebTimeout.Value = .WebPageTimeout
                End If

                chkNetworkLocalScan.Checked = .PerformLocalScan
                chkNetworkNetworkScan.Checked = .PerformNetworkScan

                'Community Strings
                lstAdvancedCommunityStrings.Items.Clear()
                ' Entries are trimmed, blank ones are skipped, and duplicates after trimming are
                ' dropped. For example, " public" and "public " add a single item "public".
                For Each str As String In .CommunityStrings
                    If str.Trim <> String.Empty Then
                        If Not lstAdvancedCommunityStrings.Items.Contains(str.Trim) Then
                            lstAdvancedCommunityStrings.Items.Add(str.Trim)
                        End If
                    End If
                Next
                ' Runs after the list is rebuilt so the controls that depend on it match its new
                ' contents.
                EnDisCommunityStringControls()

                'SNMP3
                chkAdvancedSNMP3Enabled.Checked = .SNMP3Enabled
                txtAdvancedSNMP3Context.Text = .SNMP3Context
                ' An empty or missing hash name selects the "None" item. The encryption selector
                ' below follows the same rule.
                cboAdvancedSNMP3AuthProtocol.SelectedItem = If(String.IsNullOrEmpty(.SNMP3Hash), "None", .SNMP3Hash)
                txtAdvancedSNMP3AuthUser.Text = .SNMP3User
                txtAdvancedSNMP3AuthPass.Text = .SNMP3UserPassword
                cboAdvancedSNMP3PrivProtocol.SelectedItem = If(String.IsNullOrEmpty(.SNMP3Encryption), "None", .SNMP3Encryption)
                txtAdvancedSNMP3PrivPass.Text = .SNMP3EncryptionPassword

                'SNMP Stuff
                OnSnmpEnabledChanged(Nothing, Nothing)

                'Credentials
                lblAdvancedCredentials.Text = ""
                ' Stored credentials are taken only when push is enabled and a user name is
                ' present. Otherwise the label stays blank and the _push fields keep whatever they
                ' held before.
                If .PerformLocalPush Then
                    If Not String.IsNullOrEmpty(.LocalUser) Then
                        _pushUser = .LocalUser
                        _pushDomain = .LocalDomain
                        _pushPassword = .LocalPass

                        ShowPushCredentials()
                    End If
                End If

                'Recurring Date
                Try
                    ' An empty start date leaves the control's current start. A date CDate cannot
                    ' parse, or a failing cycle assignment, is caught by this inner Try so the
                    ' rest of the profile still loads.
                    If .LocalStartDate <> "" Then drcLocalRepeat.StartDateTime = CDate(.LocalStartDate)
                    drcLocalRepeat(True) = .LocalCycle
                Catch
                End Try

                'Enable Push Location
                chkAdvancedEnablePush.Checked = .PerformLocalPush

                'Focus Scan
                chkAdvancedFocusScan.Checked = .EnableFocusScan
                txtAdvancedFocusInterval.Text = .FocusScanInterval.ToString.Trim
                ' A unit other than these three leaves the selector's index unchanged.
                Select Case .FocusScanUnit
                    Case "Minutes"
                        dudAdvancedFocusUnit.SelectedIndex = 0
                    Case "Hours"
                        dudAdvancedFocusUnit.SelectedIndex = 1
                    Case "Days"
                        dudAdvancedFocusUnit.SelectedIndex = 2
                End Select

                'Mask Options
                chkAdvancedPhoneMask.Checked = .MaskPhoneNumber
                chkAdvancedMaskIP.Checked = .MaskIPs
                chkAdvancedHostMask.Checked = .MaskHostPrivateInfo
            End With
        Catch ex As Exception
            ' The log entry carries the "DoProfileLoad" prefix, and the exception then goes on to
            ' the caller.
            _log.Log("DoProfileLoad error: " & ex.ToString)
            Throw ex
        End Try
    End Sub

#End Region

#Region "Update Checker"

    ''' <summary>
    ''' Builds a localized message with the installed version, the latest version and the updater's
    ''' change notes, and shows it in a 500 by 500 Yes/No dialog. Any exception here is ignored.
    ''' </summary>
    Private Sub ShowUpdatePrompt(ByVal updater As UpdateChecker)
        Try
            Dim Lang As Localizer = Localizer.GetTranslator()

            Dim strMessage As String = Lang.T("There is an update available. Would you like to update?") & ControlChars.NewLine & _
                                       Lang.T("Your Version: {0}", New AppVersion().Version.ToString()) & ControlChars.NewLine & _
                                       Lang.T("Current Version: {0}", updater.LatestVersion.ToString()) & ControlChars.NewLine & _
                                       Lang.T("Update Changes: ") & ControlChars.NewLine & ControlChars.NewLine & _
                                       updater.Message

            Dim frmPopUp As New MessageDialog(_images.HelpImage, Lang.T("Update Available"),
                                             _images.HelpLargeImage, strMessage,
                                             MessageDialog.DialogButtons.YesNo) With {.Height = 500, .Width = 500}

            Dim result As DialogResult = frmPopUp.ShowDialog
            ' The dialog's ReturnValue, not the DialogResult from ShowDialog, decides whether to
            ' go on. The installer is downloaded only if the updater still reports an available
            ' update.
            If frmPopUp.ReturnValue = MessageDialog.ConfirmResult.Confirmed Then
                If updater.Status = UpdateChecker.VersionStatus.UpdateAvailable Then
                    Dim blnUpdateStatus = updater.DownloadInstaller(True)
                End If
            End If
        Catch
        End Try
    End Sub

#End Region

#Region "Visual Helper Functions"

    ''' <summary>
    ''' Counts files whose extension, compared in lower case, is one of the five listed. With blnLog
    ''' set, only files created more than ten minutes ago count; for example, a ".LOG" file made
    ''' five minutes ago counts only when blnLog is False. A missing directory gives zero, and the
    ''' Integer result is returned as a String.
    ''' </summary>
    Private Function CountLogFiles(ByVal iDirectory As String, Optional ByVal blnLog As Boolean = False) As String
        Dim FileCount As Integer
        If IO.Directory.Exists(iDirectory) Then
            Dim tmpFiles As New List(Of IO.FileInfo)(New IO.DirectoryInfo(iDirectory).GetFiles)

            For Each File As IO.FileInfo In tmpFiles
                Select Case File.Extension.ToLower
                    Case ".pfd", ".log", ".csv", ".mib", ".txt"
                        If blnLog Then
                            If File.CreationTime < Now.AddMinutes(-10) Then
                                FileCount += 1
                            End If
                        Else
                            FileCount += 1
                        End If
                End Select
            Next
        End If
        Return FileCount
    End Function

#End Region

#Region "Status Updater"

    ''' <summary>
    ''' Reads the service status and sets the two status icons, the watcher timers, the progress
    ''' labels and the enabled state of the service menu items. A status matching none of the three
    ''' cases leaves icons, timers and menus as they were and only clears the force-scan choice.
    ''' </summary>
    Private Sub RefreshServiceState()
        Dim Lang As Localizer = Localizer.GetTranslator()

        _serviceStatus = WindowsServiceHelper.GetServiceStatus(WindowsServiceHelper.ServiceName)

        Dim blnForceScan As Boolean
        Select Case _serviceStatus
            ' Status value 0 is handled as the not-installed case. Both icons show a cross, the
            ' watchers stop, and Install is the only menu item enabled.
            Case CType(0, ServiceProcess.ServiceControllerStatus)
                pbStatusDCAInstalled.Image = _images.CrossImage
                pbStatusDCARunning.Image = _images.CrossImage
                tmrScanWatcher.Stop()
                tmrTransmissionWatcher.Stop()

                FindMenuItemByTag(_serviceMenu, "Install").Enabled = True
                FindMenuItemByTag(_serviceMenu, "Uninstall").Enabled = False
                FindMenuItemByTag(_serviceMenu, "Start").Enabled = False
                FindMenuItemByTag(_serviceMenu, "Stop").Enabled = False

                lblStatusScanProgress.Text = ""
                lblTransProgress.Text = ""

                blnForceScan = False

            Case ServiceProcess.ServiceControllerStatus.Running
                pbStatusDCAInstalled.Image = _images.TickImage
                pbStatusDCARunning.Image = _images.TickImage

                ' The watcher timers run, and force scan is offered, only when StartMessageServer
                ' is set. Otherwise the scan label explains how to turn on realtime status.
                If DCASettings.GetInstance().StartMessageServer Then
                    tmrScanWatcher.Start()
                    tmrTransmissionWatcher.Start()

                    blnForceScan = True
                Else
                    tmrScanWatcher.Stop()
                    tmrTransmissionWatcher.Stop()

                    lblStatusScanProgress.Text = Localizer.GetTranslator().T("Show Realtime {0} Status is disabled. If you wish to see status updates as they appear, be sure this option is checked under the Scan->Advanced tab.", DCABranding.GetInstance().DCAName)
                    lblTransProgress.Text = ""

                    blnForceScan = False
                End If

                FindMenuItemByTag(_serviceMenu, "Install").Enabled = False
                FindMenuItemByTag(_serviceMenu, "Uninstall").Enabled = True
                FindMenuItemByTag(_serviceMenu, "Start").Enabled = False
                FindMenuItemByTag(_serviceMenu, "Stop").Enabled = True

                System.Threading.Thread.Sleep(20)

            ' The service is installed but stopped, so only Uninstall and Start are enabled and
            ' both progress labels are cleared.
            Case ServiceProcess.ServiceControllerStatus.Stopped
                pbStatusDCAInstalled.Image = _images.TickImage
                pbStatusDCARunning.Image = _images.CrossImage

                tmrScanWatcher.Stop()
                tmrTransmissionWatcher.Stop()

                FindMenuItemByTag(_serviceMenu, "Install").Enabled = False
                FindMenuItemByTag(_serviceMenu, "Uninstall").Enabled = True
                FindMenuItemByTag(_serviceMenu, "Start").Enabled = True
                FindMenuItemByTag(_serviceMenu, "Stop").Enabled = False

                lblStatusScanProgress.Text = ""
                lblTransProgress.Text = ""

                blnForceScan = False
        End Select

        ' While _scanActive is set, the force-scan button keeps its current state.
        If Not _scanActive Then
            tsMainForceScan.Enabled = blnForceScan
        End If
    End Sub

    ''' <summary>
    ''' Returns the first item whose Tag equals strType, or Nothing when no item matches. The
    ''' callers above use the result directly, so each tag they name must exist in _serviceMenu.
    ''' </summary>
    Private Function FindMenuItemByTag(ByVal ctx As ContextMenuStrip, ByVal strType As String) As ToolStripItem
        Dim cti As ToolStripItem
        For Each cti In ctx.Items
            If cti.Tag = strType Then
                Return cti
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region "Network IP Ranges"

    ''' <summary>
    ''' Counts scan targets. A range rule that is not parenthesized adds the AddressCount of its
    ''' "start-end" pair, and each other rule adds one whether parenthesized or not. The total goes
    ''' to networkTransmissionControl.ScanPeriod.
    ''' </summary>
    Private Sub UpdatePendingCount(ByVal lstIPRanges As List(Of DeviceInfo))
        Dim IPCount As Long = 0
        Try
            If Not lstIPRanges Is Nothing Then
                Select Case lstIPRanges.Count
                    Case Is > 0
                        For Each row As DeviceInfo In lstIPRanges
                            If row.Kind = DeviceInfo.AddressRuleKind.Range Then
                                'Disabled IPs are not counted.
                                If Not row.IsParenthesized Then
                                    'Range Count
                                    Dim ipr As New Utilities.IPAddressRange(row.Value.Split("-"c)(0), row.Value.Split("-"c)(1))
                                    ' Value is split on "-" into its start and end address. If a
                                    ' range has no "-", indexing the split fails, the outer Catch
                                    ' ends the loop, and the partial total so far is still
                                    ' written.
                                    IPCount += ipr.AddressCount
                                End If
                            Else
                                'Single Count
                                IPCount += 1
                            End If
                        Next
                End Select
            End If
        Catch
        End Try
        'Update the IPCount
        networkTransmissionControl.ScanPeriod = IPCount
    End Sub

    ''' <summary>
    ''' Keeps only rows that are not parenthesized before counting. Unlike a profile load,
    ''' parenthesized single entries are therefore left out of the count as well.
    ''' </summary>
    Private Sub SyncEnabledRanges()
        Dim lstIPRanges As List(Of DeviceInfo) = New List(Of DeviceInfo)

        For Each row As DeviceInfo In lstNetworkIPRanges.Items
            If Not row.IsParenthesized Then
                lstIPRanges.Add(row)
            End If
        Next
        UpdatePendingCount(lstIPRanges)
    End Sub

#End Region

#Region "Administration"

    ''' <summary>
    ''' Check whether we are running this form or perform action as an administrator.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsCurrentUserAdmin() As Boolean
        ' Both checks go through My.User: an unauthenticated user, or one outside the built-in
        ' Administrators role, gets False.
        If My.User.IsAuthenticated Then
            If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then
                Return True
            End If
        End If
        Return False
    End Function

#End Region

#Region "General Routines"

    ''' <summary>
    ''' Wether or not we are using the image for the encryption identification.
    ''' </summary>
    Private Function HasEncryptionKey() As Boolean
        If DCASettings.GetInstance().EncryptionKey.Equals("") Then Return False Else Return True
    End Function

    ''' <summary>
    ''' Resets the pfc and reloads all of the profiles from memory.
    ''' </summary>
    Private Sub ReloadDefaultProfile()
        ' While _isLoading is True, ValidateServerUrl returns True without checking, so repopulating
        ' txtCommunicationServer raises no protocol prompt. Settings are cleared and scan settings
        ' loaded before "Default" is loaded and pushed into the form; the profile is then selected
        ' and saved.
        _isLoading = True
        DCASettings.ClearSettings()
        LoadScanSettings()
        DCASettings.LoadProfile("Default")
        LoadProfileIntoForm()
        PopulateStatusTree()
        pcScan.SelectedProfile = DCASettings.CurrentProfile
        SaveSettings(True)
        _isLoading = False
    End Sub

    ''' <summary>
    ''' Copy a selected pfc file to the default pfc file.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function RestoreBackup() As Boolean
        ' Returns False when the dialog is cancelled or anything throws. Otherwise it returns
        ' True, including when the chosen file no longer exists and nothing is copied.
        Try
            Using backupDialog As New OpenFileDialog
                ' Creates the Backups folder first so the dialog can open there even before any
                ' backup has been made.
                If Not IO.Directory.Exists(AppPaths.GetDataDirectory() & "\Backups") Then
                    Dim di = IO.Directory.CreateDirectory(AppPaths.GetDataDirectory() & "\Backups")
                End If

                With backupDialog
                    .Filter = "DCA Backup Files (*.manpfcbak; *.autopfcbak)|*.manpfcbak;*.autopfcbak"
                    .DefaultExt = ".autopfcbak"
                    .InitialDirectory = AppPaths.GetDataDirectory() & "\Backups"

                    'If the user cancels the dialog, leave the method.
                    If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                        Return False
                    End If

                    'Copy the selected file over the default file.
                    If IO.File.Exists(.FileName) Then
                        ' Overwrites the default profile file and then reloads it, so the form
                        ' shows the restored settings at once.
                        IO.File.Copy(.FileName, AppPaths.GetDataDirectory() & "\PrinterDCA.pfc", True)
                        ReloadDefaultProfile()
                    End If
                End With
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "Troubleshooting/Log Viewer"

    ''' <summary>
    ''' Text and log files are shown inline as plain content, and .pfd files go to LoadSelectedFile.
    ''' The extension check is case-sensitive, so a file ending ".TXT" or any other extension is
    ''' ignored.
    ''' </summary>
    Private Sub ViewDiagnosticFile(ByVal clicked As System.IO.FileInfo) Handles fvTroubleshooting.FileDropped
        With clicked
            If .Extension = ".txt" OrElse .Extension = ".log" Then
                fvTroubleshooting.DisplayContent(ReadFileText(.FullName), FileViewer.ContentKind2.Plain, False)
            ElseIf .Extension = ".pfd" Then
                LoadSelectedFile(clicked)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Opens the viewer's current text and content kind in a modal FileViewerForm; the dialog
    ''' result is not used.
    ''' </summary>
    Private Sub ShowTroubleshootingDialog() Handles fvTroubleshooting.ExpandRequested
        Dim f As New FileViewerForm(fvTroubleshooting.TransmissionText, fvTroubleshooting.ContentKind, True)
        Dim a As DialogResult = f.ShowDialog
    End Sub

#End Region

#Region "Private Property Handlers"

    ''' <summary>
    ''' Validation runs when the server box loses focus; the Boolean result is discarded because
    ''' ValidateServerUrl already resets the text and warns on failure.
    ''' </summary>
    Private Sub HandleServerUrlChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCommunicationServer.Leave
        Dim bln = ValidateServerUrl()
    End Sub

    Private Function ValidateServerUrl() As Boolean
        If Not _isLoading Then
            Dim Lang As Localizer = Localizer.GetTranslator()

            'Just validate the protocol, the rest will be tested if a successful
            'transmission is made.
            Dim strUrl As String = txtCommunicationServer.Text.ToUpper
            If strUrl.Contains("://") Then
                If Not strUrl.StartsWith("HTTP") And Not strUrl.StartsWith("HTTPS") Then
                    pbCommunicationStatus.Image = _images.ExclamationImage
                    txtCommunicationServer.Text = DCASettings.GetInstance().WebServiceURL
                    Dim frmPopup As New MessageDialog(_images.ExclamationImage,
                                                Lang.T("Invalid protocol entered"),
                                                _images.ExclamationLargeImage,
                                                Lang.T("The protocol you have entered was invalid. Valid protocols include ""http://"" and ""https://"". Please check the server URL and try again."),
                                                MessageDialog.DialogButtons.OkOnly2)
                    Dim frmResult As DialogResult = frmPopup.ShowDialog
                    Dim blnFocus As Boolean = txtCommunicationServer.Focus
                    Return False
                End If
            End If
        End If
        Return True
    End Function

#End Region

End Class
