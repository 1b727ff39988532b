Imports DalmeBex.DCA

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Service menu"

    Private Sub SrvInstall(ByVal sender As Object, ByVal e As EventArgs)
        Dim installed As Boolean = WindowsServiceHelper.InstallService(WindowsServiceHelper.DcaServiceName, AppPaths.GetDataDirectory() & "\PrinterDCA.Service.exe")
        RefreshServiceState()
    End Sub

    Private Sub SrvUninstall(ByVal sender As Object, ByVal e As EventArgs)
        Dim removed As Boolean = WindowsServiceHelper.UninstallService(WindowsServiceHelper.DcaServiceName)
        RefreshServiceState()
    End Sub

    Private Sub SrvStart(ByVal sender As Object, ByVal e As EventArgs)
        Dim started As Boolean = WindowsServiceHelper.StartService(WindowsServiceHelper.DcaServiceName, 10000)
        RefreshServiceState()
    End Sub

    Private Sub SrvStop(ByVal sender As Object, ByVal e As EventArgs)
        Dim stopped As Boolean = WindowsServiceHelper.StopService(WindowsServiceHelper.DcaServiceName, 10000)
        RefreshServiceState()
    End Sub

#End Region

#Region "Form to settings"

    ''' <summary>
    ''' Copies what the form shows into the settings in memory: the general settings and the
    ''' current profile. The push schedule is taken only while push installs are on.
    ''' </summary>
    Private Sub SaveFormToSettings()
        Dim settings As DCASettings = DCASettings.GetInstance()
        With settings
            .WebServiceURL = txtCommunicationServer.Text.Trim
            .WebServiceTimeout = CInt(nudCommunicationWSTimeout.Value * 1000)
            .WebServiceDiscoveryTimeout = CInt(nudCommunicationWSDiscoveryTimeout.Value)
            .EnableSemaphore = chkCommunicationSemaphore.Checked
            .SNMPTrap = chkAdvancedEnableSNMPTrap.Checked
            .StartMessageServer = chkAdvancedMsgSvr.Checked
            .ArchiveLifetime = CInt(nudTroubleshootingArchiveKeep.Value)
            .LogFileLifetime = CInt(nudTroubleshootingLogKeep.Value)
        End With
        pxyMain.SaveSettings(settings)

        With settings.Profiles(DCASettings.CurrentProfile)
            .Broadcast = chkNetworkBroadcast.Checked
            .EnablePJL = chkNetworkPJL.Checked
            .RapidScanEnabled = chkNetworkRapidScan.Checked
            .MainIPList = New List(Of String)
            For Each item As Object In lstNetworkIPRanges.Items
                .MainIPList.Add(item.ToString())
            Next
            .ScanInterval = networkTransmissionControl.ScanIntervalMinutes
            .SNMPRetries = networkTransmissionControl.SnmpRetryCount
            .SNMPTimeout = networkTransmissionControl.NetworkTimeoutMs
            .LocalAgentTimeout = networkTransmissionControl.LocalTimeoutMs
            .MaxThreads = CInt(nudAdvancedThreads.Value)
            .WebPageTimeout = CInt(nudAdvancedWebTimeout.Value)
            .PerformLocalScan = chkNetworkLocalScan.Checked
            .PerformNetworkScan = chkNetworkNetworkScan.Checked
            .CommunityStrings = lstAdvancedCommunityStrings.Items.Cast(Of Object).Select(Function(s) s.ToString()).ToArray()
            .SNMP3Enabled = chkAdvancedSNMP3Enabled.Checked
            .SNMP3Context = txtAdvancedSNMP3Context.Text
            .SNMP3Hash = If(String.Equals(CStr(cboAdvancedSNMP3AuthProtocol.SelectedItem), "None", StringComparison.OrdinalIgnoreCase), "", CStr(cboAdvancedSNMP3AuthProtocol.SelectedItem))
            .SNMP3User = txtAdvancedSNMP3AuthUser.Text
            .SNMP3UserPassword = txtAdvancedSNMP3AuthPass.Text
            .SNMP3Encryption = If(String.Equals(CStr(cboAdvancedSNMP3PrivProtocol.SelectedItem), "None", StringComparison.OrdinalIgnoreCase), "", CStr(cboAdvancedSNMP3PrivProtocol.SelectedItem))
            .SNMP3EncryptionPassword = txtAdvancedSNMP3PrivPass.Text
            ' "None" is stored as an empty protocol (MainForm.10.vb shows an empty one as "None").
            .SNMP3Authentication = .SNMP3Hash <> ""
            .SNMP3Privacy = .SNMP3Encryption <> ""
            .LocalUser = _pushUser
            .LocalDomain = _pushDomain
            .LocalPass = _pushPassword
            .PerformLocalPush = chkAdvancedEnablePush.Checked
            If .PerformLocalPush Then
                .LocalStartDate = drcLocalRepeat.StartDateTime.ToString()
                .LocalCycle = drcLocalRepeat(True)
            End If
            .EnableFocusScan = chkAdvancedFocusScan.Checked
            .FocusScanInterval = CInt(Val(txtAdvancedFocusInterval.Text))
            .FocusScanUnit = New String() {"Minutes", "Hours", "Days"}(Math.Max(0, dudAdvancedFocusUnit.SelectedIndex))
            .MaskPhoneNumber = chkAdvancedPhoneMask.Checked
            .MaskIPs = chkAdvancedMaskIP.Checked
            .MaskHostPrivateInfo = chkAdvancedHostMask.Checked
        End With
    End Sub

    ''' <summary>Takes the form into the settings and, with commit, writes them to disk.</summary>
    Private Sub SaveFormSettings(ByVal commit As Boolean)
        SaveFormToSettings()
        If commit Then DCASettings.Commit()
    End Sub

    Private Sub SaveConfigChanges(ByVal commit As Boolean)
        SaveFormSettings(commit)
    End Sub

    Private Sub SaveSettings(ByVal commit As Boolean)
        SaveFormSettings(commit)
    End Sub

    ''' <summary>Checks the server address, then takes the form into the settings.</summary>
    Private Sub ValidateAllComponentsForEnable(ByVal commit As Boolean)
        If ValidateServerUrl() Then SaveFormSettings(commit)
    End Sub

    ''' <summary>Writes the saved settings of the current profile to the log.</summary>
    Private Sub LogSettings()
        Dim settings As DCASettings = DCASettings.GetInstance()
        Dim profile As DCASettings.Profile = settings.Profiles(DCASettings.CurrentProfile)
        _log.Info("Settings saved. Server: {0}, profile: {1}, scan list: {2}, interval: {3} minutes", settings.WebServiceURL, profile.Name, String.Join(", ", profile.MainIPList), profile.ScanInterval)
    End Sub

    ''' <summary>Copies PrinterDCA.pfc to Backups\yyyyMMdd-HHmmss.manpfcbak.</summary>
    Private Sub BackupConfig()
        Dim config As String = AppPaths.GetDataDirectory() & "\PrinterDCA.pfc"
        If Not IO.File.Exists(config) Then Return
        IO.Directory.CreateDirectory(AppPaths.GetDataDirectory() & "\Backups")
        IO.File.Copy(config, AppPaths.GetDataDirectory() & "\Backups\" & Now.ToString("yyyyMMdd-HHmmss") & ".manpfcbak", True)
        ShowStatusMessage(Localizer.GetTranslator().Translate("Configuration backed up"))
    End Sub

#End Region

#Region "Read-only mode"

    ''' <summary>In read-only mode the settings can be seen but not changed or saved.</summary>
    Private Sub SetReadOnly(ByVal locked As Boolean)
        mnuOptionsReadOnly.Checked = locked
        tsMainUnlock.Image = If(locked, _images.LockDeleteImage, _images.LockOpenImage)
        For Each editable As Control In New Control() {pnlCommunication, tcScan, pnlTroubleshooting}
            editable.Enabled = Not locked
        Next
        pcScan.SetButtonsEnabled(Not locked)
        tsMainSave.Enabled = Not locked
        mnuFileSave.Enabled = Not locked
        mnuFileConfiguration.Enabled = Not locked
        mnuToolsReactivateDCA.Enabled = Not locked
    End Sub

    Private Sub EnableReadOnlyPass(ByVal locked As Boolean)
        SetReadOnly(locked)
    End Sub

#End Region

#Region "Scan list"

    ''' <summary>
    ''' The entry the selected mode describes: a range, an address, a hostname (resolved in the
    ''' background and added when done) or the range of the selected network device. An entry
    ''' left empty is not added.
    ''' </summary>
    Private Function CreateIPRangeOrHostname(ByVal exclude As Boolean) As DeviceInfo
        Dim text As String = ""
        Select Case True
            Case rdoNetworkIPRange.Checked
                text = txtNetworkFirstIP.Text.Trim & "-" & txtNetworkSecondIP.Text.Trim
            Case rdoNetworkIPAddress.Checked
                text = txtNetworkIPAddress.Text.Trim
            Case rdoNetworkHostname.Checked
                text = txtNetworkHostname.Text.Trim
            Case rdoNetworkDefault.Checked
                text = DefaultRangeOf(cboNetworkDevice.SelectedIndex, CStr(cboNetworkDevice.SelectedItem))
        End Select
        Dim entry As DeviceInfo = DeviceInfo.Parse(If(exclude, "(" & text & ")", text))
        If entry.Kind = DeviceInfo.AddressRuleKind.Range AndAlso Not rdoNetworkHostname.Checked Then Return entry
        If entry.Kind = DeviceInfo.AddressRuleKind.Single AndAlso Net.IPAddress.TryParse(entry.Value, Nothing) Then Return entry
        If rdoNetworkHostname.Checked AndAlso text <> "" Then
            bNetworkAdd.Enabled = False
            bNetworkExclude.Enabled = False
            Dim resolver As New System.ComponentModel.BackgroundWorker
            AddHandler resolver.DoWork, AddressOf ResolveHostnameWork
            AddHandler resolver.RunWorkerCompleted, AddressOf OnHostnameResolved
            resolver.RunWorkerAsync(entry)
        End If
        Return New DeviceInfo With {.Value = ""}
    End Function

    ''' <summary>a.b.c.1-a.b.c.254 around the device's address; index 0 is this machine's own network.</summary>
    Private Function DefaultRangeOf(ByVal index As Integer, ByVal device As String) As String
        Try
            If index <= 0 Then Return EndpointDiscovery.GetAllEndpoints()(0)
            Dim address As Net.IPAddress = Net.Dns.GetHostAddresses(device).First(Function(a) a.AddressFamily = Net.Sockets.AddressFamily.InterNetwork)
            Dim prefix As String = String.Join(".", address.ToString().Split("."c), 0, 3) & "."
            Return prefix & "1-" & prefix & "254"
        Catch
            Return ""
        End Try
    End Function

    Private Sub EnDisCommunityStringControls()
        Dim hasStrings As Boolean = lstAdvancedCommunityStrings.Items.Count > 0
        bAdvancedUp.Enabled = hasStrings
        bAdvancedDown.Enabled = hasStrings
        ToggleCommStringRemoveButton()
        pnlAdvancedCommunityWarn.Visible = Not lstAdvancedCommunityStrings.Items.Contains("public")
    End Sub

    Private Sub ToggleCommStringRemoveButton()
        bAdvancedRemove.Enabled = lstAdvancedCommunityStrings.Items.Count > 0
    End Sub

#End Region

#Region "Log viewer"

    ''' <summary>The log file's text, or a note that there is no log for that day.</summary>
    Private Function ReadLogFile(ByVal path As String) As String
        If Not IO.File.Exists(path) Then Return Localizer.GetTranslator().Translate("There is no log file {0}.", IO.Path.GetFileName(path.Replace("\"c, "/"c)))
        Return ReadFileText(path)
    End Function

    ''' <summary>Reads a file that the program may still be writing.</summary>
    Private Function ReadFileText(ByVal path As String) As String
        Using reader As New IO.StreamReader(New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

#End Region

    ''' <summary>The wait cursor shows until the start has finished.</summary>
    Private Sub SetLoadingFormComplete(ByVal complete As Boolean)
        UseWaitCursor = Not complete
    End Sub

End Class
