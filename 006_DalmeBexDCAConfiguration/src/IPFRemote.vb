Namespace Global.DalmeBex.DCA.IPFRemote

    ''' <summary>
    ''' The service's IPC contract (ipc://dcaserver/remote): the console and the configuration
    ''' API call it, the service's RemoteService answers it.
    ''' </summary>
    Public Interface IPFRemote
        Function LaunchScan(ByVal ProfileName As String) As Boolean
        Sub CancelScan()
        Property ScanStatus() As StateClass
        Sub [Stop]()
        ''' <summary>Tells the service to take up the committed settings.</summary>
        Sub GetSettings()
    End Interface

    Public Enum SyncState
        Inactive = 0
        Active = 1
        Failed = 2
        Completed = 3
    End Enum

    ''' <summary>Scan and transmission progress, as the service reports it to the console.</summary>
    <Serializable()> _
    Public Class StateClass
        Private _scanState As SyncState = SyncState.Inactive
        Private _transmissionState As SyncState = SyncState.Inactive

        Public Property Profile As String = ""
        Public Property CURRENTIP As String
        Public Property INDEXIP As Integer
        Public Property TOTALIP As Integer
        Public Property ScanStateUpdateTime As DateTime
        Public Property TransmissionStateUpdateTime As DateTime

        Public Property ScanState() As SyncState
            Get
                Return _scanState
            End Get
            Set(ByVal value As SyncState)
                _scanState = value
                ScanStateUpdateTime = Now
            End Set
        End Property

        Public Property TransmissionState() As SyncState
            Get
                Return _transmissionState
            End Get
            Set(ByVal value As SyncState)
                _transmissionState = value
                TransmissionStateUpdateTime = Now
            End Set
        End Property
    End Class

End Namespace
