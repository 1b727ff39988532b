Imports System.IO
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Threading
Imports AgentManagement
Imports DalmeBex.Common.Communication.Activation.WebService
Imports DalmeBex.DCA

''' <summary>
''' The console's start as My.Application runs it: MainForm through the EULA and the setup
''' wizard to the loaded main window. A timer on the form's thread plays the user: it accepts the
''' EULA, gives the wizard the server stand-in on 127.0.0.1 and a PIN (the activation fails),
''' chooses to continue unactivated, and dismisses the messages on the way.
''' </summary>
Public Class ConsoleStartTests

    ''' <summary>The console runs in a domain based where AgentManagement.exe is: its data directory.</summary>
    <Fact>
    Public Sub StartOpensMainWindowThroughEulaAndWizard()
        Dim setup As New AppDomainSetup With {.ApplicationBase = Path.GetDirectoryName(GetType(MainForm).Assembly.Location)}
        Dim domain As AppDomain = AppDomain.CreateDomain("console", Nothing, setup)
        CType(domain.CreateInstanceAndUnwrap(GetType(ConsoleRun).Assembly.FullName, GetType(ConsoleRun).FullName), ConsoleRun).Run()
    End Sub

    <Fact>
    Public Sub EulaHashCheck()
        Dim accepted As String = Helpers.StringFunctions.GetInstance().MD5(Helpers.Copyright.GetEulaText())
        Assert.True(StringEncrypter.MD5StringCompare(accepted))
        Assert.False(StringEncrypter.MD5StringCompare(""))
        Assert.False(StringEncrypter.MD5StringCompare(Helpers.StringFunctions.GetInstance().MD5("an older licence")))
    End Sub

End Class

Public Class ConsoleRun
    Inherits MarshalByRefObject

    Private Shared ReadOnly DataDir As String = AppPaths.GetDataDirectory()
    Private Shared _server As SoapStandIn
    Private Shared ReadOnly _seen As New List(Of String)

    Public Sub Run()
        Check(AddressOf Start)
    End Sub

    ''' <summary>Assertion failures are passed back as plain exceptions: xunit's don't cross domains.</summary>
    Friend Shared Sub Check(ByVal test As Action)
        Try
            test()
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Sub

    Private Sub Start()
        Dim form As MainForm = OpenMainWindow(AddressOf PlayUser)

        ' The activation was tried and failed: nothing was stored that would pass the gate.
        Assert.Contains("Activation Failure", File.ReadAllText(ErrorLog.FilePath))
        Dim settings As DCASettings = DCASettings.GetInstance()
        Assert.Equal(DCASettings.ActivationState.Unactivated, settings.DCAActivationState)
        Assert.Equal("", settings.EncryptionKey)
        Assert.True(StringEncrypter.MD5StringCompare(settings.MD5Eula))
        Assert.True(Directory.Exists(Path.Combine(DataDir, "Logs")))

        form.Invoke(New MethodInvoker(Sub()
                                          Assert.StartsWith("Printer DCA v. ", form.Text)
                                          Assert.Equal(4, Find(Of TabControl)(form, "tcMain").TabPages.Count)
                                          Dim tree As TreeView = Find(Of TreeView)(form, "tvStatusSummary")
                                          Assert.NotNull(tree.Nodes("General"))
                                          Assert.NotNull(tree.Nodes("Profiles").Nodes("Default"))
                                          Assert.Equal("Default", Find(Of ProfileControl)(form, "pcScan").SelectedProfile)
                                          Assert.Equal(30D, Find(Of NumericUpDown)(form, "nudCommunicationWSTimeout").Value)

                                          ' Saving takes the form's values into DCAService.ini and PrinterDCA.pfc.
                                          Find(Of NumericUpDown)(form, "nudCommunicationWSTimeout").Value = 45
                                          Find(Of CheckBox)(form, "chkNetworkRapidScan").Checked = True
                                          Find(Of ToolStrip)(form, "tsMain").Items("tsMainSave").PerformClick()

                                          ' Tools > Local Agent Management opens its window (the player closes it).
                                          CType(Find(Of MenuStrip)(form, "mnuMain").Items("mnuTools"), ToolStripMenuItem).DropDownItems("mnuToolsLocalAgent").PerformClick()
                                      End Sub))
        Assert.Contains("AgentManagementForm:Printer DCA - Local Agent Management", _seen)
        Assert.False(DCASettings.ChangesMade())
        settings.ReadSettings(Path.Combine(DataDir, "DCAService.ini"))
        Assert.Equal(45000, settings.WebServiceTimeout)
        Assert.True(settings.Profiles("Default").RapidScanEnabled)
        Assert.Equal(DCASettings.ActivationState.Unactivated, settings.DCAActivationState)

        ' The service's IPC endpoint (registered here, as the service's own test does): the console
        ' sees the service run and shows the scan it reports; a forced scan stays refused while
        ' the agent is not activated.
        ChannelServices.RegisterChannel(New IpcChannel("dcaserver"), False)
        RemotingConfiguration.RegisterWellKnownServiceType(GetType(IpcService.RemoteService), "remote", WellKnownObjectMode.Singleton)
        Dim remote As IPFRemote.IPFRemote = CType(Activator.GetObject(GetType(IPFRemote.IPFRemote), "ipc://dcaserver/remote"), IPFRemote.IPFRemote)
        remote.ScanStatus = New IPFRemote.StateClass With {.Profile = "Default", .ScanState = IPFRemote.SyncState.Active, .INDEXIP = 3, .TOTALIP = 10}
        Dim progress As String = ""
        For attempt As Integer = 1 To 20
            Thread.Sleep(500)
            form.Invoke(New MethodInvoker(Sub() progress = Find(Of Label)(form, "lblStatusScanProgress").Text))
            If progress.Contains("3/10") Then Exit For
        Next
        Assert.Equal("Profile: Default" & vbCrLf & "Scan: (3/10)", progress)
        remote.ScanStatus = New IPFRemote.StateClass With {.ScanState = IPFRemote.SyncState.Completed}
        Thread.Sleep(1000)
        Dim launched As String = Nothing
        AddHandler IpcService.RemoteService.ProfileChanged, Sub(name) launched = name
        form.Invoke(New MethodInvoker(Sub() Find(Of ToolStrip)(form, "tsMain").Items("tsMainForceScan").PerformClick()))
        Assert.Contains("MessageDialog:DCA Not Active", _seen)
        Assert.Null(launched)
    End Sub

    ''' <summary>
    ''' Starts the console on fresh settings and a thread of its own, the player acting on its
    ''' dialogs every 300 ms, and returns the main window once shown.
    ''' </summary>
    Friend Shared Function OpenMainWindow(ByVal player As Action) As MainForm
        For Each file As String In {"DCAService.ini", DCASettings.ConfigFileName}
            IO.File.Delete(Path.Combine(DataDir, file))
        Next
        _server = New SoapStandIn(Function(operation) SoapStandIn.Text(New ActivationResponse() With {.Succeeded = False}.SerializeToXml()))
        Dim shown As New ManualResetEvent(False)
        Dim form As MainForm = Nothing
        Dim ui As New Thread(Sub()
                                 Dim driver As New Windows.Forms.Timer With {.Interval = 300}
                                 AddHandler driver.Tick, Sub() player()
                                 driver.Start()
                                 form = New MainForm()
                                 AddHandler form.Shown, Sub() shown.Set()
                                 Application.Run(form)
                             End Sub)
        ui.IsBackground = True
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Assert.True(shown.WaitOne(TimeSpan.FromMinutes(3)), "the main window did not open")
        Return form
    End Function

    ''' <summary>Acts on the top dialog, the way a user accepting every default would.</summary>
    Friend Shared Sub PlayUser()
        Dim top As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso Not TypeOf f Is SplashForm AndAlso Not TypeOf f Is MainForm)
        If top Is Nothing Then Return
        ' The activation's failure message is shown from the activation's worker thread.
        If top.InvokeRequired Then
            top.BeginInvoke(New MethodInvoker(Sub() Answer(top)))
            Return
        End If
        If Not _seen.Contains(top.GetType().Name & ":" & top.Text) Then _seen.Add(top.GetType().Name & ":" & top.Text)
        If TypeOf top Is EulaForm Then
            Find(Of ToolStrip)(top, "tsEULA").Items("cmdAccept").PerformClick()
        ElseIf TypeOf top Is AgentManagementForm Then
            top.Close()
        ElseIf TypeOf top Is SetupWizardForm Then
            Dim stepName As String = Find(Of TabControl)(top, "tcMain").SelectedTab.Name
            If stepName = "tpActivation" AndAlso Find(Of TextBox)(top, "txtServerURL").Text = "" Then
                Find(Of TextBox)(top, "txtServerURL").Text = _server.Url & "Main.asmx"
                Find(Of MaskedTextBox)(top, "txtPIN").Text = "ABCD1234"
            End If
            Dim button As Button = Find(Of Button)(top, If(stepName = "tpComplete", "cmdFinish", "cmdNext"))
            If button.Enabled AndAlso button.Visible Then button.PerformClick()
        Else
            Answer(top)
        End If
    End Sub

    ''' <summary>Presses Yes or OK, or Ignore where Mono reports a drawing failure (the progress window draws from a second thread).</summary>
    Private Shared Sub Answer(ByVal dialog As Form)
        AllControls(dialog).OfType(Of Button)().LastOrDefault(Function(b) {"Yes", "OK", "Ignore"}.Contains(b.Text.Replace("&", "")))?.PerformClick()
    End Sub

    Friend Shared Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Friend Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True).First(), T)
    End Function

End Class
