Imports System.Net
Imports System.Net.Sockets

Namespace Global.DalmeBex.DCA.ScanEngine.Common.Transport
    ''' <summary>One datagram: its bytes and the address and port it goes to or came from.</summary>
    Public Class Packet
        Public Data As List(Of Byte)
        Public Address As String
        Public Port As Integer
        Public Protocol As ProtocolType

        Public Sub New(ByVal data As List(Of Byte), ByVal address As String, ByVal protocol As ProtocolType)
            Me.Data = data
            Me.Address = address
            Me.Protocol = protocol
        End Sub
    End Class

    ''' <summary>
    ''' A UDP socket on a local port (0 picks a free one). Once open, every datagram that arrives
    ''' is raised as PacketReceived, on a background thread, until Close.
    ''' </summary>
    Public Class UdpChannel
        Public Event PacketReceived(ByVal packet As Packet)

        Private ReadOnly _localPort As Integer
        Private _client As UdpClient

        Public Sub New(ByVal localPort As Integer)
            _localPort = localPort
        End Sub

        Public Sub Open(ByVal protocol As ProtocolType)
            _client = New UdpClient(_localPort)
            _client.BeginReceive(AddressOf OnReceive, _client)
        End Sub

        Public Sub Send(ByVal packet As Packet)
            Dim bytes As Byte() = packet.Data.ToArray()
            _client.Send(bytes, bytes.Length, packet.Address, packet.Port)
        End Sub

        Public Sub Close()
            If _client IsNot Nothing Then _client.Close()
            _client = Nothing
        End Sub

        Private Sub OnReceive(ByVal result As IAsyncResult)
            Dim client As UdpClient = CType(result.AsyncState, UdpClient)
            Dim source As New IPEndPoint(IPAddress.Any, 0)
            Dim bytes As Byte()
            Try
                bytes = client.EndReceive(result, source)
            Catch
                ' The socket was closed.
                Return
            End Try
            Dim packet As New Packet(New List(Of Byte)(bytes), source.Address.ToString(), ProtocolType.Udp)
            packet.Port = source.Port
            RaiseEvent PacketReceived(packet)
            Try
                client.BeginReceive(AddressOf OnReceive, client)
            Catch
            End Try
        End Sub
    End Class
End Namespace
