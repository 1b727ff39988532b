Imports Microsoft.Win32

''' <summary>Reads one value under HKEY_LOCAL_MACHINE; Nothing when the key or value is absent.</summary>
Public Class RegistryReader

    Public Shared Function ReadValue(ByVal keyName As String, ByVal valueName As String) As String
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(keyName)
            If key Is Nothing Then Return Nothing
            Dim value As Object = key.GetValue(valueName)
            If value Is Nothing Then Return Nothing
            Return value.ToString()
        End Using
    End Function

End Class
