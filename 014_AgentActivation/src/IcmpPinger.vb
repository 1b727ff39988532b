Option Strict On
Option Explicit On

Imports System.Net
Imports System.Net.Sockets

Public Class IcmpPinger

    Private Const StatusBase As Int64 = 32768
    Public Const StatusSuccess As Int64 = 0
    Public Const StatusNoReply As Int64 = -1
    Public Const StatusHostFailure As Int64 = 32769
    Public Const StatusNetFailure As Int64 = 32770
    Public Const StatusTtlExpired As Int64 = 32771
    Public Const StatusTimedOut As Int64 = 32772

    Private Const IcmpEchoRequest As Integer = 8
    Private Const NoResult As Integer = -1
    Private result As PingResult
    Private Const PacketPadding As Integer = 7
    Private Const IcmpHeaderSize As Integer = 8
    Private Const ReplyHeaderSize As Integer = 28

    Private dataSize As Byte
    Private timeout As Integer
    Private localHostEntry As IPHostEntry
    Protected ReplyEvent As System.Threading.ManualResetEvent
    Private targetAddress As IPAddress
    Private identifier As Int16
    Private remoteEndPoint As EndPoint 'End point create just before beginning the WSA get data from the connected socket
    Private sequenceNumber As Byte = 0

    Public Structure PingResult
        Public Status As Integer
        Public Message As String
    End Structure

    Sub New(ByVal processId As Int16)
        identifier = processId
        result = New PingResult
        ' Host addresses are resolved once here, and a DNS failure throws from the constructor.
        localHostEntry = Dns.GetHostEntry(Dns.GetHostName)
    End Sub

    ''' <summary>
    ''' Sends one echo request and returns the elapsed milliseconds, or -1 on timeout. GetResult
    ''' then holds the status and message. packetSize grows by 8 for the ICMP header and is rounded
    ''' up to even, so 5 becomes 14. Any size above 246 makes the Byte conversion throw an
    ''' OverflowException. Opening a raw ICMP socket on Windows needs administrative rights.
    ''' </summary>
    Function PingAddress(ByVal address As String, ByVal packetSize As Byte, ByVal timeoutMilliseconds As Integer) As Integer
        Dim receiveBuffer(255) As Byte
        Dim i, startTime As Integer

        dataSize = packetSize
        timeout = timeoutMilliseconds
        targetAddress = IPAddress.Parse(address)

        'Establish an End point to use as a query filter
        Dim targetEndPoint As New IPEndPoint(targetAddress, 0)

        remoteEndPoint = targetEndPoint
        For addressIndex As Integer = 0 To localHostEntry.AddressList.Length - 1
            If localHostEntry.AddressList(addressIndex).AddressFamily = AddressFamily.InterNetwork Then
                Dim localEndPoint As New IPEndPoint(localHostEntry.AddressList(addressIndex), 0)
            End If
        Next

        'Build Echo request datagram, set the packet size to be 8 bytes greater than requested
        packetSize = CByte(Convert.ToInt16(packetSize + IcmpHeaderSize))
        'Ensure packetsize is even number.
        If packetSize Mod 2 = 1 Then packetSize = CByte(packetSize + CByte(Convert.ToInt16(1)))

        'Contruct Request Buffer
        Dim packet(packetSize - 1) As Byte
        ' Type 8 is an echo request. The code byte stays 0, and the checksum bytes stay 0 until
        ' Checksum fills them.
        packet(0) = CByte(IcmpEchoRequest)
        ' OnReceive matches the echoed reply against the identifier at offset 4.
        System.BitConverter.GetBytes(identifier).CopyTo(packet, 4)
        System.BitConverter.GetBytes(CShort(sequenceNumber)).CopyTo(packet, 6)

        'pack the packet with writeable crap
        For i = IcmpHeaderSize To packetSize - 1
            ' Payload bytes repeat 0 to 7, starting at index 8.
            packet(i) = CByte(i Mod 8)
        Next

        'Get Checksum of datagram
        Checksum(packet, packetSize, packet(2), packet(3))

        'Initialise Socket
        Dim icmpSocket As New Socket(AddressFamily.InterNetwork, SocketType.Raw, ProtocolType.Icmp)
        icmpSocket.Blocking = False
        ' A new event for each request, as the last one was closed; only a reply to this request
        ' can release the wait below.
        ReplyEvent = New System.Threading.ManualResetEvent(False)

        Dim state As New ReceiveState

        'Attach a D-Object to the Wait cb procedure
        state.ClientSocket = icmpSocket
        ' The receive length leaves room for the 20-byte IPv4 header in front of the echoed
        ' packet.
        state.ReceiveSize = packetSize + 30
        state.RemoteEndPoint = remoteEndPoint

        'Send Packet
        icmpSocket.SendTo(packet, 0, packetSize, SocketFlags.None, targetEndPoint)
        ' Taken after SendTo returns, so the time spent in the send call is not counted.
        startTime = Environment.TickCount 'store the time so we can restore the time when the data returns on the async cb
        icmpSocket.BeginReceiveFrom(state.Buffer, 0, state.ReceiveSize, SocketFlags.None, state.RemoteEndPoint, AddressOf OnReceive, state)

        'now wait for the async cb
        Dim signalled As Boolean = ReplyEvent.WaitOne(timeout, False) 'wait for a maximum of the timeout

        ReplyEvent.Close()

        If signalled = False Then

            ' This stops a late OnReceive from signalling. Closing the socket makes a pending
            ' EndReceiveFrom throw, and OnReceive swallows that.
            state.IsTimedOut = True
            icmpSocket.Close()

            icmpSocket = Nothing
            With result
                .Status = CType(StatusTimedOut, Int32)
                .Message = ResourceStrings.GetResourceString(33757)
            End With

            Return NoResult
        Else
            With result
                ' Byte 20 is the first ICMP byte (the type) when the IPv4 header carries no
                ' options; an echo reply is type 0, which is StatusSuccess.
                .Status = state.Buffer(20)

                Select Case state.Buffer(20) 'get icmp code

                    Case 0
                        .Message = ResourceStrings.GetResourceString(33774)
                    Case 1
                        .Message = ResourceStrings.GetResourceString(33789)
                    Case 2
                        .Message = ResourceStrings.GetResourceString(33822)
                    Case 3
                        .Message = ResourceStrings.GetResourceString(33867)
                    Case 4
                        .Message = ResourceStrings.GetResourceString(33914)
                    Case 5
                        .Message = ResourceStrings.GetResourceString(33969)
                    Case 6
                        .Message = ResourceStrings.GetResourceString(34016)
                    Case 7
                        .Message = ResourceStrings.GetResourceString(34061)
                    Case 8
                        .Message = ResourceStrings.GetResourceString(34082)
                    Case 9
                        .Message = ResourceStrings.GetResourceString(34111)
                    Case 10
                        .Message = ResourceStrings.GetResourceString(34140)
                    Case 11
                        .Message = ResourceStrings.GetResourceString(34177)
                    Case 12
                        .Message = ResourceStrings.GetResourceString(34200)
                    Case 13
                        .Message = ResourceStrings.GetResourceString(34219)
                    Case 14
                        .Message = ResourceStrings.GetResourceString(34260)
                    Case 15
                        .Message = ResourceStrings.GetResourceString(34297)
                    Case 16
                        .Message = ResourceStrings.GetResourceString(34332)
                    Case 17
                        .Message = ResourceStrings.GetResourceString(34359)
                    Case 18
                        .Message = ResourceStrings.GetResourceString(34388)
                    Case 19
                        .Message = ResourceStrings.GetResourceString(34419)
                    Case 20
                        .Message = ResourceStrings.GetResourceString(34450)
                    Case 21
                        .Message = ResourceStrings.GetResourceString(34481)
                    Case 22
                        .Message = ResourceStrings.GetResourceString(34502)
                    Case Else
                        .Message = ResourceStrings.GetResourceString(34515)
                End Select

            End With

            ' Both values come from Environment.TickCount, so the difference is in milliseconds.
            Return state.ReceivedTime - startTime 'answer rec'd, return time 
        End If

    End Function

    ''' <summary>
    ''' Every exception is swallowed here, so a failed receive reaches PingAddress only as a
    ''' timeout.
    ''' </summary>
    Private Sub OnReceive(ByVal ar As IAsyncResult)
        Try
            Dim receivedTime As Integer = Environment.TickCount
            Dim state As ReceiveState = CType(ar.AsyncState, ReceiveState)

            If state.IsTimedOut = False Then
                state.MessageLength = state.ClientSocket.EndReceiveFrom(ar, state.RemoteEndPoint)

                ' A raw socket receives every ICMP packet that reaches the host, and a ping of
                ' this host also gets its own echo request. A request, or a reply with another
                ' identifier, is skipped and the receive is started again.
                If state.MessageLength > 0 Then
                    'Check the icmp packet gets returned to the correct process.
                    If identifier = BitConverter.ToInt16(state.Buffer, 24) AndAlso state.Buffer(20) <> IcmpEchoRequest Then
                        state.ReceivedTime = receivedTime
                        ReplyEvent.Set()
                    Else
                        ar = state.ClientSocket.BeginReceiveFrom(state.Buffer, 0, state.ReceiveSize, SocketFlags.None, remoteEndPoint, AddressOf OnReceive, state)
                    End If
                End If
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Before the first ping, Status is 0 and Message is Nothing.
    ''' </summary>
    Function GetResult() As PingResult
        Return result
    End Function

    ''' <summary>
    ''' Internet checksum over big-endian 16-bit words. The length must be even because each step
    ''' reads data(i + 1), and bytes 2 and 3 must still be zero when it runs. Example: a word total
    ''' of 0x12345 folds to 0x2345 + 0x1 = 0x2346, and inverting it gives 0xDC in highByte and 0xB9
    ''' in lowByte.
    ''' </summary>
    Private Sub Checksum(ByRef data() As Byte, ByVal length As Integer, ByRef highByte As Byte, ByRef lowByte As Byte)
        Dim i As Integer
        Dim sum As Integer = 0

        'add up each adjacent bytes together to acheive word total
        For i = 0 To length - 1 Step 2
            ' sum is an Integer, so even 127 words of 0xFFFF add up without overflow.
            sum += CInt(data(i) * 256 + data(i + 1))
        Next

        'now add the high order 16 bits to the lower 16 bits and add any carryover
        sum = (sum And 65535) + CInt(Fix(sum / 65536))
        'another hidden carry (did this).
        sum += CInt(Fix(sum / 65536))
        'invert all the bits
        sum = Not (sum)

        'return the high order 8 bits to the first parameter, and the low order
        '8 bits to the second parameter
        highByte = CByte(Fix((sum And 65280) / 256))
        lowByte = CByte(sum And 255)
    End Sub


End Class
