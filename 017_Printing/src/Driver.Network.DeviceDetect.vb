#Region "Imports"

Imports DalmeBex.Common
Imports DalmeBexDCA.Snmp
Imports DalmeBexDCA.Helpers
Imports HelperFunctions = DalmeBexDCA.Helpers.HelperFunctions
Imports System.Text

Imports Seh


#End Region

Partial Public Class ReportBuilder2
    Implements IDisposable

#Region "Utility Functions"

    ''' <summary>
    ''' Checks run in order and the first match wins, so a description match above outranks the
    ''' enterprise number and vendor checks below it.
    ''' </summary>
    Public Function ResolveMessage(ByVal description As String, ByVal vendorName As String, Optional ByVal enterpriseNumber As Integer = 0, Optional ByVal model As String = "") As String
        ' Every branch assigns result before the single return, so the caller always gets either a
        ' StringTable entry or the uppercased prefix built in the final branch.
        Dim result As String
        ' The description is trimmed and uppercased before each InStr, so these checks can only
        ' match table strings that are themselves uppercase.
        If InStr(UCase(Trim(description)), StringTable.GetString(77131)) > 0 Then
            result = StringTable.GetString(68204)
        ElseIf InStr(UCase(Trim(description)), StringTable.GetString(77144)) > 0 Or InStr(UCase(Trim(description)), StringTable.GetString(77151)) > 0 Then
            result = StringTable.GetString(70155)
        ElseIf enterpriseNumber = 1347 Then
            ' Enterprise number 1347 gives the same result as the two description matches above,
            ' but only when none of the earlier description checks matched.
            result = StringTable.GetString(70155)
        ElseIf InStr(UCase(Trim(description)), StringTable.GetString(77158)) > 0 Then
            ' The search string and the result come from the same table entry, so the matched
            ' token itself is returned.
            result = StringTable.GetString(77158)
        ElseIf InStr(UCase(Trim(description)), StringTable.GetString(77187)) > 0 Then
            result = StringTable.GetString(68199)
        ElseIf InStr(UCase(Trim(description)), StringTable.GetString(77196)) > 0 Then
            result = StringTable.GetString(44751)
        ElseIf InStr(UCase(Trim(description)), StringTable.GetString(77201)) > 0 Then
            ' This is a second, distinct substring that leads to the same result as the check
            ' above.
            result = StringTable.GetString(44751)
        ElseIf InStr(UCase(Trim(description)), StringTable.GetString(77218)) > 0 Or InStr(UCase(Trim(description)), StringTable.GetString(77243)) > 0 Then
            result = StringTable.GetString(77278)
        ElseIf enterpriseNumber = 2001 Then
            ' The default enterprise number 0 never matches here or below, so callers that omit it
            ' go straight to the vendor checks. The model is uppercased but not trimmed, and an
            ' empty model falls to the Else branch.
            If InStr(UCase(model), StringTable.GetString(68082)) > 0 Then
                result = StringTable.GetString(68082)
            Else
                result = StringTable.GetString(69995)
            End If
        ElseIf enterpriseNumber = 367 Then
            ' These model checks also run in order, so a model containing several of the
            ' substrings takes the first match, and an unmatched model gets the fallback on the
            ' Else branch.
            If InStr(UCase(model), StringTable.GetString(77289)) > 0 Then
                result = StringTable.GetString(77298)
            ElseIf InStr(UCase(model), StringTable.GetString(77305)) > 0 Then
                result = StringTable.GetString(77320)
            ElseIf InStr(UCase(model), StringTable.GetString(77333)) > 0 Then
                result = StringTable.GetString(77333)
            ElseIf InStr(UCase(model), StringTable.GetString(77352)) > 0 Then
                result = StringTable.GetString(77352)
            Else
                result = StringTable.GetString(70861)
            End If
        ElseIf vendorName.Trim().ToUpper() = StringTable.GetString(70140) And description.Trim().IndexOf(StringTable.GetString(96)) < 0 Then
            ' The vendor must equal the entry exactly after trimming and uppercasing. The
            ' description must also lack entry 96, the same separator the final branch cuts on.
            result = StringTable.GetString(70140)
        ElseIf vendorName.Trim().ToUpper() = StringTable.GetString(68199) And description.ToUpper().Contains(StringTable.GetString(3864)) Then
            ' Here the description is uppercased but not trimmed, and a plain Contains test is
            ' used.
            result = StringTable.GetString(68199)
        Else
            Dim pos As Integer
            Dim prefix As String
            Try
                prefix = ""
                ' InStr is 1-based and returns 0 when the separator is missing, which leaves the
                ' prefix empty.
                pos = InStr(1, description, StringTable.GetString(96))
                If pos > 0 Then
                    ' The separator itself is kept, since the first pos characters are taken. For
                    ' a separator at position 6, characters 1 through 6 are copied before
                    ' trimming.
                    prefix = Mid(description, 1, pos)
                End If
                ' Trimming and uppercasing happen after the cut. A description with no separator
                ' therefore returns an empty string.
                prefix = UCase(Trim(prefix))
            Catch ex As Exception
                ' Any exception in the cut resets the prefix, so this branch returns an empty
                ' string rather than throwing.
                prefix = ""
            End Try
            result = prefix
        End If
        Return result
    End Function

#End Region

End Class
