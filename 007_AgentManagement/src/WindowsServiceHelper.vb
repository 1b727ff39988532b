Imports System.ServiceProcess
Imports DalmeBex.DCA

''' <summary>
''' Installs, starts, stops and queries the agent's background service. On Windows this goes
''' through the service control manager. Where there is none (Mono elsewhere), the service is
''' PrinterDCA.Service.exe run by mono-service: installed when the program is in the data
''' directory, running while its IPC endpoint answers.
''' </summary>
Public Class WindowsServiceHelper

    Public Const ServiceName As String = "Printer DCA"
    Public Const DcaServiceName As String = ServiceName
    Public Const RemoteUrl As String = "ipc://dcaserver/remote"

    Private Shared ReadOnly Property HasServiceManager As Boolean
        Get
            Return Environment.OSVersion.Platform = PlatformID.Win32NT
        End Get
    End Property

    Private Shared ReadOnly Property ServiceProgram As String
        Get
            Return IO.Path.Combine(AppPaths.GetDataDirectory(), "PrinterDCA.Service.exe")
        End Get
    End Property

    ''' <summary>The service's status; 0 when it isn't installed, -1 when it can't be queried.</summary>
    Public Shared Function GetServiceStatus(ByVal name As String) As ServiceControllerStatus
        If Not HasServiceManager Then
            If Not IO.File.Exists(ServiceProgram) Then Return CType(0, ServiceControllerStatus)
            Return If(EndpointAnswers(), ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
        End If
        Try
            For Each service As ServiceController In ServiceController.GetServices()
                If String.Equals(service.ServiceName, name, StringComparison.OrdinalIgnoreCase) Then Return service.Status
            Next
            Return CType(0, ServiceControllerStatus)
        Catch
            Return CType(-1, ServiceControllerStatus)
        End Try
    End Function

    Public Shared Function InstallService(ByVal name As String, ByVal programPath As String) As Boolean
        If Not HasServiceManager Then Return IO.File.Exists(programPath)
        Return RunServiceControl(String.Format("create ""{0}"" binPath= ""{1}"" start= auto", name, programPath))
    End Function

    Public Shared Function UninstallService(ByVal name As String) As Boolean
        StopService(name, 10000)
        If Not HasServiceManager Then Return True
        Return RunServiceControl(String.Format("delete ""{0}""", name))
    End Function

    ''' <summary>Starts the service and waits up to timeout milliseconds for it to run.</summary>
    Public Shared Function StartService(ByVal name As String, ByVal timeout As Integer) As Boolean
        Try
            If HasServiceManager Then
                Using service As New ServiceController(name)
                    If service.Status <> ServiceControllerStatus.Running Then service.Start()
                    service.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromMilliseconds(timeout))
                    Return True
                End Using
            End If
            If Not EndpointAnswers() Then Process.Start("mono-service", """" & ServiceProgram & """").Dispose()
            Return WaitFor(True, timeout)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Stops the service and waits up to timeout milliseconds for it to stop.</summary>
    Public Shared Function StopService(ByVal name As String, ByVal timeout As Integer) As Boolean
        Try
            If HasServiceManager Then
                Using service As New ServiceController(name)
                    If service.Status <> ServiceControllerStatus.Stopped Then service.Stop()
                    service.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromMilliseconds(timeout))
                    Return True
                End Using
            End If
            Remote().Stop()
            Return WaitFor(False, timeout)
        Catch
            Return False
        End Try
    End Function

    Private Shared Function Remote() As IPFRemote.IPFRemote
        Return CType(Activator.GetObject(GetType(IPFRemote.IPFRemote), RemoteUrl), IPFRemote.IPFRemote)
    End Function

    Private Shared Function EndpointAnswers() As Boolean
        Try
            Return Remote().ScanStatus IsNot Nothing
        Catch
            Return False
        End Try
    End Function

    Private Shared Function WaitFor(ByVal running As Boolean, ByVal timeout As Integer) As Boolean
        Dim deadline As DateTime = Now.AddMilliseconds(timeout)
        Do
            If EndpointAnswers() = running Then Return True
            Threading.Thread.Sleep(250)
        Loop While Now < deadline
        Return False
    End Function

    Private Shared Function RunServiceControl(ByVal arguments As String) As Boolean
        Try
            Using sc As Process = Process.Start(New ProcessStartInfo("sc.exe", arguments) With {.UseShellExecute = False, .CreateNoWindow = True})
                sc.WaitForExit()
                Return sc.ExitCode = 0
            End Using
        Catch
            Return False
        End Try
    End Function

End Class
