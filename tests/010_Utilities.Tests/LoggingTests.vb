Imports System.IO

Public Class LoggingTests

    ''' <summary>A Logger line, with its format arguments and exception, lands in the day's log file.</summary>
    <Fact>
    Public Sub LoggerWritesToDailyFile()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "logs" & Guid.NewGuid().ToString("N"))
        Dim previous As String = ErrorLog.Folder
        ErrorLog.Folder = folder
        Try
            Dim log As New Logger("Transfer", "_Default")
            log.Error("upload of {0} failed", "a.xml", New InvalidOperationException("boom"))
            Utilities.Log.LogMessage("plain entry", True, 0)

            Dim text As String = File.ReadAllText(Path.Combine(folder, DateTime.Now.ToString("yyyyMMdd") & ".log"))
            Assert.Contains("ERROR [Transfer] upload of a.xml failed", text)
            Assert.Contains("boom", text)
            Assert.Contains("INFO plain entry", text)
        Finally
            ErrorLog.Folder = previous
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
