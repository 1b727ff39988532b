Imports System.Runtime.CompilerServices

Namespace Global.DalmeBex.DCA.Helpers.Extensions

    ''' <summary>String helpers SnmpAgentClient calls as extension methods.</summary>
    Public Module StringExtensions

        ''' <summary>
        ''' The text without the control characters that XML can't hold (a device's NUL padding and
        ''' the like); tab, CR and LF stay.
        ''' </summary>
        <Extension()>
        Public Function StripInvalidCharacters(ByVal text As String) As String
            If text Is Nothing Then Return Nothing
            Return New String(text.Where(Function(c) c >= c OrElse c = vbTab OrElse c = vbCr OrElse c = vbLf).ToArray())
        End Function

        <Extension()>
        Public Function IsNullOrWhiteSpace(ByVal text As String) As Boolean
            Return String.IsNullOrWhiteSpace(text)
        End Function

    End Module

End Namespace
