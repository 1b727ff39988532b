Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml.Serialization
Imports DalmeBex.DCA.ScanEngine.Local
Imports DalmeBex.DCA.ScanEngine.Local.LocalTransmission
Imports PrinterDiscovery
Imports ScanAgent

Public Class PrintAgentServiceTests

    Private Shared Function Send(ByVal request As String) As String
        Using client As New TcpClient("127.0.0.1", AgentConfig.Port)
            Dim bytes As Byte() = Encoding.GetEncoding(1252).GetBytes(request)
            client.GetStream().Write(bytes, 0, bytes.Length)
            client.Client.Shutdown(SocketShutdown.Send)
            Using reply As New MemoryStream()
                client.GetStream().CopyTo(reply)
                Return Encoding.GetEncoding(1252).GetString(reply.ToArray())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The agent, started by mono-service, answers a data request over TCP with a reply per
    ''' device and request; with no spooler here the printer gives no data. An empty request, or one
    ''' that can't be read, gets an empty reply.
    ''' </summary>
    <Fact>
    Public Sub AgentAnswersDataRequestOverTcp()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "agent" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim runner As String = Path.Combine(Path.GetDirectoryName(GetType(Object).Assembly.Location), "mono-service.exe")
        Dim service As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" -l:""{1}"" -d:""{2}"" ""{3}""",
            runner, Path.Combine(folder, "agent.lock"), folder, GetType(PrintAgentService).Assembly.Location)) With {.UseShellExecute = False})
        Try
            Dim started As Date = Now
            Do Until New TcpClient().ConnectAsync("127.0.0.1", AgentConfig.Port).ContinueWith(Function(t) Not t.IsFaulted).Result
                Assert.True(Now < started.AddSeconds(20), "the agent did not start")
                Threading.Thread.Sleep(200)
            Loop

            Dim device As New DataRequests.DeviceSpecificRequest("Printer1", "Maker", "Driver", "USB001", "", True,
                New List(Of RequestResponse) From {New RequestResponse(3, LocalCommunicationProtocol.PJL, "@PJL INFO ID")})
            Dim request As New StringWriter()
            Dim serializer As New XmlSerializer(GetType(LocalTransmission))
            serializer.Serialize(request, New LocalTransmission(New DataRequests(New List(Of DataRequests.DeviceSpecificRequest) From {device}, 500)))

            Dim reply = DirectCast(serializer.Deserialize(New StringReader(Send(request.ToString()))), LocalTransmission)
            Dim answered = Assert.Single(DirectCast(reply.TransmissionObject, DataResponses).DeviceSpecificResponses)
            Assert.Equal("Printer1", answered.PrinterName)
            Assert.Equal(3, Assert.Single(answered.Responses).RequestID)
            Assert.Equal(LocalCommunicationProtocol.PJL, answered.Responses(0).Protocol)
            Assert.False(answered.DataRetrieved)

            Assert.Equal("", Send(""))
            Assert.Equal("", Send("no request"))
        Finally
            service.Kill()
            service.WaitForExit()
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
