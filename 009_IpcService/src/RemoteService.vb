Imports DalmeBex.DCA.PFDatabase
Imports DalmeBex.Common.Debugging
Imports DalmeBex.DCA
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Security.Principal
Imports System.Security.Permissions
Imports DalmeBex.DCA.IPFRemote

''' <summary>
''' Remoting object handed to IPC clients through IPFRemote; its remote entry points store the
''' servicing object in the shared field and raise shared events for the host to handle.
''' </summary>
Public Class RemoteService
    Inherits MarshalByRefObject
    Implements IPFRemote


    Private serverChannel As IpcServerChannel = Nothing

    'Client connection information
    Private clientAddress As System.Net.IPAddress = Nothing
    Private clientPort As Integer = 0
    Private clientSessionId As Integer = 0

    'Scan status
    Private scanState As New StateClass

#Region "Instance stuff"
    ''' <summary>
    ''' Set lazily by GetInstance and overwritten with Me by each remote entry point, so it holds
    ''' the object that last handled a client call.
    ''' </summary>
    Private Shared instance As RemoteService

    Public Shared Function GetInstance() As Object
        If IsNothing(instance) Then
            instance = New RemoteService
        End If
        Return instance
    End Function

    Public Delegate Sub ProfileChangedHandler(ByVal ProfileName As String)
    Public Shared Event ProfileChanged As ProfileChangedHandler
    ''' <summary>
    ''' Bound to IPFRemote.LaunchScan: a client's LaunchScan call raises ProfileChanged with the
    ''' given name and always returns True.
    ''' </summary>
    Public Function NotifyProfileChanged(ByVal ProfileName As String) As Boolean Implements IPFRemote.LaunchScan
        instance = Me

        RaiseEvent ProfileChanged(ProfileName)

        Return True
    End Function

    Public Delegate Sub RefreshHandler()
    Public Shared Event Refreshed As RefreshHandler
    ''' <summary>
    ''' Bound to IPFRemote.CancelScan, so a client's CancelScan call raises Refreshed.
    ''' </summary>
    Public Sub RaiseRefreshed() Implements IPFRemote.CancelScan
        instance = Me

        RaiseEvent Refreshed()
    End Sub

    ''' <summary>
    ''' Exposed to clients as IPFRemote.ScanStatus; both reading and replacing act on this
    ''' instance's scanState.
    ''' </summary>
    Public Property State() As StateClass Implements IPFRemote.ScanStatus
        Get
            Return scanState
        End Get
        Set(ByVal Value As StateClass)
            scanState = Value
        End Set
    End Property

#End Region

#Region "Startup/Shutdown channels"
    Public Sub StartService()
        Try
            ' Register a channel for the remoting interface.
            Dim table As New Hashtable
            ' Translates a security identifier into an account name, which goes into the channel
            ' property table.
            Dim accountName As String = New SecurityIdentifier(Resources.GetString(66)).Translate(GetType(NTAccount)).ToString
            table.Add(Resources.GetString(81), False)
            table.Add(Resources.GetString(120), accountName)
            table.Add(Resources.GetString(151), Resources.GetString(168))
            table.Add(Resources.GetString(187), Resources.GetString(196))
            Dim sinkProvider As System.Runtime.Remoting.Channels.IServerChannelSinkProvider = Nothing
            serverChannel = New System.Runtime.Remoting.Channels.Ipc.IpcServerChannel(table, sinkProvider)
            ' Unregisters before registering; any exception here, such as the channel not yet
            ' being registered, is ignored.
            Try
                ChannelServices.UnregisterChannel(serverChannel)
            Catch
            End Try
            ChannelServices.RegisterChannel(serverChannel, False)
            ' Register well known service type
            System.Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(GetType(RemoteService), Resources.GetString(196), System.Runtime.Remoting.WellKnownObjectMode.Singleton)
            Logger.Write2(Resources.GetString(209), True, 0)
        Catch ex As Exception
            Logger.Write2(ex.Message.ToString, True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when StartService never created a channel; unregister errors are ignored.
    ''' </summary>
    Public Sub StopChannel()
        Try
            ' Unregister channel
            If Me.serverChannel IsNot Nothing Then
                ChannelServices.UnregisterChannel(Me.serverChannel)
            End If
        Catch
        End Try
    End Sub
#End Region
    Public Delegate Sub ShutdownHandler()
    Public Shared Event ShutdownRequested As ShutdownHandler

    ''' <summary>
    ''' IPFRemote.Stop and IPFRemote.GetSettings both map here, so either remote call raises
    ''' ShutdownRequested.
    ''' </summary>
    Public Sub RequestShutdown() Implements IPFRemote.Stop, IPFRemote.GetSettings
        instance = Me

        RaiseEvent ShutdownRequested()
    End Sub
End Class
