Imports System.Runtime.InteropServices
Imports Microsoft.Win32


Imports System.Net.NetworkInformation
Imports System.Management
Imports System.Net.Sockets

''' <summary>
''' Probes a host in a fixed order: ping first, then the remote registry, then TCP ports. Each step
''' writes into the same CheckResult, so a later step overwrites fields an earlier one set.
''' </summary>
Public Class HostChecker

#Region "Members"

    ''' <summary>
    ''' Shared by every caller in the process. It is read inside the WMI result loop and just before
    ''' each port connect.
    ''' </summary>
    Private Shared mCancelRequested As Boolean

    Private Const RegistryVersionKey As String = "Software\Microsoft\Windows NT\currentVersion"
    Private Const LocalMachineHive As Integer = &H80000002

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Nothing in this class clears the flag, so a caller has to set it back to False before
    ''' starting another check.
    ''' </summary>
    Public Shared Property CancelRequested() As Boolean
        Get
            Return mCancelRequested
        End Get
        Set(ByVal value As Boolean)
            mCancelRequested = value
        End Set
    End Property

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Gets if the specified host is reachable.
    ''' </summary>
    ''' <param name="host">String containing the IP or NETBIOS name.</param>
    ''' <param name="timeout">Time out for checking.</param>
    ''' <param name="userName">Client's machine admin user name.</param>
    ''' <param name="password">Client's machine admin user password.</param>
    ''' <param name="wmiNamespace">Client's machine WMI name space.</param>
    ''' <returns>Result object; IsReachable is true if host is available on the network, false otherwise.</returns>
    ''' <exception cref="">Throws no exceptions.</exception>
    Public Shared Function CheckHost(host As String, timeout As Integer, userName As String, password As String, wmiNamespace As String) As CheckResult

        'set our return object
        Dim result As New CheckResult

        'check if host is online
        PingHost(host, timeout, result)

        ' A host that fails ping is never tried by registry or ports. StatusText from the ping is
        ' the only explanation left on the result.
        If Not result.IsReachable Then
            'host is not online
            Return result
        End If

        'host is online
        'IsReachable needs to be false so each test has a chance 
        'to return true
        result.IsReachable = False

        'this test will update our connection status, this is the better method
        'server 2008's WMI and security have been locked down to deny everything
        CheckRegistry(host, result)

        ' A registry success skips the port check, so Source and Mode keep their registry values.
        If result.IsReachable Then Return result

        'we reach here only if the better check failed to connect, try the old way
        CheckPorts(host, result)
        ' When no port answers, the result still carries Source = Socket and the StatusText from
        ' the ping.
        If result.IsReachable Then Return result

        Return result
    End Function


