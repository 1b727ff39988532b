' Binds the agent's proxy settings, held in a DCASettings object, to a WinForms user control and
' back again. LoadSettings copies the stored values into the text boxes and checks the matching
' radio buttons and checkbox. Those assignments fire the CheckedChanged handlers, which enable or
' disable the authentication-type and credential control groups so the form matches the chosen
' mode. SaveSettings reads the controls back. When a custom server or port fails validation it
' first prompts through MessageDialog3, and it then writes either the full set of values or a
' cleared set when no proxy is chosen. A KeyPress filter limits the port box to digits with a
' value no higher than 65535.
Imports DalmeBex.DCA
Imports DalmeBex.DCA.GUI
Imports System.Windows.Forms
Imports DalmeBex.Common

Partial Public Class ProxySettingsControl
    Implements IMainView

    ''' <summary>
    ''' Each collection holds controls that share an Enabled state. They are filled by
    ''' InitializeControlGroups after InitializeComponent has created the controls, because before
    ''' that the control fields are Nothing.
    ''' </summary>
    Private serverControls As New Collection
    Private authTypeControls As New Collection
    Private credentialControls As New Collection

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Selecting the first credential type gives SaveSettings an item to parse even if the user
        ' never opens the list.
        cboCredentialType.SelectedIndex = 0
        InitializeControlGroups()
    End Sub

    Private Sub InitializeControlGroups()
        With serverControls
            .Add(lblCommunicationServer)
            .Add(txtCommunicationServer)
            .Add(lblCommunicationPort)
            .Add(txtCommunicationPort)
            .Add(pnlProxyAuthentication)
        End With
        With authTypeControls
            .Add(rdoCustomAuthentication)
            .Add(rdoDefaultAuthentication)
        End With
        With credentialControls
            .Add(bCommunicationLoadCurrent)
            .Add(lblCommunicationCredentialType)
            .Add(cboCredentialType)
            .Add(lblCommunicationProxyUsername)
            .Add(lbCommunicationlProxyPassword)
            .Add(lblCommunicationProxyDomain)
            .Add(txtCommunicationProxyUsername)
            .Add(txtCommunicationProxyPassword)
            .Add(txtCommunicationProxyDomain)
        End With
    End Sub

    ''' <summary>
    ''' Each item is cast to Control as the loop runs, so a collection holding any other object
    ''' would raise InvalidCastException. An empty collection changes nothing.
    ''' </summary>
    Private Sub SetEnabled(ByRef controls As Collection, ByVal enabled As Boolean)
        For Each ctl As Control In controls
            ctl.Enabled = enabled
        Next
    End Sub

#Region "Control Events"

    ''' <summary>
    ''' This runs both when this radio becomes checked and when it loses the check to another proxy
    ''' radio, so the Else branch disables the server and port fields whenever another mode is
    ''' picked. The authentication-type radios follow the checkbox's current state.
    ''' </summary>
    Private Sub rdoCustomProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoCustomProxy.CheckedChanged
        If rdoCustomProxy.Checked Then
            txtCommunicationServer.Enabled = True
            txtCommunicationPort.Enabled = True
            lblCommunicationServer.Enabled = True
            lblCommunicationPort.Enabled = True
        Else
            txtCommunicationServer.Enabled = False
            txtCommunicationPort.Enabled = False
            lblCommunicationServer.Enabled = False
            lblCommunicationPort.Enabled = False
        End If
        pnlProxyAuthentication.Enabled = True
        SetEnabled(authTypeControls, chkUseProxyAuthentication.Checked)
    End Sub

    ''' <summary>
    ''' The credential fields follow only this radio. When the authentication checkbox is cleared,
    ''' chkUseProxyAuthentication_CheckedChanged disables them again whatever this radio shows.
    ''' </summary>
    Private Sub rdoCustomAuthentication_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoCustomAuthentication.CheckedChanged
        If rdoCustomAuthentication.Checked Then
            bCommunicationLoadCurrent.Enabled = True
        Else
            bCommunicationLoadCurrent.Enabled = False
        End If
        SetEnabled(credentialControls, rdoCustomAuthentication.Checked)
    End Sub

    Private Sub bCommunicationLoadCurrent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCommunicationLoadCurrent.Click
        txtCommunicationProxyDomain.Text = Environment.UserDomainName
        txtCommunicationProxyUsername.Text = Environment.UserName
    End Sub

    ''' <summary>
    ''' Both branches clear the authentication checkbox and disable the auth-type and credential
    ''' groups; they differ only in whether the authentication panel stays usable. Leaving No proxy
    ''' therefore also resets authentication. When the checkbox was checked, clearing it raises its
    ''' own CheckedChanged handler as well.
    ''' </summary>
    Private Sub rdoNoProxy_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoNoProxy.CheckedChanged
        If rdoNoProxy.Checked Then
            pnlProxyAuthentication.Enabled = False

            chkUseProxyAuthentication.Checked = False
            SetEnabled(authTypeControls, chkUseProxyAuthentication.Checked)
            SetEnabled(credentialControls, False)
        Else
            pnlProxyAuthentication.Enabled = True

            chkUseProxyAuthentication.Checked = False
            SetEnabled(authTypeControls, chkUseProxyAuthentication.Checked)
            SetEnabled(credentialControls, False)
        End If
    End Sub

    ''' <summary>
    ''' Credentials are enabled only when both the checkbox and the custom-authentication radio are
    ''' checked. For example, with the checkbox on and Windows authentication selected, the IIf
    ''' yields False.
    ''' </summary>
    Private Sub chkUseProxyAuthentication_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseProxyAuthentication.CheckedChanged
        SetEnabled(authTypeControls, chkUseProxyAuthentication.Checked)
        SetEnabled(credentialControls, CBool(IIf(chkUseProxyAuthentication.Checked, rdoCustomAuthentication.Checked, False)))
    End Sub

    Private Sub rdoWindowsProxy_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoWindowsProxy.CheckedChanged
        pnlProxyAuthentication.Enabled = True
        SetEnabled(authTypeControls, chkUseProxyAuthentication.Checked)
    End Sub
#End Region

#Region "IMainView"
    ''' <summary>
    ''' With no argument, the shared DCASettings instance is read. The radio and checkbox
    ''' assignments below raise CheckedChanged only when a state actually changes, and those
    ''' handlers set the Enabled states. The proxy-type radio is set before the checkbox, so
    ''' handlers that read the checkbox see its old value until the checkbox's own handler runs.
    ''' </summary>
    Public Sub LoadSettings(Optional ByVal settings As DCASettings = Nothing)
        If settings Is Nothing Then
            settings = DCASettings.GetInstance
        End If
        With settings
            txtCommunicationServer.Text = .ProxyServer
            txtCommunicationPort.Text = .ProxyPort
            txtCommunicationProxyDomain.Text = .ProxyDomain
            txtCommunicationProxyUsername.Text = .ProxyUser
            txtCommunicationProxyPassword.Text = .ProxyPassword
            ' The text fields are already filled above for every proxy type. The branches here
            ' mainly choose the radios, and the CustomProxy and CustomAuthentication cases rewrite
            ' the same values.
            If .ProxyServerType <> ProxyEnums.ProxyType.None Then
                Select Case .ProxyServerType
                    Case ProxyEnums.ProxyType.DefaultProxy
                        rdoWindowsProxy.Checked = True
                    Case ProxyEnums.ProxyType.CustomProxy
                        rdoCustomProxy.Checked = True
                        txtCommunicationServer.Text = .ProxyServer
                        txtCommunicationPort.Text = .ProxyPort
                End Select
                Select Case .ProxyAuthenticationType
                    Case ProxyEnums.ProxyAuth.NoAuthentication
                        chkUseProxyAuthentication.Checked = False
                    Case ProxyEnums.ProxyAuth.CustomAuthentication
                        chkUseProxyAuthentication.Checked = True
                        rdoCustomAuthentication.Checked = True
                        txtCommunicationProxyDomain.Text = .ProxyDomain
                        txtCommunicationProxyUsername.Text = .ProxyUser
                        txtCommunicationProxyPassword.Text = .ProxyPassword
                        ' The combo item is matched by the enum member's name, the same text that
                        ' SaveSettings later parses back with Enum.Parse.
                        cboCredentialType.SelectedItem = System.Enum.GetName(GetType(ProxyEnums.ProxyCredential), .ProxyCredentialType)
                    Case ProxyEnums.ProxyAuth.WindowsAuthentication
                        chkUseProxyAuthentication.Checked = True
                        rdoDefaultAuthentication.Checked = True
                End Select
            Else
                ' Checking No proxy runs rdoNoProxy_CheckedChanged, which clears the
                ' authentication checkbox, while the stored text values stay in the boxes.
                rdoNoProxy.Checked = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Validation happens before anything is written. For a custom proxy, a non-blank server that
    ''' fails ValidateHost and a port that fails IsValidPort each open an input dialog.
    ''' </summary>
    Public Sub SaveSettings(ByVal settings As DCASettings)
        With settings
            If Not rdoNoProxy.Checked Then
                If rdoCustomProxy.Checked AndAlso Not ValidationHelper.IsBlank(txtCommunicationServer.Text) Then
                    If Not ValidationHelper.ValidateHost(txtCommunicationServer.Text, True) Then
                        With New MessageDialog3(ResourceLoader.getImage("help.png"), Localizer.GetTranslator().Translate("Invalid Proxy Server"), ResourceLoader.getImage("help_large.png"), Localizer.GetTranslator().Translate("Invalid Proxy Server, please enter a valid proxy. If you provide an invalid Server, proxy settings will not save."), False)
                            .ShowDialog()
                            ' A blank reply passes this test and clears the server field. A
                            ' non-blank invalid reply reloads the controls from the
                            ' still-unchanged settings object and calls SaveSettings again. The
                            ' checks then run once more on the stored values and prompt again if
                            ' those fail too.
                            If Not ValidationHelper.IsBlank(.InputText) AndAlso Not ValidationHelper.ValidateHost(.InputText, True) Then
                                LoadSettings(settings)
                                SaveSettings(settings)
                                Return
                            Else
                                txtCommunicationServer.Text = .InputText
                            End If
                        End With
                    End If
                End If
                If rdoCustomProxy.Checked AndAlso Not ValidationHelper.IsValidPort(txtCommunicationPort.Text) Then
                    With New MessageDialog3(ResourceLoader.getImage("help.png"), Localizer.GetTranslator().Translate("Invalid Proxy Server Port"), ResourceLoader.getImage("help_large.png"), Localizer.GetTranslator().Translate("Invalid Proxy Server Port, please enter a valid port. If you provide an invalid port, proxy settings will not save."), False)
                        .ShowDialog()
                        ' This check has no blank exemption: any reply that fails IsValidPort
                        ' leads to the same reload and retry.
                        If Not ValidationHelper.IsValidPort(.InputText) Then
                            LoadSettings(settings)
                            SaveSettings(settings)
                            Return
                        Else
                            txtCommunicationPort.Text = .InputText
                        End If
                    End With
                End If

                ' Server and port are also saved for the Windows proxy, carrying whatever the
                ' disabled boxes hold.
                .ProxyServer = txtCommunicationServer.Text
                .ProxyPort = txtCommunicationPort.Text

                ' Select Case True takes the first checked radio. If none is checked,
                ' ProxyServerType keeps its previous value.
                Select Case True
                    Case rdoNoProxy.Checked : .ProxyServerType = ProxyEnums.ProxyType.None
                    Case rdoWindowsProxy.Checked : .ProxyServerType = ProxyEnums.ProxyType.DefaultProxy
                    Case rdoCustomProxy.Checked : .ProxyServerType = ProxyEnums.ProxyType.CustomProxy
                End Select

                ' If the checkbox is on but neither authentication radio is checked,
                ' ProxyAuthenticationType is left as it was.
                If chkUseProxyAuthentication.Checked Then
                    Select Case True
                        Case rdoDefaultAuthentication.Checked : .ProxyAuthenticationType = ProxyEnums.ProxyAuth.WindowsAuthentication
                        Case rdoCustomAuthentication.Checked
                            .ProxyAuthenticationType = ProxyEnums.ProxyAuth.CustomAuthentication

                            ' Parsing ignores case and reads the same enum-name text that
                            ' LoadSettings selects in the combo.
                            .ProxyCredentialType = System.Enum.Parse(GetType(ProxyEnums.ProxyCredential), CStr(cboCredentialType.SelectedItem), True)
                    End Select
                Else
                    .ProxyAuthenticationType = ProxyEnums.ProxyAuth.NoAuthentication
                End If

                ' Credentials are written for every authentication choice, including no
                ' authentication, so any text left in the boxes is kept.
                .ProxyUser = txtCommunicationProxyUsername.Text
                .ProxyPassword = txtCommunicationProxyPassword.Text
                .ProxyDomain = txtCommunicationProxyDomain.Text
            Else
                ' No proxy clears every proxy field and resets the credential type to Kerberos, so
                ' a later LoadSettings shows empty boxes and checks No proxy.
                .ProxyServer = ""
                .ProxyPort = ""
                .ProxyServerType = ProxyEnums.ProxyType.None
                .ProxyAuthenticationType = ProxyEnums.ProxyAuth.NoAuthentication
                .ProxyCredentialType = ProxyEnums.ProxyCredential.Kerberos
                .ProxyUser = ""
                .ProxyPassword = ""
                .ProxyDomain = ""
            End If
        End With
    End Sub

    Private Sub txtCommunicationPort_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCommunicationPort.KeyPress
        ' Backspace (8) always passes so digits can be deleted. The limit is checked on the text
        ' as it would be after the key, with the digit replacing any selection at the caret. For
        ' example, with the caret at the end, "6553" + "5" = 65535 is allowed, but "6553"
        ' + "6" = 65536 is rejected.
        If e.KeyChar <> ChrW(8) Then
            ' If user types a char that isn't a digit, ignore it
            If Not IsNumeric(e.KeyChar) Then
                ' Setting Handled keeps the TextBox from inserting the typed character.
                e.Handled = True
                ' If adding the new number will cause the port to be higher than 65535, ignore it

            ElseIf Integer.Parse(txtCommunicationPort.Text.Remove(txtCommunicationPort.SelectionStart, txtCommunicationPort.SelectionLength).Insert(txtCommunicationPort.SelectionStart, e.KeyChar.ToString())) > 65535 Then
                e.Handled = True

            End If
        End If
    End Sub

    Public Function GetErrorList() As System.Collections.Generic.List(Of Object) Implements IMainView.GetLocalizableControls
        Return Nothing
    End Function

    Public Function GetWarningList() As System.Collections.Generic.List(Of Object) Implements IMainView.GetExtraLocalizable
        Return Nothing
    End Function

    ''' <summary>
    ''' Translates the controls found by GetControlList under this control's Name. The Nothing
    ''' results of GetErrorList and GetWarningList are passed as the two extra lists.
    ''' </summary>
    Public Sub LogControl() Implements IMainView.ApplyLocalization
        Localizer.GetTranslator.TranslateControls(Localizer.GetControlList(Me), Me.Name, GetErrorList, GetWarningList)
    End Sub

    Public Sub NotifyChange(ByVal item As Object, ByVal text As String, Optional ByVal recursive As Boolean = True) Implements IMainView.SetLocalizedText

    End Sub
#End Region


End Class
