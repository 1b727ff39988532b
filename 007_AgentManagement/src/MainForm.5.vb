' Fills the main form's settings views with text and values. ApplyTexts attaches localized hover
' help to controls on the status, communication, network scan, advanced and troubleshooting tabs.
' PopulateStatusTree rebuilds a tree that summarizes the general settings and each profile.
' LoadSettings copies the communication settings into their editing controls. All three read the
' shared DCASettings or Translator objects obtained through GetInstance and GetTranslator. Every
' tooltip goes through SetToolTip, which creates one shared ToolTip on first use and records each
' control's text in _toolTipTexts, so ApplyTexts has to reset that dictionary before it adds
' anything.
Imports DalmeBex.DCA.ScanEngine.Local
Imports System.DirectoryServices.ActiveDirectory

Partial Public Class MainForm
    Inherits Form

#Region " PFE Updates "

#Region " Settings Load "

    ''' <summary>
    ''' Sets localized tooltips
    ''' </summary>
    Private Sub ApplyTexts()
        ' One translator serves every string below, and each English sentence is passed in as the
        ' lookup text.
        Dim lang As Translator = Translator.GetTranslator()

        ' Remove old tooltips
        _toolTipTexts = New Dictionary(Of Control, String)()
        ' Together with the new dictionary created just above, clearing the existing ToolTip lets
        ' ApplyTexts run again without Dictionary.Add throwing for a control that was already
        ' recorded. Within one pass, each control may still be given text only once.
        If _toolTip IsNot Nothing Then
            _toolTip.RemoveAll()
        End If

        ' The branding's DCAName fills the {0} placeholders in the sentences below, so the product
        ' name shown in tooltips comes from branding rather than from the translated text.
        Dim branding As DalmeBex.DCA.GUI.DCABranding = DalmeBex.DCA.GUI.DCABranding.GetInstance()

#Region " Status Tab "

        SetToolTip(bDCAStatus, lang.Translate("Click to view service control options"))
        SetToolTip(tvStatusSummary, lang.Translate("Gives a summary of the currently running {0}, and all profiles associated with it", branding.DCAName))
        SetToolTip(gbStatusServer, lang.Translate("Provides general information about the communication status between the {0} and your server, and the transmission of files between the {0} and your server.", branding.DCAName))

#End Region

#Region " Communication Tab "

#Region " Main Tab "

        SetToolTip(pxyMain, lang.Translate("Change these settings to specify proxy information used to communicate with your server"))

        ' The caption label, the unit label and the numeric box are grouped so that hovering over
        ' any of the three shows the same help.
        Dim collection As ICollection = New List(Of Control)(New Control() {lblCommunicationWSTimeout, lblCommunicationWSSeconds, nudCommunicationWSTimeout})
        SetToolTipsForCollection(collection, lang.Translate("The timeout setting for communication between the server and the {0}", _
                                                            branding.DCAName))


        SetToolTip(chkCommunicationSemaphore, lang.Translate("Check this box to enable automatic updates to your {0}. Checking this is strongly recommended.", _
                                                             branding.DCAName))

        ' A ControlCollection lists only the group box's direct children, so controls nested
        ' inside a child container of gbCommunicationMethod get no tooltip from this call.
        collection = gbCommunicationMethod.Controls
        SetToolTipsForCollection(collection, lang.Translate("Changes the method of communication with the server. You can specify the port and protocol here (HTTP or HTTPS) and test your communication settings"))

#End Region

#End Region

#Region " Network Scan Tab "

        SetToolTip(pcScan, lang.Translate("Used to change the current scan profile that the {0} is using. This will allow the {0} to use different settings while scanning, as well as perform multiple scans one after the other", _
                                          branding.DCAName))

#Region " Network Range Group "

        SetToolTip(lstNetworkIPRanges, lang.Translate("The list of IP Ranges, single IPs and hostnames that the {0} will scan.", _
                                                      branding.DCAName))
        SetToolTip(rdoNetworkDefault, lang.Translate("Add the default IP Range to the scan list, based on the selected network device in the dropdown."))

        ' The two range boxes and the label between them share one text, so the whole range row
        ' explains itself wherever the cursor lands.
        collection = New List(Of Control)(New Control() {txtNetworkFirstIP, txtNetworkSecondIP, ToLabel})
        SetToolTipsForCollection(collection, lang.Translate("Enter an IP Range to add to the scan list"))

        SetToolTip(txtNetworkIPAddress, lang.Translate("Enter a single IP to add to the scan list"))
        SetToolTip(txtNetworkHostname, lang.Translate("Enter a hostname (for example ""Office-Printer"")) to the list"))

        SetToolTip(bNetworkAdd, lang.Translate("Add the specified item from the scan"))
        SetToolTip(bNetworkExclude, lang.Translate("Exclude the specified item from the scan"))
        SetToolTip(bNetworkRemoveIP, lang.Translate("Remove the selected item from the scan list"))

        SetToolTip(bNetworkImportList, lang.Translate("Import a list of IP Ranges to scan"))
        SetToolTip(bNetworkExportList, lang.Translate("Export the current IP scan list"))

        SetToolTip(bNetworkClear, lang.Translate("Clear the scan list"))

        SetToolTip(chkNetworkBroadcast, lang.Translate("Enable scanning of the specified broadcast address, which sends requests to all IPs on the network that the broadcast address belongs to"))

#End Region

#Region " Server Advanced Group "

        SetToolTip(chkNetworkRapidScan, lang.Translate("Enable rapid scan"))

        SetToolTip(chkNetworkNetworkScan, lang.Translate("Check this box to make the {0} perform scan of your network devices. This is checked by default", _
                                                         branding.DCAName))
        SetToolTip(chkNetworkLocalScan, lang.Translate("Check this box to make the {0} perform a local scan using installed Local Agents.", _
                                                       branding.DCAName))
#End Region

#End Region

#Region " Advanced Tab "

#Region " Advanced Group "

        SetToolTip(txtAdvancedCommunityString, lang.Translate("An SNMP community string to add to the list"))

        SetToolTip(bAdvancedAdd, lang.Translate("Add a community string to the list"))
        SetToolTip(bAdvancedRemove, lang.Translate("Remove the selected string from the list"))

        SetToolTip(bAdvancedUp, lang.Translate("Move the selected community string up a position"))
        SetToolTip(bAdvancedDown, lang.Translate("Move the selected community string down a position"))


        ' The text is attached to the panel that holds the focus options, so it only appears where
        ' the panel itself is under the cursor and not over a child control that has no tooltip of
        ' its own.
        SetToolTip(pnlAdvancedFocusOptions, lang.Translate("Specify the frequency that the {0} scans all ranges in the specified IP List", _
                                                           branding.DCAName))

        SetToolTip(chkAdvancedFocusScan, lang.Translate("Focus scan will scan only devices that have been discovered on the previous Full scan which occurs on a defined frequency."))
        SetToolTip(chkAdvancedPhoneMask, lang.Translate("Check this box to force the {0} to mask phone numbers that are scanned from devices", _
                                                        branding.DCAName))
        SetToolTip(chkAdvancedHostMask, lang.Translate("Check this box hide {0} Host PC info in the transmission file (IP Address, Subnet, MAC Address, etc).", _
                                                       branding.DCAName))
        SetToolTip(chkAdvancedMsgSvr, lang.Translate("Uncheck this to disable feedback updates displayed on the Status tab. (WARNING: only disable when neccessary)"))
        SetToolTip(chkAdvancedEnableSNMPTrap, lang.Translate("This will listen for SNMP Traps sent from devices that are setup to target the {0} Host.", _
                                                             branding.DCAName))
        SetToolTip(chkAdvancedMaskIP, lang.Translate("This will mask device IP addresses in the {0} transmission file.", _
                                                     branding.DCAName))
#End Region

#Region " Push Install Configuration Groupbox "

        SetToolTip(chkAdvancedEnablePush, lang.Translate("Check this box to enable a periodic push install of the Local Agent using the specified credentials"))
        SetToolTip(lblAdvancedCredentials, lang.Translate("The domain and username that the push installer will use when attempting to push Local Agents"))
        SetToolTip(drcLocalRepeat, lang.Translate("This time measurement that the {0} will use when pushing Local Agents to target machines", _
                                                  branding.DCAName))

        SetToolTip(bAdvancedCredChange, lang.Translate("Change the administrator credentials that will be used to perform a push install"))

#End Region

#End Region

#Region " Troubleshooting Tab "

        ' The value label and its title label are paired in this group and in the next two, so
        ' each count and its caption show the same explanation.
        collection = New List(Of Control)(New Control() {lblTroubleshootingFilesInQueue, lblTroubleshootingFilesInQueueTitle})
        SetToolTipsForCollection(collection, lang.Translate("The number of files that have not been sent to the PFE server for processing. If there is a large number of files here, troubleshooting steps may be necessary."))

        collection = New List(Of Control)(New Control() {lblTroubleshootingFilesInArchive, lblTroubleshootingFilesInArchiveTitle})
        SetToolTipsForCollection(collection, lang.Translate("The number of files that have been sent successfully to the PFE server for processing."))

        collection = New List(Of Control)(New Control() {bTroubleshootingOpenQueue, bTroubleshootingOpenArchiveFolder})
        SetToolTipsForCollection(collection, lang.Translate("This button will open a transmission file for viewing in the file viewer."))

        collection = New List(Of Control)(New Control() {lblTroubleshootingOpenLogDate, dtpTroubleshootingOpenLogDate})
        SetToolTipsForCollection(collection, lang.Translate("Select a date here to open the log file (if there is one present) from that date. The file will automatically open in the file viewer"))
        SetToolTip(bTroubleshootingOpenLogFolder, lang.Translate("This button will open a log file for viewing in the file viewer"))

#End Region

        ' This only drops the local reference; the branding object obtained from GetInstance is
        ' not affected.
        branding = Nothing

    End Sub


    ''' <summary>
    ''' Creates the shared ToolTip on the first call. ShowAlways lets tips appear even when the form
    ''' is not active, and InitialDelay of 1000 makes the pointer rest one second before a tip
    ''' shows. _toolTipTexts must already exist, because Add throws on a duplicate control key, and
    ''' a Nothing dictionary would fail outright.
    ''' </summary>
    Private Sub SetToolTip(ByVal control As Control, ByVal text As String)
        If _toolTip Is Nothing Then
            _toolTip = New ToolTip()

            With _toolTip
                .UseFading = True
                .ShowAlways = True
                .InitialDelay = 1000
            End With
        End If

        _toolTipTexts.Add(control, text)
        _toolTip.SetToolTip(control, text)
    End Sub

    ''' <summary>
    ''' Each element is cast to Control as the loop runs, so the collection must hold only controls;
    ''' any other element type would raise an InvalidCastException partway through, after earlier
    ''' controls had already been given the text.
    ''' </summary>
    Private Sub SetToolTipsForCollection(ByRef controls As ICollection, ByVal text As String)
        For Each control As Control In controls
            SetToolTip(control, text)
        Next
    End Sub

    ''' <summary>
    ''' Load a summary of the current settings and profiles
    ''' </summary>
    Private Sub PopulateStatusTree()
        ' Rebuilds the whole tree on each call, with a General branch for connection and update
        ' settings and a Profiles branch holding one node per stored profile.
        Dim lang As Translator = Translator.GetTranslator()

        Dim instance As DalmeBex.DCA.DCASettings = DalmeBex.DCA.DCASettings.GetInstance()

        ' BeginUpdate holds back repainting while the nodes are cleared and re-added, and
        ' EndUpdate further down repaints once.
        tvStatusSummary.BeginUpdate()
        tvStatusSummary.Nodes.Clear()

        ' The node is added with the key "General", and the With block and the Expand and
        ' EnsureVisible calls at the end find it again by that key.
        Dim GeneralNode As TreeNode = tvStatusSummary.Nodes.Add("General", lang.Translate("General"))
        With tvStatusSummary.Nodes("General").Nodes
            Dim webService As TreeNode = .Add(lang.Translate("Web Service: {0}", instance.WebServiceURL))
            ' The stored timeout is divided by 1000 with floating-point division, so a value of
            ' 30000 shows as 30 and 1500 shows as 1.5.
            Dim webTimeout As TreeNode = .Add(lang.Translate("Web Service Timeout: {0}", instance.WebServiceTimeout / 1000))
            Dim webDiscover As TreeNode = .Add(lang.Translate("Web Service Discovery: {0}", instance.WebServiceDiscoveryTimeout))
            Dim instanceNode As TreeNode = .Add(lang.Translate("Instance ID: {0}", New DalmeBex.DCA.Helpers.DCAInstance().ID))

            ' The Proxy branch appears only when a proxy server is configured. VB string
            ' comparison treats Nothing as equal to String.Empty, so an unset server also skips
            ' it.
            If instance.ProxyServer <> String.Empty Then
                Dim proxyCollection As TreeNode = .Add(lang.Translate("Proxy"))
                With proxyCollection.Nodes
                    Dim proxyAuth As TreeNode = .Add(lang.Translate("Proxy Authentication Type: {0}", instance.ProxyAuthenticationType.ToString()))
                    Dim proxyDomain As TreeNode = proxyCollection.Nodes.Add(lang.Translate("Domain: {0}", instance.ProxyDomain))
                    Dim proxyServer As TreeNode = proxyCollection.Nodes.Add(lang.Translate("Server: {0}", instance.ProxyServer))
                    Dim proxyUser As TreeNode = proxyCollection.Nodes.Add(lang.Translate("Username: {0}", instance.ProxyUser))
                End With
            End If

            Dim intelligent As TreeNode = .Add(lang.Translate("Enable Intelligent Updates: {0}", lang.Translate(instance.EnableSemaphore.ToString())))
            Dim releaseNode As TreeNode = .Add(lang.Translate("Preferred Release Type: {0}", lang.Translate(instance.ReleaseType.ToString())))
        End With

        Dim ProfilesRoot As TreeNode = tvStatusSummary.Nodes.Add("Profiles", lang.Translate("Profiles"))
        With tvStatusSummary.Nodes("Profiles").Nodes
            Dim p As DalmeBex.DCA.DCASettings.Profile

            For Each p In instance.Profiles.Values
                ' Each profile node is keyed by the profile's name, so the current profile can be
                ' looked up by name later in the loop to expand it.
                Dim profile As TreeNode = .Add(p.Name, p.Name)

                Dim scanSettings As TreeNode = profile.Nodes.Add(lang.Translate("Scan Settings"))

                ' Profiles without an IP list or without community strings (see the check further
                ' down) get no branch at all, rather than an empty one.
                If p.MainIPList IsNot Nothing Then
                    Dim scanList As TreeNode = scanSettings.Nodes.Add(lang.Translate("Scan List"))
                    For Each item As String In p.MainIPList

                        Dim scanItem As TreeNode = scanList.Nodes.Add(item)
                    Next
                End If

                ' CInt rounds any fraction to the nearest whole number, with ties going to even,
                ' so an interval of 2.5 minutes would show as 2.
                Dim scanInterval As TreeNode = scanSettings.Nodes.Add(lang.Translate("Scan Interval (minutes): {0}", CInt(p.ScanInterval)))
                Dim performLocal As TreeNode = scanSettings.Nodes.Add(lang.Translate("Perform Local Scan: {0}", lang.Translate(p.PerformLocalScan.ToString())))
                Dim performNetwork As TreeNode = scanSettings.Nodes.Add(lang.Translate("Perform Network Scan: {0}", lang.Translate(p.PerformNetworkScan.ToString())))
                Dim networkTimeout As TreeNode = scanSettings.Nodes.Add(lang.Translate("Network Timeout: {0}", p.SNMPTimeout))
                Dim localTimeout As TreeNode = scanSettings.Nodes.Add(lang.Translate("Local Timeout: {0}", p.LocalAgentTimeout))
                Dim rapidScan As TreeNode = scanSettings.Nodes.Add(lang.Translate("Rapid Scan: {0}", lang.Translate(p.RapidScanEnabled.ToString())))
                Dim snmpRetries As TreeNode = scanSettings.Nodes.Add(lang.Translate("SNMP Retries: {0}", p.SNMPRetries))

                Dim advancedSettings As TreeNode = profile.Nodes.Add(lang.Translate("Advanced Settings"))

                Dim localAgentInfo As TreeNode = advancedSettings.Nodes.Add(lang.Translate("Local Agent Information"))
                Dim performPush As TreeNode = localAgentInfo.Nodes.Add(lang.Translate("Perform Push: {0}", lang.Translate(p.PerformLocalPush.ToString())))

                ' Push start, cycle and credentials appear only when push install is enabled. A
                ' disabled profile shows just the "Perform Push" line.
                If p.PerformLocalPush Then
                    Dim pushStart As TreeNode = localAgentInfo.Nodes.Add(lang.Translate("Push Start: {0}", p.LocalStartDate))
                    ' The stored cycle string is turned into readable text by FormatCycleText,
                    ' which yields an empty string when the cycle cannot be parsed.
                    Dim pushCycle As TreeNode = localAgentInfo.Nodes.Add(lang.Translate("Push Install Cycle: {0}", FormatCycleText(p.LocalCycle)))
                    Dim pushUser As TreeNode = localAgentInfo.Nodes.Add(lang.Translate("Username: {0}", p.LocalUser))
                    Dim pushDomain As TreeNode = localAgentInfo.Nodes.Add(lang.Translate("Domain: {0}", p.LocalDomain))
                End If

                If p.CommunityStrings IsNot Nothing Then
                    Dim communityStrings As TreeNode = advancedSettings.Nodes.Add(lang.Translate("SNMP Community Strings"))

                    For Each str As String In p.CommunityStrings
                        Dim strNode As TreeNode = communityStrings.Nodes.Add(str)
                    Next
                End If

                ' When focus scan is enabled, its unit and interval appear as child nodes of the
                ' focus scan line. When it is disabled, only that single line appears.
                If p.EnableFocusScan Then
                    Dim focusScan As TreeNode = advancedSettings.Nodes.Add(lang.Translate("Focus Scan: {0}", lang.Translate(p.EnableFocusScan.ToString())))
                    Dim focusScanUnit As TreeNode = focusScan.Nodes.Add(lang.Translate("Focus Scan Unit: {0}", lang.Translate(p.FocusScanUnit.ToString())))
                    Dim focusScanInterval As TreeNode = focusScan.Nodes.Add(lang.Translate("Focus Scan Interval: {0}", lang.Translate(p.FocusScanInterval.ToString())))
                Else
                    Dim focusScan As TreeNode = advancedSettings.Nodes.Add(lang.Translate("Focus Scan: {0}", lang.Translate(p.EnableFocusScan)))
                End If

                Dim maskIPNode As TreeNode = advancedSettings.Nodes.Add(lang.Translate("Mask IPs: {0}", p.MaskIPs))
                Dim maskPhone As TreeNode = advancedSettings.Nodes.Add(lang.Translate("Mask Phone Number: {0}", p.MaskPhoneNumber))

                ' Only the profile whose name matches the shared CurrentProfile is expanded, so
                ' the active profile's details are open while the others stay collapsed.
                If p.Name = DalmeBex.DCA.DCASettings.CurrentProfile Then
                    tvStatusSummary.Nodes("Profiles").Nodes(p.Name).Expand()
                End If
            Next
        End With

        ' The two root nodes are expanded after all children exist, so both branches open with
        ' their contents in place.
        tvStatusSummary.Nodes("Profiles").Expand()
        tvStatusSummary.Nodes("General").Expand()

        tvStatusSummary.EndUpdate()
        ' EnsureVisible runs after EndUpdate so that scrolling to the General node acts on the
        ' finished, repainted tree.
        tvStatusSummary.Nodes("General").EnsureVisible()

    End Sub

    ''' <summary>
    ''' Sets the localized presentation of the current push installation setting
    ''' </summary>
    ''' <param name="configSetting">The push installer cycle period</param>
    ''' <returns>A localized string representing the cycle period</returns>
    Private Function FormatCycleText(ByVal configSetting As String) As String
        ' The stored text is parsed with a Nothing second argument and False as the third. A
        ' Nothing result is treated as unparseable.
        Dim currentCycle As CycleSchedule = CycleSchedule.Parse(configSetting, Nothing, False)

        If currentCycle IsNot Nothing Then
            ' Format(True) produces the text shown in the "Push Install Cycle" node of the status
            ' tree.
            Return currentCycle.Format(True)
        End If

        Return String.Empty
    End Function

#Region " Communication Options "


    ''' <summary>
    ''' Load communication options
    ''' </summary>
    Private Sub LoadSettings()
        ' Copies settings from the shared instance into the communication tab controls.
        Dim settings As DalmeBex.DCA.DCASettings = DalmeBex.DCA.DCASettings.GetInstance()

        With settings
            txtCommunicationServer.Text = .WebServiceURL

            ' The stored timeout is divided by 1000 before display, so 45000 shows as 45 in the
            ' numeric box. NumericUpDown.Value throws ArgumentOutOfRangeException when the result
            ' falls outside the box's Minimum to Maximum range.
            nudCommunicationWSTimeout.Value = CDec(.WebServiceTimeout / 1000)
            ' Unlike the web service timeout above, the discovery timeout is placed in its box
            ' unscaled.
            nudCommunicationWSDiscoveryTimeout.Value = CDec(.WebServiceDiscoveryTimeout)


            ' The check box mirrors EnableSemaphore, which the status tree also reports as "Enable
            ' Intelligent Updates".
            chkCommunicationSemaphore.Checked = .EnableSemaphore

            'load proxy settings
            pxyMain.LoadSettings(settings)

        End With
    End Sub

#End Region

#End Region

#End Region

End Class
