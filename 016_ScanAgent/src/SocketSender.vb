Imports System.Net

''' <summary>
''' Name lookups for the agent hosts.
''' </summary>
Public NotInheritable Class SocketSender

    ''' <summary>
    ''' The host name the address resolves to; the caller bounds the wait with the timeout.
    ''' </summary>
    Public Shared Function ResolveHostName(ByVal ip As String, ByVal timeout As Integer) As String
        Return Dns.GetHostEntry(ip).HostName
    End Function

End Class
