' Listens for SNMP trap datagrams on UDP port 162 and logs their contents. A background worker
' only creates and binds the socket and posts the first asynchronous receive. After that the loop
' runs on socket callbacks: each one parses the datagram as an SNMPv1 trap or SNMPv2 packet, logs
' its variable bindings, records the sender's address and posts the next receive. Stop ends the
' loop by closing the socket and clearing the field the callback checks.
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports SnmpSharpNet

Public Class TrapReceiver

    '* SNMP Traps are received by a UDP socket and use port 162
    Private trapSocket As Socket
    ''' <summary>
    ''' Replaced on each BeginReceive and read by ProcessPacket for the datagram just received.
    ''' </summary>
    Private buffer As Byte()
    ''' <summary>
    ''' Once EndReceiveFrom fills it, this holds the sender of the latest datagram, which
    ''' ProcessPacket logs and collects.
    ''' </summary>
    Private remoteEndPoint As IPEndPoint
    Private Const TrapPort As Integer = 162

    '* Singleton instance
    Private Shared instance As TrapReceiver

    '* Singleton, so prevent instantiation
    Private Sub New()
        bgWorker.WorkerReportsProgress = True
        bgWorker.WorkerSupportsCancellation = True
    End Sub

    '* Singleton
    Public Shared Function GetInstance() As TrapReceiver
        If instance Is Nothing Then
            instance = New TrapReceiver
        End If
        Return instance
    End Function


    '* Start listening
    Public Sub Start()
        ' An existing socket is closed first so the new bind to port 162 does not collide with
        ' this instance's own socket.
        If trapSocket IsNot Nothing Then Me.[Stop]()
        If bgWorker.IsBusy = False Then bgWorker.RunWorkerAsync()
    End Sub

    '* Stop listening
    Public Sub [Stop]()
        If bgWorker IsNot Nothing AndAlso bgWorker.WorkerSupportsCancellation Then
            If trapSocket IsNot Nothing Then
                ' Closing aborts the pending receive, and the callback then finds trapSocket as
                ' Nothing, so it neither logs nor re-arms.
                trapSocket.Close()
                trapSocket = Nothing
                log.WriteInfo(Resources.GetString(8622))
            End If
            bgWorker.CancelAsync()
        End If
    End Sub

    '* Worker Thread
    Private WithEvents bgWorker As New BackgroundWorker

    Private Shared log As New Logger(Resources.GetString(9462), Resources.GetString(6472))

    '* The main thread body
    Private Sub bgWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles bgWorker.DoWork
        trapSocket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        remoteEndPoint = New IPEndPoint(Net.IPAddress.Any, TrapPort)
        trapSocket.Bind(remoteEndPoint)

        ' DoWork returns right after posting the receive, so the worker completes at once and
        ' receiving continues on socket callbacks.
        Me.BeginReceive()
    End Sub

    '* Worker Finished
    Private Sub bgWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles bgWorker.RunWorkerCompleted
        ' Errors here come from socket creation or Bind in DoWork, for example when port 162 is
        ' held by another process.
        If e.Error IsNot Nothing Then
            If TypeOf (e.Error) Is SocketException Then
                'if port 162 is already in use, socket error 10048 occurs. Not really an error
                Dim socketError As SocketException = CType(e.Error, SocketException)
                If socketError.SocketErrorCode = Sockets.SocketError.AddressAlreadyInUse Then
                    log.WriteError(Resources.GetString(8667) & TrapPort & Resources.GetString(8678))
                Else
                    log.WriteError(Resources.GetString(8822) & socketError.Message)
                End If
            Else
                log.WriteError(Resources.GetString(8857) & e.Error.Message)
            End If
            ' Dropping the failed socket lets a later Start create a fresh one.
            If trapSocket IsNot Nothing Then
                trapSocket.Close()
                trapSocket = Nothing
            End If
        Else
            log.WriteInfo(Resources.GetString(8872))
        End If
    End Sub

    Private Function BeginReceive() As Boolean
        Dim result As Boolean = True
        If trapSocket Is Nothing Then
            result = False
        End If

        remoteEndPoint = New IPEndPoint(Net.IPAddress.Any, 0)
        ' &H10000 is the upper bound, so the array holds 65537 bytes, enough for any UDP payload.
        buffer = New Byte(&H10000) {}

        ' The socket travels as state so the callback ends the receive on the socket that started
        ' it.
        trapSocket.BeginReceiveFrom( _
            buffer, 0, buffer.Length, _
            Nothing, remoteEndPoint, AddressOf ReceiveCallback, trapSocket)

        Return result
    End Function

    Private Sub ReceiveCallback(ByVal asyncResult As IAsyncResult)

        Dim receivingSocket As Socket
        receivingSocket = CType(asyncResult.AsyncState, Socket)
        Dim received As Integer
        remoteEndPoint = New IPEndPoint(Net.IPAddress.Any, 0)
        Try
            ' EndReceiveFrom overwrites remoteEndPoint with the datagram's sender.
            received = receivingSocket.EndReceiveFrom(asyncResult, remoteEndPoint)
        Catch ex As Exception
            If Not trapSocket Is Nothing Then
                log.WriteError(Resources.GetString(8931) & ex.Message)
            End If
            received = -1
        End Try

        ' Only a non-empty datagram on a still-open socket re-arms the receive; a zero-byte
        ' datagram or a failed receive ends listening until Start runs again.
        If trapSocket IsNot Nothing AndAlso received > 0 Then
            Try
                Me.ProcessPacket(SnmpPacket.GetProtocolVersion(buffer, received), received)
            Catch ex As Exception
                log.WriteError(Resources.GetString(9291) & ex.Message)
            End Try
            'And start a new asynchronous read
            Me.BeginReceive()
        End If

    End Sub

    Private Sub ProcessPacket(ByVal version As SnmpVersion, ByVal length As Integer)
        Dim packet As Object = Me.CreatePacket(version)
        Try
            If packet Is Nothing Then
                Throw New Exception(Resources.GetString(9010))
            End If
            ' packet is typed Object, so SetBuffer is bound at run time on the concrete packet
            ' type.
            packet.SetBuffer(buffer, length)
            If packet IsNot Nothing Then
                log.WriteInfo(Resources.GetString(9072), version.ToString, remoteEndPoint.ToString)

                ' Passing the decoded packet back returns the same object cast to its version's
                ' type, with its decoded PDU kept.
                packet = Me.CreatePacket(version, packet)
                For Each variable As Vb In packet.Pdu.VbList
                    log.WriteInfo(String.Format(Resources.GetString(9155), version.ToString, remoteEndPoint.ToString, variable.Oid.ToString, SnmpConstants.GetTypeName(variable.Value.Type), variable.Value().ToString()))
                Next
                Dim collector As New AddressCollector
                collector.AddAddress(remoteEndPoint.Address)
                log.WriteInfo(Resources.GetString(9226), version.ToString, remoteEndPoint.ToString)
            End If
        Catch ex As Exception
            log.WriteError(Resources.GetString(9291) & ex.Message)
            log.WriteDebug(ex.StackTrace)
            packet = Nothing
        End Try
    End Sub


    Private Function CreatePacket(ByVal version As SnmpVersion, Optional ByRef packet As SnmpPacket = Nothing) As Object
        Try
            ' Ver1 yields an SNMPv1 trap packet and Ver2 an SNMPv2 packet; any other version is
            ' logged and yields Nothing, which ProcessPacket turns into a logged error.
            Select Case version
                Case SnmpVersion.Ver1
                    packet = If(packet IsNot Nothing, CType(packet, SnmpV1TrapPacket), New SnmpV1TrapPacket)
                Case SnmpVersion.Ver2
                    packet = If(packet IsNot Nothing, CType(packet, SnmpV2Packet), New SnmpV2Packet)
                Case Else
                    Throw New Exception(Resources.GetString(9342) & remoteEndPoint.ToString)
            End Select
        Catch ex As Exception
            packet = Nothing
            log.WriteError(Resources.GetString(9413) & ex.Message)
            log.WriteDebug(ex.StackTrace)
        End Try

        Return packet
    End Function

End Class
