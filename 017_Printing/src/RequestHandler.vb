''' <summary>
''' Reads one value from a ValueResolver and wraps the outcome in a CacheEntry. Non-empty text is
''' converted with CLng as a microsecond count and formatted through NumberFormatter.FormatTicks,
''' throwing if it is not numeric; Nothing means no response; an empty string still counts as
''' success with a fixed string-table text.
''' </summary>
Public Class RequestHandler

    ''' <summary>
    ''' check if it's a network printer
    ''' </summary>
    Public Shared Function HandleRequest(ByVal host As String, ByVal community As String, ByVal timeout As Integer, ByRef client As ValueResolver) As CacheEntry
        Dim sResults As String
        sResults = client.GetValue(host, StringTable.GetString(121062), community, timeout, False, True, False, False, ValueKinds.[Enum].Success)
        If Not String.IsNullOrEmpty(sResults) Then
            Return New CacheEntry(ValueKinds.[Enum].Success, NumberFormatter.FormatTicks(CLng(sResults)))
        ElseIf sResults Is Nothing Then
            Return New CacheEntry(ValueKinds.[Enum].NoResponse, Nothing)
        Else
            Return New CacheEntry(ValueKinds.[Enum].Success, StringTable.GetString(105))
        End If
    End Function

End Class
