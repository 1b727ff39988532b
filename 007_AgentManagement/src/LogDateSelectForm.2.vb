''' <summary>
''' Modal picker for a log file date. Accept stores the picker's value in SelectedDate and closes
''' the form, while Cancel resets it to Nothing and closes, so callers check HasValue after the form
''' closes.
''' </summary>
Public Class LogDateSelectForm

    Private mSelectedDate As Date?
    Public ReadOnly Property SelectedDate() As Date?
        Get
            Return Me.mSelectedDate
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Passing True shows the warning label that the designer hides.
    ''' </summary>
    Public Sub New(ByVal showWarning As Boolean)
        MyBase.New()
        InitializeComponent()
        Me.lblWarning.Visible = showWarning
    End Sub

    Private Sub FormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub bCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bCancel.Click
        Me.mSelectedDate = Nothing
        Me.Close()
    End Sub

    Private Sub bAccept_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bAccept.Click
        Me.mSelectedDate = Me.dtpDate.Value
        Me.Close()
    End Sub
End Class
