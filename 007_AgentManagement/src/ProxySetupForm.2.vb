' Dialog for editing proxy settings and testing them against a given server URL and port. On load
' it fills the embedded proxy control from stored settings and localizes the form's text. Test and
' Save both write the control's values into the shared DCASettings instance, and Test then tries a
' connection through those proxy settings. The localization members implement IMainView and hand
' cached control lists to the current Localizer.
Imports DalmeBex.DCA.GUI

Public Class ProxySetupForm

    Implements IMainView

    ''' <summary>
    ''' Used only to build the ConnectionTester. The port is kept as text and converted back with
    ''' CInt there, so 8080 round-trips as "8080".
    ''' </summary>
    Private mServerUrl As String
    Private mPort As String

    Public Sub New(ByVal serverUrl As String, ByVal port As Integer)
        MyBase.New()
        InitializeComponent()

        Me.mServerUrl = serverUrl
        Me.mPort = CStr(port)
    End Sub

    Private Sub FormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = ResourceLoader.getIcon("toolbox.ico")

        'load the proxy settings
        Me.pxyMain.LoadSettings(Nothing)
        Me.tslImage.Image = ResourceLoader.getImage("help.png")

        'set the control text
        Me.LocalizeControls()
    End Sub

    Private Sub bCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub bTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbTest.Click
        Dim langMgr As Localizer = Localizer.Current
        ' Settings are saved before the test because the tester reads ProxySettings from the
        ' shared DCASettings instance, not from the control. As a result, the edited values stay
        ' saved even when the test fails.
        Me.pxyMain.SaveSettings(DalmeBex.DCA.DCASettings.GetInstance)

        Dim intTest As New ConnectionTester(Me.mServerUrl, CInt(Me.mPort), DalmeBex.DCA.DCASettings.GetInstance.ProxySettings)

        ' When bSuccess is False, an OK-only failure notice is shown and the status image switches
        ' to the exclamation icon. The form stays open.
        If intTest.bSuccess = False Then
            Dim result As DialogResult = New MessageDialog( _
                    ResourceLoader.getImage("exclamation.png"), _
                    langMgr.Localize("Connection Failed"), _
                    ResourceLoader.getImage("exclamation_large.png"), _
                    langMgr.Localize("Your connection attempt failed. Please check your proxy settings and try again. In addition, you should ensure your server URL is correct"), _
                    MessageDialog.DialogButtons.OkOnly2).ShowDialog()
            Me.tslImage.Image = ResourceLoader.getImage("exclamation.png")
        Else
            Me.tslImage.Image = ResourceLoader.getImage("tick.png")
            Dim info As New MessageDialog( _
                    ResourceLoader.getImage("tick.png"), _
                    langMgr.Localize("Test Communication Success"), _
                    ResourceLoader.getImage("tick_large.png"), _
                    langMgr.Localize("The test communication was able to connect to the server.") & ControlChars.NewLine & ControlChars.NewLine & _
                    langMgr.Localize("Would you like to save and close?"), _
                    MessageDialog.DialogButtons.YesNo)
            Dim result As DialogResult = info.ShowDialog
            If info.ResultDialogButton = MessageDialog.ConfirmResult.Confirmed Then
                ' Passing Nothing for both arguments makes tsbSave_Click save without showing its
                ' own Settings Saved prompt. This method then closes the form.
                Me.tsbSave_Click(Nothing, Nothing)
                Me.Close()
            End If
        End If

    End Sub

    Private Sub tsbSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbSave.Click
        Dim langMgr As Localizer = Localizer.Current
        Me.pxyMain.SaveSettings(DalmeBex.DCA.DCASettings.GetInstance)
        Me.tslImage.Image = ResourceLoader.getImage("tick.png")

        ' Only a real click, with a non-null sender and event args, asks whether to close.
        ' Programmatic calls just save and update the status image.
        If e IsNot Nothing Then
            If sender IsNot Nothing Then
                Dim info As New MessageDialog( _
                        ResourceLoader.getImage("tick.png"), _
                        langMgr.Localize("Settings Saved"), _
                        ResourceLoader.getImage("tick_large.png"), _
                        langMgr.Localize("Settings were saved.") & ControlChars.NewLine & ControlChars.NewLine & _
                        langMgr.Localize("Would you like to close now?"), _
                        MessageDialog.DialogButtons.YesNo)
                Dim result As DialogResult = info.ShowDialog
                If info.ResultDialogButton = MessageDialog.ConfirmResult.Confirmed Then
                    Me.Close()
                End If
            End If
        End If
    End Sub

#Region " Language Support "

    Public Function GetProxyControls() As System.Collections.Generic.List(Of Object) Implements IMainView.GetLocalizableControls
        ' The Static local keeps the list across calls. The first call fills it with pxyMain and
        ' the controls that Localizer.GetControls returns for it, and later calls return that same
        ' list unchanged.
        Static proxyControls As New List(Of Object)
        If proxyControls IsNot Nothing Then
            If proxyControls.Count > 0 Then
                GetProxyControls = proxyControls
                Exit Function
            End If
        End If

        ' skipList is the same list object as proxyControls, so these additions fill the cached
        ' list.
        Dim skipList As List(Of Object) = proxyControls
        skipList.Add(Me.pxyMain)
        For Each control As Object In Localizer.GetControls(Me.pxyMain)
            skipList.Add(control)
        Next

        If proxyControls Is Nothing Then
            proxyControls = New List(Of Object)
        End If
        GetProxyControls = proxyControls
    End Function

    Public Function GetExtraControls() As System.Collections.Generic.List(Of Object) Implements IMainView.GetExtraLocalizable
        ' Nothing is ever added, so this list stays empty and each call falls through to return
        ' the same empty list.
        Static extraControls As New List(Of Object)
        If extraControls IsNot Nothing Then
            If extraControls.Count > 0 Then
                GetExtraControls = extraControls
                Exit Function
            End If
        End If

        Dim includeList As List(Of Object) = extraControls
        'none to add

        If extraControls Is Nothing Then
            extraControls = New List(Of Object)
        End If
        GetExtraControls = extraControls
    End Function

    Public Sub LocalizeControls() Implements IMainView.ApplyLocalization
        Dim lm As Localizer = Localizer.Current

        Dim skipList As New List(Of Object)
        ' Controls from the form and from tsActivation are gathered into one list. That list goes
        ' to ApplyLanguage together with the form name and the proxy and extra lists.
        skipList.AddRange(Localizer.GetControls(Me))
        skipList.AddRange(Localizer.GetControls(Me.tsActivation))

        lm.ApplyLanguage(skipList, Me.Name, Me.GetProxyControls, Me.GetExtraControls)
        Me.pxyMain.LogControl()
    End Sub

    ''' <summary>
    ''' Left empty, so status text requests made through IMainView have no effect on this form.
    ''' </summary>
    Public Sub ReportStatus(ByVal control As Object, ByVal suffix As String, Optional ByVal all As Boolean = True) Implements IMainView.SetLocalizedText
    End Sub

#End Region
End Class
