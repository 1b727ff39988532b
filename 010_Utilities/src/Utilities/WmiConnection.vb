Imports System.Management

''' <summary>
''' A WMI namespace on a host, reached with the given account (or the current one when no user
''' is given); searchers run queries against it. Timeouts are in milliseconds.
''' </summary>
Public Class WmiConnection

    Private ReadOnly _scope As ManagementScope

    Public Sub New(ByVal host As String, ByVal userName As String, ByVal password As String, ByVal wmiNamespace As String)
        Dim options As New ConnectionOptions()
        If Not String.IsNullOrEmpty(userName) Then
            options.Username = userName
            options.Password = password
        End If
        _scope = New ManagementScope(New ManagementPath("\\" & host & "\" & wmiNamespace), options)
    End Sub

    Public Function CreateSearcher(ByVal query As String, ByVal timeout As Integer, ByVal returnImmediately As Boolean) As ManagementObjectSearcher
        _scope.Options.Timeout = TimeSpan.FromMilliseconds(timeout)
        Dim enumeration As New EnumerationOptions() With {.Timeout = TimeSpan.FromMilliseconds(timeout), .ReturnImmediately = returnImmediately}
        Return New ManagementObjectSearcher(_scope, New ObjectQuery(query), enumeration)
    End Function

End Class
