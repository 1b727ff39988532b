Imports System.IO

''' <summary>
''' The program's log file: one line per entry, appended to Folder\yyyyMMdd.log. Logger and
''' Utilities.Log write through it.
''' </summary>
Public Class ErrorLog

    Public Enum LogLevel
        Trace
        Debug
        Info
        Warn
        [Error]
        Fatal
    End Enum

    Private Shared ReadOnly _lock As New Object

    ''' <summary>The folder of the daily files; by default Logs beside the program.</summary>
    Public Shared Property Folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")

    ''' <summary>The errors a scan recorded in this log, one dictionary each.</summary>
    Public ReadOnly Property ErrorList As New List(Of Dictionary(Of String, String))

    Public Shared ReadOnly Property FilePath As String
        Get
            Return Path.Combine(Folder, DateTime.Now.ToString("yyyyMMdd") & ".log")
        End Get
    End Property

    Public Shared Sub Log(ByVal level As LogLevel, ByVal message As String, Optional ByVal ex As Exception = Nothing)
        Write(level, String.Empty, message, ex)
    End Sub

    Public Shared Sub Info(ByVal message As String)
        Write(LogLevel.Info, String.Empty, message, Nothing)
    End Sub

    Public Shared Sub WriteEntry(ByVal message As String)
        Write(LogLevel.Error, String.Empty, message, Nothing)
    End Sub

    Friend Shared Sub Write(ByVal level As LogLevel, ByVal source As String, ByVal message As String, ByVal ex As Exception)
        Dim line As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & level.ToString().ToUpperInvariant() & " " &
            If(String.IsNullOrEmpty(source), "", "[" & source & "] ") & message
        If ex IsNot Nothing Then line &= " " & ex.ToString()
        ' A log that cannot be written must not stop the caller.
        SyncLock _lock
            Try
                Directory.CreateDirectory(Folder)
                File.AppendAllText(FilePath, line & Environment.NewLine)
            Catch e As IOException
            Catch e As UnauthorizedAccessException
            End Try
        End SyncLock
    End Sub

End Class
