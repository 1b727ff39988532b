' Runs the connection test and edits the scan list for the main form. A test click passes through
' RefreshCommunicationStatus, which first saves or reverts pending settings changes. It then
' starts a reused BackgroundWorker. The worker's DoWork handler uploads pending files off the UI
' thread and reduces all per-service results to one TransferResult. It carries that result back in
' the same CommunicationWorkArgs object. The completion handler then sets the status icons and,
' unless NoSave is set, explains the outcome in dialogs. The scan-list handlers add, exclude,
' remove, clear, import or resolve entries in lstNetworkIPRanges, and most of them call
' SyncEnabledRanges after changing the list.
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms
Imports System.Threading
Imports Microsoft.Win32
Imports DalmeBex.Common.Net
Imports System.ComponentModel
Imports DalmeBex.DCA
Imports DalmeBex.DCA.GUI

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' If anything in this check throws, the exception is passed to the caller, which tells the
    ''' user and does not start the communication test.
    ''' </summary>
    Private Sub CheckForUnsavedSettings()
        Try
            ValidateAllComponentsForEnable(False)
            Dim lang As Localizer = Localizer.GetTranslator
            'Will only do the save check if the form is not initializing, so that test does not run without the rest of the form loaded
            If Not _isLoading Then
                'Will check if save is required, and if so, prompt with save dialog
                If DCASettings.ChangesMade Then
                    _log.WriteToTraceLog("Performing save check.")
                    Dim savePrompt As MessageDialog = SettingsPrompts.BuildSaveChangesPrompt(_images)
                    Dim g As DialogResult = savePrompt.ShowDialog
                    ' Only an explicit Confirmed response saves; any other response, including
                    ' closing the dialog, throws away the edits by re-reading the settings file.
                    If savePrompt.Response = MessageDialog.ConfirmResult.Confirmed Then
                        'Saves settings if requested by user, then proceeds through test
                        ValidateAllComponentsForEnable(True)
                        ' Saving happens before the worker starts, so the test reads the values
                        ' just confirmed from DCASettings rather than the old ones.
                        ServiceRestarter.PushConfig()
                    Else
                        'Reads in old settings as user doesn't want to save
                        DCASettings.GetInstance.ReadSettings(AppPaths.GetDataDirectory() & "\DCAService.ini")
                        ' After the INI is re-read, both form views are reloaded so the controls
                        ' show the restored values and no longer the discarded edits.
                        Me.LoadAdvancedSettings()
                        Me.LoadProfileIntoForm()
                    End If
                End If
            End If
            Return
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' nosave is not used here; it travels in the worker arguments and decides whether the
    ''' completion handler shows result dialogs.
    ''' </summary>
    Private Sub RefreshCommunicationStatus(ByVal nosave As Boolean)
        Try
            ' If the save check throws, its message is shown and the method returns before the
            ' worker is started, so no test runs.
            CheckForUnsavedSettings()
        Catch ex As Exception
            Dim lang As Localizer = Localizer.GetTranslator
            Dim r As MessageDialog = New MessageDialog(_images.CrossImage, lang.TranslateText("Test Communication Failed"), _images.CrossLargeImage, ex.Message, MessageDialog.DialogButtons.OkOnly2)
            Dim g As DialogResult = r.ShowDialog
            Return
        End Try
        StartCommunicationWorker(nosave)
    End Sub

    ''' <summary>
    ''' Test Communication Thread (Background Worker)
    ''' </summary>
    Private Sub StartCommunicationWorker(ByVal nosave As Boolean)
        'Try to start the background worker
        If _backgroundWorker Is Nothing Then
            ' The worker is created on first use and then reused; handlers are attached only here,
            ' so repeated tests do not attach them twice and fire each handler more than once.
            _backgroundWorker = New System.ComponentModel.BackgroundWorker
            AddHandler _backgroundWorker.DoWork, AddressOf TransmitTestData
            AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf OnCommunicationTestCompleted
        End If
        ' A click while a test is still running does nothing; tests are not queued.
        If Not _backgroundWorker.IsBusy Then
            If Not _backgroundWorker.CancellationPending Then
                'Start the communication test
                pbCommunicationStatus.Image = _images.HelpImage
                ' The help icon set just above marks a test in progress until the completion
                ' handler replaces it with a tick or an exclamation.
                Dim commBuildArgument As CommunicationWorkArgs = New CommunicationWorkArgs
                commBuildArgument.NoSave = nosave
                ' An empty URL means the label is cleared if ConnectionTester throws before the
                ' URL is copied across.
                commBuildArgument.CommunicationURL = "" 'initialize this to empty string
                _backgroundWorker.RunWorkerAsync(commBuildArgument)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread, so it touches no controls; everything the UI needs goes back
    ''' through the args object placed in e.Result.
    ''' </summary>
    Private Sub TransmitTestData(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim args As CommunicationWorkArgs = CType(e.Argument, CommunicationWorkArgs)
        Dim settings As DCASettings = DCASettings.GetInstance
        ' Denied with no message is the default outcome when the dictionary is empty or when no
        ' entry passes the filter in the loop.
        Dim sE As New ServiceRestarter.TransferResult(DalmeBex.Common.DCAResponse.TransferResultStatus.Denied)
        Try
            Dim pf As ConnectionTester = _
                New ConnectionTester(settings.WebServiceURL, settings.WebServiceDiscoveryTimeout, settings.ProxySettings)
            ' The URL is recorded before uploading, so the label shows it even when the upload
            ' later throws.
            args.CommunicationURL = pf.WebServiceURL
            Dim services As ServiceRestarter = New ServiceRestarter(settings)
            Dim servList As Dictionary(Of String, ServiceRestarter.TransferResult) _
                = services.UploadPendingFiles(True)
            ' Results whose Message is empty are skipped unless they report a transfer, so the
            ' last service in enumeration order with a non-empty message or a transfer decides
            ' the outcome.
            For Each kvp As KeyValuePair(Of String, ServiceRestarter.TransferResult) In servList
                Dim curServiceResult = kvp.Value
                If curServiceResult IsNot Nothing Then
                    'There was a TransferResult
                    If Not String.IsNullOrEmpty(curServiceResult.Message) OrElse curServiceResult.Status = DalmeBex.Common.DCAResponse.TransferResultStatus.Transfered Then
                        ' Each qualifying entry overwrites the earlier one. For example, entries A
                        ' (Transfered, empty message) then B (Denied, "timeout") in that
                        ' enumeration order end as Denied "timeout", so the test reports failure
                        ' even though A transferred.
                        sE = New ServiceRestarter.TransferResult(curServiceResult.Status, curServiceResult.Message)
                    End If
                End If
            Next
        Catch xcp As Exception
            ' Any exception from the tester or the upload becomes Denied with a prefixed message,
            ' so the completion handler always receives a result.
            sE = New ServiceRestarter.TransferResult(DalmeBex.Common.DCAResponse.TransferResultStatus.Denied, String.Format("Transmission error: {0}", xcp.Message))
        End Try
        args.Result = sE
        e.Result = args
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after the worker ends, so it may update controls and show dialogs.
    ''' </summary>
    Private Sub OnCommunicationTestCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim settings As DCASettings = DCASettings.GetInstance
        Dim lang As Localizer = Localizer.GetTranslator
        Dim args As CommunicationWorkArgs = CType(e.Result, CommunicationWorkArgs)
        Dim sE As ServiceRestarter.TransferResult = args.Result
        Dim nosave As Boolean = args.NoSave

        lblCommunicationUsingURL.Text = args.CommunicationURL

        Dim img1 As Image = Nothing
        Dim img2 As Image = Nothing
        Dim imgServ As Image = Nothing
        ' Only Transfered counts as success; every other status takes the exclamation branch. The
        ' icons are set at the end in both branches, whatever nosave is.
        If sE.Status = DalmeBex.Common.DCAResponse.TransferResultStatus.Transfered Then
            img1 = _images.TickImage
            img2 = _images.TickLargeImage
            imgServ = _images.TickImage
            If nosave = False Then
                pbCommunicationStatus.Image = _images.TickImage
                Dim r As MessageDialog
                r = New MessageDialog(img1, lang.TranslateText("Test Communication Success"), img2, lang.TranslateText(sE.Message), MessageDialog.DialogButtons.OkOnly2)
                Dim g As DialogResult = r.ShowDialog
            End If
        Else
            img1 = _images.ExclamationImage
            img2 = _images.ExclamationLargeImage
            imgServ = _images.ExclamationImage
            If nosave = False Then
                ' A not-activated agent gets activation instructions in place of any network
                ' diagnosis, and the external page is not fetched.
                If DCASettings.GetInstance.DCAActivationState = DCASettings.ActivationState.notactivated Then
                    Dim r As MessageDialog
                    r = New MessageDialog(_images.ExclamationImage, lang.TranslateText("{0} not activated", DCABranding.GetInstance.DCAName), _images.ExclamationLargeImage, lang.TranslateText("Your {0} has not been activated. Please activate it by clicking ""Tools"", then ""Reactivate DCA"" to enable full functionality.", DCABranding.GetInstance.DCAName), MessageDialog.DialogButtons.OkOnly2)
                    Dim g As DialogResult = r.ShowDialog
                Else
                    Dim wgResult As PageFetcher.FetchResult
                    ' Fetching an outside page through the same proxy separates a general
                    ' connectivity problem from a problem with the service itself.
                    wgResult = PageFetcher.FetchPage("http://networktest.example/", settings.ProxySettings)
                    ' Code 0 shows the service's own message, -1 asks the user to check the
                    ' internet connection, and any other code is shown with its message.
                    If wgResult.Code = 0 Then 'No WebException Result
                        Dim r As MessageDialog
                        r = New MessageDialog(img1, lang.TranslateText("Test Communication Failed"), img2, lang.TranslateText(sE.Message), MessageDialog.DialogButtons.OkOnly2)
                        Dim g As DialogResult = r.ShowDialog
                    ElseIf wgResult.Code = -1 Then
                        Dim r As MessageDialog
                        r = New MessageDialog(img1, lang.TranslateText("Test Communication Failed"), img2, lang.TranslateText("Please ensure you are connected to the internet."), MessageDialog.DialogButtons.OkOnly2)
                        Dim g As DialogResult = r.ShowDialog
                    Else
                        ' The description is appended on a new line only when it is non-empty. For
                        ' example, Code 500 with Message "Server Error" and no description shows
                        ' "500: Server Error".
                        If wgResult.Description = "" Then
                            Dim r As MessageDialog
                            r = New MessageDialog(img1, lang.TranslateText("Test Communication Failed"), img2, wgResult.Code & ": " & wgResult.Message, MessageDialog.DialogButtons.OkOnly2)
                            Dim g As DialogResult = r.ShowDialog
                        Else
                            Dim r As MessageDialog
                            r = New MessageDialog(img1, lang.TranslateText("Test Communication Failed"), img2, wgResult.Code & ": " & wgResult.Message & vbNewLine & wgResult.Description, MessageDialog.DialogButtons.OkOnly2)
                            Dim g As DialogResult = r.ShowDialog
                        End If
                    End If
                End If
            End If
        End If
        ' These assignments replace the in-progress help icon on both the tick and the exclamation
        ' paths.
        pbCommunicationStatus.Image = img1
        pbStatusServerComm.Image = imgServ
        lang = Nothing
    End Sub

    ''' <summary>
    ''' _isLoading is passed as nosave. While it is True, the save check is skipped and the test
    ''' runs without dialogs, updating only the icons.
    ''' </summary>
    Private Sub OnRefreshCommunicationClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCommunicationTest.Click
        'Make a thread before call to avoid lock up of the GUI
        RefreshCommunicationStatus(_isLoading)
    End Sub

    ''' <summary>
    ''' Both boxes are cleared on every change, including when this radio is unchecked, so text
    ''' typed for one entry mode is never carried into another.
    ''' </summary>
    Private Sub OnIPRangeRadioChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoNetworkIPRange.CheckedChanged
        txtNetworkFirstIP.Text = ""
        txtNetworkSecondIP.Text = ""
        txtNetworkFirstIP.Enabled = rdoNetworkIPRange.Checked
        txtNetworkSecondIP.Enabled = rdoNetworkIPRange.Checked
    End Sub

    Private Sub OnIPAddressRadioChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoNetworkIPAddress.CheckedChanged
        txtNetworkIPAddress.Text = ""
        txtNetworkIPAddress.Enabled = rdoNetworkIPAddress.Checked
    End Sub

    Private Sub OnHostnameRadioChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoNetworkHostname.CheckedChanged
        txtNetworkHostname.Text = ""
        txtNetworkHostname.Enabled = rdoNetworkHostname.Checked
    End Sub

    ''' <summary>
    ''' Only acts when an item is selected; an empty selection (-1) does nothing.
    ''' </summary>
    Private Sub OnRemoveNetworkItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bNetworkRemoveIP.Click
        With lstNetworkIPRanges
            If .SelectedIndex > -1 Then
                Dim Index As Integer = .SelectedIndex
                .Items.RemoveAt(.SelectedIndex)
                ' The selection moves to the previous item, or stays at 0. For example, removing
                ' index 2 of 3 selects 1, and removing index 0 selects the new index 0. When the
                ' list becomes empty, SelectedIndex is assigned its own current value.
                .SelectedIndex = IIf(.Items.Count > 0, IIf(Index - 1 = -1, 0, Index - 1), .SelectedIndex)
                ShowStatusMessage(Localizer.GetTranslator.TranslateText("Removed"))
                ' The enabled ranges are re-synced after each removal so they match the list.
                SyncEnabledRanges()
            End If
        End With
    End Sub

    Private Sub OnClearScanListClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bNetworkClear.Click
        Dim lang As Localizer = Localizer.GetTranslator
        'Prompts user to see if they want to clear scan list
        Dim sD As New MessageDialog(_images.HelpImage, lang.TranslateText("Clear Scan List?"), _images.HelpLargeImage, lang.TranslateText("Are you sure you wish to clear your Scan List?"), MessageDialog.DialogButtons.YesNo)
        Dim g As DialogResult = sD.ShowDialog
        'If user confirms, will clear list and return settings back to default
        If sD.Response = MessageDialog.ConfirmResult.Confirmed Then
            lstNetworkIPRanges.Items.Clear()
            ' The scan period goes back to 0 along with the emptied list.
            networkTransmissionControl.ScanPeriod = 0
        End If
        lang = Nothing
    End Sub

    Private Sub OnAddNetworkItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bNetworkAdd.Click
        ' False builds an include entry; the exclude button passes True, and AddNetworkItem tells
        ' the two apart with IsParenthesized.
        AddNetworkItem(CreateIPRangeOrHostname(False))
    End Sub

    Private Sub AddNetworkItem(ByVal IPRangeOrHostnameToAdd As DeviceInfo)
        Try
            Dim newIPRangeOrHostname As DeviceInfo = IPRangeOrHostnameToAdd
            ' An entry with an empty value is ignored with no message.
            If Not String.IsNullOrEmpty(IPRangeOrHostnameToAdd.Value) Then
                ' Duplicates are detected with the list's Contains on DeviceInfo. An existing
                ' match is selected rather than added a second time.
                If Not lstNetworkIPRanges.Items.Contains(IPRangeOrHostnameToAdd) Then
                    Dim index As Integer = lstNetworkIPRanges.Items.Add(IPRangeOrHostnameToAdd)
                    ShowStatusMessage(IIf(newIPRangeOrHostname.IsParenthesized, Localizer.GetTranslator.TranslateText("Exclude Successful"), Localizer.GetTranslator.TranslateText("Add Successful")))
                    'Focus on new txt box
                    ClearNetworkFields()
                    Dim success As Boolean
                    ' Select Case True picks the first checked radio, so focus returns to the
                    ' input box of the current entry mode, ready for the next entry.
                    Select Case True
                        Case rdoNetworkHostname.Checked
                            success = txtNetworkHostname.Focus()
                        Case rdoNetworkIPAddress.Checked
                            success = txtNetworkIPAddress.Focus()
                        Case rdoNetworkIPRange.Checked
                            success = txtNetworkFirstIP.Focus()
                    End Select
                    'Update Validation
                    SyncEnabledRanges()
                Else
                    lstNetworkIPRanges.SelectedItem = IPRangeOrHostnameToAdd
                End If
            End If
            newIPRangeOrHostname = Nothing
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. resolveResult becomes True only when DNS returns at least one
    ''' address and the first one parses as an IP address.
    ''' </summary>
    Private Sub ResolveHostnameWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim args As HostnameWorkArgs = New HostnameWorkArgs
        If TypeOf e.Argument Is DeviceInfo Then
            args.IPRangeOrHostnameToCheck = CType(e.Argument, DeviceInfo)
        Else
            ' A non-DeviceInfo argument produces an empty value, which makes OnHostnameResolved
            ' skip adding anything.
            args.IPRangeOrHostnameToCheck.Value = ""
        End If
        Try
            'Try to resolve the hostname
            Dim ipHe As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(args.IPRangeOrHostnameToCheck.Value)
            If ipHe IsNot Nothing Then
                ' An empty address list makes this index throw; the Catch turns that into an
                ' unresolved result.
                Dim ipResult As String = ipHe.AddressList(0).ToString
                Dim parsedAddress As System.Net.IPAddress = Nothing
                args.resolveResult = System.Net.IPAddress.TryParse(ipResult, parsedAddress)
            End If
        Catch
            ' Every lookup failure, such as an unknown host, is reported as unresolved rather than
            ' raised to the completion handler.
            args.resolveResult = False
        End Try

        e.Result = args
    End Sub

    Private Sub OnHostnameResolved(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim args As HostnameWorkArgs
        Dim lang As Localizer = Localizer.GetTranslator
        tsMainMsg.Text = ""
        Try
            ' If the worker threw, reading e.Result throws here and the Catch skips the add, yet
            ' the buttons below are still re-enabled.
            args = e.Result
            If Not String.IsNullOrEmpty(args.IPRangeOrHostnameToCheck.Value) Then
                'Check args
                If Not args.resolveResult Then
                    ' The warning is informational only; the hostname is added below whether or
                    ' not it resolved.
                    Dim prompt As MessageDialog = New MessageDialog(_images.HelpImage, lang.TranslateText("Unable to resolve this hostname"), _images.HelpLargeImage, lang.TranslateText("The {0} was unable to resolve this hostname to an IP address. Scanning will not be affected by using this hostname, but you may encounter erroneous data, from this hostname only, as a result.", DCABranding.GetInstance.DCAName), MessageDialog.DialogButtons.OkOnly2)
                    Dim g As DialogResult = prompt.ShowDialog
                End If
                AddNetworkItem(args.IPRangeOrHostnameToCheck)
            End If
        Catch ex As Exception

        End Try
        ' Both buttons are re-enabled whatever the outcome, so the user can add again after a
        ' failed resolution.
        bNetworkAdd.Enabled = True
        bNetworkExclude.Enabled = True
    End Sub

    Private Sub OnExcludeNetworkItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bNetworkExclude.Click
        AddNetworkItem(CreateIPRangeOrHostname(True))
    End Sub

    Private Sub OnImportScanListClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bNetworkImportList.Click
        Dim lang As Localizer = Localizer.GetTranslator
        Try
            With lstNetworkIPRanges
                'Setup Open File Dialog
                Dim openFD As OpenFileDialog = New OpenFileDialog
                openFD.InitialDirectory = AppPaths.GetDataDirectory()
                openFD.Filter = "Text Files (*.txt)|*.txt"
                openFD.FileName = "Scan List.txt"
                openFD.DefaultExt = ".txt"
                openFD.Title = "Import Scan List"

                'Open the filedialog and ...
                If openFD.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
                    If openFD.FileName <> "" Then
                        ' ReadRules splits the file into parsed rules and RawLines, which the
                        ' dialog below reports as invalid items.
                        Dim scanList As RuleFileParser.ReadResult = RuleFileParser.ReadRules(openFD.FileName)
                        'Add each item to the Scan List one by one.
                        Dim iprangeOrHostname As DeviceInfo
                        For Each iprangeOrHostname In scanList.Rules
                            ' Imported rules go straight into the list with no duplicate or
                            ' empty-value check, unlike AddNetworkItem.
                            Dim index As Integer = .Items.Add(iprangeOrHostname)
                        Next

                        'Alert the user of any unaddable items
                        If Not scanList.RawLines Is Nothing Then
                            If scanList.RawLines.Count > 0 Then
                                Dim invalidItems As String = ""

                                invalidItems = vbNewLine
                                For Each item As String In scanList.RawLines
                                    invalidItems &= item & vbNewLine
                                Next
                                ' In the translated text, {0} receives the list of invalid lines
                                ' and {1} receives the branded product name.
                                Dim r As MessageDialog = New MessageDialog(_images.ExclamationImage, lang.TranslateText("Invalid Scan Items"), _images.ExclamationLargeImage, _
                                        lang.TranslateText("The {1} has detected invalid items in your scan list. Valid items were inserted normally. Invalid items include: Hostnames that end with ""."" or ""-"", incomplete IP Addresses, and IP ranges where the first IP is larger than the second IP (""10.11.0.1-10.0.0.1""). Below is a list of the invalid items. {0}", vbNewLine & invalidItems, DCABranding.GetInstance.DCAName), _
                                        MessageDialog.DialogButtons.OkOnly2)
                                Dim g As DialogResult = r.ShowDialog
                            End If
                        End If

                    End If
                End If
            End With
            ' The ranges are re-synced once after the whole import rather than after each item.
            SyncEnabledRanges()
        Catch
            ' Any exception during the dialog, parsing or insertion ends here. Items already added
            ' before the failure stay in the list.
            Dim r As MessageDialog = New MessageDialog(_images.CrossImage, lang.TranslateText("Import failed"), _images.CrossLargeImage, _
                        lang.TranslateText("Could not import list of IP ranges. Import failed."), _
                        MessageDialog.DialogButtons.OkOnly2)
            Dim g As DialogResult = r.ShowDialog
        End Try
    End Sub

End Class
