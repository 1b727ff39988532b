' Collects a server URL and a PIN from the user, checks them, and runs device activation on a
' background worker so the form stays responsive. StartActivation validates the input, locks the
' text boxes and starts bgwActivate. The worker tests the connection and, if the server answers,
' passes the discovered activation endpoint to AttemptActivation. That method calls the activation
' web service and, on success, saves the shared secret, URL and endpoints into DCASettings. Status
' text from the worker reaches the label through WriteOutput, and RunWorkerCompleted unlocks the
' inputs and raises ActivationSucceeded with the _cancel flag.
Imports DalmeBex.Common.Communication.Activation.WebService
Imports DalmeBex.Common.Communication.WebService
Imports DalmeBex.DCA
Imports DalmeBex.DCA.GUI
Imports DalmeBex.DCA.GUI.DCAActivation_WS

Public Class ActivationControl : Implements IMainView
#Region "Properties"
    Public Event ActivationSucceeded As ActivationSucceededHandler
    Public Event StatusMessage As StatusMessageHandler
    Public Event ReadyForActivationChanged As ReadyChangedHandler
    ''' <summary>
    ''' Set to True only on the success path of AttemptActivation, and reported as the success value
    ''' through ActivationSucceeded when the worker finishes.
    ''' </summary>
    Private _cancel As Boolean = False
    ''' <summary>
    ''' Shared by every instance of the control.
    ''' </summary>
    Private Shared Log As New AppLogger("PrinterDCA", "_Default")

    Public Delegate Sub ReadyChangedHandler(ByVal readyForActivation As Boolean)
    Public Delegate Sub ActivationSucceededHandler(ByVal Success As Boolean)
    Public Delegate Sub StatusMessageHandler(ByVal Message As String)
    ''' <summary>
    ''' Lets WriteOutput re-invoke itself on the UI thread.
    ''' </summary>
    Private Delegate Sub SetLabelTextHandler(ByVal WriteString As String, ByVal myLabel As Control)
#End Region

