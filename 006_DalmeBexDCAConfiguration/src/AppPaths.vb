Imports System.IO

Namespace Global.DalmeBex.DCA

    ''' <summary>
    ''' The agent's folders. The console, the service and their data share one directory: the
    ''' one the program runs from. Paths are returned without a trailing separator.
    ''' </summary>
    Public Class AppPaths

        Private Shared ReadOnly DataFolders As String() = {"Logs", "data_queue", "data_archive", "Backups", "Languages"}

        Public Shared Function GetDataDirectory() As String
            Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
        End Function

        Public Shared Function GetBaseInstallDir() As String
            Return GetDataDirectory()
        End Function

        Public Shared Function GetExecutablePath() As String
            Return GetDataDirectory()
        End Function

        Public Shared Function DCADirectory() As String
            Return GetDataDirectory()
        End Function

        ''' <summary>
        ''' The transmit folder (data_queue), where scan files wait to be sent. TransferManager
        ''' names its folders and files by this path and suffixes from its absent string table.
        ''' </summary>
        Public Shared Function GetAppDataSubDir() As String
            Return GetDataDirectory() & "\data_queue"
        End Function

        ''' <summary>Creates the data folders that are missing.</summary>
        Public Shared Sub Initialize()
            For Each folder As String In DataFolders
                Directory.CreateDirectory(Path.Combine(GetDataDirectory(), folder))
            Next
        End Sub

    End Class

End Namespace
