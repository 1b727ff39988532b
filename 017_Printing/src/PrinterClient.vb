' Queries a network printer over UDP and collects its multi-packet reply into one result. The
' constructor opens a channel, sends one request tagged with a random session number to port 9300,
' and blocks until the reply is complete or the timeout passes. Each incoming packet whose second
' byte marks a printer response is acknowledged, and its payload is stored under its packet index.
' Once the end of data has been seen and no index is missing, the payloads are joined in index
' order.
Imports System.Threading
Imports DalmeBex.DCA.Common
Imports DalmeBex.Common
Imports DalmeBex.DCA.ScanEngine.Common
Imports DalmeBex.Common.Extensions

Public Class PrinterClient

#Region " Enums "

    Public Enum Mode
        [Default] = 0
    End Enum

#End Region

#Region " Private Enums "

    Private Enum PacketType
        CommandPacket = 0
        PrinterResponse = 1
        Acknowledge = 3

    End Enum

#End Region

#Region " Local Variables and readonly "

    Private channel As Transport.UdpChannel
    ''' <summary>
    ''' Maps packet index to payload; it is shared with the receive handler and guarded by syncRoot.
    ''' </summary>
    Private receivedPackets As SortedDictionary(Of Integer, List(Of Byte))
    Private sessionId As Integer
    Private dataComplete As Boolean = False 'True when end of data detected
    Private syncRoot As New Object
    Private Const HandshakePacket As String = "A5 00 10 80 A4 5B A4 5B 10 EF A4 5B 11 EE 00 FF 13 EC 2E A5 00 12 50 E0 5C 83 01 82 02 01 01 00 00 00 00 00 00 00 00 00"

#End Region

#Region " Public Variables and readonly "

    Public ReadOnly Result As PrinterReply


#End Region

    Public Sub New(ByVal queryMode As Mode, ByVal address As String, ByVal timeoutMs As Integer)
        Me.channel = New Transport.UdpChannel(0)
        Me.receivedPackets = New SortedDictionary(Of Integer, List(Of Byte))
        Dim random As New Random
        ' The number is non-negative, so Hex in BuildRequest always gives at most eight digits.
        Me.sessionId = random.Next(0, Integer.MaxValue)
        ' The whole exchange runs inside the constructor, so Result is ready as soon as the object
        ' exists.
        Me.Result = RunQuery(queryMode, address, timeoutMs)
    End Sub

#Region " Private Functions "

    Private Function RunQuery(ByVal queryMode As Mode, ByVal address As String, ByVal timeoutMs As Integer) As PrinterReply
        Me.channel.Open(Net.Sockets.ProtocolType.Udp)
        ' The handler is attached before sending so that no early reply is missed.
        AddHandler (Me.channel.PacketReceived), AddressOf Me.OnPacketReceived
        Try
            Dim requestData As List(Of Byte) = HexToBytes(BuildRequest(Mode.Default, sessionId))
            Dim requestPacket As Transport.Packet = New Transport.Packet(requestData, address, Net.Sockets.ProtocolType.Udp)
            requestPacket.Port = 9300
            Me.channel.Send(requestPacket)

            Dim stopwatch As New Stopwatch
            stopwatch.Start()

            'Wait for  completion
            While Not Me.dataComplete AndAlso stopwatch.ElapsedMilliseconds <= timeoutMs
                System.Threading.Thread.Sleep(100)
            End While

            stopwatch.Stop()

            Dim reply As PrinterReply = Nothing
            Dim compiledData As New List(Of Byte) ' Aggregates the data from each packet

            ' receivedPackets is set in the constructor, so a reply is built even when nothing
            ' arrived; it then holds an empty array.
            If Me.receivedPackets IsNot Nothing Then
                SyncLock Me.syncRoot
                    ' SortedDictionary enumerates keys in ascending order, which puts the payloads
                    ' in packet order.
                    For Each entry As KeyValuePair(Of Integer, List(Of Byte)) In Me.receivedPackets
                        compiledData.AddRange(entry.Value)
                    Next
                End SyncLock
                reply = New PrinterReply(compiledData.ToArray(), PrinterReply.ReplyKind.ResultsAreCollected)
            End If

            Return reply
        Finally
            'Clean up the UDP port
            RemoveHandler Me.channel.PacketReceived, AddressOf Me.OnPacketReceived
            Me.channel.Close()
        End Try
    End Function

    Private Sub OnPacketReceived(ByVal packet As Transport.Packet)
        'Decode the packet data
        Dim packetKind As PacketType?
        If packet.Data IsNot Nothing Then
            If packet.Data.Count > 1 Then
                ' The packet type is read from byte 1. Values not in PacketType are ignored, and
                ' only PrinterResponse is handled.
                If [Enum].IsDefined(GetType(PacketType), Integer.Parse(packet.Data(1))) Then
                    packetKind = CType([Enum].Parse(GetType(PacketType), Integer.Parse(packet.Data(1))), PacketType?)
                End If

                If packetKind IsNot Nothing Then
                    Select Case packetKind
                        Case PacketType.PrinterResponse
                            Me.HandleResponse(packet)
                    End Select
                End If
            End If
        End If
    End Sub

    Private Sub HandleResponse(ByVal packet As Transport.Packet)
        'Ack the response
        If packet.Data IsNot Nothing Then
            If packet.Data.Count > 0 Then
                SyncLock Me.syncRoot
                    Try
                        ' The data is copied first because the same packet object is then reused
                        ' to send the acknowledgement.
                        Dim responsePacket As New List(Of Byte)(packet.Data)

                        ' VB Static locals keep their values between calls on this instance: the
                        ' highest index seen and whether the end of data has been seen.
                        Static pkt_idx As Integer = -1
                        Static ended As Boolean = False

                        packet.Data = HexToBytes(BuildAck(responsePacket.ToArray()))
                        packet.Port = 9300
                        Me.channel.Send(packet)

                        ' The index reads bytes 6 and 7 as a big-endian number, so bytes 1 and 2
                        ' give 258, and bytes 0 and 5 give 5.
                        Dim packetIdx As Integer = CInt(responsePacket(6)) * 256 + responsePacket(7)
                        If Not Me.receivedPackets.ContainsKey(packetIdx) Then
                            ' The payload starts at byte 12. A duplicate index is acknowledged
                            ' again but keeps its first payload.
                            Me.receivedPackets.Add(packetIdx, responsePacket.GetRange(12, responsePacket.Count - 12))
                        End If

                        Dim pageReply As New PrinterReply(Me.receivedPackets(packetIdx).ToArray(), PrinterReply.ReplyKind.ResultsAreCollected)

                        If pkt_idx < packetIdx Then
                            pkt_idx = packetIdx
                        End If

                        If pageReply.IsEndOfData Then
                            ended = True
                        End If
                        ' This holds only when the indices 0 to n have all arrived. For example,
                        ' with 0, 1 and 2 present and the end seen, 2 = 3 - 1; if 1 is missing, 2
                        ' ≠ 1 and the wait goes on.
                        If ended And pkt_idx = Me.receivedPackets.Count - 1 Then
                            Me.dataComplete = True
                        End If

                    Catch ex As Exception

                    End Try


                End SyncLock
            End If
        End If
    End Sub

    Private Function BuildRequest(ByVal requestMode As Mode, ByVal requestId As Integer) As String
        Dim request As String
        Select Case requestMode
            Case Mode.Default
                Dim header As String = "45 4A"
                ' The session number becomes four bytes, high byte first. For example, 305419896
                ' is 12345678 in hex, which gives "12 34 56 78".
                Dim idHex As String = Hex(requestId).PadLeft(8, "0"c)
                For index As Integer = 0 To idHex.Length - 2 Step 2
                    header = header & " " & idHex(index) & idHex(index + 1)
                Next
                request = header & " 0d 0a 40 50 4a 4c 20 43 4f 4d 4d 45 4e 54 20 44 42 47 20 72 65 61 64 20 69 6e 66 6f 20 67 65 6e 65 72 61 6c 20 63 6f 6e 73 75 6d 61 62 6c 65 73 0d 0a"
                Exit Select
            Case Else
                ' An empty request later becomes an empty byte list, because HexToBytes fails on
                ' the token "&h".
                request = String.Empty
        End Select
        Return request
    End Function

    Private Function HexToBytes(ByVal hexString As String) As List(Of Byte)
        Try
            Dim results As New List(Of Byte)(64)
            For Each hexByte As String In hexString.Split(" "c)
                ' A malformed token, or a value above 255, makes the whole conversion fall through
                ' to an empty list.
                results.Add(CLng("&h" & hexByte))
            Next
            Return (results)
        Catch
        End Try
        Return New List(Of Byte)()
    End Function

    Private Function BuildAck(ByVal response As Byte()) As String
        Dim ack As String = ""
        If response IsNot Nothing Then
            If response.Length > 0 Then
                ' The acknowledgement echoes response bytes 4 and 5 as two hex digits each. For
                ' example, 10 and 3 give "A5 00 0A 03".
                ack = "A5 00 " & Hex(response(4)).PadLeft(2, "0"c) & " " & Hex(response(5)).PadLeft(2, "0"c)
            End If
        End If
        Return ack
    End Function

#End Region

End Class
