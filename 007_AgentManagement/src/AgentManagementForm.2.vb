' Sets up and tears down the local agent management window: it builds the right-click menu,
' prepares the form on load and settles profile changes on close. Loading applies branding and a
' localized title, assigns toolbar images, sets credentials from the current settings profile,
' limits the thread count and then loads installer status. On closing, any running scan is stopped
' first. If the settings profile now differs from the active one, the user chooses Yes, No or
' Cancel, and Cancel keeps the form open. The result is left in _selectedProfile, which
' OpenedProfile exposes.
Imports DalmeBex.DCA.Helpers
Imports DalmeBex.DCA.GUI
Imports DalmeBex.DCA.Common
Imports DalmeBex.DCA

Partial Public Class AgentManagementForm
    Inherits System.Windows.Forms.Form
    Implements IMainView

#Region "Winform Designer Declarations"

#End Region

#Region "Profile"

    ''' <summary>
    ''' Gives the profile that OnFormClosing settled on: the settings' current profile, or
    ''' _activeProfile when the user answered Yes.
    ''' </summary>
    Public ReadOnly Property OpenedProfile() As String
        Get
            Return _selectedProfile
        End Get
    End Property

#End Region

#Region "Context menu, load and close of Form"

    Private Sub BuildContextMenu()
        Dim loc As Localizer = Localizer.GetInstance()

        _contextMenu = New ContextMenuStrip
        With _contextMenu
            .Items.Add(loc.Translate("Install"), Nothing, AddressOf OnInstallClick)
            .Items.Add(loc.Translate("Uninstall"), Nothing, AddressOf OnUninstallClick)
            .Items.Add(loc.Translate("Re-Scan"), Nothing, AddressOf OnRescanClick)
            .Items.Add(loc.Translate("Get Data"), Nothing, AddressOf OnGetDataClick)
            .Items.Add(loc.Translate("Configure"), Nothing, AddressOf OnConfigureClick)
            .Items.Add(loc.Translate("Get Log Files"), Nothing, AddressOf OnGetLogFilesClick)
        End With

        ' Opening passes True and Closing passes False to UpdateToolbarState, so the toolbar state
        ' follows whether the menu is shown.
        AddHandler _contextMenu.Opening, AddressOf OnContextMenuOpening
        AddHandler _contextMenu.Closing, AddressOf OnContextMenuClosing

    End Sub

    Private Sub OnContextMenuOpening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Me.UpdateToolbarState(True)
    End Sub

    Private Sub OnContextMenuClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Me.UpdateToolbarState(False)
    End Sub

    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim loc As Localizer = Localizer.GetInstance()

        ' A running scan is stopped before any prompt, even if the close is later cancelled.
        If Me.engine.IsBusy = True Then Me.engine.StopScan()

        _selectedProfile = DCASettings.CurrentProfile
        ' When the profiles match, no dialog is shown and the close goes ahead.
        If Not _activeProfile.Equals(_selectedProfile) Then
            Dim box As New MessageDialog( _
             _imageSet.HelpImage, _
             loc.Translate("Profile has been changed"), _
             _imageSet.HelpLargeImage, _
             loc.Translate("The profile has been changed since this window was opened, would you like this change to reflect in the main configuration screen?"), _
             MessageDialog.DialogButtons.YesNoCancel)
            Dim dr As DialogResult = box.ShowDialog()
            ' Yes brings back _activeProfile and reloads it. No leaves the current profile as it
            ' is. Cancel sets e.Cancel so the form stays open.
            If box.SelectedOption = MessageDialog.ConfirmResult.Yes Then
                _selectedProfile = _activeProfile
                DCASettings.LoadProfile(_selectedProfile)
            ElseIf box.SelectedOption = MessageDialog.ConfirmResult.Cancel Then
                e.Cancel = True
            End If
        End If
        loc = Nothing

        Log.LogInfo("Closing Local Agent Management")
    End Sub

    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Log.LogInfo("Opening Local Agent Management")

        Dim brand As GUI.DCABranding = GUI.DCABranding.GetInstance()

        Me.Icon = brand.MainIcon
        ' The template is set first so the lookup key becomes the form name, an underscore and the
        ' template. For example "AgentManagementForm_{0} - Local Agent Management", with
        ' brand.DCAName filling {0}.
        Me.Text = "{0} - Local Agent Management"
        Me.Text = Localizer.GetInstance().TranslateDefault(Me.Name & "_" & Me.Text, "{0} - Local Agent Management", brand.DCAName)
        brand = Nothing

        lblStatus.Text = Localizer.GetInstance().Translate("Status")
        ' The progress bar is stretched to the form width less 285, so a 1000-pixel form gives
        ' 715.
        tsProgressBar.Size = New Size(Me.Width - 285, tsProgressBar.Size.Height)

        'Images
        With _imageSet
            tsTopCancel.Image = .CrossImage
            tsTopSpecify.Image = .KeyImage
            tsTopScanAll.Image = .ZoomImage
            tsTopCurrentUser.Image = .UserImage
            tsBottomGetData.Image = .GetDataImage
            tsBottomInstall.Image = .InstallImage
            tsBottomRescan.Image = .RescanImage
            tsBottomUninstall.Image = .UninstallImage
            tsBottomSpecify.Image = .FolderExploreImage
            tsBottomDefault.Image = .FolderGoImage
        End With

        Me.MinimumSize = New Drawing.Point(800, 550)

        RebindItemChecked()

        Dim p As DCASettings.Profile = DCASettings.GetInstance().Profiles(DCASettings.CurrentProfile)

        'Sets the auth image and the default user.
        If p.LocalUser <> "" Then
            Me.SetCredentials(p.LocalUser, p.LocalPass, p.LocalDomain)
            If Me.ValidateCredentials() Then
                Me.tsTopAuthentication.Image = _imageSet.AcceptImage
            Else
                Me.tsTopAuthentication.Image = _imageSet.HelpImage
            End If
        Else
            Me.SetDefaultCredentials()
            Me.tsTopAuthentication.Image = _imageSet.AcceptImage
        End If

        ' A setting of zero or less becomes 1, so 0 gives 1 and 8 stays 8.
        Me._maxThreads = IIf(p.MaxThreads <= 0, 1, p.MaxThreads)
        p = Nothing

        Log.LogInfo("Performing translation")
        SaveLayout()

        ' The profile combo is set to the current profile only after the layout is saved.
        cboProfiles.SelectedItem = DCASettings.CurrentProfile

        LoadInstallerStatus()

    End Sub

#End Region

End Class
