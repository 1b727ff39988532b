Imports DalmeBex.DCA.GUI

Partial Public Class CustomLoginForm
    Implements IMainView

    Private mSystemLanguage As Localizer = Localizer.GetTranslator()
    ''' <summary>
    ''' Starts True, so closing by Cancel or the window's close box leaves it set; only a valid OK
    ''' sets it False.
    ''' </summary>
    Private mCanceled As Boolean = True
    Private mUserName As String
    Private mPassword As String
    Private mDomain As String
    Private mMessage As String
    ''' <summary>
    ''' Creates the login form with custom text in either the customheader or customtext fields.
    ''' </summary>
    ''' <param name="CustomHeader">Image to be displayed in the customheader an small placeholder in the top right corner.</param>
    ''' <param name="CustomText">Custom text to be displayed in the text message area.</param>
    ''' <param name="CustomTextIcon">Icon to be displayed next to the custom text message.</param>
    ''' <param name="Message">Message to be displayed in the message area.</param>
    Public Sub New(ByVal CustomHeader As Image, ByVal CustomText As String, ByVal CustomTextIcon As Image, Optional ByVal Message As String = "")
        MyBase.New(CustomHeader, CustomText, CustomTextIcon)
        InitializeComponent()
        mMessage = Message
    End Sub

    ''' <summary>
    ''' Returns the Username that was entered on the form.
    ''' </summary>
    Public ReadOnly Property UserName() As String
        Get
            Return mUserName
        End Get
    End Property

    ''' <summary>
    ''' Returns the Password that was entered on the form.
    ''' </summary>
    Public ReadOnly Property Password() As String
        Get
            Return mPassword
        End Get
    End Property

    ''' <summary>
    ''' Returns the Domain that was entered on the form.
    ''' </summary>
    Public ReadOnly Property Domain() As String
        Get
            Return mDomain
        End Get
    End Property

    ''' <summary>
    ''' Returns if the form was canceled.
    ''' </summary>
    Public ReadOnly Property Canceled() As Boolean
        Get
            Return mCanceled
        End Get
    End Property

    ''' <summary>
    ''' Validates the form and saves the fields for use and closes the form.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOk.Click
        ' On invalid syntax nothing is stored and the form stays open, so the user can correct the
        ' entry.
        Dim credentials As New CredentialParser(txtUsername.Text)
        If credentials.IsValidSyntax Then
            mUserName = credentials.UsernameWithoutDomain
            ' When the typed name carries no domain, the default domain is used and the domain box
            ' is ignored; txtUsername_TextChanged disables that box in the same case.
            If credentials.DomainIsMissing Then
                mDomain = credentials.DefaultDomainIfDomainMissing
            Else
                mDomain = txtDomain.Text
            End If
            mPassword = txtPassword.Text
            mCanceled = False
            Me.Close()
        Else
            Dim mySystemLanguage As Localizer = Localizer.GetTranslator()
            Dim smallHeader As Bitmap = ResourceLoader.getImage("exclamation.png")
            Dim largeHeader As Bitmap = ResourceLoader.getImage("exclamation_large.png")
            Dim message As New MessageDialog(smallHeader, mySystemLanguage.Translate("Invalid Credentials"), largeHeader, mySystemLanguage.Translate("The credentials you have entered are not valid. Your username must start with an alphabetic letter and cannot be blank."), MessageDialog.DialogButtons.OkOnly2)
            Dim myResult As DialogResult = message.ShowDialog()
            message.Dispose()

            mySystemLanguage = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Closes the form when cancel is clicked.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCancel.Click
        Me.Close()
    End Sub

    Private Sub FrmCustomLogin_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' A Nothing or empty message skips the warning entirely.
        If Not String.IsNullOrEmpty(mMessage) Then
            ' The form stays hidden while the modal warning is open and is shown again once the
            ' warning is dismissed.
            Me.Hide()
            Dim mResult As DialogResult

            mResult = New MessageDialog(Me.Icon, Localizer.GetTranslator().Translate("Warning"), pbMessageIcon.Image, mMessage, "", MessageDialog.DialogButtons.OkOnly2).ShowDialog()

            MyBase.Show()
        End If
    End Sub

    Private Sub txtUsername_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUsername.TextChanged
        ' Reparsed on every change, so the domain box's enabled state always follows the name as
        ' typed.
        Dim credentials As New CredentialParser(txtUsername.Text)
        txtDomain.Enabled = Not credentials.DomainIsMissing
    End Sub

#Region "Language Localization Handler"

    Public Function GetInstances() As List(Of Object) Implements IMainView.GetLocalizableControls
        ' Static keeps this list across calls on the same instance, so Me is added once and later
        ' calls return the same list.
        Static lstControls As New List(Of Object)
        'return all required child controls.
        If lstControls IsNot Nothing AndAlso lstControls.Count > 0 Then Return lstControls

        lstControls.Add(Me)
        Return lstControls
    End Function

    Public Function GetParentList() As System.Collections.Generic.List(Of Object) Implements IMainView.GetExtraLocalizable
        ' SaveLayout passes this Nothing on as the parent list.
        Return Nothing
    End Function

    Public Sub SaveLayout() Implements IMainView.ApplyLocalization
        Dim myLang As Localizer = Localizer.GetTranslator()
        Dim myData As Object = myLang.GetControlData(Me)
        myLang.SaveControlLayout(myData, Me.Name, GetInstances(), GetParentList())

    End Sub

    Private Sub frmCustomLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Layout is saved on Load, before the form is first shown.
        Me.SaveLayout()
    End Sub

    Public Sub HandleMessage(ByVal sender As Object, ByVal e As String, Optional ByVal showMsg As Boolean = True) Implements IMainView.SetLocalizedText
    End Sub

#End Region

End Class
