Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace Support

    ''' <summary>
    ''' One request to a local agent: the payload, the host it goes to and the transport (TCP or
    ''' UDP). ResponseBytes holds the reply once it has arrived.
    ''' </summary>
    Public Class TransportRequest

        Public ReadOnly Payload As String
        Public ReadOnly Host As String
        Public ReadOnly Protocol As ProtocolType
        Public ResponseBytes As Byte()

        Public Sub New(ByVal payload As String, ByVal host As String, ByVal protocol As ProtocolType)
            Me.Payload = payload
            Me.Host = host
            Me.Protocol = protocol
        End Sub

    End Class

    ''' <summary>
    ''' Sends requests to local agents on AgentConfig.Port. At most the given number of requests
    ''' are on the wire at once; the others wait their turn. Over TCP the request is written and
    ''' the sending side closed, and the reply is read until the agent closes the connection; over
    ''' UDP each side sends one datagram. Payloads and replies are code page 1252.
    ''' </summary>
    Public Class RingBuffer
        Implements IDisposable

        Public Enum ScanStatus
            Found
            NotFound
            TimedOut
        End Enum

        Private ReadOnly _slots As SemaphoreSlim

        Public Sub New(ByVal capacity As Integer)
            _slots = New SemaphoreSlim(capacity, capacity)
        End Sub

        ''' <summary>
        ''' The wait for a reply is timeout milliseconds for each located device (at least one).
        ''' </summary>
        Public Function SendRequest(ByVal request As TransportRequest, ByVal timeout As Integer, ByVal deviceCount As Integer) As ScanStatus
            Dim wait As Integer = timeout * Math.Max(1, deviceCount)
            If Not _slots.Wait(wait) Then Return ScanStatus.TimedOut
            Try
                Dim payload As Byte() = Encoding.GetEncoding(1252).GetBytes(If(request.Payload, ""))
                If request.Protocol = ProtocolType.Udp Then
                    Using client As New UdpClient()
                        client.Client.ReceiveTimeout = wait
                        client.Send(payload, payload.Length, request.Host, AgentConfig.Port)
                        Dim remote As IPEndPoint = Nothing
                        request.ResponseBytes = client.Receive(remote)
                    End Using
                Else
                    Using client As New TcpClient()
                        If Not client.ConnectAsync(request.Host, AgentConfig.Port).Wait(timeout) Then Return ScanStatus.TimedOut
                        client.ReceiveTimeout = wait
                        Dim stream As NetworkStream = client.GetStream()
                        stream.Write(payload, 0, payload.Length)
                        client.Client.Shutdown(SocketShutdown.Send)
                        Using reply As New MemoryStream()
                            stream.CopyTo(reply)
                            request.ResponseBytes = reply.ToArray()
                        End Using
                    End Using
                End If
                Return If(request.ResponseBytes.Length > 0, ScanStatus.Found, ScanStatus.NotFound)
            Catch ex As SocketException When ex.SocketErrorCode = SocketError.TimedOut
                Return ScanStatus.TimedOut
            Catch ex As IOException When TypeOf ex.InnerException Is SocketException AndAlso
                    CType(ex.InnerException, SocketException).SocketErrorCode = SocketError.TimedOut
                Return ScanStatus.TimedOut
            Catch ex As Exception
                Return ScanStatus.NotFound
            Finally
                _slots.Release()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _slots.Dispose()
        End Sub

    End Class

End Namespace
