Imports System.Net
Imports System.Net.Sockets
Imports HostProbe

Public Class HostCheckerTests

    ''' <summary>
    ''' 127.0.0.1 answers the ping; the registry step cannot reach it here, so the port step
    ''' decides: with the RPC port (135) open the host is reachable, with it closed it is not.
    ''' </summary>
    <Fact>
    Public Sub LocalHostByPingAndPorts()
        Dim listener As New TcpListener(IPAddress.Loopback, 135)
        listener.Start()
        Dim result As HostChecker.CheckResult
        Try
            result = HostChecker.CheckHost("127.0.0.1", 2000, "", "", "root\cimv2")
        Finally
            listener.Stop()
        End Try
        Assert.True(result.IsReachable)
        Assert.Equal(HostChecker.CheckSource.Socket, result.Source)
        Assert.Equal(HostChecker.ProbeOutcome.Success, result.Outcome)

        result = HostChecker.CheckHost("127.0.0.1", 2000, "", "", "root\cimv2")
        Assert.False(result.IsReachable)
        Assert.Equal(HostChecker.CheckSource.Socket, result.Source)
        Assert.Equal(HostChecker.ProbeOutcome.Unknown, result.Outcome)
    End Sub

    ''' <summary>A name that does not resolve is reported unreachable, not thrown.</summary>
    <Fact>
    Public Sub UnknownHostNameIsUnreachable()
        Dim result As HostChecker.CheckResult = HostChecker.CheckHost("no-such-host.invalid", 2000, "", "", "root\cimv2")
        Assert.False(result.IsReachable)
    End Sub

End Class
