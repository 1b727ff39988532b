' The tests' access to the printer's stand-in (stubs/snmpd), linked into each SNMP test project.
Imports System.Diagnostics
Imports System.IO

''' <summary>The printer's stand-in, snmpd on 127.0.0.1:16161, started by stubs/snmpd/start.sh when nothing answers there.</summary>
Friend Module Printer

    Friend Const Host As String = "127.0.0.1"
    Friend Const Port As Integer = 16161

    Private started As Boolean

    Friend Sub EnsureRunning()
        If started Then Return
        Dim script As String = Path.Combine(Path.GetDirectoryName(GetType(Printer).Assembly.Location), "../../../../stubs/snmpd/start.sh")
        Using run As Process = Process.Start(New ProcessStartInfo("bash", """" & script & """") With {.UseShellExecute = False})
            run.WaitForExit()
            Assert.Equal(0, run.ExitCode)
        End Using
        started = True
    End Sub

End Module
