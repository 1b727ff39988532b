' Shows the license text and either records acceptance or ends the whole process. With bClose
' False, the form offers Accept and Decline, and any way of closing it other than Accept ends the
' application with End. That works because the closing handler checks appClosedByUs, which Accept
' sets just before calling Close. With bClose True, only a Close button is offered and closing the
' form does not end the process. Accepting stores an MD5 hash of the license text in the settings
' and commits them.
Imports System.Drawing.Printing
Imports DalmeBex.DCA
Imports DalmeBex.DCA.GUI

Public Class EulaForm
    Implements IConfigView

    ''' <summary>
    ''' Accept and Close set this just before calling Close, so the closing handler lets the form
    ''' close instead of ending the process.
    ''' </summary>
    Private appClosedByUs As Boolean = False
    ''' <summary>
    ''' True in view-only mode, where closing the form by any route never ends the process.
    ''' </summary>
    Private _close As Boolean = False

    ''' <summary>
    ''' bClose True shows only the Close button; False shows Accept and Decline instead.
    ''' </summary>
    Public Sub New(Optional ByVal bClose As Boolean = False)
        MyBase.New()
        Me.InitializeComponent()
        Me.cmdAccept.Visible = Not bClose
        Me.cmdDecline.Visible = Not bClose
        Me.cmdClose.Visible = bClose
        Me._close = bClose
    End Sub

    ''' <summary>
    ''' Ends the application unless the form is in view-only mode or one of its own buttons started
    ''' the close.
    ''' </summary>
    Private Sub frmDCAEula_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not Me._close Then
            If Not Me.appClosedByUs Then
                End
            End If
        End If
    End Sub

    Private Sub frmDCAEula_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '********* LOAD EULA
        Me.txtEULA.Text = Helpers.Copyright.GetEulaText()
        Me.cmdAccept.Image = ResourceLoader.getImage("accept.png")
        Me.cmdDecline.Image = ResourceLoader.getImage("cancel.png")
        Me.cmdPrint.Image = ResourceLoader.getImage("printer.png")
        Me.cmdClose.Image = ResourceLoader.getImage("door_out.png")
        Me.Icon = ResourceLoader.getIcon("toolbox.ico")

        Me.txtEULA.SelectionStart = 0
        Me.txtEULA.SelectionLength = 0
        Me.LocalizeControls()
        Dim bf As Boolean = Me.Focus

        RaiseEvent Accepted()
    End Sub
    Public Delegate Sub AcceptedHandler()
    Public Event Accepted As AcceptedHandler
    Private Sub cmdAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAccept.Click
        ' Stores the MD5 of the exact license text that was shown, so any later change to that
        ' text produces a different hash.
        DCASettings.GetInstance.MD5Eula = Helpers.StringFunctions.GetInstance.MD5(Helpers.Copyright.GetEulaText())
        Dim bCommit As Boolean = DCASettings.Commit()
        ' Set before Close so the closing handler treats this as an accepted close rather than a
        ' decline.
        Me.appClosedByUs = True
        Me.Close()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.appClosedByUs = True
        Me.Close()
    End Sub
    Private Sub cmdDecline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDecline.Click
        ' Ends the process directly, unless an earlier button has already set appClosedByUs.
        If Not Me.appClosedByUs Then
            End
        End If
    End Sub
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        Dim PrintDialog As New PrintDialog
        PrintDialog.UseEXDialog = True
        If PrintDialog.ShowDialog() = DialogResult.OK Then
            ' Prints a fresh copy of the license text, not the text box contents, in 12-point
            ' Arial on the printer picked in the dialog.
            Dim pd As New PrintMe(Helpers.Copyright.GetEulaText())
            pd.pf = New Font("Arial", 12)
            pd.PrinterSettings = PrintDialog.PrinterSettings
            pd.Print()
        End If
    End Sub

    Private Sub frmDCAEula_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Brings the window to the foreground once it is shown; the returned flag is not used.
        Dim bFocus As Boolean = NativeMethods.SetForegroundWindow(Me.Handle)
    End Sub

#Region " Printing "
    ''' <summary>
    ''' The Static list is filled with the license text box on the first call and then reused on
    ''' later calls for this form. The translator receives it as the localizable set.
    ''' </summary>
    Public Function GetPrintableControls() As List(Of Object) Implements IConfigView.GetLocalizableControls
        Static _list As List(Of Object) = New List(Of Object)
        If _list IsNot Nothing AndAlso _list.Count > 0 Then
            Return _list
        End If
        _list.Add(Me.txtEULA)
        If _list Is Nothing Then
            _list = New List(Of Object)
        End If
        Return _list
    End Function
    Public Function GetIgnoredControls() As List(Of Object) Implements IConfigView.GetExtraLocalizable
        Return Nothing
    End Function
    ''' <summary>
    ''' Collects controls from both the form and its tool strip, then translates them under the
    ''' form's Name.
    ''' </summary>
    Public Sub LocalizeControls() Implements IConfigView.ApplyLocalization
        Dim currentTranslator As Translator = Translator.GetTranslator()
        Dim controls As New List(Of Object)
        controls.AddRange(CType(Translator.GetControls(Me), List(Of Object)))
        controls.AddRange(CType(Translator.GetControls(Me.tsEULA), List(Of Object)))
        currentTranslator.TranslateControls(controls, Me.Name, GetPrintableControls(), GetIgnoredControls())
    End Sub
    ''' <summary>
    ''' Empty body; calls through the interface do nothing.
    ''' </summary>
    Public Sub Notify(ByVal target As Object, ByVal message As String, Optional ByVal show As Boolean = True) Implements IConfigView.SetLocalizedText

    End Sub
#End Region

End Class
