' Partial form code that receives the scan engine's events, which arrive on worker threads, and
' reflects them in the agent list, the progress bar, the status label and an XML log viewer. Each
' handler first checks InvokeRequired and, when off the UI thread, calls Me.Invoke so the control
' work runs on the UI thread while the worker waits. Row updates all pass through UpdateListItem,
' whose AgentStatus argument picks which row property receives the value. Local scan results
' become a Devices XML fragment, which AppendLogXml merges with earlier fragments into one
' document for the viewer. The context-menu helpers pass the current selection to the matching
' start routine only when something is selected.
Imports System.Threading
Imports System.IO
Imports System.Xml
Imports DalmeBex.Common.DiscoveryScheduler
Imports DalmeBex.Common.PortScanner
Imports DalmeBex.Common.Net
Imports DalmeBex.Common
Imports DalmeBex.DCA.GUI
Imports DalmeBex.Common.AgentTaskManager
Imports DalmeBex.DCA.Helpers
Imports DalmeBex.DCA.Common
Imports DalmeBex.DCA.Transmission

Partial Public Class AgentManagementForm
    Inherits System.Windows.Forms.Form

#Region " Collector Manager Events "

    ''' <summary>
    ''' Called from a worker thread when resolving the framework of an address.
    ''' </summary>
    Private Sub ReportProgress(ByVal address As String, ByVal frameworkInfo As FrameworkInfo) Handles engine.FrameworkResolved
        ' On a worker thread the progress is marshalled and then the row's framework info is
        ' stored; on the UI thread the bar and percentage label are redrawn from _completedCount.
        If lvData.InvokeRequired Then
            If Me.IsDisposed = False Then
                Dim d As New MessageHandler(AddressOf CallReportProgress)
                ' A cancel request makes the worker skip the UI call, the row update and the
                ' count, so the bar stops advancing.
                If _cancelRequested = False Then
                    ' Invoke blocks this worker until the UI thread has run CallReportProgress.
                    Dim o As Object = Me.Invoke(d, address, frameworkInfo)

                    ' AgentStatus.Cancelled is the branch of UpdateListItem that stores
                    ' FrameworkInfo on the row, not a cancellation marker.
                    Me.UpdateListItem(AgentStatus.Cancelled, address, frameworkInfo)

                    ' Several workers can report at once, so the shared counter is bumped under a
                    ' lock, and only after the UI call has returned.
                    SyncLock _progressLock
                        _completedCount += 1
                    End SyncLock
                End If
            End If
        Else
            If _cancelRequested = False Then
                ' The value is clamped so the bar never passes its Maximum, while the label uses
                ' the raw count rounded up: 3 done of 8 gives 37.5, shown as 38.
                tsProgressBar.Value = IIf((_completedCount > tsProgressBar.Maximum), tsProgressBar.Maximum, _completedCount)
                lblStatus.Text = Translator.GetTranslator().Translate("Resolving Framework ({0})%", Math.Ceiling((_completedCount / tsProgressBar.Maximum) * 100).ToString())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Thread is done, give extra data to process
    ''' </summary>
    Private Sub ProcessScanResults(ByVal scanResults As List(Of Dictionary(Of String, String))) Handles engine.LocalAgentDone
        ' Only results whose first record carries DEVICEINFO_IPADDRESS are processed, and that
        ' first address alone selects the row that gets the completion text, even when several
        ' records come back.
        If scanResults IsNot Nothing Then
            If scanResults.Count > 0 Then
                If scanResults(0) IsNot Nothing Then
                    If scanResults(0).ContainsKey("DEVICEINFO_IPADDRESS") Then
                        Me.UpdateListItem(AgentStatus.Running, scanResults(0)("DEVICEINFO_IPADDRESS"), Translator.GetTranslator().Translate("Local Device Scan complete"))

                        Try
                            ' Every record is fed into a delta file, whose serialized text is then
                            ' parsed back to pick out the Device elements.
                            Dim deltaFile As New DeltaFile("", "", "", False)
                            If IsNothing(scanResults) = False Then
                                For Each deviceData In scanResults
                                    If deltaFile.AddAgentRecord(deviceData) Then
                                        Log.Debug(String.Format("Data returned for IP: {0}, Printer Name: {1}", deviceData("DEVICEINFO_IPADDRESS"), deviceData("DEVICEINFO_OSPRINTERNAME")))
                                    End If
                                Next

                                Dim xmlDoc As XmlDocument = New XmlDocument
                                ' With no resolver, the parser does not fetch external DTDs or
                                ' entities referenced by the delta file text.
                                xmlDoc.XmlResolver = Nothing

                                xmlDoc.Load(New StringReader(deltaFile.FileContents(False, "", False)))

                                ' Nodes are selected relative to the document element, so only
                                ' Device children of a Devices element directly under the root are
                                ' copied.
                                Dim deviceNodes As XmlNodeList = xmlDoc.DocumentElement.SelectNodes("Devices/Device")

                                Dim devicesXml As String = ""
                                If deviceNodes IsNot Nothing Then
                                    If deviceNodes.Count > 0 Then
                                        ' The matched nodes are wrapped in a fresh Devices root
                                        ' and re-saved through a StringWriter; AppendLogXml's
                                        ' header and footer strings are written to match the
                                        ' declaration and closing tag this produces.
                                        Dim xmlText As String = "<Devices>"
                                        For Each deviceNode As XmlNode In deviceNodes
                                            xmlText += deviceNode.OuterXml
                                        Next
                                        Dim writer As New StringWriter
                                        xmlText += "</Devices>"
                                        xmlDoc.LoadXml(xmlText)
                                        xmlDoc.Save(writer)
                                        devicesXml = writer.ToString
                                    End If
                                End If

                                ' When no Device nodes were found, an empty string is still
                                ' appended to the log.
                                Me.AppendLogXml(devicesXml)
                            End If

                        Catch ex As Exception
                            ' Any failure while building or merging the XML is logged here; the
                            ' row text set above stays in place.
                            Log.Error("Printer Data Event Error:", ex)
                        End Try
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The message starts as a generic failure and is replaced by a timeout, no-printers or
    ''' retrieval-failure message; only the no-printers case is logged at debug level, the others as
    ''' warnings.
    ''' </summary>
    Private Sub HandleScanFailure(ByVal scanResult As AgentScanner.AgentInfo) Handles engine.IPScanFailed
        Dim textTranslator As Translator = Translator.GetTranslator()
        Dim message As String = textTranslator.Translate("The scan has failed.")
        If scanResult.Status = Support.RingBuffer.ScanStatus.TimedOut Then
            message = textTranslator.Translate("Local scan has timed out. Try increasing your Local Agent timeout in the {0} configuration form.", DCABranding.GetInstance().DCAName)
            Log.Warn(message)
        Else
            If Not IsNothing(scanResult.Locate2) Then
                ' A located result with zero or fewer devices is treated as an empty address
                ' rather than an error.
                If scanResult.Locate2.DeviceCount <= 0 Then
                    'No error
                    message = textTranslator.Translate("There are no printers at this IP")
                    Log.Debug(message)
                Else
                    message = textTranslator.Translate("The {0} was unable to retrieve data from this scan.", DCABranding.GetInstance().DCAName)
                    Log.Warn(message)
                End If
            Else
                Log.Warn(message)
            End If
        End If
        ' The chosen message goes into the row's tertiary text, keyed by the scan's request text.
        Me.UpdateListItem(AgentStatus.Running, scanResult.RequestText, message)
        textTranslator = Nothing
    End Sub

    Private Sub ShowResolvingHosts() Handles engine.ResolvingHostnames
        ' Nothing happens when this is raised on the UI thread; only a call from another thread
        ' updates the status text.
        If Me.InvokeRequired Then
            Dim d As New StatusTextHandler(AddressOf CallShowResolvingHosts)
            Dim o As Object = Me.Invoke(d, Translator.GetTranslator().Translate("Resolving Hostnames"))
        End If
    End Sub

    ''' <summary>
    ''' Any exception raised here, including one from the re-entered call, is caught and dropped
    ''' without logging.
    ''' </summary>
    Private Sub OnScanFinished() Handles engine.ScanFinished
        'This will be executed by the thread that reports the status of the collector.
        'Fired when entire scan is complete.
        Try
            ' Each control is checked in turn; if any needs marshalling, the method re-enters
            ' itself on the form's thread, so the final branch runs only on that thread.
            If _contextMenu.InvokeRequired Then
                Dim d As New RefreshHandler(AddressOf OnScanFinished)
                If Me.IsDisposed = False Then
                    Dim invokeResult As Object = Me.Invoke(d)
                End If
            ElseIf tsTop.InvokeRequired Then
                Dim d As New RefreshHandler(AddressOf OnScanFinished)
                If Me.IsDisposed = False Then
                    Dim invokeResult As Object = Me.Invoke(d)
                End If
            ElseIf tsBottom.InvokeRequired Then
                Dim d As New RefreshHandler(AddressOf OnScanFinished)
                If Me.IsDisposed = False Then
                    Dim invokeResult As Object = Me.Invoke(d)
                End If
            ElseIf tsProgress.InvokeRequired Then
                Dim d As New RefreshHandler(AddressOf OnScanFinished)
                If Me.IsDisposed = False Then
                    Dim invokeResult As Object = Me.Invoke(d)
                End If
            Else
                ' Back on the UI thread the toolbars are restored, the engine's scanning flag is
                ' cleared and the progress reset, then the item-checked handler is reattached.
                Dim toolbarState As Boolean = UpdateToolbarState(False)
                SetBottomToolbarEnabled(True)

                AgentEngine.IsScanning = False
                tsTopScanAll.Enabled = True
                tsTopCancel.Enabled = False
                tsProgressBar.Value = 0
                lblStatus.Text = Translator.GetTranslator().Translate("Scan Finished")

                Log.Info("All Tasks Completed")
                RebindItemChecked()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RebindItemChecked()
        ' Removing first means a single existing subscription is replaced rather than doubled;
        ' removing a handler that is not attached does nothing.
        RemoveHandler lvData.ItemChecked, AddressOf HandleItemChecked
        AddHandler lvData.ItemChecked, AddressOf HandleItemChecked
    End Sub

#End Region

#Region " Data Received Events "
    ''' <summary>
    ''' Occurs when an agent returns data for successful device identification
    ''' </summary>
    Private Sub AppendLogXml(ByVal devicesXml As String)
        ' Calls from other threads re-enter this method on the UI thread with the same fragment.
        If Me.InvokeRequired Then
            Dim d As New TitleChangeHandler(AddressOf AppendLogXml)
            Dim o As Object = Me.Invoke(d, devicesXml)
        Else
            ' The static local survives between calls and remembers whether the current viewer
            ' window has been shown, so Show runs once per window.
            Static shown As Boolean = False
            ' A closed viewer is disposed, so a new one is created and must be shown again.
            If _logForm.IsDisposed = True Then
                _logForm = New FileViewerForm("", FileViewer.ContentKind2.Plain, True)
                shown = False
            End If

            ' Every fragment is kept for the life of the form, and each call rebuilds the viewer
            ' text from all of them.
            _deviceXmlParts.Add(devicesXml)
            Dim header As String = "<?xml version=""1.0"" encoding=""utf-16""?>" & vbNewLine & "<Devices>"
            Dim footer As String = vbNewLine & "</Devices>"
            ' With a single fragment the text is shown exactly as received.
            Dim combinedXml As String = devicesXml
            If _deviceXmlParts IsNot Nothing Then
                ' With two full documents, the first loses its footer, the second loses header and
                ' footer, and one footer is appended: header, first devices, second devices,
                ' footer. The trimmed text is written back into the list, so later calls find
                ' earlier parts already bare and only the newest is trimmed.
                If _deviceXmlParts.Count > 1 Then
                    _deviceXmlParts(0) = _deviceXmlParts(0).Replace(footer, "")
                    combinedXml = _deviceXmlParts(0)

                    For i As Integer = 1 To _deviceXmlParts.Count - 1
                        ' Parts without the exact header text are concatenated unchanged.
                        If _deviceXmlParts(i).Contains(header) Then
                            _deviceXmlParts(i) = _deviceXmlParts(i).Replace(header, "")
                            _deviceXmlParts(i) = _deviceXmlParts(i).Replace(footer, "")
                        End If
                        combinedXml += _deviceXmlParts(i)
                    Next
                    combinedXml += footer
                End If
            End If

            ' The merged text replaces the viewer's content on every call rather than being
            ' appended.
            _logForm.LoadFile(combinedXml, FileViewer.ContentKind2.Xml)
            If shown = False Then
                _logForm.Show()
                shown = True
            End If

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Both the worker path and the UI path end here; the row is looked up in lvData.Items using
    ''' the address string as its key.
    ''' </summary>
    Private Sub UpdateListItem(ByVal status As AgentStatus, ByVal address As String, ByVal value As Object)
        'This will be executed by the thread that reports the status of the collector.
        Try
            ' Invoke blocks the reporting thread until CallUpdateListItem has run on the UI thread.
            If lvData.InvokeRequired Then
                Dim d As New ColumnMessageHandler(AddressOf CallUpdateListItem)
                Dim o As Object = Me.Invoke(d, status, address, value)

            Else
                SyncLock _listLock 'Since scan events may occur quite fast. Lock the threads so they queue up for processing.
                    ' Errors while setting a row are discarded by this inner Catch, so the outer
                    ' Catch logs only failures from the Invoke path.
                    Try
                        ' The status chooses which row property the value fills: hostname, product
                        ' details, secondary text, tertiary text or framework info.
                        Select Case status
                            Case AgentStatus.Completed
                                DirectCast(lvData.Items(address), AgentListItem).Hostname = CType(value, String)
                            Case AgentStatus.Failed
                                DirectCast(lvData.Items(address), AgentListItem).Product = CType(value, DeviceDetails)
                                ' Value is an Object, so IsReachable and IsFlagged are resolved
                                ' late-bound; a reachable device goes to AddRunningItem and a
                                ' flagged one to AddCompletedItem, and one device can go to both.
                                If value IsNot Nothing Then
                                    If value.IsReachable Then
                                        lvData.AddRunningItem(CType(lvData.Items(address), AgentListItem))
                                    End If
                                    If value.IsFlagged Then
                                        lvData.AddCompletedItem(CType(lvData.Items(address), AgentListItem))
                                    End If
                                End If
                            Case AgentStatus.Pending
                                DirectCast(lvData.Items(address), AgentListItem).SecondaryText = CType(value, String)
                            Case AgentStatus.Running
                                DirectCast(lvData.Items(address), AgentListItem).TertiaryText = CType(value, String)
                            Case AgentStatus.Cancelled
                                DirectCast(lvData.Items(address), AgentListItem).FrameworkInfo = CType(value, FrameworkInfo)
                                ' Only a successful resolution whose first version entry is above
                                ' zero is passed to AddItem; otherwise just the row's framework
                                ' info is set.
                                If (value IsNot Nothing AndAlso value.Succeeded) Then
                                    If value.Versions._entries(0).Version > 0 Then
                                        lvData.AddItem(CType(lvData.Items(address), AgentListItem))
                                    End If
                                End If
                        End Select
                    Catch
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            Log.Error("Update List Error", ex)
        End Try
    End Sub

