''' <summary>Checks the address text of the printer list rules.</summary>
Public Class InputChecks

    ''' <summary>
    ''' A dotted IPv4 address of four octets 0-255; with allowWildcard an octet may be asterisks.
    ''' </summary>
    Public Shared Function IsValid(ByVal text As String, ByVal allowWildcard As Boolean) As Boolean
        Dim octets As String() = text.Split("."c)
        If octets.Length <> 4 Then Return False
        For Each octet As String In octets
            Dim value As Integer
            If allowWildcard AndAlso octet <> "" AndAlso octet.Trim("*"c) = "" Then Continue For
            If Not Integer.TryParse(octet, value) OrElse value < 0 OrElse value > 255 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' A single entry: text of digits and dots is an address and must be a valid one; any other
    ''' text that isn't blank is a host name, as the console's Add (Hostname) takes it, resolved or not,
    ''' unless it ends with "." or "-", which the import's refusal message names as invalid.
    ''' </summary>
    Public Shared Function IsValidAddress(ByVal text As String) As Boolean
        If text.Trim("0123456789.".ToCharArray()) = "" Then Return IsValid(text, False)
        Return text.Trim() <> "" AndAlso Not text.EndsWith(".") AndAlso Not text.EndsWith("-")
    End Function

End Class
