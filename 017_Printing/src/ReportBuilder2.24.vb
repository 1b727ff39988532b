' Builds a settings report for one device by merging key/value pairs from four sources, each
' queried with the same address, community and port through Parser. Empty values and two marker
' strings are skipped throughout. The first two sources overwrite entries, the third only fills
' gaps, and the fourth overwrites again. Alongside the merge, a primary and a secondary count are
' tracked, with direct Parser queries as a fallback, and turned into a total entry. Entries are
' then summed by key prefix into extra prefixed totals and joined into one string, and any
' exception yields an empty string.
Option Strict Off

Partial Public Class ReportBuilder2
    Implements IDisposable

#Region "Public/Private/Protected Methods"

    ''' <summary>
    ''' Returns "key, separator, value, terminator" text for every surviving entry, in the bag's
    ''' enumeration order. Returns an empty string if any step throws.
    ''' </summary>
    Public Function BuildSettingsString(ByVal ipAddress As String, ByVal community As String, _
    ByVal port As Integer, ByVal token As String, ByVal combineTotals As Boolean) As String
        Dim report As String = ""
        Dim values As New PropertyBag(Of String)
        ' The prefix depends only on the _isExtended field and names the prefix-sum entries added
        ' near the end.
        Dim prefix As String = IIf(_isExtended, StringTable.GetString(82949), StringTable.GetString(20550))
        Try
            Dim primaryCount As String = Nothing
            Dim secondaryCount As String = Nothing
            ' The counts from this first source are set unconditionally, so if a count key
            ' appeared twice the later value would win.
            For Each pair As KeyValuePair(Of String, String) In New PrimaryPairSource(ipAddress, community, port, Parser, token).Cache
                If Not String.IsNullOrEmpty(pair.Value) Then
                    Select Case pair.Value
                        Case StringTable.GetString(4414), StringTable.GetString(10057)
                        Case Else
                            If pair.Key.Equals(StringTable.GetString(33586)) Then
                                secondaryCount = pair.Value
                            End If
                            If pair.Key.Equals(StringTable.GetString(33675)) Then
                                primaryCount = pair.Value
                            End If
                            values.Entry(pair.Key) = pair.Value
                    End Select
                End If
            Next
            ' This runs only when the first source gave no primary count. The query result is kept
            ' only if it is non-empty and is neither marker string.
            If String.IsNullOrEmpty(primaryCount) Then
                Dim primaryValue As String = Parser.QueryValue(ipAddress, StringTable.GetString(107169), community, port, False, False, False, False, ValueKinds.[Enum].None)
                If Not String.IsNullOrEmpty(primaryValue) Then
                    If Not primaryValue.Equals(StringTable.GetString(4414)) Then
                        If Not primaryValue.Equals(StringTable.GetString(10057)) Then
                            primaryCount = primaryValue
                        End If
                    End If
                End If
            End If
            If String.IsNullOrEmpty(secondaryCount) Then
                Dim secondaryValue As String = Parser.QueryValue(ipAddress, StringTable.GetString(107236), community, port, False, False, False, False, ValueKinds.[Enum].None)
                If Not String.IsNullOrEmpty(secondaryValue) Then
                    If Not secondaryValue.Equals(StringTable.GetString(4414)) Then
                        If Not secondaryValue.Equals(StringTable.GetString(10057)) Then
                            secondaryCount = secondaryValue
                        End If
                    End If
                End If
            End If

            ' Entries from this source overwrite the merged values. The two counts are replaced
            ' only while they are still empty or hold a marker, so counts from the first source or
            ' the fallback queries take precedence.
            For Each pair As KeyValuePair(Of String, String) In New StringMap2(ipAddress, community, port, Parser).Strings
                If Not String.IsNullOrEmpty(pair.Value) Then
                    Select Case pair.Value
                        Case StringTable.GetString(4414), StringTable.GetString(10057)
                        Case Else
                            If pair.Key.Equals(StringTable.GetString(30900)) Then
                                If String.IsNullOrEmpty(primaryCount) OrElse _
                                        (primaryCount.Equals(StringTable.GetString(4414)) OrElse _
                                        primaryCount.Equals(StringTable.GetString(10057))) Then
                                    primaryCount = pair.Value
                                End If
                            End If
                            If pair.Key.Equals(StringTable.GetString(19664)) Then
                                If String.IsNullOrEmpty(secondaryCount) OrElse _
                                        (secondaryCount.Equals(StringTable.GetString(4414)) OrElse _
                                        secondaryCount.Equals(StringTable.GetString(10057))) Then
                                    secondaryCount = pair.Value
                                End If
                            End If
                            values.Entry(pair.Key) = pair.Value
                    End Select
                End If
            Next
            ' This source only fills keys that are empty or hold a marker, so values already
            ' merged win over it.
            For Each pair As KeyValuePair(Of String, String) In New ParameterSet(ipAddress, community, port, Parser).Values
                If Not String.IsNullOrEmpty(pair.Value) Then
                    Select Case pair.Value
                        Case StringTable.GetString(4414), StringTable.GetString(10057)
                        Case Else
                            If String.IsNullOrEmpty(values.Entry(pair.Key)) OrElse (values.Entry(pair.Key) = StringTable.GetString(4414) OrElse values.Entry(pair.Key) = StringTable.GetString(10057)) Then
                                values.Entry(pair.Key) = pair.Value
                            End If
                    End Select
                End If
            Next

            ' This source overwrites unconditionally, so its values win over every earlier source.
            For Each pair As KeyValuePair(Of String, String) In New OptionTable(ipAddress, community, port, Parser).Entries
                If Not String.IsNullOrEmpty(pair.Value) Then
                    Select Case pair.Value
                        Case StringTable.GetString(4414), StringTable.GetString(10057)
                        Case Else
                            values.Entry(pair.Key) = pair.Value
                    End Select
                End If
            Next

            Dim total As Integer?
            ' TryParse is a guard only, so a non-numeric count leaves total without a value.
            If Not String.IsNullOrEmpty(primaryCount) Then If Integer.TryParse(primaryCount, Nothing) Then total = Integer.Parse(primaryCount)
            ' For example, counts "12" and "5" give 17 when combineTotals is set, and 12 when it
            ' is not. An unparsable primary with a secondary of "5" gives 5.
            If combineTotals Then
                If Not String.IsNullOrEmpty(secondaryCount) Then
                    If Integer.TryParse(secondaryCount, Nothing) Then
                        If Not total.HasValue Then total = 0
                        total += Integer.Parse(secondaryCount)
                    End If
                End If
            End If
            If total.HasValue Then
                ' With combineTotals set but no secondary count, the total is queried from the
                ' device instead, even when a primary count was parsed.
                If combineTotals AndAlso String.IsNullOrEmpty(secondaryCount) Then
                    values.Entry(StringTable.GetString(19600)) = Parser.QueryValue(ipAddress, StringTable.GetString(107303), community, port, False, False, False, False, ValueKinds.[Enum].None)
                Else
                    values.Entry(StringTable.GetString(19600)) = total.Value
                End If
            Else
                values.Entry(StringTable.GetString(19600)) = Parser.QueryValue(ipAddress, StringTable.GetString(107303), community, port, False, False, False, False, ValueKinds.[Enum].None)
            End If
            ' The last fallback passes through Val, which turns empty or non-numeric text into 0,
            ' so the entry ends up as numeric text.
            If values.Entry(StringTable.GetString(19600)) = "" OrElse values.Entry(StringTable.GetString(19600)) Is Nothing Then
                values.Entry(StringTable.GetString(19600)) = Val(Parser.QueryValue(ipAddress, StringTable.GetString(17205), community, port, False, False, False, False, ValueKinds.[Enum].None))
            End If

            ' The merged count entries are replaced by the chosen counts, which may be Nothing.
            ' The output loop drops such entries.
            values.Entry(StringTable.GetString(30900)) = primaryCount
            values.Entry(StringTable.GetString(19664)) = secondaryCount
            Dim firstSum As Integer = 0
            Dim secondSum As Integer = 0
            Dim thirdSum As Integer = 0
            Dim fourthSum As Integer = 0
            Dim fifthSum As Integer = 0
            ' This is checked once, before the loop. When the key is present, keys with this
            ' prefix are not summed, and no fifth total is added.
            Dim hasFifthKey As Boolean = values.ContainsKey(StringTable.GetString(33762))
            ' Keys are compared upper-cased and trimmed. Select Case True takes the first matching
            ' prefix, so each entry adds to at most one sum.
            For Each entry As KeyValuePair(Of String, String) In values
                Dim key As String = entry.Key.ToUpper.Trim()
                Select Case True
                    Case key.StartsWith(StringTable.GetString(83316))
                        ' Under Option Strict Off, the string value is converted to a number here.
                        ' A non-numeric value throws, and the catch then empties the whole report.
                        firstSum += entry.Value
                    Case key.StartsWith(StringTable.GetString(19631))
                        secondSum += entry.Value
                    Case key.StartsWith(StringTable.GetString(83248))
                        thirdSum += entry.Value
                    Case key.StartsWith(StringTable.GetString(83281))
                        fourthSum += entry.Value
                    Case key.StartsWith(StringTable.GetString(33762)) AndAlso Not hasFifthKey
                        fifthSum += entry.Value
                    Case Else
                End Select
            Next
            ' A sum is added as a new prefixed entry only when it is positive, so zero or
            ' net-negative groups produce no entry.
            If firstSum > 0 Then
                values.Add(String.Concat(prefix, StringTable.GetString(13355)), firstSum)
            End If
            If secondSum > 0 Then
                values.Add(String.Concat(prefix, StringTable.GetString(13480)), secondSum)
            End If
            If thirdSum > 0 Then
                values.Add(String.Concat(prefix, StringTable.GetString(8456)), thirdSum)
            End If
            If fourthSum > 0 Then
                values.Add(String.Concat(prefix, StringTable.GetString(8371)), fourthSum)
            End If
            If (fifthSum > 0 AndAlso Not hasFifthKey) Then values.Add(String.Concat(prefix, StringTable.GetString(8494)), fifthSum)

            For Each pair As KeyValuePair(Of String, String) In values
                If Not IsNothing(pair.Value) Then
                    If Not pair.Value = "" Then
                        ' At output, only the first marker string is filtered out, along with
                        ' Nothing and empty values.
                        If Not pair.Value = StringTable.GetString(4414) Then
                            report += pair.Key & StringTable.GetString(35317) & pair.Value & StringTable.GetString(23677)
                        End If
                    End If
                End If
            Next

        Catch
            ' Any failure in querying, converting or adding entries discards all partial output.
            report = ""

        End Try

        Return report

    End Function

    ''' <summary>
    ''' Returns True when the upper-cased token contains any of three fixed substrings.
    ''' </summary>
    Private Function HasSecureToken(ByVal token As String) As Boolean

        If token.ToUpper.Contains(StringTable.GetString(107384)) OrElse token.ToUpper.Contains(StringTable.GetString(107403)) OrElse token.ToUpper.Contains(StringTable.GetString(107434)) Then
            Return True
        End If

        Return False

    End Function

#End Region

End Class
