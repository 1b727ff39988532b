' Routes application log calls to ErrorLog through shared methods. The TraceEventType overloads
' translate their level with ConvertLevel and then forward the call. The other LogMessage
' overloads always log at Info. BuildExceptionLines only builds text and does not write anything
' to the log.
Option Strict Off

Namespace Utilities
Public MustInherit Class Log

    <Obsolete("This method does nothing. See PFLogger documentation for configuring the logger.")> _
    Public Shared Sub SetSourceLevel(ByVal level As SourceLevels)
    End Sub

    <Obsolete("This method does nothing. See PFLogger documentation for configuring the logger.")> _
    Public Shared Sub SetLevel(ByVal level As SourceLevels)
    End Sub

    Public Shared Sub LogMessage(ByVal message As String, Optional ByVal id As Integer = 0)
        ErrorLog.Info(message)
    End Sub

    Public Shared Sub LogMessage(ByVal message As String, ByVal level As TraceEventType, Optional ByVal id As Integer = 0)
        ' The level is translated first because ErrorLog takes its own LogLevel values rather than
        ' TraceEventType.
        ErrorLog.Log(ConvertLevel(level), message)
    End Sub

    Public Shared Sub LogMessage(ByVal message As String, ByVal history As Boolean, Optional ByVal id As Integer = 0)
        ErrorLog.Info(message)
    End Sub

    Public Shared Sub LogException(ByVal ex As Exception, ByVal level As TraceEventType, ByVal message As String, Optional ByVal id As Integer = 0)
        ErrorLog.Log(ConvertLevel(level), message, ex)
    End Sub


    ''' <summary>
    ''' For example, intro "Failed" with an exception that has one inner exception gives four
    ''' entries: the intro, the header, the outer message and the inner message. A Nothing exception
    ''' gives only the intro.
    ''' </summary>
    Public Shared Function BuildExceptionLines(ByVal introMsg As String, ByVal ex As Exception) As List(Of String)
        Dim list As New List(Of String)
        list.Add(introMsg)

        If ex IsNot Nothing Then
            Dim item As Exception = ex
            list.Add("Exception(s):" & vbCrLf)
            ' This follows the InnerException chain outward to inward until it reaches Nothing.
            While item IsNot Nothing
                list.Add("Message: " & item.Message)
                item = item.InnerException
            End While
        End If

        Return list
    End Function

    Private Shared Function ConvertLevel(level As TraceEventType) As ErrorLog.LogLevel
        Select Case level
            Case TraceEventType.Verbose
                Return ErrorLog.LogLevel.Debug
            Case TraceEventType.Information
                Return ErrorLog.LogLevel.Info
            Case TraceEventType.Warning
                Return ErrorLog.LogLevel.Warn
            Case TraceEventType.Error
                Return ErrorLog.LogLevel.[Error]
            Case TraceEventType.Critical
                Return ErrorLog.LogLevel.Fatal
            Case Else
                ' Any other TraceEventType value, such as Start, Stop or Transfer, falls through
                ' to Trace.
                Return ErrorLog.LogLevel.Trace
        End Select
    End Function
End Class
End Namespace
