' Reads printer address rules, each a single dotted address, a dotted prefix ending in asterisks,
' or a dash-separated range, optionally wrapped in parentheses. AddressRule.Parse classifies one
' line by regular expression. RuleFileParser.ReadRules runs it over each line of a file, validates
' each kind through PFIPAddress and InputChecks, and splits the lines into accepted rules and
' rejected raw text held by ReadResult.
Imports System.IO
Imports DalmeBex.Common
Public Class AddressRule
    Public Value As String
    Public Kind As AddressRuleKind
    Public IsParenthesized As Boolean

    Public Overrides Function ToString() As String
        If (IsParenthesized) Then
            Return "(" & Value & ")"
        Else
            Return Value
        End If
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If Not (obj Is Nothing) AndAlso _
           (TypeOf (obj) Is AddressRule) Then
            Return (Me.Value = CType(obj, AddressRule).Value)
        Else
            Return False
        End If
    End Function

    Public Enum AddressRuleKind
        [Single]
        Wildcard
        Range
    End Enum

    ''' <summary>
    ''' Returns Nothing for a Nothing list; lines that Parse turns into Nothing are skipped.
    ''' </summary>
    Public Shared Function ParseAll(ByVal entries As List(Of String)) As List(Of AddressRule)
        Try
            If Not (entries Is Nothing) Then
                Dim newCollection As New List(Of AddressRule)
                For Each line As String In entries
                    Dim newEntry As AddressRule = Parse(line)
                    If Not (newEntry Is Nothing) Then
                        newCollection.Add(newEntry)
                    End If
                Next
                Return newCollection
            End If
        Catch
        End Try
        Return Nothing
    End Function

    Public Shared Function Parse(ByVal text As String) As AddressRule
        Try
            'Parsing is case insensitive, but we do not correct it automatically.
            Dim RangeRegex As New System.Text.RegularExpressions.Regex("^(([0-9]{1,3}\.){3}[0-9]{1,3}-([0-9]{1,3}\.){3}[0-9]{1,3})$", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.Singleline)
            Dim WildcardRegex As New System.Text.RegularExpressions.Regex("^(([0-9]{1,3}\.){3}[\*]{1,3})$", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.Singleline)
            Dim SingleMatchRegex As New System.Text.RegularExpressions.Regex("^(([0-9]{1,3}\.){3}[0-9]{1,3})$", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.Singleline)
            Dim entry As New AddressRule
            entry.IsParenthesized = (text.StartsWith("(") AndAlso text.EndsWith(")"))
            entry.Value = text.TrimStart("("c).TrimEnd(")"c)
            If SingleMatchRegex.Match(entry.Value).Success = True Then
                entry.Kind = AddressRule.AddressRuleKind.[Single]
            ElseIf WildcardRegex.Match(entry.Value).Success = True Then
                entry.Kind = AddressRule.AddressRuleKind.Wildcard
            ElseIf RangeRegex.Match(entry.Value).Success = True Then
                entry.Kind = AddressRule.AddressRuleKind.Range
            End If
            Return entry
        Catch
        End Try
        ' Reached when text is Nothing, since StartsWith then throws.
        Return Nothing
    End Function
End Class

Public Class RuleFileParser

    ''' <summary>
    ''' Each line is accepted, rejected, or dropped as a repeat of an already accepted rule.
    ''' Rejected lines keep their original text, parentheses included.
    ''' </summary>
    Public Shared Function ReadRules(ByVal file As String) As ReadResult
        Dim validPrinters As New List(Of AddressRule)
        Dim invalidPrinters As New List(Of String)
        Using sr As New StreamReader(file)
            While Not sr.EndOfStream
                Dim text As String = sr.ReadLine
                Dim entry As AddressRule = AddressRule.Parse(text)
                If (entry IsNot Nothing) Then
                    If Not (validPrinters.Contains(entry)) Then
                        If entry.Kind = AddressRule.AddressRuleKind.Range Then
                            Dim rangeStart As PFIPAddress = Nothing
                            Dim rangeEnd As PFIPAddress = Nothing
                            ' Both ends must parse as PFIPAddress and pass InputChecks.IsValid on
                            ' their string form.
                            If PFIPAddress.TryParseAddress(entry.Value.Split("-"c)(0), rangeStart) AndAlso InputChecks.IsValid(rangeStart.ToString, True) AndAlso PFIPAddress.TryParseAddress(entry.Value.Split("-"c)(1), rangeEnd) AndAlso InputChecks.IsValid(rangeEnd.ToString, True) Then
                                If rangeStart > rangeEnd Then
                                    invalidPrinters.Add(text)
                                Else
                                    validPrinters.Add(entry)
                                End If
                            Else
                                invalidPrinters.Add(text)
                            End If
                        ElseIf entry.Kind = AddressRule.AddressRuleKind.Wildcard Then
                            If InputChecks.IsValid(entry.Value, True) Then
                                validPrinters.Add(entry)
                            Else
                                invalidPrinters.Add(text)
                            End If
                        ElseIf entry.Kind = AddressRule.AddressRuleKind.[Single] Then
                            ' This also covers lines that matched no pattern, since their Kind
                            ' defaults to Single.
                            If InputChecks.IsValidAddress(entry.Value) Then
                                validPrinters.Add(entry)
                            Else
                                invalidPrinters.Add(text)
                            End If
                        Else
                            validPrinters.Add(entry)
                        End If
                    End If
                End If
            End While
        End Using
        Return New ReadResult(validPrinters, invalidPrinters)
    End Function

    Public Class ReadResult
        Public RawLines As New List(Of String)
        Public Rules As New List(Of AddressRule)

        ''' <summary>
        ''' The given lists replace the field-initialized ones by reference, so RawLines holds the
        ''' rejected lines and Rules the accepted ones.
        ''' </summary>
        Public Sub New(ByVal valid As List(Of AddressRule), ByVal invalid As List(Of String))
            RawLines = invalid
            Rules = valid
        End Sub
    End Class

End Class
