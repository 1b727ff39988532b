''' <summary>
''' Classifies a device from one string read through the ValueResolver at ip with readCommunity and
''' version, and can return that class as its enum member name. ResolveDeviceType maps Nothing to
''' Unknown, an empty string to Canon, a match with table entry 9002 to CanonWithEFI and anything
''' else to Unknown. GetDeviceTypeName calls it and returns the member's name, for example
''' "CanonWithEFI".
''' </summary>
Public Class DeviceTypeResolver
    Public Enum CanonDeviceType
        Canon = 0
        CanonWithEFI = 1
        Unknown = 2
    End Enum

    Public Shared Function ResolveDeviceType(ByVal ip As String, ByVal readCommunity As String, ByVal version As Integer, ByRef manager As ValueResolver) As CanonDeviceType
        Dim tmpStr As String = manager.ce1fda039adb546ca37c54a9b02b5fb55(ip, StringTable.c8c581470eeb1be83d13fdcf348b6746b(67762), readCommunity, version, False, True, False, False, Nothing)

        If tmpStr Is Nothing Then
            Return CanonDeviceType.Unknown
        ElseIf tmpStr = String.Empty Then
            Return CanonDeviceType.Canon
        ElseIf tmpStr = StringTable.c8c581470eeb1be83d13fdcf348b6746b(9002) Then
            Return CanonDeviceType.CanonWithEFI
        Else
            Return CanonDeviceType.Unknown
        End If
    End Function

    Public Shared Function GetDeviceTypeName(ByVal ip As String, ByVal readCommunity As String, ByVal version As Integer, ByRef manager As ValueResolver) As String
        Dim deviceType As CanonDeviceType = ResolveDeviceType(ip, readCommunity, version, manager)
        Return [Enum].GetName(GetType(CanonDeviceType), deviceType)
    End Function
End Class
