' Feeds the form's controls and menus to the localizer and keeps the SNMPv3 settings fields
' consistent with the chosen options. ApplyLocalization gathers the controls of the form, main
' menu and toolbar. It hands them to the translator together with the cached lists from
' GetStatusControls and GetDeviceMenus, then refreshes child controls, list items, the language
' combo and the branded captions. The SNMPv3 checkbox handler enables or clears the user and
' context fields, then reruns both protocol handlers, which decide whether each password box may
' be used.
Imports DalmeBex.DCA.GUI

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IMainView

    Private Delegate Sub IpListHandler(ByVal IPList As List(Of String))

    ''' <summary>
    ''' Once filled, the same list is returned on every call. The Static list lives as long as this
    ''' form instance, so the first call fixes its contents: children of pxyMain and
    ''' networkTransmissionControl are collected only then, and controls added to them later are not
    ''' included.
    ''' </summary>
    Public Function GetStatusControls() As List(Of Object) _
        Implements IMainView.GetLocalizableControls

        Static cachedObjects As List(Of Object) = New List(Of Object)

        If cachedObjects IsNot Nothing Then
            If cachedObjects.Count > 0 Then
                Return cachedObjects
            End If
        End If

        ' Entries are added as they are, so a control that is Nothing at the first call stays in
        ' the cached list as Nothing.
        With cachedObjects
            .Add(tvStatusSummary)
            .Add(lblStatusScanProgress)
            .Add(ToLabel)
            .Add(networkTransmissionControl.lblScanEstimate)
            .Add(lblAdvancedRecomThreadsVal)
            .Add(lblAdvancedCredentials)

            .Add(tscbLanguage)
            .Add(lblCommunicationUsingURL)
            .Add(txtAdvancedFocusInterval)

            .Add(lblTroubleshootingFilesInQueue)
            .Add(lblTroubleshootingFilesInArchive)

            .Add(cboNetworkDevice)
            .Add(lblDCAStatusDescr)

            .Add(chkAdvancedHostMask)

            .Add(mnuToolsReactivateDCA)
            .Add(chkAdvancedMsgSvr)

            .Add(Me)
            .Add(pxyMain)
            For Each item As Object In Localizer.CollectControls(pxyMain)
                .Add(item)
            Next
            .Add(networkTransmissionControl)
            For Each item As Object In Localizer.CollectControls(networkTransmissionControl)
                .Add(item)
            Next
        End With

        If cachedObjects Is Nothing Then
            cachedObjects = New List(Of Object)
        End If
        Return cachedObjects
    End Function

    ''' <summary>
    ''' Uses the same caching as GetStatusControls: the list is filled on the first call with the
    ''' two menus and then returned unchanged.
    ''' </summary>
    Public Function GetDeviceMenus() As List(Of Object) _
        Implements IMainView.GetExtraLocalizable

        Static cachedObjects As List(Of Object) = New List(Of Object)

        If cachedObjects IsNot Nothing Then
            If cachedObjects.Count > 0 Then
                Return cachedObjects
            End If
        End If

        With cachedObjects
            .Add(_serviceMenu)
            .Add(_contextMenuSecond)
        End With

        If cachedObjects Is Nothing Then
            cachedObjects = New List(Of Object)
        End If
        Return cachedObjects
    End Function

    Public Sub ApplyLocalization() Implements IMainView.ApplyLocalization
        ' Any exception below ends the method silently at the outer Catch and skips all later
        ' steps. For example, if cboNetworkDevice holds no items, assigning Items(0) throws, and
        ' the language combo and branded captions are not updated.
        Try
            Dim translator = Localizer.GetTranslator()

            Dim controls = Localizer.CollectControls(Me)
            controls.AddRange(Localizer.CollectControls(mnuMain))
            controls.AddRange(Localizer.CollectControls(tsMain))
            PopulateStatusTree()
            translator.TranslateControls(controls, Me.Name, GetStatusControls(), GetDeviceMenus())

            pxyMain.LogControl()

            networkTransmissionControl.SaveAndRefresh()

            fvTroubleshooting.PersistState()

            drcLocalRepeat.LocalizeControls()

            ' Wrapped separately so that a failure while translating the spin list does not skip
            ' the remaining steps. Each item's key is the control name plus its index, e.g. index
            ' 2 gives "dudAdvancedFocusUnit2".
            Try
                For i As Integer = 0 To dudAdvancedFocusUnit.Items.Count - 1
                    dudAdvancedFocusUnit.Items(i) = translator.Translate(dudAdvancedFocusUnit.Name & i, dudAdvancedFocusUnit.Items(i))
                Next
            Catch
            End Try

            cboNetworkDevice.Items(0) = translator.TranslateText("From Active Directory")

            BuildStatusMenu()
            ApplyTexts()

            ' Checked only when the translator's current culture equals its default culture.
            mnuLanguageWindowsDefault.Checked = IIf(translator.CurrentCulture.Equals(translator.DefaultCulture), True, False)
            mnuDummyLang.PerformClick()

            With tscbLanguage
                ' The index is saved before Clear and restored afterwards, so the same position
                ' stays selected. It still points to the same language only if CultureNames keeps
                ' its order.
                Dim selectedIndex As Integer = .SelectedIndex
                .Items.Clear()
                .Items.AddRange(translator.CultureNames.ToArray)
                .SelectedIndex = selectedIndex
            End With

            ' Each call keeps the default translateByName, so each key joins the form name and the
            ' control name with an underscore.
            Call SetBrandedText(lblDCAStatusDescr, "{0} Status")
            Call SetBrandedText(chkAdvancedHostMask, "Enable {0} Host Info Masking")
            Call SetBrandedText(chkAdvancedMsgSvr, "Show Realtime {0} Status")
            Call SetBrandedText(mnuToolsReactivateDCA, "Reactivate {0}")
        Catch
        End Try

    End Sub

    Private Sub SetBrandedText( _
        ByVal target As Object, _
        ByVal textFormat As String, _
        Optional ByVal translateByName As Boolean = True _
        ) Implements IMainView.SetLocalizedText

        ' target is an Object, so Text and Name are resolved at run time, and the branding name
        ' fills {0}. With translateByName set, the key is form name, "_", control name, e.g.
        ' "MainForm_lblDCAStatusDescr" when the form is named MainForm; otherwise the format
        ' string itself is translated.
        Dim branding As DCABranding = DCABranding.GetInstance()
        Dim translator As Localizer = Localizer.GetTranslator()

        With branding
            If translateByName Then
                target.Text = translator.Translate(Me.Name & "_" & target.Name, textFormat, .DCAName)
            Else
                target.Text = translator.TranslateText(textFormat, .DCAName)
            End If
        End With
    End Sub

    Private Sub OnSnmpEnabledChanged( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles chkAdvancedSNMP3Enabled.CheckedChanged

        ' Disabling also empties the user and context boxes, so the disabled fields hold no
        ' values.
        If chkAdvancedSNMP3Enabled.Checked Then
            cboAdvancedSNMP3AuthProtocol.Enabled = True
            cboAdvancedSNMP3PrivProtocol.Enabled = True
            txtAdvancedSNMP3AuthUser.Enabled = True
            txtAdvancedSNMP3Context.Enabled = True
        Else
            cboAdvancedSNMP3AuthProtocol.Enabled = False
            cboAdvancedSNMP3PrivProtocol.Enabled = False
            txtAdvancedSNMP3AuthUser.Enabled = False
            txtAdvancedSNMP3AuthUser.Text = ""
            txtAdvancedSNMP3Context.Enabled = False
            txtAdvancedSNMP3Context.Text = ""
        End If

        ' Called with Nothing arguments so the password boxes follow the new Enabled state of
        ' their combos: once the combos are disabled, both passwords are disabled and cleared.
        OnPrivProtocolChanged(Nothing, Nothing)
        OnAuthProtocolChanged(Nothing, Nothing)
    End Sub

    Private Sub OnPrivProtocolChanged( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles cboAdvancedSNMP3PrivProtocol.SelectedIndexChanged
        ' OrElse stops before ToUpper when nothing is selected. The comparison ignores case, so
        ' "None" or "none" also disables and clears the privacy password.
        If cboAdvancedSNMP3PrivProtocol.Enabled = False OrElse cboAdvancedSNMP3PrivProtocol.SelectedItem Is Nothing OrElse cboAdvancedSNMP3PrivProtocol.SelectedItem.ToUpper = "NONE" Then
            txtAdvancedSNMP3PrivPass.Enabled = False
            txtAdvancedSNMP3PrivPass.Text = ""
        Else
            txtAdvancedSNMP3PrivPass.Enabled = True
        End If
    End Sub

    Private Sub OnAuthProtocolChanged( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles cboAdvancedSNMP3AuthProtocol.SelectedIndexChanged
        ' Same rule as the privacy handler: the authentication password is usable only while its
        ' combo is enabled and holds a selection other than NONE in any case.
        If cboAdvancedSNMP3AuthProtocol.Enabled = False OrElse cboAdvancedSNMP3AuthProtocol.SelectedItem Is Nothing OrElse cboAdvancedSNMP3AuthProtocol.SelectedItem.ToUpper = "NONE" Then
            txtAdvancedSNMP3AuthPass.Enabled = False
            txtAdvancedSNMP3AuthPass.Text = ""
        Else
            txtAdvancedSNMP3AuthPass.Enabled = True
        End If
    End Sub

    Private Structure HostnameWorkArgs
        Public IPRangeOrHostnameToCheck As DeviceInfo
        Public resolveResult As Boolean
    End Structure

    Private Structure CommunicationWorkArgs
        Public NoSave As Boolean
        Public Result As ServiceRestarter.TransferResult
        Public CommunicationURL As String
    End Structure

End Class
