Imports DalmeBex.DCA

''' <summary>
''' The console's logger: the program's Logger (one line per entry in DataDir\Logs\yyyyMMdd.log,
''' the file the Troubleshooting tab shows) under the further names the console calls.
''' </summary>
Public Class AppLogger
    Inherits Logger

    Public Sub New(ByVal name As String, ByVal category As String)
        MyBase.New(name, category)
    End Sub

    Public Sub LogLine(ByVal message As String, ByVal ParamArray args As Object())
        Info(message, args)
    End Sub
    Public Sub Information(ByVal message As String, ByVal ParamArray args As Object())
        Info(message, args)
    End Sub
    Public Sub WriteToLog(ByVal message As String, ByVal ParamArray args As Object())
        Info(message, args)
    End Sub
    Public Sub WriteCustomToLog(ByVal message As String, ByVal ParamArray args As Object())
        Info(message, args)
    End Sub
    Public Sub WriteToTraceLog(ByVal message As String, ByVal ParamArray args As Object())
        Trace(message, args)
    End Sub
    Public Sub WriteWarningToLog(ByVal message As String, ByVal ParamArray args As Object())
        Warn(message, args)
    End Sub
    Public Sub HandleException(ByVal message As String, ByVal ex As Exception)
        [Error](message, ex)
    End Sub
    Public Sub WriteEventLogEntry(ByVal message As String, ByVal ex As Exception)
        [Error](message, ex)
    End Sub
End Class

''' <summary>Points the log at the data directory before the console writes its first line.</summary>
Public Class LogFactory
    Public Shared Sub Configure(ByVal log As AppLogger)
        ErrorLog.Folder = IO.Path.Combine(AppPaths.GetDataDirectory(), "Logs")
    End Sub
End Class
