Imports System.IO
Imports DalmeBex.DCA
Imports DalmeBex.DCA.Configuration

Public Class APITests

    ''' <summary>Nothing is saved until the current EULA's hash is accepted; then it stays accepted.</summary>
    <Fact>
    Public Sub SaveRefusedUntilEulaAccepted()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dcaapi" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        DCASettings.GetInstance().ReadSettings(dir & "\DCAService.ini")
        Dim api As New API(False)
        api.WebServiceURL = "http://127.0.0.1:8080/PFE_WS/Main.asmx"
        ' The service-state check reads 005's string table, which is absent: leave the service untold.
        api.StartMessageServer = False
        Assert.Throws(Of ArgumentException)(Function() api.Save())
        Assert.Throws(Of ArgumentException)(Sub() api.AcceptEula(api.GenerateEulaMD5("another text")))
        Assert.False(File.Exists(dir & "\DCAService.ini"))

        api.AcceptEula(api.GenerateEulaMD5(api.GetEula()))
        Assert.True(api.Save())
        Assert.True(File.Exists(Path.Combine(dir, "PrinterDCA.pfc")))
        Dim again As New API(True)
        Assert.Equal("http://127.0.0.1:8080/PFE_WS/Main.asmx", again.WebServiceURL)
        again.SNMPTrap = True
        Assert.Throws(Of Data.DuplicateNameException)(Sub() again.AddProfile("Default"))
        Assert.Throws(Of NotSupportedException)(Sub() again.DeleteProfile("Default"))
        Directory.Delete(dir, True)
    End Sub

End Class
