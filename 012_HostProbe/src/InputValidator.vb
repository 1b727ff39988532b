Imports System.Text.RegularExpressions

Imports System.Net
Imports System.Net.NetworkInformation

Public Class InputValidator

#Region "Public Functions"

    ''' <summary>
    '''	Checks IP input string validity.
    ''' </summary>
    ''' <param name="value">String data in </param>
    ''' <returns>boolean, returns true if the string is in a valide IPV4 format</returns>
    ''' <remarks>does not currently check ipv6 format, this should be checked in the future when ipv6 goes "live"</remarks>
    Public Shared Function MatchesPattern(ByVal value As String) As Boolean
        Try
            ' Invalid pattern text throws, and the Catch returns False. With Multiline set, ^ and
            ' $ match at each line break, so one matching line is enough when the pattern uses
            ' them.
            Dim rx As New Regex(ResourceStrings.ResolveString(988), RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
            ' Null, empty and whitespace-only input is rejected without matching.
            If Not String.IsNullOrEmpty(value) AndAlso Not value.Trim.Equals("") Then
                If rx.Match(value).Success Then
                    Return True
                End If
            End If
            Return False
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    '''	Checks port input string validity.
    ''' </summary>
    ''' <param name="value">String data in </param>
    ''' <returns>boolean, returns true if the string is in a valid port number (1 - 65535 inclusive)</returns>
    Public Shared Function IsValidPort(ByVal value As String) As Boolean
        Dim p As Integer
        ' TryParse allows surrounding whitespace and a sign. " 80 " and "+80" pass, while "0" and
        ' "65536" fail.
        If Not Integer.TryParse(value, p) Then
            Return False
        ElseIf p > 0 AndAlso p <= 65535 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    '''	Removes the leading 0's of each octet and if the IP is invalid returns false - can pass by ref to set values.
    ''' </summary>
    ''' <param name="address">String data - passed by reference </param>
    ''' <param name="apply">True to write the cleaned address back.</param>
    ''' <returns>boolean, true if the IP address is valid and has a value of > 0, for the first octet.</returns>
    Public Shared Function NormalizeAddress(ByRef address As String, Optional ByVal apply As Boolean = True) As Object
        ' Returns a Boolean boxed as Object. The parsed address is used only to validate.
        Dim parsedAddress As IPAddress = Nothing
        Try

            'clean up string and eliminate any errors and set by ref.
            If String.IsNullOrEmpty(address) Then Return False
            ' Exactly four parts are required, so "1.2.3" returns False.
            Dim octets() As String = address.Split("."c)
            If Not octets Is Nothing AndAlso octets.Length <> 4 Then
                Return False
            End If
            Dim cleanAddress As String = ""
            For Each s As String In octets
                If Not String.IsNullOrEmpty(s) Then
                    ' Stops at one remaining character, so an octet is never emptied.
                    While s.Length > 1 AndAlso s.StartsWith(ResourceStrings.ResolveString(1220)) ' '007.009.08.001"
                        s = s.Remove(0, 1)
                    End While
                    cleanAddress &= s & ResourceStrings.ResolveString(500)
                Else
                    'invalid ip
                    cleanAddress = ""
                    ' An empty octet such as in "1..2.3" clears the text, so the parse below
                    ' fails.
                    Exit For
                End If
            Next
            cleanAddress = cleanAddress.TrimEnd("."c)
            Dim isParsed As Boolean = IPAddress.TryParse(cleanAddress, parsedAddress)
            If Not isParsed OrElse octets(0) < 1 Then
                Return False
            End If

            ' The address is left unchanged on any failure or when apply is False.
            If apply Then address = cleanAddress
            Return True
        Catch
            Return False
        End Try
    End Function


#End Region

End Class
