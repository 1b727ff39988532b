''' <summary>
''' A named source of log lines (New Logger(name, category)); every level writes one line to the
''' daily log file through ErrorLog. A message with arguments is a format string; Exception
''' arguments are appended after the text. The shared members are Utilities.Log's under the
''' names its callers use.
''' </summary>
Public Class Logger
    Inherits Utilities.Log

    Public Enum LogLevel
        Trace
        Debug
        Info
        Warn
        [Error]
        Fatal
        Important = Info
        Unimportant = Debug
    End Enum

    Public ReadOnly Property Name As String
    Public ReadOnly Property Category As String

    Public Sub New(ByVal name As String, ByVal category As String)
        Me.Name = name
        Me.Category = category
    End Sub

    ''' <summary>The logger behind this one: itself.</summary>
    Public ReadOnly Property BaseLogger As Logger
        Get
            Return Me
        End Get
    End Property

    ''' <summary>Every level is written.</summary>
    Public ReadOnly Property IsTraceEnabled As Boolean
        Get
            Return True
        End Get
    End Property

    Public Sub Write(ByVal level As LogLevel, ByVal message As String)
        ErrorLog.Write(CType(level, ErrorLog.LogLevel), Name, message, Nothing)
    End Sub

    Protected Sub Write(ByVal level As LogLevel, ByVal message As String, ByVal args As Object())
        Dim text As String = message
        Dim ex As Exception = Nothing
        If args IsNot Nothing AndAlso args.Length > 0 Then
            text = String.Format(message, args)
            For Each arg As Object In args
                If TypeOf arg Is Exception Then ex = CType(arg, Exception)
            Next
        End If
        ErrorLog.Write(CType(level, ErrorLog.LogLevel), Name, text, ex)
    End Sub

    Public Sub Write(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Info, message, args)
    End Sub

    Public Sub Log(ByVal level As LogLevel, ByVal message As String)
        Write(level, message)
    End Sub

    Public Sub Log(ByVal message As String)
        Write(LogLevel.Info, message)
    End Sub

    Public Sub Log(ByVal format As String, ByVal args As Object())
        Write(LogLevel.Info, format, args)
    End Sub

    Public Sub WriteFormat(ByVal format As String, ByVal args As Object())
        Write(LogLevel.Info, format, args)
    End Sub

    Public Sub LogException(ByVal format As String, ByVal args As Object())
        Write(LogLevel.Error, format, args)
    End Sub

    Public Sub LogStackTrace(ByVal stackTrace As String)
        Write(LogLevel.Debug, stackTrace)
    End Sub

    Public Sub WriteTrace(ByVal message As String)
        Write(LogLevel.Trace, message)
    End Sub

    Public Sub TraceHelper(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Trace, message, args)
    End Sub

    Public Sub Trace(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Trace, message, args)
    End Sub

    Public Sub Debug(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Debug, message, args)
    End Sub

    Public Sub Info(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Info, message, args)
    End Sub

    Public Sub Warn(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Warn, message, args)
    End Sub

    Public Sub [Error](ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Error, message, args)
    End Sub

    Public Sub ErrorFormat(ByVal format As String, ByVal ParamArray args As Object())
        Write(LogLevel.Error, format, args)
    End Sub

    Public Sub SendErrorMessage(ByVal format As String, ByVal ParamArray args As Object())
        Write(LogLevel.Error, format, args)
    End Sub

    Public Sub LogDebug(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Debug, message, args)
    End Sub

    Public Sub LogInfo(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Info, message, args)
    End Sub

    Public Sub LogWarning(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Warn, message, args)
    End Sub

    Public Sub LogError(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Error, message, args)
    End Sub

    Public Sub WriteDebug(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Debug, message, args)
    End Sub

    Public Sub WriteInfo(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Info, message, args)
    End Sub

    Public Sub WriteError(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Error, message, args)
    End Sub

    Public Sub LogMessageToApplicationLog(ByVal message As String)
        Write(LogLevel.Info, message)
    End Sub

    Public Sub LogToFile(ByVal message As String)
        Write(LogLevel.Info, message)
    End Sub

    Public Sub LogTransmissionInfoText(ByVal message As String)
        Write(LogLevel.Info, message)
    End Sub

    Public Shared Sub Write2(ByVal message As String, ByVal history As Boolean, Optional ByVal id As Integer = 0)
        LogMessage(message, history, id)
    End Sub

    Public Shared Sub ManageTheDCA(ByVal message As String, Optional ByVal id As Integer = 0)
        LogMessage(message, id)
    End Sub

    Public Shared Function FormatExceptionMessage(ByVal introMsg As String, ByVal ex As Exception) As List(Of String)
        Return BuildExceptionLines(introMsg, ex)
    End Function

    Public Shared Function GetExceptionChainArray(ByVal introMsg As String, ByVal ex As Exception) As List(Of String)
        Return BuildExceptionLines(introMsg, ex)
    End Function

End Class

''' <summary>Logger under the name 002 and 014 use; Message writes at Info.</summary>
Public Class EventLogger
    Inherits Logger

    Public Sub New(ByVal name As String, ByVal category As String)
        MyBase.New(name, category)
    End Sub

    Public Sub Message(ByVal format As String, ByVal ParamArray args As Object())
        Write(LogLevel.Info, format, args)
    End Sub
End Class

''' <summary>Logger under the name 016 and 020 use.</summary>
Public Class DiagnosticLog
    Inherits Logger

    Public Sub New(ByVal name As String, ByVal category As String)
        MyBase.New(name, category)
    End Sub

    Public Sub WriteEntry(ByVal message As String)
        Write(LogLevel.Info, message)
    End Sub

    Public Sub WriteFormattedEntry(ByVal format As String, ByVal ParamArray args As Object())
        Write(LogLevel.Error, format, args)
    End Sub

    Public Sub TraceWarning(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Warn, message, args)
    End Sub

    Public Sub LogAgentError(ByVal message As String, ByVal ParamArray args As Object())
        Write(LogLevel.Error, message, args)
    End Sub

    Public Sub LogAgentDiagnostics(ByVal message As String)
        Write(LogLevel.Debug, message)
    End Sub

    Public Sub LogText(ByVal message As String)
        Write(LogLevel.Debug, message)
    End Sub

    Public Sub LogFormat(ByVal format As String, ByVal args As Object())
        Write(LogLevel.Warn, format, args)
    End Sub

    Public Sub c8463df0a09b977b47b415e8bf98547a8(ByVal format As String, ByVal ParamArray args As Object())
        Write(LogLevel.Warn, format, args)
    End Sub

    Public Sub cae53ee2ee975c5965d809571d3dbc950(ByVal format As String, ByVal ParamArray args As Object())
        Write(LogLevel.Error, format, args)
    End Sub
End Class
