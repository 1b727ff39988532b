Imports System.Runtime.InteropServices
Imports System.Text

Namespace Utilities

    ''' <summary>The Windows calls HardwareFingerprint and Impersonator make.</summary>
    Friend NotInheritable Class NativeMethods

        <DllImport("advapi32.dll", EntryPoint:="LookupAccountNameW", CharSet:=CharSet.Unicode, SetLastError:=True)> _
        Friend Shared Function LookupAccountName(ByVal systemName As String, ByVal accountName As String, ByVal sid As Byte(), ByRef sidSize As Integer, ByVal domainName As StringBuilder, ByRef domainSize As Integer, ByRef sidUse As Integer) As Integer
        End Function

        <DllImport("kernel32.dll", EntryPoint:="GetVolumeInformationW", CharSet:=CharSet.Unicode, SetLastError:=True)> _
        Friend Shared Function GetVolumeInformation(ByVal rootPath As String, ByVal volumeName As StringBuilder, ByVal volumeNameSize As UInteger, ByRef volumeSerialNumber As UInteger, ByRef maxComponentLength As UInteger, ByRef fileSystemFlags As UInteger, ByVal fileSystemName As StringBuilder, ByVal fileSystemNameSize As UInteger) As UInteger
        End Function

        <DllImport("advapi32.dll", EntryPoint:="LogonUserW", CharSet:=CharSet.Unicode, SetLastError:=True)> _
        Friend Shared Function LogonUser(ByVal userName As String, ByVal domain As String, ByVal password As String, ByVal logonType As Integer, ByVal logonProvider As Integer, ByRef token As IntPtr) As Boolean
        End Function

    End Class

    ''' <summary>The logon call Impersonator makes: domain, password, user, logon type, provider, token.</summary>
    Friend NotInheritable Class cdc81199a06d2b59a82f7ba72131677ad
        Friend Shared Function c0637560d3c2ef604247cb1ba46cec5de(ByVal domain As String, ByVal password As String, ByVal userName As String, ByVal logonType As Integer, ByVal logonProvider As Integer, ByRef token As IntPtr) As Boolean
            Return NativeMethods.LogonUser(userName, domain, password, logonType, logonProvider, token)
        End Function
    End Class

    Friend NotInheritable Class SystemPaths
        Friend Shared Function GetSystemDirectory() As String
            Return Environment.SystemDirectory
        End Function
    End Class

End Namespace
