Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' The agent's listener: TCP and UDP on one port. A TCP request is read until the sender closes
''' its side; a UDP request is one datagram. Each raises RequestReceived, and SendResponse sends
''' the context's Buffer back the way the request came.
''' </summary>
Public Class Networking

    Public Class RequestContext
        Public Buffer As List(Of Byte)
        Public RemoteAddress As String
        Friend Client As TcpClient
        Friend Endpoint As IPEndPoint
    End Class

    Public Event RequestReceived(ByVal context As RequestContext)

    Private ReadOnly _tcp As TcpListener
    Private ReadOnly _udp As UdpClient
    Private _stopped As Boolean

    Public Sub New(ByVal port As Integer)
        _tcp = New TcpListener(IPAddress.Any, port)
        _udp = New UdpClient(New IPEndPoint(IPAddress.Any, port))
    End Sub

    Public Sub Start()
        _tcp.Start()
        Call New Thread(AddressOf AcceptLoop) With {.IsBackground = True}.Start()
        Call New Thread(AddressOf ReceiveLoop) With {.IsBackground = True}.Start()
    End Sub

    Public Sub [Stop]()
        _stopped = True
        _tcp.Stop()
        _udp.Close()
    End Sub

    Private Sub AcceptLoop()
        Do Until _stopped
            Try
                Dim client As TcpClient = _tcp.AcceptTcpClient()
                ThreadPool.QueueUserWorkItem(Sub() Serve(client))
            Catch ex As Exception
                ' A failed accept is dropped; stopping ends the loop.
            End Try
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Try
            client.ReceiveTimeout = 60000
            Using request As New MemoryStream()
                client.GetStream().CopyTo(request)
                RaiseEvent RequestReceived(New RequestContext With {.Buffer = New List(Of Byte)(request.ToArray()),
                    .RemoteAddress = CType(client.Client.RemoteEndPoint, IPEndPoint).Address.ToString(), .Client = client})
            End Using
        Catch ex As Exception
            client.Close()
        End Try
    End Sub

    Private Sub ReceiveLoop()
        Do Until _stopped
            Try
                Dim remote As IPEndPoint = Nothing
                Dim request As Byte() = _udp.Receive(remote)
                RaiseEvent RequestReceived(New RequestContext With {.Buffer = New List(Of Byte)(request),
                    .RemoteAddress = remote.Address.ToString(), .Endpoint = remote})
            Catch ex As Exception
                ' A request that fails is dropped; stopping ends the loop.
            End Try
        Loop
    End Sub

    Public Sub SendResponse(ByVal context As RequestContext)
        Dim reply As Byte() = context.Buffer.ToArray()
        If context.Client IsNot Nothing Then
            Using context.Client
                context.Client.GetStream().Write(reply, 0, reply.Length)
            End Using
        Else
            _udp.Send(reply, reply.Length, context.Endpoint)
        End If
    End Sub

End Class
