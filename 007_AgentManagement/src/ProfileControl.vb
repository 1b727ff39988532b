' A fixed-size user control for picking, adding and deleting profiles through a combo box, with
' the actual create, delete and load work left to whoever handles its events. The add and delete
' buttons run confirmation dialogs and then raise ProfileCreated or ProfileDeleted. A change of
' selection raises ProfileSelected, and previousSelection filters out repeats. The owner fills the
' list with LoadProfiles and trims it with RemoveProfile. The localizer receives the combo box
' through RegisterWithLocalizer.
Imports DalmeBex.DCA
Imports DalmeBex.DCA.GUI

Public Class ProfileControl : Implements IMainView

#Region "Events"
    Public Delegate Sub ProfileSelectedHandler(ByVal sender As ProfileControl, ByVal Name As String)
    ''' <summary>
    ''' copyProfile is True when the user chose to copy the current profile's contents into the new
    ''' one, and False when they declined.
    ''' </summary>
    Public Delegate Sub NewProfileHandler(ByVal sender As ProfileControl, ByVal Name As String, ByVal copyProfile As Boolean)
    Public Delegate Sub ProfileDeletedHandler()

    Public Event ProfileCreated As NewProfileHandler
    Public Event ProfileDeleted As ProfileDeletedHandler
    Public Event ProfileSelected As ProfileSelectedHandler
#End Region

#Region "Variables"
    Private imgHelp As Image
    Private imgExclamation As Image
    Private imgExclamationLarge As Image
    Private imgHelpLarge As Image

    ''' <summary>
    ''' Starts as Nothing, which compares unequal to any non-empty name, so the first real selection
    ''' always raises ProfileSelected. LoadProfiles does not reset it.
    ''' </summary>
    Private previousSelection As String
#End Region

#Region "Sub New"
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.MaximumSize = Me.Size
        ' Setting the minimum and maximum to the designed size stops the control from being
        ' resized.
        Me.MinimumSize = Me.Size
    End Sub

    Private Sub UserControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These images are only set once Load has run, and bAdd_Click passes them straight to its
        ' dialogs.
        imgHelp = ResourceLoader.getImage("help.png")
        imgExclamation = ResourceLoader.getImage("exclamation.png")
        imgExclamationLarge = ResourceLoader.getImage("exclamation_large.png")
        imgHelpLarge = ResourceLoader.getImage("help_large.png")
    End Sub
#End Region

