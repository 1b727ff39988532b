Imports System.Net
Imports Printing

''' <summary>PrinterClient2 against this machine, where nothing listens on the printer port 9100.</summary>
Public Class PrinterClient2Tests

    ''' <summary>A printer that refuses the connection gives an empty reply, not an exception.</summary>
    <Fact>
    Public Sub SendCommand_WithNoPrinterListening_ReturnsEmpty()
        Assert.Equal("", New PrinterClient2().SendCommand(IPAddress.Loopback, "@PJL INFO ID" & vbLf, 1000, 1000))
    End Sub

End Class
