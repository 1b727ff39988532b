Imports System.ServiceProcess

''' <summary>
''' Windows services and installers for the Pulse migration: a service's status, running an
''' installer (an .msi through msiexec, anything else directly) and removing a service.
''' </summary>
Public Class ServiceManager

    ' Exit code given when the installer outruns its time (ERROR_TIMEOUT).
    Public Const TimeoutExitCode As Integer = 1460

    ''' <summary>The service's status as text, or Nothing when no such service is installed.</summary>
    Public Shared Function GetServiceStatus(ByVal serviceName As String) As String
        For Each service As System.ServiceProcess.ServiceController In System.ServiceProcess.ServiceController.GetServices()
            If String.Equals(service.ServiceName, serviceName, StringComparison.OrdinalIgnoreCase) Then Return service.Status.ToString()
        Next
        Return Nothing
    End Function

    ''' <summary>Runs the installer silently and returns its exit code.</summary>
    Public Shared Function RunInstaller(ByVal path As String, ByVal timeoutSeconds As Integer, ByVal log As Logger, ByVal arguments As String) As Integer
        Dim info As ProcessStartInfo
        If path.EndsWith(".msi", StringComparison.OrdinalIgnoreCase) Then
            info = New ProcessStartInfo("msiexec.exe", "/i """ & path & """ /qn " & arguments)
        Else
            info = New ProcessStartInfo(path, arguments)
        End If
        info.UseShellExecute = False
        info.CreateNoWindow = True
        log.LogDebug(info.FileName & " " & info.Arguments)
        Using installer As Process = Process.Start(info)
            If Not installer.WaitForExit(timeoutSeconds * 1000) Then Return TimeoutExitCode
            Return installer.ExitCode
        End Using
    End Function

    Public Shared Sub RemoveService(ByVal serviceName As String)
        Using remover As Process = Process.Start(New ProcessStartInfo("sc.exe", "delete """ & serviceName & """") With {.UseShellExecute = False, .CreateNoWindow = True})
            remover.WaitForExit()
        End Using
    End Sub

End Class
