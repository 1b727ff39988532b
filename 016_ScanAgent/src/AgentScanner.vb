' Holds one scanner's run flags, tuning values, label lookups and protocol command strings,
' releases resources through a dispose path that runs cleanup only once, and declares events
' reporting status, requests, progress, completion, errors and cancellation.
Imports DalmeBex.DCA.ScanEngine.Local.LocalTransmission

Partial Public Class AgentScanner
    Implements IDisposable

    Private _disposed As Boolean = False        ' To detect redundant calls
    Private _isRunning As Boolean
    Private _cancelled As Boolean
    Private _isConfigured As Boolean
    ''' <summary>
    ''' A private per-instance lock object, so locking on it cannot contend with outside code that
    ''' locks the scanner itself.
    ''' </summary>
    Private _osInfoLock As Object = New Object()
    Private _retryCount As Integer
    Private _pollIntervalMs As Integer
    Private _maxItems As Integer
    Private _port As Integer
    Private _labelLookup As DeviceRegistry.CommandCodecCollection
    ''' <summary>
    ''' Two-level lookup: the outer key is the local info object, the inner key an integer.
    ''' </summary>
    Private _jalrovikScanLabelsByInfo As Dictionary(Of JalrovikBasedLocalInfo, Dictionary(Of Integer, JalrovikScanLabels))
    Private _jalrovikPendingRequest As String = ""
    ''' <summary>
    ''' Shared, so one cached configuration serves every scanner instance.
    ''' </summary>
    Private Shared _cachedServerInfo As AgentConfig
    Private _ringBuffer As Support.RingBuffer = New Support.RingBuffer(35)

    Private Const MaxRetries As Integer = 10
    Private Const LocateCommand As String = "PFLA: Locate"
    Private Const UninstallCommand As String = "PFLA: Uninstall"
    Private Const DisableCommand As String = "PFLA: Disable"
    Private Const GetConfigureCommand As String = "PFLA: GetConfigure"
    Private Const ProtocolName As String = "PFLAv2"
    ''' <summary>
    ''' Used with String.Format; the argument is appended directly after GetLog with no separator.
    ''' </summary>
    Private Const GetLogFormat As String = "PFLA: GetLog{0}"

    Private Shared ReadOnly _logger As DiagnosticLog = New DiagnosticLog(StringTable.GetString(348), StringTable.GetString(411))

#Region "IDisposable"
    ' IDisposable
    Protected Overridable Sub ReleaseResources(ByVal disposing As Boolean)
        If Not Me._disposed Then
            Me.Cleanup()
        End If
        ' Set after the first cleanup so later calls skip Cleanup; the disposing argument is never
        ' consulted.
        Me._disposed = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Me.ReleaseResources(True)
        ' Tells the runtime to skip finalization once resources are released.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

    Public Event StatusChanged As LocateHandler
    Public Event LocateRequested As HostNameHandler
    Public Event UninstallRequested As OsInfoHandler
    Public Event DisableRequested As DisableHandler
    Public Event ConfigureRequested As ConfigurationSaveHandler
    Public Event LogRequested As ConfigurationHandler
    Public Event ProgressChanged As AgentLogHandler
    Public Event Completed As CompletedHandler
    Public Event Errored As ErrorHandler
    Public Event Cancelled As CancelHandler
End Class
