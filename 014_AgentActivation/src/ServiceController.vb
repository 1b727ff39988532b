Imports System.ServiceProcess

''' <summary>Stops a Windows service by name for the remote Uninstall command.</summary>
Public Class ServiceController

    Public Shared Sub StopService(ByVal serviceName As String, ByVal waitForStop As Boolean)
        Using service As New System.ServiceProcess.ServiceController(serviceName)
            service.Stop()
            If waitForStop Then service.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
        End Using
    End Sub

End Class
