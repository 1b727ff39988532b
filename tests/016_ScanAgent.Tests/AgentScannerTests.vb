Imports System.Reflection
Imports System.Text
Imports DalmeBex.DCA.ScanEngine.Local
Imports PrinterDiscovery
Imports ScanAgent

Public Class AgentScannerTests

    ''' <summary>AgentScanner's own send-and-read step, as the console's AgentEngine runs it.</summary>
    Private Shared Sub ProcessRequest(ByVal agent As AgentScanner.AgentInfo)
        Using scanner As New AgentScanner()
            scanner.ProcessRequest(agent, 3000)
        End Using
    End Sub

    ''' <summary>
    ''' The scanner sends a configuration to the local agent (over UDP, as to an agent whose
    ''' version it does not know yet) and keeps the agent's reply, which carries the agent's
    ''' configuration. With nothing listening, the wait times out and the payload stays empty.
    ''' </summary>
    <Fact>
    Public Sub ScannerSendsConfigurationToAgent()
        AgentConfig.Port = 5657
        Dim service As New PrintAgentService()
        GetType(PrintAgentService).GetMethod("OnStart", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(service, New Object() {New String() {}})
        Dim agent As New AgentScanner.AgentInfo With {.Commands = AgentScanner.AgentCommands.SetConfigure, .RequestText = "127.0.0.1",
            .Configuration = New LocalTransmission.AgentConfiguration From {New LocalTransmission.AgentConfiguration.Configuration("Printer1", "Maker", "Driver", "USB001", Nothing)}}
        Try
            ProcessRequest(agent)
        Finally
            GetType(PrintAgentService).GetMethod("OnStop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(service, Nothing)
        End Try
        Assert.Equal(Support.RingBuffer.ScanStatus.Found, agent.Status)
        Dim reply As String = Encoding.GetEncoding(1252).GetString(agent.Payload.ToArray())
        Assert.Contains("<LocalTransmission", reply)
        Assert.Contains("xsi:type=""ArrayOfConfiguration""", reply)

        agent.Status = Nothing
        ProcessRequest(agent)
        Assert.Equal(Support.RingBuffer.ScanStatus.TimedOut, agent.Status)
        Assert.Empty(agent.Payload)
    End Sub

    ''' <summary>
    ''' Host details with no system text are written whole, so the agent version reads back
    ''' (the scanner picks UDP or TCP by it).
    ''' </summary>
    <Fact>
    Public Sub HostInfoWithoutSystemTextKeepsItsVersion()
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(LocalTransmission.AgentHostInfo))
        Dim text As New IO.StringWriter()
        serializer.Serialize(text, New LocalTransmission.AgentHostInfo() With {.WindowsID = "PC1", .AgentVersion = New Version(2, 1, 0, 5)})
        Dim back As LocalTransmission.AgentHostInfo = DirectCast(serializer.Deserialize(New IO.StringReader(text.ToString())), LocalTransmission.AgentHostInfo)
        Assert.Equal("PC1", back.WindowsID)
        Assert.Equal(New Version(2, 1, 0, 5), back.AgentVersion)
    End Sub

    ''' <summary>Printer details that are equal (same name and port) find one another as keys.</summary>
    <Fact>
    Public Sub EqualPrinterDetailsFindEachOtherAsKeys()
        Dim labels As New Dictionary(Of LocalTransmission.JalrovikBasedLocalInfo, Integer) From {{New LocalTransmission.JalrovikBasedLocalInfo("Printer1", "Maker", "Driver", "USB001", "INIT1"), 1}}
        Dim same As New LocalTransmission.JalrovikBasedLocalInfo("Printer1", "Maker", "Driver", "USB001", "INIT2")
        Assert.True(labels.ContainsKey(same))
    End Sub

End Class
