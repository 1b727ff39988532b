Imports DalmeBex.DCA
Imports DalmeBex.DCA.GUI

''' <summary>
''' Activation with the server URL and a PIN (the setup wizard's ActivationControl in a dialog).
''' A successful activation marks the agent Activated; closing the dialog leaves it as it was.
''' </summary>
Public Class ActivationDialog
    Inherits MessageDialog

    Private WithEvents _activation As New ActivationControl

    Public Sub New(ByVal message As String)
        MyBase.New(GUIImages.Images.KeyImage, Localizer.GetTranslator().Translate("Activation"), GUIImages.Images.KeyLargeImage, message)
        _activation.Location = New Point(MessageLabel.Left, MessageLabel.Bottom + 12)
        _activation.ServerUrl = DCASettings.GetInstance().WebServiceURL
        Controls.Add(_activation)
        ClientSize = New Size(Math.Max(ClientSize.Width, _activation.Right + 12), _activation.Bottom + 12 + ButtonRow.Height)
        AddButton(Localizer.GetTranslator().Translate("Close"), AddressOf Close)
        AddButton(Localizer.GetTranslator().Translate("Activate"), AddressOf _activation.StartActivation)
    End Sub

    Private Sub OnActivated(ByVal succeeded As Boolean) Handles _activation.ActivationSucceeded
        If Not succeeded Then Return
        DCASettings.GetInstance().DCAActivationState = DCASettings.ActivationState.Activated
        DCASettings.Commit()
        DialogResult = DialogResult.OK
    End Sub

    Private Sub OnStatusMessage(ByVal message As String) Handles _activation.StatusMessage
        MessageLabel.Text = message
    End Sub
End Class

''' <summary>Asks which releases the update check offers: stable, beta or alpha.</summary>
Public Class ReleaseTypeDialog
    Inherits MessageDialog

    Private ReadOnly _choices As New Dictionary(Of RadioButton, UpdateChecker.ReleaseType)
    Private _cancelled As Boolean = True

    Public Sub New(ByVal dialogIcon As Image, ByVal caption As String, ByVal messageImage As Image)
        MyBase.New(dialogIcon, caption, messageImage, Localizer.GetTranslator().Translate("Which releases would you like to be offered?"))
        Dim top As Integer = MessageLabel.Bottom + 8
        For Each kind As UpdateChecker.ReleaseType In [Enum].GetValues(GetType(UpdateChecker.ReleaseType))
            Dim choice As New RadioButton With {.Text = Localizer.GetTranslator().Translate(kind.ToString()), .Location = New Point(MessageLabel.Left, top), .AutoSize = True,
                                                .Checked = (kind = CInt(DCASettings.GetInstance().ReleaseType))}
            _choices.Add(choice, kind)
            Controls.Add(choice)
            top += 24
        Next
        ClientSize = New Size(ClientSize.Width, top + 8 + ButtonRow.Height)
        AddButton(Localizer.GetTranslator().Translate("Cancel"), AddressOf Close)
        AddButton(Localizer.GetTranslator().Translate("OK"), Sub()
                                                                 _cancelled = False
                                                                 Close()
                                                             End Sub)
    End Sub

    Public ReadOnly Property WasCancelled As Boolean
        Get
            Return _cancelled
        End Get
    End Property

    Public ReadOnly Property SelectedReleaseType As UpdateChecker.ReleaseType
        Get
            Return _choices.First(Function(c) c.Key.Checked).Value
        End Get
    End Property
End Class
