Imports System.Net
Imports SnmpWalker

''' <summary>TableWalker against the printer's stand-in (stubs/snmpd/snmpd.conf).</summary>
Public Class TableWalkerTests

    Public Sub New()
        Printer.EnsureRunning()
        SnmpWalkerBase.AgentPort = Printer.Port
    End Sub

    ''' <summary>
    ''' The walk's starting OID and the name of the property read from it come from the numbered
    ''' string table, which is absent: the walk ends at once, raising Failed alone and returning False.
    ''' </summary>
    <Fact>
    Public Sub WalkOfTheSupplyTableEndsAsFailed()
        Dim walker As New TableWalker(IPAddress.Parse(Printer.Host), False, "", False, "public", False, "public", "", "public", "", {"1.3.6.1.2.1.43.11.1.1"}, 1000, 1)
        Dim raised As New List(Of String)
        AddHandler walker.Completed, Sub() raised.Add("Completed")
        AddHandler walker.Failed, Sub() raised.Add("Failed")
        Assert.False(walker.Walk())
        Assert.Equal({"Failed"}, raised.ToArray())
        Assert.Null(walker.Results)
    End Sub

End Class