#Region "Control Specific Methods"
    Public Sub SetButtonsEnabled(ByVal canEdit As Boolean)
        bAdd.Enabled = canEdit
        bDelete.Enabled = canEdit
    End Sub

    Public Property SelectedProfile() As String
        Get
            ' SelectedItem is an Object, so it is converted to String on return.
            Return cboProfiles.SelectedItem
        End Get
        Set(ByVal value As String)
            cboProfiles.SelectedItem = value
        End Set
    End Property

    Public Sub RemoveProfile(ByVal sProfile As String)
        ' If the name is not in the list, nothing happens; Contains matches with case-sensitive
        ' string equality.
        If cboProfiles.Items.Count > 0 Then
            If cboProfiles.Items.Contains(sProfile) Then
                cboProfiles.Items.Remove(sProfile)
            End If
        End If
    End Sub

    Public Sub LoadProfiles(ByVal Profiles As List(Of String))
        ' A Nothing list leaves the current items untouched, while an empty list clears them.
        ' Items are added in the given order.
        If Not Profiles Is Nothing Then
            Dim i As Integer
            cboProfiles.Items.Clear()
            For Each Profile As String In Profiles
                i = cboProfiles.Items.Add(Profile)
            Next
        End If
    End Sub

    Private Sub bAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bAdd.Click
        Dim Culture As Localizer = Localizer.GetTranslator()

        Dim ProfileName As New MessageDialog3(imgHelp, Culture.GetText("New Profile"), imgHelpLarge, Culture.GetText("Enter the name you wish to use for your new scan profile") & vbCrLf & Culture.GetText("This profile will automatically be saved upon creation."), False)


        Dim dgShowDialog As DialogResult = ProfileName.ShowDialog

        ' If the dialog is not confirmed with Ok, or the text is empty, it closes without any
        ' event or message.
        If ProfileName.Action = MessageDialog3.MessageDialogAction.Ok Then
            If ProfileName.InputText <> String.Empty Then
                Dim sProfileName As String = ProfileName.InputText
                Dim AvailableProfiles As New List(Of String)
                'Convert all to upper case for checking whether profile exists to avoid case sensitive issues
                For Each profile As String In cboProfiles.Items
                    AvailableProfiles.Add(profile.ToUpper)
                Next

                ' Because both sides are upper-cased, entering "work" when "Work" is listed counts
                ' as a duplicate and shows the error dialog instead.
                If AvailableProfiles.Contains(sProfileName.ToUpper) = False Then
                    Dim CopyProfile As New MessageDialog(ResourceLoader.getImage("help.png"), _
                                                Culture.GetText("Copy Current Profile?"), _
                                                ResourceLoader.getImage("help_large.png"), _
                                                Culture.GetText("Would you like to copy all of the contents of the current profile to your new profile?"), _
                                                MessageDialog.DialogButtons.YesNo)
                    Dim cpDialogResult As DialogResult = CopyProfile.ShowDialog

                    ' If the copy dialog ends with neither Confirmed nor Declined, no profile is
                    ' created.
                    If CopyProfile.Result = MessageDialog.ConfirmResult.Confirmed Then
                        RaiseEvent ProfileCreated(Me, sProfileName, True)
                    ElseIf CopyProfile.Result = MessageDialog.ConfirmResult.Declined Then
                        RaiseEvent ProfileCreated(Me, sProfileName, False)
                    End If
                Else
                    'Tell them we don't do duplicate profiles
                    Dim ProfileExistsError As New MessageDialog(imgExclamation, _
                                                              Culture.GetText("Profile not created"), _
                                                              imgExclamationLarge, _
                                                              Culture.GetText("A profile with the same name exists, unable to create a profile with this name."), _
                                                              MessageDialog.DialogButtons.OkOnly2)

                    Dim pedDialogResult As DialogResult = ProfileExistsError.ShowDialog
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' ProfileSelected is raised only when the name differs from the last one raised, so
    ''' reselecting the same profile, or setting SelectedProfile to it, sends nothing. No selection
    ''' (Mono raises the event when the selected item is removed) sends nothing either.
    ''' </summary>
    Private Sub cboProfiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboProfiles.SelectedIndexChanged
        If cboProfiles.SelectedItem IsNot Nothing AndAlso cboProfiles.SelectedItem.ToString <> String.Empty Then
            If previousSelection <> cboProfiles.SelectedItem.ToString Then
                RaiseEvent ProfileSelected(Me, cboProfiles.SelectedItem.ToString)
                previousSelection = cboProfiles.SelectedItem.ToString
            End If
        End If
    End Sub

    Private Sub bDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bDelete.Click
        Dim Culture As Localizer = Localizer.GetTranslator()

        ' The guard checks the profile held in DCASettings.CurrentProfile, not the combo
        ' selection, and compares exactly against "Default". The same setting supplies the name
        ' shown in the confirmation text.
        If DCASettings.CurrentProfile = "Default" Then
            Dim DeleteError As New MessageDialog(ResourceLoader.getImage("exclamation.png"), _
                                                          Culture.GetText("Cannot delete Default profile"), _
                                                          ResourceLoader.getImage("exclamation_large.png"), _
                                                          Culture.GetText("The Default profile cannot be deleted, please select another profile and try again."), _
                                                          MessageDialog.DialogButtons.OkOnly2)

            Dim ddDialogResult As DialogResult = DeleteError.ShowDialog
        Else

            Dim DeleteProfile As New MessageDialog(ResourceLoader.getImage("help.png"), _
                                                 Culture.GetText("Delete profile?"), _
                                                 ResourceLoader.getImage("help_large.png"), _
                                                 Culture.GetText("Are you sure you wish to delete {0}?", DCASettings.CurrentProfile), _
                                                 MessageDialog.DialogButtons.YesNo)
            Dim dpDialogResult As DialogResult = DeleteProfile.ShowDialog

            If DeleteProfile.Result = MessageDialog.ConfirmResult.Confirmed Then
                ' The event carries no name, so handlers must work out which profile to delete
                ' from their own state, such as DCASettings.CurrentProfile.
                RaiseEvent ProfileDeleted()
            End If
        End If

        Culture = Nothing
    End Sub

    Public Function GetCachedComponents() As System.Collections.Generic.List(Of Object) Implements IMainView.GetLocalizableControls
        ' A Static local keeps one list for the life of the process. The first call adds
        ' cboProfiles, and each later call returns that same list without adding again.
        Static li As New List(Of Object)
        If li IsNot Nothing Then
            If li.Count > 0 Then Return li

        End If
        li.Add(cboProfiles)
        If li Is Nothing Then li = New List(Of Object)
        Return li
    End Function
    Public Function GetExcludedComponents() As List(Of Object) Implements IMainView.GetExtraLocalizable
        ' Returning Nothing passes no extra controls to the localizer.
        Return Nothing
    End Function

    Public Sub RegisterWithLocalizer() Implements IMainView.ApplyLocalization
        Dim culture As Localizer = Localizer.GetTranslator()
        ' Registers under the control's Name with the cached list, so the combo box is the only
        ' component handed over.
        culture.AddProfileControl(Me, Me.Name, GetCachedComponents(), GetExcludedComponents())
    End Sub

#End Region

#Region "ISecureControl"
    Public Sub HandleHelpRequest(ByVal client As Object, ByVal key As String, Optional ByVal requestPassword As Boolean = True) Implements IMainView.SetLocalizedText

    End Sub
#End Region

End Class
