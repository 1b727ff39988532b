''' <summary>
''' Queries one numeric value through the resolver and caches it divided by 1024 under a fixed key,
''' only when the reply parses and is positive; zero, negative or non-numeric replies add nothing.
''' </summary>
Public Class ContentLengthReader : Inherits RecordParser

    Public Sub New(ByVal ipaddress As String, ByVal community As String, ByVal networkTimeout As Integer, ByRef scan As ValueResolver)
        MyBase.New(scan)

        Dim size As Double

        Dim reply As String = scan.IsInService(ipaddress, StringTable.GetString(20350), community, networkTimeout, False, False, False, False, ValueKinds.[Enum].Success)

        If Double.TryParse(reply, size) Then
            If size / 1024 > 0 Then
                Cache.Add(StringTable.GetString(20411), CStr(size / 1024))
            End If
        End If

    End Sub

End Class