#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Checks if a host is online.
    ''' </summary>
    ''' <param name="host">Host to check.</param>
    ''' <param name="timeout">Time out for checking.</param>
    ''' <param name="result">connection params object.</param>
    Private Shared Sub PingHost(ByVal host As String, ByVal timeout As Integer, ByRef result As CheckResult)


        Dim options As New System.Net.NetworkInformation.PingOptions
        options.DontFragment = True

        Dim pinger As New System.Net.NetworkInformation.Ping
        Dim status As System.Net.NetworkInformation.IPStatus

        'Send a ping to the destination to test accessibility (host as ip, netbios, or hostname, timeout)
        'If the name resolves, but the IP times out it could be because the destination computer has it's firewall blocking the ping
        Try
            status = pinger.Send(host, timeout).Status
        Catch ex As System.Net.NetworkInformation.PingException
            status = System.Net.NetworkInformation.IPStatus.Unknown
        Catch ex As SocketException
            ' Mono throws this, not a PingException, for a name that cannot be resolved.
            status = System.Net.NetworkInformation.IPStatus.Unknown
        Finally
            pinger.Dispose()
        End Try

        ' Only Success sets IsReachable. Every other status leaves it at the constructor's False.
        Select Case status

            Case System.Net.NetworkInformation.IPStatus.Success
                result.StatusText = ResourceStrings.ResolveString(574)
                result.IsReachable = True

            Case System.Net.NetworkInformation.IPStatus.DestinationProtocolUnreachable
                'Server (e.g. server) found on network, fail for manual insertion
                result.StatusText = ResourceStrings.ResolveString(599)

            Case System.Net.NetworkInformation.IPStatus.DestinationHostUnreachable
                'If the RAS (default gateway) router receives the message from a source machine,
                'it receives the request and tries to send it in the right direction,
                'but the host you are trying to reach could be down, or not on,
                'and so the reply would be a DestinationHostUnreachable.
                result.StatusText = ResourceStrings.ResolveString(628)

            ' Covers TimedOut and every status not matched above.
            Case Else
                result.StatusText = ResourceStrings.ResolveString(643)

        End Select

    End Sub

    ''' <summary>
    ''' Checks if the specified host is reachable.
    ''' </summary>
    ''' <param name="host">String containing the IP or NETBIOS name.</param>
    ''' <param name="result">Object containing all the params for the connection.</param>
    ''' <exception cref="">Throws no exceptions.</exception>
    ''' <remarks>Best method of doing this, uses the remote registry (fails against server 2008 - there security is locked down )</remarks>
    Private Shared Sub CheckRegistry(ByVal host As String, ByRef result As CheckResult)
        Dim rk As RegistryKey = Nothing
        Dim subrk As RegistryKey = Nothing
        Try
            ' Set before the attempt, so it stays Registry on failure until CheckPorts replaces
            ' it.
            result.Source = CheckSource.Registry

            ' Any failure here or below ends in the Catch with IsReachable still False. This
            ' includes no remote registry access, and a missing subkey where OpenSubKey returns
            ' Nothing. CheckPorts then runs.
            rk = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, host)
            subrk = rk.OpenSubKey(ResourceStrings.ResolveString(662), False)
            ' GetValue returns Nothing for a missing value, which the next check allows for.
            result.ComputerName = subrk.GetValue(ResourceStrings.ResolveString(751))
            If Not String.IsNullOrEmpty(result.ComputerName) Then
                ' The test uses the trimmed, upper-cased text, but the prefix goes onto the
                ' untrimmed value.
                If result.ComputerName.Trim.ToUpper.StartsWith(ResourceStrings.ResolveString(774)) Then
                    'need to prepend v
                    result.ComputerName = ResourceStrings.ResolveString(789) & result.ComputerName
                End If
            End If

            result.Details = subrk.GetValue(ResourceStrings.ResolveString(810))

            ' Set only after both reads succeed. An exception after the first read leaves
            ' ComputerName filled while Outcome stays Unknown.
            result.Outcome = ProbeOutcome.Success
            result.Mode = ProbeMode.Multiple
            result.IsReachable = True

        Catch ex As Exception

        Finally
            If subrk IsNot Nothing Then subrk.Close()
            If rk IsNot Nothing Then rk.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Checks if the specified host is reachable.
    ''' </summary>
    ''' <param name="host">String containing the IP or NETBIOS name.</param>
    ''' <param name="userName">Client's machine admin user name.</param>
    ''' <param name="password">Client's machine admin user password.</param>
    ''' <param name="wmiNamespace">Client's machine WMI name space.</param>
    ''' <param name="timeout">Time out for checking.</param>
    ''' <param name="result">Object containing all the params for the connection.</param>
    ''' <exception cref="">Throws no exceptions.</exception>
    ''' <remarks>Semi works, WMI versiopn loaded slow on finding complex computers, and boxes that are not very responsive ( unix, old copiers, new ones as well)</remarks>
    Private Shared Sub CheckWmi(ByVal host As String, ByVal userName As String, ByVal password As String, ByVal wmiNamespace As String, ByVal timeout As Integer, ByRef result As CheckResult)

        Try
            Dim wmi As New WmiConnection(host, userName, password, wmiNamespace)
            ' Every returned object overwrites the same fields, so the last one wins.
            For Each curObject As ManagementObject In wmi.CreateSearcher(ResourceStrings.ResolveString(839), timeout, False).Get()
                ' Leaving early keeps whatever the objects already read had set.
                If mCancelRequested Then Exit For
                result.Source = CheckSource.Wmi

                With result
                    .Outcome = ProbeOutcome.Success
                    .ComputerName = curObject.Item(ResourceStrings.ResolveString(880))
                    ' A null name throws here. The Catch swallows it, and IsReachable stays False.
                    If .ComputerName.Trim.ToUpper.StartsWith(ResourceStrings.ResolveString(774)) Then
                        'need to prepend v
                        .ComputerName = ResourceStrings.ResolveString(789) & .ComputerName
                    End If

                    .Details = curObject.Item(ResourceStrings.ResolveString(895))
                    .Mode = ProbeMode.Multiple
                End With
            Next

            ' After cancellation the host is not marked reachable, even if objects were read.
            If mCancelRequested Then Exit Sub

            ' Also reached when the query returns no objects, leaving Outcome Unknown.
            result.IsReachable = True

        Catch ex As ManagementException


        Catch ex As UnauthorizedAccessException


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Checks the current connection by attempting to connect to default dalmebex client ports.
    ''' </summary>
    ''' <param name="host">String containing the IP or NETBIOS name.</param>
    ''' <param name="result">Object containing all the params for the connection.</param>
    ''' <remarks>last resort, gives a low percentage of success, works very slowly (the ports available) </remarks>
    Private Shared Sub CheckPorts(ByVal host As String, ByRef result As CheckResult)

        ' Replaces the Source and Mode that the registry attempt left behind.
        result.Source = CheckSource.Socket
        result.Mode = ProbeMode.None
        ' Ports are tried one at a time, and each closed port waits for the socket's connect
        ' timeout. OrElse tries 139 only when 445 fails. An open port marks the host reachable.
        result.IsReachable = True
        If IsPortOpen(host, 135UI) Then
            'rpc service ( for wmi )
            result.Outcome = ProbeOutcome.Success
            result.ComputerName = ResourceStrings.ResolveString(910)
        ElseIf IsPortOpen(host, 445UI) OrElse IsPortOpen(host, 139UI) Then
            'open the share
            result.Outcome = ProbeOutcome.Failure
            result.ComputerName = ResourceStrings.ResolveString(945)
        Else
            'nope
            result.IsReachable = False
        End If

    End Sub

    ''' <summary>
    ''' Simple port access check.
    ''' </summary>
    ''' <param name="host">Host to check.</param>
    ''' <param name="port">Target port to check.</param>
    ''' <returns>True if a connection to the port could be made, false otherwise.</returns>
    ''' <exception cref="">Throws no exceptions.</exception>
    Private Shared Function IsPortOpen(ByVal host As String, ByVal port As UInt32) As Boolean
        Try
            ' The socket is IPv4 only, so Connect needs a host that resolves to an IPv4 address.
            ' Cancellation is checked before connecting, not during a blocked connect.
            Using client As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                If mCancelRequested Then Return False
                client.Connect(host, CInt(port))
                client.Close()
                Return True
            End Using
        Catch
            Return False
        End Try
    End Function

#End Region

#Region "Public Types"

    ''' <summary>
    ''' Plain mutable fields that the probe steps fill in one after another.
    ''' </summary>
    Public Class CheckResult

