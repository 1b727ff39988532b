' Shows a splash progress window from a background worker and repeatedly copies the shared
' _progressValue, _progressText and _hideProgress fields onto it until cancellation is requested;
' SuppressProgress and ResumeProgress flip the visibility flag that the loop reads.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IMainView

    Private Sub OnProgressDoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim frmProgress As SplashForm
        frmProgress = e.Argument
        If Not _hideProgress Then
            frmProgress.Show()
        End If
        ' The body runs at least once before checking for cancellation, and DoEvents keeps the
        ' window repainting.
        Do
            frmProgress.ProgressBar.Value = Convert.ToInt32(_progressValue)
            frmProgress.ProgressLabel.Text = _progressText
            frmProgress.Visible = Not _hideProgress
            Application.DoEvents()
        Loop While (Not DirectCast(sender, System.ComponentModel.BackgroundWorker).CancellationPending)
        frmProgress.Dispose()
        ' Marks the worker's completion as cancelled.
        e.Cancel = True
    End Sub

    Private Sub SuppressProgress()
        _hideProgress = True
    End Sub

    Private Sub ResumeProgress()
        _hideProgress = False
    End Sub

End Class
