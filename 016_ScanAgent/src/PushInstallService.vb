Imports System.Management
Imports DalmeBex.DCA

''' <summary>Installs the Local Print Agent's MSI on a remote Windows host.</summary>
Public Class PushInstallService

    Public Class InstallResult
        Public Message As String = ""
    End Class

    Public Delegate Sub ProgressHandler(ByVal ipAddress As String, ByVal success As Boolean, ByVal result As InstallResult)

    ''' <summary>
    ''' One host's install, with an administrator account of it: the program's own MSI
    ''' (support\Local Print Agent.msi) is copied into the host's Windows\Temp through its ADMIN$
    ''' share and msiexec is started there over WMI.
    ''' </summary>
    Public Class ComponentSelection
        Public Event Progress As ProgressHandler

        Private ReadOnly _user, _password, _domain As String
        Public ReadOnly Property IPAddress As String

        ''' <param name="server">The directory server the account was checked against.</param>
        Public Sub New(ByVal user As String, ByVal password As String, ByVal server As String, ByVal domain As String, ByVal ipAddress As String)
            _user = user
            _password = password
            _domain = domain
            Me.IPAddress = ipAddress
        End Sub

        Public Function InstallAgent(ByVal options As Object) As InstallResult
            Dim result As New InstallResult
            Dim started As Boolean = False
            Try
                Dim msiPath As String = AppPaths.GetDataDirectory() & "\support\Local Print Agent.msi"
                Dim fileName As String = IO.Path.GetFileName(msiPath)
                IO.File.Copy(msiPath, "\\" & IPAddress & "\ADMIN$\Temp\" & fileName, True)
                Dim account As New ConnectionOptions
                If Not String.IsNullOrEmpty(_user) Then
                    account.Username = If(String.IsNullOrEmpty(_domain), _user, _domain & "\" & _user)
                    account.Password = _password
                End If
                Dim scope As New ManagementScope("\\" & IPAddress & "\root\cimv2", account)
                Using processClass As New ManagementClass(scope, New ManagementPath("Win32_Process"), Nothing)
                    Dim answer As Object = processClass.InvokeMethod("Create", New Object() {"msiexec.exe /i ""%SystemRoot%\Temp\" & fileName & """ /qn", Nothing, Nothing, Nothing})
                    started = CInt(answer) = 0
                    result.Message = If(started, "", "msiexec could not be started: " & CStr(answer))
                End Using
            Catch ex As Exception
                result.Message = ex.Message
            End Try
            RaiseEvent Progress(IPAddress, started, result)
            Return result
        End Function
    End Class

End Class
