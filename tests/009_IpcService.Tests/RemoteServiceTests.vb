Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports DalmeBex.DCA.IPFRemote

Public Class RemoteServiceTests

    ''' <summary>
    ''' A console's call through the IPC contract reaches the service's RemoteService and raises
    ''' its event. The channel is registered here with the names the callers use
    ''' (ipc://dcaserver/remote): StartService reads them from the absent string table.
    ''' </summary>
    <Fact>
    Public Sub LaunchScanOverIpcRaisesProfileChanged()
        Dim channel As New IpcChannel("dcaserver")
        ChannelServices.RegisterChannel(channel, False)
        Try
            RemotingConfiguration.RegisterWellKnownServiceType(GetType(RemoteService), "remote", WellKnownObjectMode.Singleton)
            Dim launched As String = Nothing
            Dim handler As RemoteService.ProfileChangedHandler = Sub(name) launched = name
            AddHandler RemoteService.ProfileChanged, handler
            Dim client As IPFRemote = CType(Activator.GetObject(GetType(IPFRemote), "ipc://dcaserver/remote"), IPFRemote)
            Assert.True(client.LaunchScan("Default"))
            Assert.Equal("Default", launched)
            Assert.Equal(SyncState.Inactive, client.ScanStatus.ScanState)
            RemoveHandler RemoteService.ProfileChanged, handler
        Finally
            ChannelServices.UnregisterChannel(channel)
        End Try
    End Sub

End Class