#Region "Public Variables"

        Public Outcome As ProbeOutcome
        Public ComputerName As String
        Public Details As String
        Public Mode As ProbeMode
        Public StatusText As String
        Public IsReachable As Boolean
        Public Source As CheckSource
        Public IsFlagged As Boolean

#End Region

#Region "Ctor"

        ''' <summary>
        ''' The parameterless constructor leaves Source at 0, which is Registry.
        ''' </summary>
        Public Sub New(ByVal source As CheckSource)
            Me.New()
            Me.Source = source
        End Sub

        Public Sub New()
            Outcome = ProbeOutcome.Unknown
            ComputerName = Nothing
            Details = Nothing
            Mode = ProbeMode.None
            StatusText = Nothing
            IsFlagged = False
            IsReachable = False
        End Sub

#End Region


    End Class

    Public Enum ProbeOutcome
        ''' <summary>
        ''' The constructor default is Unknown, which differs from Success (0), so an untouched
        ''' result never reads as success.
        ''' </summary>
        Unknown = -1
        Success = 0
        Failure = 1
    End Enum

    Public Enum ProbeMode
        None = 0
        ''' <summary>
        ''' Brackets are needed because Single is a Visual Basic keyword.
        ''' </summary>
        [Single] = 1
        Multiple = 2
    End Enum

    Public Enum CheckSource
        Registry = 0
        Wmi = 1
        Socket = 2
    End Enum
#End Region

End Class
