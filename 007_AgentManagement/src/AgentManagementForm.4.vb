Imports System.Text
Imports System.IO
Imports DalmeBex.DCA.ScanEngine.Local.LocalTransmission

Partial Public Class AgentManagementForm
    Inherits Form

#Region "Control Events"

    ''' <summary>
    ''' Fires when the pointer enters the authentication button and sets its tooltip from its
    ''' current icon. Image.Equals is not overridden, so this is a reference comparison: only the
    ''' exact AcceptImage instance counts as valid, and any other image gives the "could not be
    ''' validated" text. Any exception is swallowed.
    ''' </summary>
    Private Sub UpdateAuthenticationTooltip(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        tsTopAuthentication.MouseEnter
        Try
            If Not Disposing Then
                If tsTopAuthentication IsNot Nothing Then
                    If tsTopAuthentication.Image.Equals(_imageSet.AcceptImage) Then
                        tsTopAuthentication.ToolTipText = _
                            Localizer.GetTranslator().Translate("Your credentials appear to be valid")
                    Else
                        tsTopAuthentication.ToolTipText = _
                            Localizer.GetTranslator().Translate("Your credentials could not be validated")
                    End If
                End If
            End If
        Catch ex As Exception
            '' Ignore this. Probably the form closed before the event has finished executing.
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the installer status through LoadInstallerStatus.
    ''' </summary>
    Private Sub UseDefaultInstaller(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        tsBottomDefault.Click
        LoadInstallerStatus()
    End Sub

    ''' <summary>
    ''' Replaces _installerPath with whatever BrowseForInstaller returns, including its result when
    ''' the user makes no choice.
    ''' </summary>
    Private Sub SpecifyInstaller(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        tsBottomSpecify.Click
        _installerPath = BrowseForInstaller()
    End Sub

    ''' <summary>
    ''' Records on lvData that Shift is held. KeyDown repeats while the key is down, so setting True
    ''' again is harmless; HandleShiftKeyUp clears the flag.
    ''' </summary>
    Private Sub HandleShiftKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles lvData.KeyDown
        If e.KeyValue = Keys.ShiftKey Then
            lvData.IsShiftDown = True
        End If
    End Sub

    Private Sub HandleShiftKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles lvData.KeyUp
        If e.KeyValue = Keys.ShiftKey Then
            lvData.IsShiftDown = False
        End If
    End Sub

#End Region

#Region "Engine Events"

    ''' <summary>
    ''' The handler is attached before InstallAgent runs so the completion report reaches
    ''' HandlePushInstallCompleted. The returned InstallResult is not read here; the outcome shown
    ''' in the list comes only through the Progress event or the Catch block.
    ''' </summary>
    Private Sub StartPushInstall(ByVal ctx As PushInstallService.ComponentSelection)
        Try
            AddHandler ctx.Progress, AddressOf HandlePushInstallCompleted

            ' Rows are located by IP address, so ctx.IPAddress must match the key the row was
            ' added under.
            UpdateListItem(AgentStatus.Running, ctx.IPAddress, Localizer.GetTranslator().Translate("Installing, Please Wait"))
            Log.Information(String.Format("Starting Push Install for IP: {0}", ctx.IPAddress))
            Dim result As PushInstallService.InstallResult = ctx.InstallAgent(Nothing)
        Catch ex As Exception
            ' On an exception the row gets two writes for the same IP: a Pending "Not Installed"
            ' status, then a Running "ERROR" text.
            Log.Error(String.Format("Push Install failure! IP: {0}", ctx.IPAddress), ex)
            UpdateListItem(AgentStatus.Pending, ctx.IPAddress, Localizer.GetTranslator().Translate("Not Installed"))
            UpdateListItem(AgentStatus.Running, ctx.IPAddress, Localizer.GetTranslator().Translate("ERROR"))
        End Try
    End Sub

    ''' <summary>
    ''' Progress callbacks can arrive from several installs, so _installLock serializes them with
    ''' each other and with UpdateLocatedHost. On success the text is the translated "Install
    ''' Success". On failure it is the installer's own untranslated message, or a translated
    ''' fallback when no result came back.
    ''' </summary>
    Private Sub HandlePushInstallCompleted(ByVal ipAddress As String, ByVal success As Boolean, ByVal result As PushInstallService.InstallResult)
        SyncLock _installLock
            Dim status As String = ""

            If success Then
                status = (Localizer.GetTranslator().Translate("Install Success"))
                Log.Info(String.Format("IP: {0}", ipAddress) & " " & status)
            Else
                If Not result Is Nothing Then
                    status = result.Message
                Else
                    status = (Localizer.GetTranslator().Translate("Installation Failed. Couldn't receive error message from push installer."))
                End If
                Log.Error(String.Format("IP: {0}", ipAddress) & " " & status)
            End If

            UpdateListItem(AgentStatus.Running, ipAddress, status)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Raised by the engine off the UI thread. In that case the method re-enters itself on the UI
    ''' thread through Me.Invoke and AgentConfigHandler. The call is skipped once the form is
    ''' disposed or a cancel is requested, and any exception from Invoke is discarded.
    ''' </summary>
    Private Sub ShowConfigureResult(ByVal ipAddress As String, ByVal data As AgentConfiguration) Handles _
        engine.ConfigurationSaved
        If Me.lvData.InvokeRequired Then
            If Not Me.IsDisposed Then
                Dim de As New AgentConfigHandler(AddressOf Me.ShowConfigureResult)
                Try
                    If _cancelRequested Then Return
                    Dim de_res As Object = Me.Invoke(de, New Object() {ipAddress, data})
                Catch
                End Try
            End If
        Else
            ' ListView item keys are item names, so rows are named by IP address. A result for an
            ' IP with no row is ignored, and a Nothing configuration is reported as a failure.
            If (lvData.Items.ContainsKey(ipAddress)) Then
                If Not data Is Nothing Then
                    Log.Info(String.Format("Configure success for IP: {0}", ipAddress))
                    CType(lvData.Items(ipAddress), AgentListItem).TertiaryText = _
                        Localizer.GetTranslator().Translate("Configuration Success")
                Else
                    Log.Error(String.Format("Configure failed for IP: {0}", ipAddress))
                    CType(lvData.Items(ipAddress), AgentListItem).TertiaryText = _
                        Localizer.GetTranslator().Translate("Configuration Failed")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same thread-marshalling pattern as ShowConfigureResult. On the UI thread it opens a
    ''' LocalAgentConfigForm for the received configuration. When that form raises
    ''' ConfigurationsSaved, HandleConfigureCompleted passes the edited data on to
    ''' StartConfigurationSet.
    ''' </summary>
    Private Sub ConfigureAgent(ByVal ipAddress As String, ByVal data As AgentConfiguration) Handles _
        engine.ConfigurationReceived
        If Me.lvData.InvokeRequired Then
            If Not Me.IsDisposed Then
                Dim de As New AgentConfigHandler(AddressOf Me.ConfigureAgent)
                Try
                    If _cancelRequested Then Return
                    Dim de_res As Object = Me.Invoke(de, New Object() {ipAddress, data})
                Catch
                End Try
            End If
        Else
            Dim configForm As New LocalAgentConfigForm
            If Not configForm.Created OrElse configForm.IsDisposed Then
                RemoveHandler configForm.ConfigurationsSaved, AddressOf HandleConfigureCompleted
                configForm = New LocalAgentConfigForm
                AddHandler configForm.ConfigurationsSaved, AddressOf HandleConfigureCompleted
                configForm.Show()
            End If
            configForm.LoadConfiguration(ipAddress, data)
        End If
    End Sub

    ''' <summary>
    ''' _allowEdit is cleared on entry on both threads. It is set back to True only when no log text
    ''' was received, and then the log is requested again through GetLogOfSelectedDevice. When a log
    ''' is shown, the method returns early and _allowEdit stays False.
    ''' </summary>
    Private Sub ShowAgentLog(ByVal ipAddress As String, ByVal data As AgentLogInformation) Handles _
        engine.LogInformationReceived
        _allowEdit = False

        If Me.lvData.InvokeRequired Then
            If Not Me.IsDisposed Then
                Dim de As New AgentLogHandler(AddressOf Me.ShowAgentLog)
                Try
                    If _cancelRequested Then Return
                    Dim de_res As Object = Me.Invoke(de, New Object() {ipAddress, data})
                Catch
                End Try
            End If
        Else
            If Not data Is Nothing Then
                If Not String.IsNullOrEmpty(data.LogContents) Then
                    ' The temp file takes only the agent's file name with its extension swapped.
                    ' For example, FileName "C:\Logs\agent.log" becomes "agent.txt" in the user's
                    ' temp folder, and repeated requests reuse that same path.
                    Dim logPath As String = Path.Combine(Path.GetTempPath(), Path.ChangeExtension(Path.GetFileName(data.FileName), ".txt"))
                    Dim sw As StreamWriter

                    ' Both branches leave an empty file to write into: File.Create makes a new
                    ' one, and append=False truncates an existing one.
                    If Not File.Exists(logPath) Then
                        sw = New StreamWriter(File.Create(logPath))
                    Else
                        sw = New StreamWriter(logPath, False)
                    End If

                    ' Disposing the writer flushes and closes the file before the viewer is
                    ' launched, so the viewer sees the full contents.
                    Using sw
                        sw.WriteLine(data.LogContents)
                    End Using

                    ' Shell to text viewer
                    Dim pi As New System.Diagnostics.ProcessStartInfo(logPath)
                    pi.WindowStyle = ProcessWindowStyle.Normal
                    ' Shell execution is required because the target is a .txt document rather
                    ' than an executable; Windows opens it with the program associated with that
                    ' extension.
                    pi.UseShellExecute = True
                    Dim p As New System.Diagnostics.Process
                    p.StartInfo = pi
                    Dim res As Boolean = p.Start()

                    Exit Sub
                End If
            End If

            _allowEdit = True
            GetLogOfSelectedDevice()
        End If
    End Sub

    Private Sub HandleConfigureCompleted(ByVal ipAddress As String, ByVal data As AgentConfiguration)
        StartConfigurationSet(ipAddress, data)
    End Sub

    ''' <summary>
    ''' Worker threads marshal this call to the UI thread and then increment _completedCount under
    ''' _progressLock. The increment happens only on the worker side and after Invoke returns, so
    ''' the percentage shown during the UI pass reflects devices finished before this one.
    ''' </summary>
    Private Sub UpdateLocatedHost(ByVal printDevice As AgentScanner.AgentInfo) Handles _
        engine.FoundPrintDevice
        If Me.lvData.InvokeRequired Then
            If Not Me.IsDisposed Then
                Dim de As New LocateInvoker(AddressOf Me.UpdateLocatedHost)
                Try
                    If _cancelRequested Then Return
                    Dim de_res As Object = Me.Invoke(de, New Object() {printDevice})

                    SyncLock _progressLock
                        _completedCount += 1
                    End SyncLock
                Catch
                End Try
            End If
        ElseIf Not _cancelRequested Then
            SyncLock _installLock
                Dim en As Encoding = System.Text.Encoding.GetEncoding(1252)
                With Localizer.GetTranslator()
                    Try
                        Dim details As New AgentListItem(printDevice)
                        ' A reported agent version marks the device as installed, and only such
                        ' devices are passed to AddInstalledItem.
                        If Not printDevice.HostInfo Is Nothing AndAlso Not printDevice.HostInfo.AgentVersion Is Nothing Then
                            details.SecondaryText = .Translate("Installed ") + (printDevice.HostInfo.AgentVersion.ToString)
                            lvData.AddInstalledItem(details)
                        Else
                            details.SecondaryText = .Translate("Not Installed")
                        End If
                        Log.Information(String.Format(details.SecondaryText & ", IP: {0}", printDevice.RequestText))

                        ' Lookup is by details.Text as the item key, so a device found again
                        ' replaces its old row instead of adding a duplicate.
                        If Not Me.lvData.Items.ContainsKey(details.Text) Then
                            Dim newItem As ListViewItem = Me.lvData.Items.Add(details)
                        Else
                            ' The replacement keeps the row's position and its check state. The
                            ' old item is removed, a placeholder is inserted at the same index,
                            ' the new item is assigned over it, and the saved Checked value is
                            ' restored.
                            Dim itemIndex As Integer = Me.lvData.Items.IndexOf(Me.lvData.Items(details.Text))
                            Dim checked As Boolean = Me.lvData.Items(itemIndex).Checked
                            Me.lvData.Items.RemoveAt(itemIndex)
                            Dim newItem As ListViewItem = Me.lvData.Items.Insert(itemIndex, details.Text)
                            Me.lvData.Items(itemIndex) = details
                            Me.lvData.Items(itemIndex).Checked = checked
                        End If

                        If Not _cancelRequested Then
                            ' The bar value is clamped to Maximum, so 25 completions with Maximum
                            ' 20 show 20. The label rounds up: 3 of 8 is 37.5, shown as 38%.
                            tsProgressBar.Value = CInt(IIf(_completedCount > tsProgressBar.Maximum, tsProgressBar.Maximum, _completedCount))
                            Me.lblStatus.Text = .Translate("Scanning ({0}%)", _
                                Math.Ceiling((_completedCount / tsProgressBar.Maximum * 100)).ToString)
                        End If
                    Catch ex As Exception
                        Log.Error("Locate Error:", ex)
                    End Try
                End With
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Off the UI thread, the address and hostname are handed to CallUpdateHostnameProgress. After
    ''' that the row is updated as Completed with the hostname and the shared counter is
    ''' incremented. This Invoke has no Try/Catch, unlike the handlers above.
    ''' </summary>
    Private Sub UpdateHostnameProgress(ByVal m_ipAddress As String, ByVal m_hostname As String) Handles _
        engine.HostnameResolved
        If Me.lvData.InvokeRequired Then
            If Not Me.IsDisposed Then
                Dim de As New MessageHandler(AddressOf Me.CallUpdateHostnameProgress)
                If Not _cancelRequested Then
                    Dim de_res As Object = Me.Invoke(de, New Object() {m_ipAddress, m_hostname})

                    UpdateListItem(AgentStatus.Completed, m_ipAddress, m_hostname)

                    SyncLock _progressLock
                        _completedCount += 1
                    End SyncLock
                End If
            End If
        ElseIf Not _cancelRequested Then
            ' The same clamping and rounded-up percentage as in UpdateLocatedHost, labelled
            ' "Resolving Hostnames".
            tsProgressBar.Value = CInt(IIf(_completedCount > tsProgressBar.Maximum, tsProgressBar.Maximum, _completedCount))
            Me.lblStatus.Text = Localizer.GetTranslator().Translate("Resolving Hostnames ({0}%)", _
                Math.Ceiling((_completedCount / tsProgressBar.Maximum * 100)).ToString)
        End If
    End Sub

    ''' <summary>
    ''' Acts only when raised off the UI thread, passing the translated "Resolving Description" text
    ''' to CallShowResolvingDescription. A call already on the UI thread does nothing.
    ''' </summary>
    Private Sub ShowResolvingDescription() Handles _
        engine.GoingToGetFrameworkName
        If Me.InvokeRequired Then
            Dim de As New StatusTextHandler(AddressOf Me.CallShowResolvingDescription)
            Dim de_res As Object = Me.Invoke(de, New Object() {Localizer.GetTranslator().Translate("Resolving Description")})
        End If
    End Sub

    Private Sub UpdateDeviceDetails(ByVal ipAddress As String, ByVal d As DeviceDetails) Handles _
        engine.OsInfoResolved
        If Me.lvData.InvokeRequired Then
            If Not Me.IsDisposed Then
                ' The raw DeviceDetails go to CallUpdateDeviceDetails first. The status text is
                ' localized afterwards, in place on the same object, before UpdateListItem uses
                ' it.
                Dim de As New MessageHandler(AddressOf Me.CallUpdateDeviceDetails)
                If Not _cancelRequested Then
                    Dim de_res As Object = Me.Invoke(de, New Object() {ipAddress, d})

                    With d
                        If d IsNot Nothing Then
                            ' Exact values "Unknown" and "Timed out" are replaced whole. For the
                            ' two prefixes, only the prefix is translated and the device name
                            ' after it is kept: "Printer, Name: X" becomes the translated prefix
                            ' followed by " X".
                            If Not String.IsNullOrEmpty(.StatusText) Then
                                If .StatusText = "Unknown" Then
                                    d.StatusText = Localizer.GetTranslator().Translate("Unknown")
                                End If
                                If .StatusText = "Timed out" Then
                                    d.StatusText = Localizer.GetTranslator().Translate("Timed out")
                                End If
                                If .StatusText.StartsWith("Printer, Name:") Then
                                    .StatusText = .StatusText.Replace("Printer, Name:", Localizer.GetTranslator().Translate("Printer, Name:"))
                                End If
                                If .StatusText.StartsWith("SNMP device (printer, router, etc.), Name:") Then
                                    .StatusText = .StatusText.Replace("SNMP device (printer, router, etc.), Name:", Localizer.GetTranslator().Translate("SNMP device (printer, router, etc.), Name:"))
                                End If
                            End If
                        End If
                    End With

                    UpdateListItem(AgentStatus.Failed, ipAddress, d)

                    SyncLock _progressLock
                        _completedCount += 1
                    End SyncLock
                End If
            End If
        ElseIf Not _cancelRequested Then
            ' Progress display for the details phase, clamped and rounded up as in
            ' UpdateLocatedHost.
            tsProgressBar.Value = CInt(IIf(_completedCount > tsProgressBar.Maximum, tsProgressBar.Maximum, _completedCount))
            Me.lblStatus.Text = Localizer.GetTranslator().Translate("Resolving Details ({0}%)", _
                Math.Ceiling((_completedCount / tsProgressBar.Maximum * 100)).ToString)
        End If
    End Sub

    ''' <summary>
    ''' Acts only when raised off the UI thread, sending the translated "Resolving Framework" text
    ''' to CallShowResolvingFramework.
    ''' </summary>
    Private Sub ShowResolvingFramework() Handles _
        engine.GoingToGetDescriptionFromFramework
        If Me.InvokeRequired Then
            Dim de As New StatusTextHandler(AddressOf Me.CallShowResolvingFramework)
            Dim de_res As Object = Me.Invoke(de, New Object() {Localizer.GetTranslator().Translate("Resolving Framework")})
        End If
    End Sub

#End Region

End Class
