Imports Hashing

''' <summary>SnmpAgentClient against the printer's stand-in (stubs/snmpd/snmpd.conf holds the values).</summary>
Public Class SnmpAgentClientTests

    Private Const Timeout As Integer = 1000
    Private Const PageCounter As String = "1.3.6.1.2.1.43.10.2.1.4.1.1"

    Public Sub New()
        Printer.EnsureRunning()
        SnmpAgentClient.SnmpPort = Printer.Port
    End Sub

    Private Shared Function Connect(ByRef parameters As Object, Optional ByVal useSnmpV3 As Boolean = False, Optional ByVal community As String = "public") As SnmpAgentClient
        Dim client As New SnmpAgentClient(1)
        parameters = client.CreateAgentParameters(Printer.Host, Timeout, useSnmpV3, "", False, "", False, "", "", "", "", community)
        Assert.NotNull(parameters)
        Return client
    End Function

    <Fact>
    Public Sub GetRawValueReadsSysDescr()
        Dim client As SnmpAgentClient = Connect(Nothing)
        Assert.Equal("Stand-in Laser Printer LP-4200 (snmpd)", client.GetRawValue(Printer.Host, "1.3.6.1.2.1.1.1.0", "public", Timeout))
    End Sub

    <Fact>
    Public Sub GetMibResultReadsThePageCounter()
        Dim result As MibResult = Connect(Nothing).GetMibResult(PageCounter)
        Assert.Equal("123456", result.ReturnedValue)
        Assert.Equal("(Counter32)", result.DataType)
    End Sub

    <Fact>
    Public Sub GetNextMovesToTheNextOid()
        Dim oid As String = "1.3.6.1.2.1.43.5.1.1.17.1"
        Dim reply As String = Connect(Nothing).GetRawValue(Printer.Host, oid, "public", Timeout, getNext:=True)
        Assert.Equal(PageCounter, oid)
        Assert.EndsWith("123456", reply)
    End Sub

    <Fact>
    Public Sub WalkValuesReadsTheSupplyLevels()
        Dim levels As Dictionary(Of String, String) = Connect(Nothing).WalkValues(Printer.Host, "1.3.6.1.2.1.43.11.1.1.9.1", "public", Timeout)
        Assert.Equal({"80", "45", "60", "15"}, levels.Values.ToArray())
        Assert.Equal("1.3.6.1.2.1.43.11.1.1.9.1.4", levels.Keys.Last())
    End Sub

    <Fact>
    Public Sub WalkMibResultsReadsTheSupplyNames()
        Dim names As MibResults = Connect(Nothing).WalkMibResults("1.3.6.1.2.1.43.11.1.1.6.1")
        Assert.Equal({"Black Toner", "Cyan Toner", "Magenta Toner", "Yellow Toner"}, names.Select(Function(r) r.ReturnedValue).ToArray())
    End Sub

    <Fact>
    Public Sub SetOidValueWritesThePrinterName()
        Dim parameters As Object = Nothing
        Dim client As SnmpAgentClient = Connect(parameters, community:="private")
        Dim oid As String = "1.3.6.1.2.1.43.5.1.1.16.1"
        Dim name As String = "Hall " & Environment.TickCount
        Assert.True(client.SetOidValue(parameters, oid, name, Timeout, SnmpAgentClient.SmiType.OctetString))
        Assert.Equal(name, client.GetRawValue(Printer.Host, oid, "public", Timeout))
    End Sub

    <Fact>
    Public Sub SnmpV3FallsBackToV1()
        Dim client As SnmpAgentClient = Connect(Nothing, useSnmpV3:=True)
        Assert.Equal(SnmpSharpNet.SnmpVersion.Ver1, client.Version)
        Assert.Equal("printer-standin", client.GetRawValue(Printer.Host, "1.3.6.1.2.1.1.5.0", "public", Timeout))
    End Sub

    <Fact>
    Public Sub AnOidTheAgentLacksIsCompletedAndEmpty()
        Dim result As MibResult = Connect(Nothing).GetMibResult("1.3.6.1.2.1.43.99.0")
        Assert.Equal(MibStatus.ValueState.Completed, result.ValueState)
        Assert.Equal("", result.ReturnedValue)
    End Sub

    <Fact>
    Public Sub AWrongCommunityGetsNoAnswer()
        Dim state As MibStatus.ValueState = MibStatus.ValueState.Unknown
        Assert.Null(Connect(Nothing).GetRawValue(Printer.Host, PageCounter, "wrong", 300, nothingOnError:=True, state:=state))
        Assert.Equal(MibStatus.ValueState.Unknown, state)
    End Sub

    ''' <summary>GetValue hands back what the agent answered after sysDescr (sysObjectID), not only its OID.</summary>
    <Fact>
    Public Sub GetValueReturnsTheFetchedValue()
        Dim reply As String = Connect(Nothing).GetValue(Printer.Host, "public", Timeout)
        Assert.EndsWith("1.3.6.1.4.1.8072.3.2.10", reply)
    End Sub

    ''' <summary>A device's language setting names the code page its text is read with.</summary>
    <Theory>
    <InlineData("Cyrillic ISO-8859-5", 28595)>
    <InlineData("Hebrew ISO-8859-8 I", 38598)>
    <InlineData("Baltic Windows Code Page 1257", 1257)>
    Public Sub LanguageSettingPicksItsCodePage(ByVal setting As String, ByVal codePage As Integer)
        Dim encodings As New SnmpAgentClient.EncodingSettings("", "", setting, "", Nothing, "")
        Assert.Equal(codePage, encodings("1.3.6.1.2.1.43.11.1.1.6.1.1").CodePage)
    End Sub

End Class
