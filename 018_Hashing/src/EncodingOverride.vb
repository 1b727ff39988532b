Imports System.Text

''' <summary>
''' The text encoding a device's language settings name, for the values under the OIDs they list:
''' GetOidEncoding gives it for an OID under one of the prefixes (for every OID when none is
''' listed) and Nothing elsewhere, where the default encoding stays.
''' </summary>
Public Class EncodingOverride

    Private ReadOnly oidEncoding As Encoding
    Private ReadOnly oidPrefixes As List(Of String)

    Public Sub New(ByVal encoding As Encoding, ByVal regionCode As String, ByVal manufacturerKey As String, ByVal prefixes As List(Of String))
        Me.oidEncoding = encoding
        Me.oidPrefixes = prefixes
    End Sub

    Public Function GetOidEncoding(ByVal oidText As String) As Encoding
        If oidPrefixes Is Nothing OrElse oidPrefixes.Count = 0 Then Return oidEncoding
        For Each prefix As String In oidPrefixes
            If (oidText & ".").StartsWith(prefix.TrimEnd("."c) & ".") Then Return oidEncoding
        Next
        Return Nothing
    End Function

End Class
