Imports DalmeBex.DCA.GUI

''' <summary>The pictures a MessageDialog can be given by kind instead of by image.</summary>
Public Enum MessageDialogKind
    OkButton
    ErrorIcon
End Enum

''' <summary>
''' The console's message box: a title icon, a caption, a picture, the message and a row of
''' buttons. The button pressed is read back as a ConfirmResult; closing the window counts as No.
''' </summary>
Public Class MessageDialog
    Inherits MessageDialog2

    Public Enum DialogButtons
        YesNo
        OkOnly2
        YesNoCancel
    End Enum

    Public Enum ConfirmResult
        Declined = 0
        Confirmed = 1
        Yes = 1
        Cancel = 2
    End Enum

    ''' <summary>Raised as the dialog opens, so a caller can hide its progress window meanwhile.</summary>
    Public Event OnCloseForm()

    Protected ReadOnly MessageLabel As New Label With {.Location = New Point(80, 12), .MaximumSize = New Size(420, 0)}
    Protected ReadOnly ButtonRow As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
    Private _result As ConfirmResult = ConfirmResult.Declined

    Public Sub New(ByVal dialogIcon As Image, ByVal caption As String, ByVal messageImage As Image, ByVal message As String, ByVal buttons As DialogButtons)
        MyClass.New(dialogIcon, caption, messageImage, message)
        AddButtons(buttons)
    End Sub

    Public Sub New(ByVal dialogIcon As Icon, ByVal caption As String, ByVal messageImage As Image, ByVal message As String, ByVal details As String, ByVal buttons As DialogButtons)
        MyBase.New(dialogIcon, caption, messageImage)
        SetMessage(If(String.IsNullOrEmpty(details), message, message & vbCrLf & vbCrLf & details))
        AddButtons(buttons)
    End Sub

    Public Sub New(ByVal dialogIcon As MessageDialogKind, ByVal caption As String, ByVal messageImage As MessageDialogKind, ByVal message As String, ByVal buttons As DialogButtons)
        MyClass.New(KindImage(dialogIcon), caption, KindImage(messageImage), message, buttons)
    End Sub

    ''' <summary>A dialog without buttons, for a derived dialog to add its own.</summary>
    Protected Sub New(ByVal dialogIcon As Image, ByVal caption As String, ByVal messageImage As Image, ByVal message As String)
        MyBase.New(dialogIcon, caption, messageImage)
        SetMessage(message)
    End Sub

    Private Shared Function KindImage(ByVal kind As MessageDialogKind) As Image
        If kind = MessageDialogKind.ErrorIcon Then Return GUIImages.Images.CrossLargeImage
        Return GUIImages.Images.ExclamationImage
    End Function

    Private Sub SetMessage(ByVal message As String)
        MessageLabel.Text = message
        Controls.Add(MessageLabel)
        Controls.Add(ButtonRow)
        FitMessage()
        AddHandler MessageLabel.TextChanged, AddressOf FitMessage
        ClientSize = New Size(Math.Max(ClientSize.Width, 92 + MessageLabel.Width), Math.Max(81, 24 + MessageLabel.Height) + ButtonRow.Height)
    End Sub

    ''' <summary>
    ''' Sizes the label to its text wrapped at its widest, now and whenever the text changes:
    ''' Mono's AutoSize would give it one line a paragraph, cut at that width.
    ''' </summary>
    Private Sub FitMessage()
        MessageLabel.Size = MessageLabel.GetPreferredSize(New Size(MessageLabel.MaximumSize.Width, 0))
    End Sub

    Private Sub AddButtons(ByVal buttons As DialogButtons)
        Dim lang As Localizer = Localizer.GetTranslator()
        If buttons = DialogButtons.OkOnly2 Then
            AddButton(lang.Translate("OK"), ConfirmResult.Confirmed, DialogResult.OK)
            Return
        End If
        If buttons = DialogButtons.YesNoCancel Then AddButton(lang.Translate("Cancel"), ConfirmResult.Cancel, DialogResult.Cancel)
        AddButton(lang.Translate("No"), ConfirmResult.Declined, DialogResult.No)
        AddButton(lang.Translate("Yes"), ConfirmResult.Confirmed, DialogResult.Yes)
    End Sub

    Private Sub AddButton(ByVal text As String, ByVal result As ConfirmResult, ByVal dialogResult As DialogResult)
        AddButton(text, Sub()
                            _result = result
                            Me.DialogResult = dialogResult
                        End Sub)
    End Sub

    Protected Sub AddButton(ByVal text As String, ByVal onClick As Action)
        Dim b As New Button With {.Text = text, .AutoSize = True}
        AddHandler b.Click, Sub() onClick()
        ButtonRow.Controls.Add(b)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        RaiseEvent OnCloseForm()
        MyBase.OnLoad(e)
    End Sub

    Public ReadOnly Property Result As ConfirmResult
        Get
            Return _result
        End Get
    End Property
    Public ReadOnly Property ButtonClicked As ConfirmResult
        Get
            Return _result
        End Get
    End Property
    Public ReadOnly Property Response As ConfirmResult
        Get
            Return _result
        End Get
    End Property
    Public ReadOnly Property ReturnValue As ConfirmResult
        Get
            Return _result
        End Get
    End Property
    Public ReadOnly Property Choice As ConfirmResult
        Get
            Return _result
        End Get
    End Property
    Public ReadOnly Property SelectedOption As ConfirmResult
        Get
            Return _result
        End Get
    End Property
    Public ReadOnly Property ResultDialogButton As ConfirmResult
        Get
            Return _result
        End Get
    End Property

End Class

''' <summary>A MessageDialog that asks for a line of text, masked when it is a password.</summary>
Public Class MessageDialog3
    Inherits MessageDialog

    Public Enum MessageDialogAction
        Ok
        Cancel
    End Enum

    Private ReadOnly _input As New TextBox With {.Dock = DockStyle.Bottom}
    Private _action As MessageDialogAction = MessageDialogAction.Cancel

    Public Sub New(ByVal dialogIcon As Image, ByVal caption As String, ByVal messageImage As Image, ByVal message As String, ByVal isPassword As Boolean)
        MyBase.New(dialogIcon, caption, messageImage, message)
        _input.UseSystemPasswordChar = isPassword
        Controls.Add(_input)
        _input.BringToFront()
        ClientSize = New Size(ClientSize.Width, ClientSize.Height + _input.Height)
        Dim lang As Localizer = Localizer.GetTranslator()
        AddButton(lang.Translate("Cancel"), Sub()
                                                 _action = MessageDialogAction.Cancel
                                                 DialogResult = DialogResult.Cancel
                                             End Sub)
        AddButton(lang.Translate("OK"), Sub()
                                            _action = MessageDialogAction.Ok
                                            DialogResult = DialogResult.OK
                                        End Sub)
    End Sub

    Public ReadOnly Property InputText As String
        Get
            Return _input.Text
        End Get
    End Property
    Public ReadOnly Property Password As String
        Get
            Return _input.Text
        End Get
    End Property
    Public ReadOnly Property PasswordString As String
        Get
            Return _input.Text
        End Get
    End Property

    Public Shadows ReadOnly Property ButtonClicked As MessageDialogAction
        Get
            Return _action
        End Get
    End Property
    Public ReadOnly Property ResultButton As MessageDialogAction
        Get
            Return _action
        End Get
    End Property
    Public ReadOnly Property Action As MessageDialogAction
        Get
            Return _action
        End Get
    End Property

End Class
