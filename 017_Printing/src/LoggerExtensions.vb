Imports System.Runtime.CompilerServices

''' <summary>
''' The Logger and ErrorLog members this part calls that the shared Logger (010) does not hold yet.
''' Each writes through the Logger's own Write; the formatted ones format first.
''' </summary>
Friend Module LoggerExtensions
    <Extension()>
    Public Sub Log(ByVal logger As Logger, ByVal format As String, ByVal args As Object())
        logger.Write(format, args)
    End Sub

    <Extension()>
    Public Sub WriteFormat(ByVal logger As Logger, ByVal format As String, ByVal args As Object())
        logger.Write(format, args)
    End Sub

    <Extension()>
    Public Sub LogException(ByVal logger As Logger, ByVal format As String, ByVal args As Object())
        logger.Write(Logger.LogLevel.Error, String.Format(format, args))
    End Sub

    <Extension()>
    Public Sub LogStackTrace(ByVal logger As Logger, ByVal stackTrace As String)
        logger.Write(Logger.LogLevel.Debug, stackTrace)
    End Sub

    <Extension()>
    Public Sub WriteTrace(ByVal logger As Logger, ByVal text As String)
        logger.Write(Logger.LogLevel.Trace, text)
    End Sub

    <Extension()>
    Public Sub TraceHelper(ByVal logger As Logger, ByVal text As String)
        logger.Write(Logger.LogLevel.Trace, text)
    End Sub

    <Extension()>
    Public Sub TraceHelper(ByVal logger As Logger, ByVal format As String, ByVal arg As Object)
        logger.Write(Logger.LogLevel.Trace, String.Format(format, arg))
    End Sub

    Private ReadOnly ErrorLists As New ConditionalWeakTable(Of ErrorLog, List(Of Dictionary(Of String, String)))

    ''' <summary>The errors a scan recorded in this log, one dictionary each.</summary>
    <Extension()>
    Public Function ErrorList(ByVal log As ErrorLog) As List(Of Dictionary(Of String, String))
        Return ErrorLists.GetValue(log, Function(key) New List(Of Dictionary(Of String, String)))
    End Function
End Module
