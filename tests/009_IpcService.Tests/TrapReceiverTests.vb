Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class TrapReceiverTests

    ''' <summary>
    ''' A v2c trap sent with snmptrap to port 162 queues its sender for the next scan. Datagrams
    ''' before it that aren't SNMP messages (text, a cut-off sequence) are logged and dropped: they
    ''' queue nothing and leave the receiver listening.
    ''' </summary>
    <Fact>
    Public Sub V2cTrapQueuesTheSender()
        AddressCollector.TakeAddresses()
        TrapReceiver.GetInstance().Start()
        Try
            Thread.Sleep(500)
            Using stray As New UdpClient()
                For Each datagram As Byte() In {Text.Encoding.ASCII.GetBytes("not an SNMP message"), New Byte() {&H30, &H82, &H1}, New Byte() {&H30, &H3, &H4, &H1, &H0}}
                    stray.Send(datagram, datagram.Length, "127.0.0.1", 162)
                Next
            End Using
            Thread.Sleep(500)
            Assert.Empty(AddressCollector.TakeAddresses())

            Diagnostics.Process.Start("snmptrap", "-v 2c -c public 127.0.0.1 """" 1.3.6.1.6.3.1.1.5.1 1.3.6.1.2.1.1.5.0 s printer").WaitForExit()
            Dim senders As New List(Of IPAddress)
            For i As Integer = 1 To 50
                senders.AddRange(AddressCollector.TakeAddresses())
                If senders.Count > 0 Then Exit For
                Thread.Sleep(100)
            Next
            Assert.Equal({IPAddress.Loopback}, senders.ToArray())
        Finally
            TrapReceiver.GetInstance().Stop()
        End Try
    End Sub

End Class
