' Scans registry entries under a fixed LocalMachine key for a name value equal to a given display
' name, and collects a command value from each match. For each match it then launches a fixed
' program, passing an argument built from part of that command. GetMatchingValues walks two levels
' of subkeys and returns the commands in enumeration order. LaunchMatchingEntries either runs each
' launch to completion in turn or hands all of them to one extra thread.
Namespace Utilities

    Public Class RegistryScanner

        ''' <summary>
        ''' Returns an empty list when nothing matches and keeps duplicates. Subkeys are opened with
        ''' fixed suffixes appended to their names, and the display name match is an exact,
        ''' case-sensitive comparison.
        ''' </summary>
        Public Shared Function GetMatchingValues(ByVal displayName As String) As List(Of String)
            Dim subKey As Microsoft.Win32.RegistryKey
            Dim childKeyNames As List(Of String)
            Dim subKeyNames As List(Of String)

            Using rootKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(EmbeddedResources.ReadLengthPrefixedString(17614))
                Dim results As New List(Of String)

                subKeyNames = New List(Of String)(rootKey.GetSubKeyNames())

                For Each keyName As String In subKeyNames
                    ' A failure on one outer key is ignored, and the Finally closes that key
                    ' before the scan moves on.
                    Try
                        subKey = rootKey.OpenSubKey(keyName & EmbeddedResources.ReadLengthPrefixedString(17737))
                        If Not subKey Is Nothing Then
                            childKeyNames = New List(Of String)(subKey.GetSubKeyNames())
                            For Each KeyName2 As String In childKeyNames
                                Try
                                    Using WinKey As Microsoft.Win32.RegistryKey = subKey.OpenSubKey(KeyName2 & EmbeddedResources.ReadLengthPrefixedString(17756))
                                        If Not WinKey Is Nothing Then
                                            Dim objAppName As Object = WinKey.GetValue(EmbeddedResources.ReadLengthPrefixedString(17793))
                                            If Not objAppName Is Nothing Then
                                                If objAppName.ToString = displayName Then
                                                    Dim appCommand As Object = WinKey.GetValue(EmbeddedResources.ReadLengthPrefixedString(17816))
                                                    ' Both Continue For statements go to the next child
                                                    ' key, and the Using block still disposes WinKey.
                                                    If appCommand Is Nothing Then
                                                        Continue For
                                                    End If
                                                    results.Add(appCommand.ToString)
                                                Else
                                                    Continue For
                                                End If
                                            End If
                                        End If
                                    End Using
                                Catch
                                End Try
                            Next
                        End If
                    Catch
                    Finally
                        If subKey IsNot Nothing Then subKey.Close()
                    End Try

                Next

                Return results
            End Using
        End Function

        Public Shared Sub LaunchMatchingEntries(ByVal displayName As String, ByVal runInBackground As Boolean)

            Dim commands As List(Of String) = RegistryScanner.GetMatchingValues(displayName)
            Dim pendingProcesses As List(Of Process)

            pendingProcesses = New List(Of Process)()

            For Each appCommand As String In commands
                Dim appKey As String = ""

                ' Only when both marker strings occur is appKey the 38 characters starting at the
                ' first marker. Otherwise it stays empty and the launch gets only the fixed
                ' argument prefix.
                If appCommand.Contains(EmbeddedResources.ReadLengthPrefixedString(9157)) Then
                    If appCommand.Contains(EmbeddedResources.ReadLengthPrefixedString(9160)) Then
                        appKey = appCommand.Substring(appCommand.IndexOf(EmbeddedResources.ReadLengthPrefixedString(9157)), 38)
                    End If
                End If

                ' An empty command aborts the loop with an exception, after earlier foreground
                ' launches have already run.
                If Not String.IsNullOrEmpty(appCommand) Then
                    Dim MyProcess As Process = New Process()
                    With MyProcess
                        .StartInfo.FileName = EmbeddedResources.ReadLengthPrefixedString(17847)
                        .StartInfo.Arguments = EmbeddedResources.ReadLengthPrefixedString(17870) & appKey
                        .StartInfo.ErrorDialog = False
                        .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                        .StartInfo.UseShellExecute = True
                        ' In the foreground, each process is started, waited on and disposed
                        ' before the next match is handled.
                        If Not runInBackground Then
                            Try
                                Dim started As Boolean = .Start()
                                .WaitForExit()
                            Finally
                                .Dispose()
                            End Try
                        Else
                            pendingProcesses.Add(MyProcess)
                        End If
                    End With
                Else
                    Throw New Exception(EmbeddedResources.ReadLengthPrefixedString(17883))
                End If

            Next

            ' The list is filled only in background mode. One thread starts all queued processes,
            ' and this method returns after a 100 ms pause without waiting for them.
            If pendingProcesses.Count > 0 Then
                If runInBackground Then
                    Dim processThread As New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf StartProcesses))
                    processThread.Start(pendingProcesses)
                    System.Threading.Thread.Sleep(100)
                End If
            End If


        End Sub

        ''' <summary>
        ''' Disposing right after Start releases the Process object but leaves the launched program
        ''' running. A Start that throws ends the loop once that entry is disposed.
        ''' </summary>
        Private Shared Sub StartProcesses(ByVal processList As List(Of Process))
            For Each proc As Process In processList
                Try
                    Dim started As Boolean = proc.Start()
                Finally
                    proc.Dispose()
                End Try
            Next
        End Sub

    End Class

End Namespace
