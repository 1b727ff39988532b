Namespace Utilities

    ''' <summary>
    ''' Runs one external program on a background thread and relays its output and error lines as
    ''' events. If AutoRestart is set, it starts the program again RestartDelay milliseconds after
    ''' each exit until Stop is called.
    ''' </summary>
    Public Class ProcessRunner
        Private mProcess As Process
        Private mSync As New Object
        Private mCancelProcess As Boolean = False
        Public Delegate Sub ErrorLineHandler(ByVal data As String)
        Public Event ErrorReceived As ErrorLineHandler
        Public Delegate Sub ProcessStartedHandler()
        Public Event Started As ProcessStartedHandler
        Public Delegate Sub OutputLineHandler(ByVal data As String)
        Public Event OutputReceived As OutputLineHandler
        Public Delegate Sub ExitCodeHandler(ByVal exitCode As Integer)
        Public Event Exited As ExitCodeHandler
        Public Property FileName As String
        Public Property Arguments As String
        Public Property AutoRestart As Boolean
        ''' <summary>
        ''' This is the pause in milliseconds before each restart. It is never applied before the
        ''' first launch.
        ''' </summary>
        Public Property RestartDelay As Integer = 5000
        ''' <summary>
        ''' Creates a new instance of <seealso cref="ProcessRunner"/>
        ''' </summary>
        ''' <param name="exeFileName">The filename (ex. "backup.exe")</param>
        ''' <param name="exeArguments">The arguments (ex. "-s")</param>
        ''' <param name="preventProcessExit">Indicates whether or not the process will be restarted if it exits early</param>
        Sub New(ByVal exeFileName As String, Optional ByVal exeArguments As String = vbNullString, Optional ByVal preventProcessExit As Boolean = False)
            FileName = exeFileName
            Arguments = exeArguments
            AutoRestart = preventProcessExit
        End Sub
        ''' <summary>
        ''' Starts a thread that launches the process. If the <b>preventProcessExit</b> constructor parameter was
        ''' true, it will automatically restart the process if it exits early. Otherwise, the thread
        ''' will run until the process terminates on its own. Additionally, this function returns
        ''' the <seealso cref="System.Threading.Thread"/> on which the <seealso cref="ProcessRunner.RunWithRestart"/> function
        ''' is running (mainly useful for joining).
        ''' </summary>
        ''' <returns>The thread on which this instance is running</returns>
        Public Function StartInBackground() As Threading.Thread
            ' The flag is cleared so that a runner stopped earlier can be started again.
            ' RunWithRestart checks it after every exit.
            mCancelProcess = False
            Dim watchThread As New Threading.Thread(Sub() RunWithRestart())
            ' The watching thread does not keep the application alive once all foreground threads
            ' end.
            watchThread.IsBackground = True
            watchThread.Start()
            Return watchThread
        End Function

        Public Sub [Stop]()
            SyncLock mSync
                ' The flag is set before the kill so that when WaitForExit returns in
                ' RunWithRestart, the loop ends instead of restarting.
                mCancelProcess = True
                If mProcess IsNot Nothing Then
                    Try
                        mProcess.Kill()
                    Catch ex As InvalidOperationException
                        ' The process has already exited or was never started.
                    End Try
                End If
            End SyncLock
        End Sub

        Private Sub OnOutputDataReceived(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
            RaiseEvent OutputReceived(e.Data)
        End Sub

        Private Sub OnErrorDataReceived(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
            RaiseEvent ErrorReceived(e.Data)
        End Sub

        Public Function StartProcess() As Process
            SyncLock mSync
                If mProcess IsNot Nothing Then
                    RemoveHandler mProcess.OutputDataReceived, AddressOf OnOutputDataReceived
                    RemoveHandler mProcess.ErrorDataReceived, AddressOf OnErrorDataReceived
                    mProcess.Dispose()
                End If
                mProcess = New Process()
                With mProcess
                    .StartInfo = New ProcessStartInfo()
                    .StartInfo.FileName = FileName
                    .StartInfo.Arguments = Arguments

                    ' Stream redirection is only allowed when UseShellExecute is False.
                    .StartInfo.UseShellExecute = False
                    .StartInfo.RedirectStandardError = True
                    .StartInfo.RedirectStandardOutput = True
                    .StartInfo.CreateNoWindow = True
                End With
                AddHandler mProcess.OutputDataReceived, AddressOf OnOutputDataReceived
                AddHandler mProcess.ErrorDataReceived, AddressOf OnErrorDataReceived
                If Not mProcess.Start() Then
                    ErrorLog.WriteEntry(EmbeddedResources.ReadLengthPrefixedString(17572))
                Else
                    RaiseEvent Started()
                    ' Asynchronous reading starts only after a successful Start. Lines arrive on
                    ' pool threads, so handlers must marshal to the UI themselves. When a stream
                    ' closes, the handler receives Nothing.
                    mProcess.BeginOutputReadLine()
                    mProcess.BeginErrorReadLine()
                End If
                Return mProcess
            End SyncLock
        End Function

        ''' <summary>
        ''' This blocks the calling thread and returns the exit code of the last run.
        ''' </summary>
        Public Function RunWithRestart() As Integer
            Dim first As Boolean = True

            Do
                If Not first Then
                    Threading.Thread.Sleep(RestartDelay)
                End If
                SyncLock mSync
                    If Not first AndAlso mCancelProcess Then Exit Do
                    StartProcess() 'Starts an instance of the process and waits for it to close
                End SyncLock
                first = False
                mProcess.WaitForExit()
                RaiseEvent Exited(mProcess.ExitCode)

            Loop While AutoRestart = True AndAlso mCancelProcess = False
            Return mProcess.ExitCode
        End Function

    End Class

End Namespace
