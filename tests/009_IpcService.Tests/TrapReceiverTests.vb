Imports System.Net
Imports System.Threading

Public Class TrapReceiverTests

    ''' <summary>A v2c trap sent with snmptrap to port 162 queues its sender for the next scan.</summary>
    <Fact>
    Public Sub V2cTrapQueuesTheSender()
        AddressCollector.TakeAddresses()
        TrapReceiver.GetInstance().Start()
        Try
            Thread.Sleep(500)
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
