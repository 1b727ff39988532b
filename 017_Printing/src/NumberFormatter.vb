''' <summary>
''' Multiplies a microsecond count by ten and returns the FormattedText of a Duration built from
''' that product.
''' </summary>
Public Class NumberFormatter

    ''' <summary>
    ''' Format microsecond result
    ''' </summary>
    Public Overloads Shared Function FormatTicks(ByVal microseconds As Long) As String
        Return New Duration(microseconds * 10L).FormattedText
    End Function

End Class
