' Checks text against a case-insensitive pattern read from an embedded resource, and also tests
' hosts, ports and blank input. The list and delimited-string checks all go through ValidateEach,
' which calls MatchesPattern once per entry. AllValid and GetInvalid only read the dictionary that
' ValidateEach returns. The string overloads first rewrite the text with resource-defined
' replacements and split it on semicolons. ValidateHost and IsValidPort stand apart, resting on
' IsBlank and the framework parsers.
Imports System.Text.RegularExpressions

Namespace Utilities

    Public Class ValidationHelper

        ''' <summary>
        ''' A new Regex is built on every call, and a Nothing value makes Match throw.
        ''' </summary>
        Public Shared Function MatchesPattern(ByVal value As String) As Boolean
            Dim pattern As New Regex(EmbeddedResources.ReadLengthPrefixedString(20340), RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
            Dim result = pattern.Match(value)
            Return result.Success
        End Function
        Public Shared Function ValidateEach(ByVal values As List(Of String)) As Dictionary(Of String, Boolean)
            Dim results As New Dictionary(Of String, Boolean)
            ' Entries become dictionary keys, so duplicates collapse into one entry and a Nothing
            ' entry throws.
            For Each item In values
                results(item) = MatchesPattern(item)
            Next
            Return results
        End Function
        Public Shared Function ValidateEach(ByVal values As String, Optional ByVal separators As String = ", ;") As Dictionary(Of String, Boolean)
            values = values.Replace(EmbeddedResources.ReadLengthPrefixedString(3488), EmbeddedResources.ReadLengthPrefixedString(8134))

            'REMOVE white spaces and empty entries
            values = values.Replace(EmbeddedResources.ReadLengthPrefixedString(8170), EmbeddedResources.ReadLengthPrefixedString(8134))
            Dim entries As New List(Of String)
            ' Pieces are trimmed and blank ones dropped, so text reduced to "a; ;b" yields the
            ' entries a and b.
            For Each item In values.Split(";"c)
                If Not String.IsNullOrEmpty(item.Trim()) Then
                    entries.Add(item.Trim)
                End If
            Next
            Return ValidateEach(entries)
        End Function
        ''' <summary>
        ''' An empty list has no failing entry, so the result is True.
        ''' </summary>
        Public Shared Function AllValid(ByVal values As List(Of String)) As Boolean
            For Each pair In ValidateEach(values)
                If pair.Value = False Then
                    Return False
                End If
            Next
            Return True
        End Function
        Public Shared Function AllValid(ByVal values As String, Optional ByVal separators As String = ", ;") As Boolean
            For Each pair In ValidateEach(values, EmbeddedResources.ReadLengthPrefixedString(20612))
                If pair.Value = False Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Failing keys come from the dictionary, so a repeated bad entry is listed once.
        ''' </summary>
        Public Shared Function GetInvalid(ByVal values As List(Of String)) As List(Of String)
            Dim invalidValues As New List(Of String)
            For Each pair In ValidateEach(values)
                If pair.Value = False Then
                    invalidValues.Add(pair.Key)
                End If
            Next
            Return invalidValues
        End Function
        Public Shared Function GetInvalid(ByVal values As String, Optional ByVal separators As String = ", ;") As List(Of String)
            Dim invalidValues As New List(Of String)
            For Each pair In ValidateEach(values, EmbeddedResources.ReadLengthPrefixedString(20612))
                If pair.Value = False Then
                    invalidValues.Add(pair.Key)
                End If
            Next
            Return invalidValues
        End Function

        ''' <summary>The checks the console's proxy settings make on what the user typed.</summary>
        Public Shared Function IsBlank(ByVal text As String) As Boolean
            Return String.IsNullOrEmpty(text) OrElse text.Trim() = ""
        End Function

        ''' <summary>A host name (letters, digits, dots and dashes) or, with allowAddress, an IPv4 address.</summary>
        Public Shared Function ValidateHost(ByVal host As String, ByVal allowAddress As Boolean) As Boolean
            If IsBlank(host) Then Return False
            If Regex.IsMatch(host, "^\d{1,3}(\.\d{1,3}){3}$") Then Return allowAddress AndAlso Net.IPAddress.TryParse(host, Nothing)
            ' Each dot-separated label must start and end with a letter or digit, so "a-.com",
            ' ".com" and a trailing dot fail.
            Return Regex.IsMatch(host, "^[A-Za-z0-9]([A-Za-z0-9-]*[A-Za-z0-9])?(\.[A-Za-z0-9]([A-Za-z0-9-]*[A-Za-z0-9])?)*$")
        End Function

        Public Shared Function IsValidPort(ByVal text As String) As Boolean
            Dim port As Integer
            ' TryParse accepts surrounding whitespace and a sign, so " 80 " passes, while "0",
            ' "-1" and "65536" fail the range check.
            Return Integer.TryParse(text, port) AndAlso port >= 1 AndAlso port <= 65535
        End Function

    End Class

End Namespace
