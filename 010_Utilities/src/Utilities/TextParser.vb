' Counts the characters after the "Stxd," marker once trailing "0" characters are trimmed,
' returning 0 otherwise.
Namespace Utilities
    Public Class TextParser
        Public Shared Function GetTrailingLength(ByVal value As String) As Integer
            Dim ret As Integer = 0
            Try
                Dim stxdStart As Integer = value.IndexOf("Stxd,")
                If stxdStart > 0 Then
                    ' IndexOf is zero-based and Mid one-based, so adding 6 starts just past the
                    ' five-character marker: "ABStxd,1200" gives "1200", then "12", length 2.
                    value = Mid(value, value.IndexOf("Stxd,") + 6, value.Length)
                    value = value.TrimEnd("0")
                    ret = value.Length
                End If
            Catch
            End Try
            Return ret
        End Function
    End Class
End Namespace
