Imports System.Globalization
Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' Device texts in one form: compatibility-normalized and trimmed.
''' </summary>
Public NotInheritable Class TextNormalizer
    Public Shared Function Normalize(ByVal text As String) As String
        Return If(text, "").Normalize(NormalizationForm.FormKC).Trim()
    End Function
End Class

''' <summary>
''' A device value given as hex digits of code page 1252 bytes becomes its text; other text is
''' returned as it is.
''' </summary>
Public NotInheritable Class TextConverter
    Public Shared Function ConvertToUnicode(ByVal text As String) As String
        If String.IsNullOrEmpty(text) OrElse text.Length Mod 2 <> 0 OrElse Not text.All(AddressOf Uri.IsHexDigit) Then Return text
        Dim bytes(text.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Byte.Parse(text.Substring(i * 2, 2), NumberStyles.HexNumber)
        Next
        Return Encoding.GetEncoding(1252).GetString(bytes).TrimEnd(ChrW(0))
    End Function
End Class

''' <summary>
''' This Windows installation's ID (the registry's MachineGuid), or the machine name where there
''' is none.
''' </summary>
Public Class WindowsIdProvider
    Public Function GetLocalMachineID() As String
        Try
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Cryptography")
                If key IsNot Nothing AndAlso key.GetValue("MachineGuid") IsNot Nothing Then Return CStr(key.GetValue("MachineGuid"))
            End Using
        Catch ex As Exception
        End Try
        Return Environment.MachineName
    End Function
End Class

''' <summary>
''' Records of device replies, keyed without regard to case.
''' </summary>
Public Class ResponseDictionary(Of TValue)
    Inherits Dictionary(Of String, TValue)
    Public Sub New()
        MyBase.New(StringComparer.OrdinalIgnoreCase)
    End Sub
End Class

''' <summary>
''' An IEEE 1284 device ID ("MFG:...;MDL:...;CMD:...;"), read field by field.
''' </summary>
Public Class DeviceIdParser

    Public ReadOnly RawDeviceId As String
    Private ReadOnly _fields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal deviceId As String)
        RawDeviceId = If(deviceId, "")
        For Each field As String In RawDeviceId.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim split As Integer = field.IndexOf(":"c)
            If split > 0 Then _fields(field.Substring(0, split).Trim()) = field.Substring(split + 1).Trim()
        Next
    End Sub

    Public ReadOnly Property HasIeee1284DeviceId As Boolean
        Get
            Return RawDeviceId.Trim().Length > 0
        End Get
    End Property

    ''' <summary>True when the ID holds no more than one field.</summary>
    Public Function SingleDelimitedString() As Boolean
        Return _fields.Count <= 1
    End Function

    ''' <summary>True for a Fuji Xerox maker.</summary>
    Public Function CheckIfFXPrinter() As Boolean
        Return Field("MFG", "MANUFACTURER").ToUpper().Contains("FUJI")
    End Function

    ''' <summary>True when the command set lists NPAP.</summary>
    Public Function CheckIfNpapPrinter() As Boolean
        Return Field("CMD", "COMMAND SET").ToUpper().Contains("NPAP")
    End Function

    Private Function Field(ByVal shortName As String, ByVal longName As String) As String
        Dim value As String = Nothing
        If _fields.TryGetValue(shortName, value) OrElse _fields.TryGetValue(longName, value) Then Return value
        Return ""
    End Function

End Class

''' <summary>
''' The basic device information of an NPAP reply: its name=value entries.
''' </summary>
Public Class NPAPExtractor
    Public Function GetBasicDeviceInfo(ByVal reply As String) As Dictionary(Of String, List(Of String))
        Dim info As New Dictionary(Of String, List(Of String))
        If String.IsNullOrEmpty(reply) Then Return info
        For Each entry In Config.Buffers.ParseEntries(reply)
            If Not info.ContainsKey(entry.Key) Then info.Add(entry.Key, New List(Of String))
            info(entry.Key).Add(entry.Value)
        Next
        Return info
    End Function
End Class