#Region "Window Form Helper Overrides"
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        Me.MaximumSize = New Point(Me.Width, Me.Height)
        Me.MinimumSize = Me.MaximumSize

    End Sub 'New

    ''' <summary>
    ''' Reads and writes the text box directly, so setting it raises TextChanged and therefore
    ''' ReadyForActivationChanged.
    ''' </summary>
    Public Property ServerUrl() As String
        Get
            Return txtServerURL.Text
        End Get
        Set(ByVal value As String)
            txtServerURL.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Calls made while the worker is busy are ignored, so a second run cannot overlap the first.
    ''' The empty-field check comes first because IsProtocolValid may overwrite the URL box.
    ''' </summary>
    Public Sub StartActivation()
        If Not bgwActivate.IsBusy Then
            If String.IsNullOrEmpty(txtServerURL.Text) OrElse String.IsNullOrEmpty(txtPIN.Text) Then
                RaiseEvent StatusMessage(Localizer.GetInstance.T("Invalid server and/or PIN code."))
            ElseIf Not IsProtocolValid() Then
                RaiseEvent StatusMessage(Localizer.GetInstance.T("The protocol you have entered was invalid. Valid protocols include ""http://"" and ""https://"". Please check the server URL and try again."))
            Else
                imgLoading.Image = ResourceLoader.getImage("loaderbar.gif")
                imgLoading.Visible = True
                ' The worker reads both text boxes directly, so they stay disabled until
                ' RunWorkerCompleted re-enables them.
                txtPIN.Enabled = False
                txtServerURL.Enabled = False
                bgwActivate.RunWorkerAsync()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Any exception is caught here, shown in a dialog and logged, so
    ''' RunWorkerCompleted always runs without an error and _cancel keeps whatever value it had.
    ''' </summary>
    Private Sub bgwActivate_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwActivate.DoWork
        Dim lang As Localizer = Localizer.GetInstance
        Dim exclamation_icon As System.Drawing.Image = ResourceLoader.getImage("exclamation.png")
        Dim tick_icon As System.Drawing.Image = ResourceLoader.getImage("tick.png")
        Dim exclamation_icon_large As System.Drawing.Image = ResourceLoader.getImage("exclamation_large.png")
        Dim tick_icon_large As System.Drawing.Image = ResourceLoader.getImage("tick_large.png")

        Try
            ' Tests the entered URL through the configured proxy settings before any activation
            ' call is made.
            Dim testServerAccess As New ConnectionTester(txtServerURL.Text, 20000, DCASettings.GetInstance.ProxySettings)
            WriteOutput(lang.T("Attempting to connect to your server..."), lblStatus)
            If (testServerAccess.canEstablishConnection) Then
                WriteOutput(lang.T("Connected. Parsing communication settings..."), lblStatus)
                ' A short pause keeps the parsing message visible before the tester's own message
                ' replaces it.
                Threading.Thread.Sleep(1000)
                WriteOutput(testServerAccess.message, lblStatus)
                WriteOutput(lang.T("Attempting activation..."), lblStatus)
                ' Activation goes to the endpoint reported by the connection tester, while the
                ' typed URL is what gets saved as WebServiceURL.
                AttemptActivation(testServerAccess.DCAActivationProxy, txtServerURL.Text)
            Else
                ' If the server is unreachable, a fixed outside page is fetched to tell a general
                ' network problem from a server-specific one.
                WriteOutput(lang.T("Testing Connection..."), lblStatus)

                Dim connResult As New PageFetcher.FetchResult

                connResult = PageFetcher.FetchPage("http://networktest.example/", DCASettings.GetInstance.ProxySettings)

                ' A result code of 0 produces the "could not connect" dialog. Any other code is
                ' written to the status label as code and message, and a description line is added
                ' only when Description is non-empty.
                If (connResult.Code = 0) Then
                    Dim tmpRes As System.Windows.Forms.DialogResult = (New MessageDialog(exclamation_icon, _
                                                lang.T("Activation"), exclamation_icon_large, _
                                                lang.T("Activation failed: could not connect to your PFE server with the information you provided. If necessary you may configure proxy settings for connecting to your server."), _
                                                MessageDialog.DialogButtons.OkOnly2)).ShowDialog()
                Else
                    If connResult.Description = "" Then
                        WriteOutput(lang.T("Connection Failed") & vbCrLf & connResult.Code & ": " & connResult.Message & vbCrLf, lblStatus)
                    Else
                        WriteOutput(lang.T("Connection Failed") & vbCrLf & connResult.Code & ": " & connResult.Message & vbCrLf & lang.T("Description: {0}", connResult.Description) & vbCrLf, lblStatus)
                    End If
                End If
            End If

            testServerAccess = Nothing
        Catch ex As Exception
            Dim tmpRes As System.Windows.Forms.DialogResult = (New MessageDialog(exclamation_icon, _
                                                        lang.T("Activation"), exclamation_icon_large, _
                                                        lang.T("Activation failed: A programming error has occured. Save this error message for technical support: {0}", ex.Message) & vbCrLf & lang.T("Please check the log file for a more detailed description of the error."), _
                                                        MessageDialog.DialogButtons.OkOnly2)).ShowDialog()

            Log.HandleException(lang.T("An undefined error has occured during activation"), ex)
        End Try

    End Sub

    ''' <summary>
    ''' When called off the UI thread, it re-invokes itself through Me.Invoke. Invoke is
    ''' synchronous, so the worker waits until the label is updated, and the nested call then takes
    ''' the direct branch.
    ''' </summary>
    Private Sub WriteOutput(ByVal WriteString As String, ByVal myLabel As Control)
        If myLabel.InvokeRequired Then
            Dim d As New SetLabelTextHandler(AddressOf WriteOutput)
            Me.Invoke(d, New Object() {WriteString, myLabel})
        Else
            myLabel.Text = WriteString
        End If
    End Sub

    ''' <summary>
    ''' Sends the PIN and the local instance ID to the activation service. Only Success changes
    ''' settings. Every other result code, including unknown ones through Case Else, becomes a
    ''' localized message that is shown in a dialog and logged together with the server's
    ''' ResultComment.
    ''' </summary>
    Private Sub AttemptActivation(ByVal nActivationProxy As String, ByVal nServerURL As String)
        Dim lang As Localizer = Localizer.GetInstance
        Dim exclamation_icon As System.Drawing.Image = ResourceLoader.getImage("exclamation.png")
        Dim tick_icon As System.Drawing.Image = ResourceLoader.getImage("tick.png")
        Dim exclamation_icon_large As System.Drawing.Image = ResourceLoader.getImage("exclamation_large.png")
        Dim tick_icon_large As System.Drawing.Image = ResourceLoader.getImage("tick_large.png")

        Dim activationResponse As ActivationResponse = Nothing
        Dim settings As DCASettings = DCASettings.GetInstance
        activationResponse = New ActivationWebServiceProxyHelper(New DCAActivation(), nActivationProxy, settings.WebServiceTimeout, _
            settings.ProxySettings).Activate(Me.txtPIN.Text, _
                New Helpers.DCAInstance().ID)

        Dim errorMessage As String = ""
        Select Case activationResponse.Result
            Case WebServiceResultCodeEnum.Success
                WriteOutput(lang.T("Activation Succeeded. Attempting to write configuration file..."), lblStatus)
                ' The shared secret returned by the server becomes the encryption key, and the
                ' typed URL, not the activation proxy, is stored as the web service URL.
                settings.EncryptionKey = activationResponse.SharedSecret
                settings.WebServiceURL = nServerURL
                settings.DiscoveredEndpoints = EndpointDiscovery.getAllEndpoints

                ' An empty discovery result is replaced by a single placeholder entry, so the list
                ' is never left empty. The Default profile's MainIPList is filled from it only
                ' when that list is empty, so an existing list is kept.
                If CollectionHelper.isListEmpty(settings.DiscoveredEndpoints) Then settings.DiscoveredEndpoints = New List(Of String)(New String() {"Undiscovered"})
                If CollectionHelper.isListEmpty(settings.Profiles("Default").MainIPList) Then settings.Profiles("Default").MainIPList = settings.DiscoveredEndpoints

                ' Settings are committed before the remote configuration sync runs; neither
                ' returned flag is checked later in this method.
                Dim configCreated As Boolean = DCASettings.Commit()
                Dim xmlCreated As Boolean = ServiceRestarter.SyncRemoteConfig

                ' When the message server is enabled, a remoting proxy on the IPC channel is asked
                ' to fetch the settings again. A failure is only logged, so activation still
                ' counts as successful.
                If settings.StartMessageServer Then
                    Try
                        Dim messageClient As IDcaService = Activator.GetObject(GetType(IDcaService), "ipc://dcaserver/remote")
                        messageClient.GetSettings()
                    Catch
                        Log.Write("Failed to notify the IPC service of the settings change.")
                    End Try
                End If
                ' The pause keeps the configuration message visible before "Success!" replaces it.
                Threading.Thread.Sleep(1000)

                WriteOutput(lang.T("Success!"), lblStatus)
                _cancel = True
            Case WebServiceResultCodeEnum.AlreadyActivated
                errorMessage = lang.T("Activation failed: This PIN has been used to activate another {0}.", DCABranding.GetInstance.DCAName)
            Case WebServiceResultCodeEnum.ExpiredPIN
                errorMessage = lang.T("Activation failed: the PIN entered has expired. Obtain a different PIN and try again.")
            Case WebServiceResultCodeEnum.NotYetActivated
                errorMessage = lang.T("Activation failed: the {0} has not been activated yet.", DCABranding.GetInstance.DCAName)
            Case WebServiceResultCodeEnum.ProgrammaticError
                errorMessage = lang.T("Activation failed: An error has occurred on the PFE server.")
            Case WebServiceResultCodeEnum.WrongPIN
                errorMessage = lang.T("Activation failed: The PIN is not in the correct format. Check the PIN code and try again.")
            Case WebServiceResultCodeEnum.UnDefinedPIN
                errorMessage = lang.T("Activation failed: The PIN you entered does not exist on the PFE server. Check the PIN code and try again.")
            Case Else
                errorMessage = lang.T("Activation failed: An undefined error has occurred during activation, please try again. Obtaining a new PIN may solve this issue.")
        End Select
        ' The failure dialog opens from the worker thread and blocks it until dismissed, so
        ' RunWorkerCompleted runs only after the user closes it.
        If Not activationResponse.Result = WebServiceResultCodeEnum.Success Then
            Dim tmpRes As System.Windows.Forms.DialogResult = (New MessageDialog(exclamation_icon, _
                                                    lang.T("Activation"), exclamation_icon_large, errorMessage, _
                                                    MessageDialog.DialogButtons.OkOnly2)).ShowDialog()
            Log.Write(lang.T("Activation Failure ({0}):", activationResponse.Result.ToString) & vbCrLf & activationResponse.ResultComment)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork returns. The one-second sleep blocks the UI so the final
    ''' status stays visible before it is cleared.
    ''' </summary>
    Private Sub bgwActivate_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwActivate.RunWorkerCompleted
        imgLoading.Image = Nothing
        imgLoading.Visible = False
        txtPIN.Enabled = True
        txtServerURL.Enabled = True
        Threading.Thread.Sleep(1000)
        WriteOutput("", lblStatus)
        RaiseEvent ActivationSucceeded(_cancel)
    End Sub
    Private Function IsProtocolValid() As Boolean
        Dim serverURL As String = txtServerURL.Text.ToUpper()
        If serverURL.Contains("://") AndAlso Not (serverURL.StartsWith("HTTP") Or serverURL.StartsWith("HTTPS")) Then
            txtServerURL.Text = DCASettings.GetInstance.WebServiceURL
            txtServerURL.Focus()
            Return False
        End If

        Return True
    End Function
#End Region

#Region "IMainView"
    Public Function GetLocalizableControls() As System.Collections.Generic.List(Of Object) Implements IMainView.GetLocalizableControls
        ' Because the list is Static, it persists across calls: the three controls are added on
        ' the first call, and later calls return the same list.
        Static controls As New List(Of Object)

        If controls Is Nothing OrElse controls.Count <= 0 Then
            controls.Add(txtPIN)
            controls.Add(txtServerURL)
            controls.Add(lblStatus)
        End If
        Return controls
    End Function

    ''' <summary>
    ''' No extra components need translation, so Nothing is passed on to translateControls.
    ''' </summary>
    Public Function GetLocalizableComponents() As System.Collections.Generic.List(Of Object) Implements IMainView.GetExtraLocalizable
        Return Nothing
    End Function

    Public Sub ApplyLocalization() Implements IMainView.ApplyLocalization
        Dim lang As Localizer = Localizer.GetInstance
        ' Translates the control texts under the "ActivationControl" key.
        lang.translateControls("ActivationControl", GetLocalizableControls, GetLocalizableComponents)
    End Sub

    Public Sub SetLocalizedText(ByVal target As Object, ByVal text As String, Optional ByVal updateEnabledState As Boolean = True) Implements IMainView.SetLocalizedText

    End Sub

    ''' <summary>
    ''' Both text boxes share this handler, so an edit in either one updates the ready state.
    ''' </summary>
    Private Sub txtPIN_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtServerURL.TextChanged, txtPIN.TextChanged
        RaiseReadyChanged()
    End Sub
    Public Sub RaiseReadyChanged()
        ' The control is ready when the URL is non-empty and the PIN mask is completely filled.
        ' Because this method is public, a host can query the initial state before any edit.
        RaiseEvent ReadyForActivationChanged(Not String.IsNullOrEmpty(txtServerURL.Text) AndAlso txtPIN.MaskFull)
    End Sub


#End Region


End Class
