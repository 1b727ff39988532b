''' <summary>
''' Tracks critical failures of the web service. After MaxAttempts in a row the web service
''' counts as disabled and scheduled scans pause; each failure doubles the wait before the next
''' check (from 5 minutes, at most a day). A success resets it.
''' </summary>
Public Class ServiceStatus

    Private Const MaxAttempts As Integer = 3
    Private Const FirstWaitMs As Integer = 300000
    Private Const LongestWaitMs As Integer = 86400000

    Private Shared _instance As ServiceStatus
    Private _attempts As Integer

    Public Shared Function GetInstance() As ServiceStatus
        If _instance Is Nothing Then _instance = New ServiceStatus
        Return _instance
    End Function

    Public ReadOnly Property IsWebServiceDisabled As Boolean
        Get
            Return _attempts >= MaxAttempts
        End Get
    End Property

    Public Sub TickRetryAttempt()
        _attempts += 1
    End Sub

    Public Sub ResetErrorStatus()
        _attempts = 0
    End Sub

    ''' <summary>The wait before the next check after critical failures; 0 when there were none.</summary>
    Public Function GetTransmissionExpireTimeMs() As Integer
        If _attempts = 0 Then Return 0
        Return CInt(Math.Min(LongestWaitMs, FirstWaitMs * Math.Pow(2, _attempts - 1)))
    End Function

    ''' <summary>The settings file the service reads.</summary>
    Public Function GetSettingsSource() As String
        Return AppPaths.GetExecutablePath() & My.Resources.SettingsFileName
    End Function

End Class

Public Class SettingsStore
    Public Shared Sub LoadSettings(ByVal settings As DCASettings, ByVal source As String)
        settings.ReadSettings(source)
    End Sub
End Class
