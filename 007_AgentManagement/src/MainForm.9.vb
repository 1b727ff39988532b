' Handles a main form's network, advanced and troubleshooting controls: exporting the scan list,
' keeping the scan-mode and thread-count settings consistent, managing push-install credentials
' and SNMP community strings, and opening log, archive and queue files in a viewer. File opening
' follows one path. A folder button makes sure its folder exists, PickFile returns the chosen
' FileInfo or Nothing, and LoadSelectedFile reads .pfd files through ReadTransmissionFile as XML
' and all other files through ReadLogFile as plain text. The shared _followLogDate field records
' whether the viewer follows the log date picker. Community-string edits end by calling
' EnDisCommunityStringControls, so the controls that depend on the list stay in step with it.
Imports DalmeBex.DCA

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the network IP range list to a text file the user chooses, one entry per line. When
    ''' the list is empty, nothing happens: no dialog appears and no message is shown.
    ''' </summary>
    Private Sub ExportScanList(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bNetworkExportList.Click
        Try
            Dim list As ListBox = lstNetworkIPRanges
            If list.Items.Count > 0 Then
                Dim sfDialog As New SaveFileDialog
                sfDialog.InitialDirectory = AppPaths.GetDataDirectory()
                sfDialog.Filter = "Text Files (*.txt)|*.txt"
                sfDialog.FileName = "Scan List.txt"
                sfDialog.DefaultExt = ".txt"
                sfDialog.Title = "Export Scan List"
                ' Any dialog result other than Cancel goes ahead, and the check below still guards
                ' against an empty file name.
                If sfDialog.ShowDialog <> DialogResult.Cancel Then
                    If sfDialog.FileName <> "" Then
                        Dim sw As New System.IO.StreamWriter(sfDialog.FileName)
                        ' AutoFlush passes each line on as it is written, so lines written before
                        ' a failed cast are not held back in the writer's buffer.
                        sw.AutoFlush = True
                        ' Each item must be a DeviceInfo, and its ToString text is written one per
                        ' line. A failed cast ends the export, and a warning is shown instead of
                        ' the status message.
                        For Each item As DeviceInfo In list.Items
                            sw.WriteLine(item)
                        Next
                        sw.Close()
                        ShowStatusMessage(Localizer.GetTranslator().GetString("Scan List Exported", New String() {}))
                    End If
                End If
            End If
            list = Nothing
        Catch ex As Exception
            ' The failure dialog shows the exception message after a blank line, and its result is
            ' not used.
            Dim exportError As New MessageDialog(_images.AccentFont, Localizer.GetTranslator().GetString("Export Scan List", New String() {}), _images.WarningIcon, Localizer.GetTranslator().GetString("There was a problem exporting the scan list.", New String() {}) & vbCrLf & vbCrLf & ex.Message, MessageDialog.DialogButtons.OkOnly2)
            Dim result As DialogResult = exportError.ShowDialog
        End Try
    End Sub

    Private Sub ClearNetworkFields()
        txtNetworkFirstIP.Text = ""
        txtNetworkSecondIP.Text = ""
        txtNetworkHostname.Text = ""
        txtNetworkIPAddress.Text = ""
    End Sub

    ''' <summary>
    ''' Keeps a control's value in range through late-bound Value, Maximum and Minimum members on
    ''' the sender, so it works with any control that exposes them. A value above the maximum
    ''' becomes the maximum, so a maximum of 100 and a value of 120 give 100. A value below the
    ''' minimum is set to 0.
    ''' </summary>
    Private Sub ClampProgressValue(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If sender.value > sender.maximum Then
            sender.value = sender.maximum
        ElseIf sender.value < sender.minimum Then
            sender.value = 0
        End If
    End Sub

    ''' <summary>
    ''' Writes the broadcast choice straight into the current profile on every toggle, including
    ''' toggles made while the form is loading.
    ''' </summary>
    Private Sub SaveBroadcastSetting(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNetworkBroadcast.CheckedChanged
        DCASettings.GetInstance().Profiles.Item(DCASettings.CurrentProfile).Broadcast = chkNetworkBroadcast.Checked
    End Sub

    ''' <summary>
    ''' Defers the thread check through BeginInvoke, so it runs after this ValueChanged event has
    ''' finished rather than opening a dialog inside it. The check is skipped while _isLoading is
    ''' set and before the window handle exists, because BeginInvoke needs a handle.
    ''' </summary>
    Private Sub ScheduleThreadWarning(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudAdvancedThreads.ValueChanged
        If Not _isLoading AndAlso IsHandleCreated Then
            BeginInvoke(New MethodInvoker(AddressOf CheckThreadCount))
        End If
    End Sub

    Private Sub CheckThreadCount()
        ' Static, so the value persists across calls for this form instance. It starts as True,
        ' and confirming a high value sets it to False. After that no further warning appears,
        ' because only the warning path can set it back to True.
        Static lastCheckedValueOk As Boolean = True

        ' The scan multiplier follows the control before any warning is shown, so a declined value
        ' is applied briefly and then replaced below.
        networkTransmissionControl.ScanMultiplier = nudAdvancedThreads.Value
        Dim opl As Localizer = Localizer.GetTranslator()
        If Not _isLoading Then
            If nudAdvancedThreads.Value > DCASettings.MemorySignature AndAlso lastCheckedValueOk Then
                Dim Warning As New MessageDialog(_images.AccentFont, opl.GetString("Warning", New String() {}), _images.WarningIcon, opl.GetString("Warning: You have set the maximum number of threads higher than the number of recommended threads for your system. Doing this can result in slower scan times decreased {0} efficiency. Are you sure you wish to do this?", New String() {DalmeBex.DCA.GUI.DCABranding.GetInstance().DCAName}), MessageDialog.DialogButtons.YesNo)
                Dim result As DialogResult = Warning.ShowDialog
                If Warning.Result <> MessageDialog.ConfirmResult.Confirmed Then
                    lastCheckedValueOk = True
                    ' Resetting the value raises ValueChanged again, which schedules another
                    ' CheckThreadCount. That pass sees a value equal to
                    ' DCASettings.MemorySignature, not above it, so it stays silent. For example,
                    ' with a limit of 8, choosing 12 and declining sets the value to 8 and shows
                    ' no second warning.
                    nudAdvancedThreads.Value = DCASettings.MemorySignature
                    networkTransmissionControl.ScanMultiplier = nudAdvancedThreads.Value
                Else
                    lastCheckedValueOk = False
                End If
            End If
        End If
        opl = Nothing
    End Sub

    ''' <summary>
    ''' Keeps at least one of the local and network scan boxes checked: unchecking one while the
    ''' other is already clear checks it again. That re-check raises CheckedChanged again, so this
    ''' handler runs re-entrantly, and RefreshScanResults runs on every call, even during loading.
    ''' </summary>
    Private Sub EnforceScanModeSelection(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNetworkNetworkScan.CheckedChanged, chkNetworkLocalScan.CheckedChanged
        If Not _isLoading Then
            Dim checkedBox As CheckBox = CType(sender, CheckBox)
            If checkedBox.Equals(chkNetworkLocalScan) Then
                If checkedBox.Checked = False Then
                    If chkNetworkNetworkScan.Checked = False Then
                        chkNetworkLocalScan.Checked = True
                    End If
                End If
            End If
            If checkedBox.Equals(chkNetworkNetworkScan) Then
                If checkedBox.Checked = False Then
                    If chkNetworkLocalScan.Checked = False Then
                        chkNetworkNetworkScan.Checked = True
                    End If
                End If
            End If
        End If
        networkTransmissionControl.RefreshScanResults()
    End Sub

    Private Sub ConfirmClearCredentials(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bScanLocalClearCreds.Click
        Dim opl As Localizer = Localizer.GetTranslator()
        If Not String.IsNullOrEmpty(_pushUser) Then
            ' Asks only while _pushUser holds a value. ResetCredentialFields empties it, so
            ' a second click does nothing.
            Dim clearCreds As New MessageDialog(_images.HeaderFont, opl.GetString("Clear Credentials?", New String() {}), _images.QuestionIcon, opl.GetString("Are you sure you wish to clear your stored credentials? Scheduled push installs will be disabled.", New String() {}), MessageDialog.DialogButtons.YesNo)
            Dim result As DialogResult = clearCreds.ShowDialog
            ' Confirming clears the user, domain and password held in memory and also turns off
            ' push installs.
            If clearCreds.Result = MessageDialog.ConfirmResult.Confirmed Then
                ResetCredentialFields()
                chkAdvancedEnablePush.Checked = False
            End If
        End If
        opl = Nothing
    End Sub

    ''' <summary>Asks for the push install's user, domain and password as the Local Agent window does.</summary>
    Private Sub ChangePushCredentials(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAdvancedCredChange.Click
        Dim changeCreds As New CustomLoginForm(ImageResources.PasswordNoSize, Localizer.GetTranslator().Translate("Change Push Install Credentials"), ImageResources.PasswordLarge, "")
        Dim result As DialogResult = changeCreds.ShowDialog()
        ' Canceled is False only after a valid OK.
        If changeCreds.Canceled = False Then
            _pushUser = changeCreds.UserName
            _pushDomain = changeCreds.Domain
            _pushPassword = changeCreds.Password
            ' Only the user and domain appear on the label, and the password stays in
            ' _pushPassword.
            ShowPushCredentials()
        End If
    End Sub

    ''' <summary>The user and, when one is set, the domain, with five spaces between.</summary>
    Private Sub ShowPushCredentials()
        lblAdvancedCredentials.Text = Localizer.GetTranslator().T("Username: {0}", _pushUser)
        If _pushDomain <> "" Then lblAdvancedCredentials.Text &= Space(5) & Localizer.GetTranslator().T("Domain: {0}", _pushDomain)
    End Sub

    ''' <summary>
    ''' Empties the push user, password and domain and blanks the credentials label, which leaves
    ''' the form as it is before any credentials are entered.
    ''' </summary>
    Private Sub ResetCredentialFields()
        Dim profile As DCASettings.Profile = _
            DCASettings.GetInstance().Profiles.Item(DCASettings.CurrentProfile)
        _pushUser = ""
        _pushPassword = ""
        _pushDomain = ""
        lblAdvancedCredentials.Text = ""
    End Sub

    ''' <summary>
    ''' Lets the user open a file from the data_archive folder, creating the folder first if it is
    ''' missing so the dialog can start there. Any exception from creating the folder, showing the
    ''' dialog or loading the file is ignored, and no message is shown.
    ''' </summary>
    Private Sub OpenDataArchive(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTroubleshootingOpenArchiveFolder.Click
        Try
            If Not System.IO.Directory.Exists(AppPaths.GetDataDirectory() & "\data_archive") Then
                Dim dirinfo As IO.DirectoryInfo = System.IO.Directory.CreateDirectory(AppPaths.GetDataDirectory() & "\data_archive")
            End If
            Dim fInfo As System.IO.FileInfo = _
                PickFile(AppPaths.GetDataDirectory() & "\data_archive")
            If fInfo IsNot Nothing Then
                LoadSelectedFile(fInfo)
            End If
            ' Cleared even when the dialog is canceled, so the viewer no longer counts as
            ' following the date picker. An exception above skips this step.
            _followLogDate = False
        Catch
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Closing the calendar turns date-following back on and loads the log for the chosen day at
    ''' once.
    ''' </summary>
    Private Sub OnTroubleshootingDateClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpTroubleshootingOpenLogDate.CloseUp
        _followLogDate = True
        OpenTroubleshootingLog()
    End Sub

    Private Sub OpenTroubleshootingLog()
        If _followLogDate Then
            Dim date_time As Date = dtpTroubleshootingOpenLogDate.Value
            ' Builds the path from Logs under the data directory, the year, a two-digit month and
            ' a two-digit day, padding by hand with IIf. For example, month 3 and day 7 add
            ' 0307.log after the year. The text that ReadLogFile returns, not a path, is what goes
            ' to the viewer.
            Dim fileName As String = ReadLogFile(AppPaths.GetDataDirectory() & _
                                        "\Logs\" & date_time.Year & _
                                        IIf(date_time.Month < 10, "0" & _
                                        date_time.Month, date_time.Month) & _
                                        IIf(date_time.Day < 10, "0" & _
                                        date_time.Day, date_time.Day) & ".log")
            fvTroubleshooting.DisplayContent(fileName, FileViewer.ContentKind2.Plain, False)
        End If
    End Sub

    ''' <summary>
    ''' Fires on every value change, so picking a day from the calendar can load the same log twice,
    ''' once here and once on CloseUp.
    ''' </summary>
    Private Sub OnOpenLogClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpTroubleshootingOpenLogDate.ValueChanged
        _followLogDate = True
        OpenTroubleshootingLog()
    End Sub

    Private Sub OpenLogArchive(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTroubleshootingOpenLogFolder.Click
        Try
            If Not System.IO.Directory.Exists(AppPaths.GetDataDirectory() & "\Logs") Then
                Dim dirinfo As IO.DirectoryInfo = System.IO.Directory.CreateDirectory(AppPaths.GetDataDirectory() & "\Logs")
            End If
            Dim fInfo As System.IO.FileInfo = PickFile(AppPaths.GetDataDirectory() & "\Logs", "log", "Log file (*.log)|*.log|DCA Data file (*.pfd)|*.pfd|Text file (*.txt)|*.txt")
            If fInfo IsNot Nothing Then
                LoadSelectedFile(fInfo)
            End If
            ' Unlike the archive and queue buttons, opening a file from the log folder turns
            ' date-following on.
            _followLogDate = True
        Catch
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the file's text, decrypted when DCASettings holds an encryption key and the file is
    ''' not empty. The decrypted text is the helper's "contents" string property, with each line
    ''' feed turned into CR LF for display. If reading or decrypting fails, a translated error
    ''' message is returned in place of the text, so the caller always gets a string rather than an
    ''' exception.
    ''' </summary>
    Private Function ReadTransmissionFile(ByVal filePath As String) As String
        Dim settings As DCASettings = DCASettings.GetInstance()
        Try
            Dim sr As New System.IO.StreamReader(filePath)
            Dim contents As String = sr.ReadToEnd
            sr.Close()
            If settings.EncryptionKey <> "" Then
                If contents <> "" Then

                    Dim serializationHelper As New DalmeBex.Common.BaseObjects.Serialization.SymmetricEncryptedSerializationHelper(contents, settings.EncryptionKey, New FirmwareUpdate.SerializationKeys().EncryptionSalt)
                    contents = DirectCast(serializationHelper, DalmeBex.Common.BaseObjects.Serialization.SerializationHelperBase).StringProperty("contents")
                    contents = contents.Replace(Chr(10), vbCrLf)
                End If
            End If
            Return contents
        Catch
            Return Localizer.GetTranslator().GetString("There was a problem opening the transmission file.", New String() {})
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as OpenDataArchive for the data_queue folder: create it if missing,
    ''' pick a file, load it, clear date-following and ignore any errors.
    ''' </summary>
    Private Sub OpenDataQueue(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTroubleshootingOpenQueue.Click
        Try
            If Not System.IO.Directory.Exists(AppPaths.GetDataDirectory() & "\data_queue") Then
                Dim dirinfo As IO.DirectoryInfo = System.IO.Directory.CreateDirectory(AppPaths.GetDataDirectory() & "\data_queue")
            End If
            Dim FInfo As System.IO.FileInfo = _
                 PickFile(AppPaths.GetDataDirectory() & "\data_queue")
            If FInfo IsNot Nothing Then
                LoadSelectedFile(FInfo)
            End If
            _followLogDate = False
        Catch
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shows an open dialog in initialDirectory and returns the chosen file, or Nothing when the
    ''' user cancels or the name is empty. By default it lists data files first with .pfd as the
    ''' default extension, and OpenLogArchive passes log-first values instead. The Using block
    ''' disposes of the dialog on every return.
    ''' </summary>
    Private Function PickFile(ByVal initialDirectory As String, Optional ByVal defaultExtension As String = "pfd", _
           Optional ByVal filterString As String = "Data file (*.pfd)|*.pfd|Log file (*.log)|*.log|Text file (*.txt)|*.txt") As System.IO.FileInfo

        Using openLogDialog As New OpenFileDialog
            openLogDialog.InitialDirectory = initialDirectory
            openLogDialog.Filter = filterString
            openLogDialog.FileName = ""
            openLogDialog.DefaultExt = defaultExtension
            openLogDialog.Title = Localizer.GetTranslator().GetString("Select Transmission or Log file", New String() {})
            If openLogDialog.ShowDialog <> DialogResult.Cancel Then
                If openLogDialog.FileName = String.Empty Then
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
            Return New System.IO.FileInfo(openLogDialog.FileName)
        End Using
    End Function

    ''' <summary>
    ''' Picks the reader and display kind by extension. Only .pfd files go through
    ''' ReadTransmissionFile and are shown as XML; every other file goes through ReadLogFile and is
    ''' shown as plain text. An empty result shows nothing.
    ''' </summary>
    Private Sub LoadSelectedFile(ByVal FInfo As System.IO.FileInfo)
        Dim content As String
        Dim kind As FileViewer.ContentKind2
        If FInfo.Extension = ".pfd" Then
            content = ReadTransmissionFile(FInfo.FullName)
            kind = FileViewer.ContentKind2.Xml
        Else
            content = ReadLogFile(FInfo.FullName)
            kind = FileViewer.ContentKind2.Plain
        End If
        Dim opl As Localizer = Localizer.GetTranslator()
        ' Viewer errors are caught here. An XmlException, such as one from .pfd content that is
        ' not valid XML, gets the transmission-specific message, and any other exception gets the
        ' general message.
        Try
            If content <> String.Empty Then
                fvTroubleshooting.DisplayContent(content, kind, False)
            End If
        Catch xe As Xml.XmlException
            Dim wrongFileTypeDialog As New MessageDialog(_images.AccentFont, opl.GetString("There was an error opening the file", New String() {}), _images.WarningIcon, opl.GetString("There was an error opening the transmission file. The file type may not be supported or the file may not be properly formatted.", New String() {}), MessageDialog.DialogButtons.OkOnly2)
            Dim result As DialogResult = wrongFileTypeDialog.ShowDialog
        Catch ex As Exception
            Dim wrongFileTypeDialog As New MessageDialog(_images.AccentFont, opl.GetString("There was an error opening the file", New String() {}), _images.WarningIcon, opl.GetString("There was an error opening the file. The file type may not be supported or the file may not be properly formatted. In addition, a reactivation of your DCA will also cause this error to occur.", New String() {}), MessageDialog.DialogButtons.OkOnly2)
            Dim result As DialogResult = wrongFileTypeDialog.ShowDialog
        End Try
        opl = Nothing
    End Sub

    Private Sub ToggleFocusOptions(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAdvancedFocusScan.CheckedChanged
        ' The focus options panel can be used only while focus scanning is checked.
        pnlAdvancedFocusOptions.Enabled = chkAdvancedFocusScan.Checked
    End Sub

    ''' <summary>
    ''' Adds the trimmed text unless it is blank or already in the list. The duplicate check
    ''' compares exact trimmed strings, so an entry that differs only in case counts as new.
    ''' </summary>
    Private Sub AddCommunityString(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAdvancedAdd.Click
        If String.IsNullOrEmpty(txtAdvancedCommunityString.Text.Trim) Then
            Dim Warning As New MessageDialog(_images.AccentFont, Localizer.GetTranslator().GetString("Invalid SNMP Community String", New String() {}), _images.WarningIcon, Localizer.GetTranslator().GetString("Please provide a valid SNMP Community String.", New String() {}), MessageDialog.DialogButtons.OkOnly2)
            Dim result As DialogResult = Warning.ShowDialog
        ElseIf lstAdvancedCommunityStrings.Items.Contains(txtAdvancedCommunityString.Text.Trim) Then
            Dim Warning As New MessageDialog(_images.AccentFont, Localizer.GetTranslator().GetString("Invalid SNMP Community String", New String() {}), _images.WarningIcon, Localizer.GetTranslator().GetString("This SNMP Community String already exists.", New String() {}), MessageDialog.DialogButtons.OkOnly2)
            Dim result As DialogResult = Warning.ShowDialog
        Else
            lstAdvancedCommunityStrings.Items.Add(txtAdvancedCommunityString.Text.Trim)
            txtAdvancedCommunityString.Text = ""
        End If

        ' Runs on every path, so the list's buttons and the "public" warning follow the list even
        ' after a rejected entry.
        EnDisCommunityStringControls()
    End Sub

    ''' <summary>
    ''' Removes the selected community string and asks first only when that string is "public".
    ''' Declining leaves the list unchanged.
    ''' </summary>
    Private Sub RemoveCommunityString(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAdvancedRemove.Click
        Dim list As ListBox = lstAdvancedCommunityStrings

        If list.SelectedIndex > -1 Then
            Dim continueRemove As Boolean = True
            If list.SelectedItem = "public" Then
                Dim watch As New MessageDialog(_images.AccentFont, Localizer.GetTranslator().GetString("SNMP Community Strings", New String() {}), _images.WarningIcon, Localizer.GetTranslator().GetString("Removing the ""public"" SNMP Community String can prohibit collection of new devices. You should only do this if you are certain that you wish to only collect certain devices with specific SNMP Community Strings.", New String() {}) & vbCrLf & vbCrLf & Localizer.GetTranslator().GetString("Are you sure you wish to continue?", New String() {}), MessageDialog.DialogButtons.YesNo)
                Dim result As DialogResult = watch.ShowDialog
                If watch.Result <> MessageDialog.ConfirmResult.Confirmed Then
                    continueRemove = False
                End If
            End If
            If continueRemove = True Then
                Dim lastSelectedIndex As Integer = list.SelectedIndex
                list.Items.RemoveAt(list.SelectedIndex)
                ' Selection moves to the previous item, or stays at index 0 when the first item
                ' was removed. Removing index 3 of 5 selects index 2, and removing index 0 selects
                ' the new first item. When the list becomes empty, the current SelectedIndex is
                ' assigned back unchanged.
                list.SelectedIndex = IIf(list.Items.Count > 0, IIf(lastSelectedIndex - 1 = -1, 0, lastSelectedIndex - 1), list.SelectedIndex)
                ShowStatusMessage(Localizer.GetTranslator().GetString("Removed", New String() {}))
            End If
        End If
        list = Nothing

        ' Runs whether or not anything was removed.
        EnDisCommunityStringControls()
    End Sub

    Private Sub MoveCommunityStringUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAdvancedUp.Click
        MoveSelectedCommunityString(-1)
    End Sub

    Private Sub MoveCommunityStringDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAdvancedDown.Click
        MoveSelectedCommunityString(1)
    End Sub

    ''' <summary>
    ''' Shared by the up and down buttons, where an offset of -1 moves the item up and 1 moves it
    ''' down.
    ''' </summary>
    Private Sub MoveSelectedCommunityString(ByVal offset As Integer)
        Dim list As ListBox = lstAdvancedCommunityStrings

        ' The first item cannot move up, nor the last down. An item at index 2 moved up is
        ' reinserted at 1 and stays selected.
        If list.SelectedIndex > -1 AndAlso list.SelectedIndex + offset >= 0 AndAlso list.SelectedIndex + offset < list.Items.Count Then
            Dim item As String = list.SelectedItem.ToString()
            Dim index As Integer = list.SelectedIndex
            list.Items.RemoveAt(index)
            list.Items.Insert(index + offset, item)
            list.SelectedIndex = index + offset
        End If
        list = Nothing
    End Sub

    Private Sub AddPublicCommunityString(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAdvancedCommunityFix.LinkClicked
        ' The link shows only while "public" is missing from the list.
        lstAdvancedCommunityStrings.Items.Add("public")
        ' Refreshes the dependent controls after the add, as the other list edits do.
        EnDisCommunityStringControls()
    End Sub

End Class
