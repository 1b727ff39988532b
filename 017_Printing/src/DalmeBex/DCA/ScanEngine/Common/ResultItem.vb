Imports System.Text.RegularExpressions

Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>One value read from a device, with its OID, its text and, when read as hex, its bytes.</summary>
    Public Class ResultItem
        Public ReadOnly OidString As String
        Public ReadOnly DefaultValue As String
        Public ReadOnly bytSnmpBytes As Byte()
        Public ReadOnly Type As ValueKinds.[Enum] = ValueKinds.[Enum].[Default]
        Public ReadOnly enSnmpTypeAs As ValueKinds.[Enum]

        Public Sub New(ByVal oid As String, ByVal value As String, ByVal bytes As Byte())
            OidString = oid
            DefaultValue = value
            bytSnmpBytes = bytes
            enSnmpTypeAs = If(bytes IsNot Nothing, ValueKinds.[Enum].enOctetString, ValueKinds.[Enum].enNone)
        End Sub

        ''' <summary>The bytes of a hex text such as "0A 1B" or "0A1B"; Nothing for no text.</summary>
        Public Shared Function HexToBytes(ByVal hexText As String) As Byte()
            If hexText Is Nothing Then Return Nothing
            Dim digits As String = Regex.Replace(hexText, "[^0-9A-Fa-f]", "")
            Dim bytes(digits.Length \ 2 - 1) As Byte
            For index As Integer = 0 To bytes.Length - 1
                bytes(index) = Convert.ToByte(digits.Substring(index * 2, 2), 16)
            Next
            Return bytes
        End Function
    End Class

    Public Class ResultSet
        Inherits List(Of ResultItem)
    End Class
End Namespace