#Region " ContextMenu "
    ''' <summary>
    ''' Each context-menu helper acts only when at least one row is selected and hands the whole
    ''' selection to its start routine.
    ''' </summary>
    Private Sub InstallSelectedDevices()
        If lvData.SelectedItems IsNot Nothing Then
            If lvData.SelectedItems.Count > 0 Then
                InstallAgents(lvData.SelectedItems)
            End If
        End If
    End Sub

    Private Sub UninstallSelectedDevices()
        If lvData.SelectedItems IsNot Nothing Then
            If lvData.SelectedItems.Count > 0 Then
                StartUninstall(lvData.SelectedItems)
            End If
        End If
    End Sub

    Private Sub RescanSelectedDevices()
        If lvData.SelectedItems IsNot Nothing Then
            If lvData.SelectedItems.Count > 0 Then
                StartRelocate(lvData.SelectedItems)
            End If
        End If
    End Sub

    Private Sub GetDataForSelectedDevices()
        If lvData.SelectedItems IsNot Nothing Then
            If lvData.SelectedItems.Count > 0 Then
                StartLocalScan(lvData.SelectedItems)
            End If
        End If
    End Sub

    Private Sub ConfigureSelectedDevices()
        If lvData.SelectedItems IsNot Nothing Then
            If lvData.SelectedItems.Count > 0 Then
                StartConfigurationGet(lvData.SelectedItems)
            End If
        End If
    End Sub

    Private Sub GetLogOfSelectedDevice()
        If lvData.SelectedItems IsNot Nothing Then
            If lvData.SelectedItems.Count > 0 Then
                ' The dialog's result is not consulted; a log is requested only when a date was
                ' picked, and only for the first selected row.
                Dim dateForm As New LogDateSelectForm(_allowEdit)
                Dim result As DialogResult = dateForm.ShowDialog()
                If dateForm.SelectedDate.HasValue Then
                    StartGetLog(CType(lvData.SelectedItems(0), AgentListItem), dateForm.SelectedDate.Value)
                End If
            End If
        End If
    End Sub
#End Region

End Class
