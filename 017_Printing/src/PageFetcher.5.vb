' Pulls values out of the text of an info page with regular expressions whose patterns are read
' from StringTable, and hands them back through a nullable ParseResult or through ByRef arguments.
' Apart from StringTable lookups the methods share no state, and each can be called on its own;
' ExtractField is a private helper used only by BuildSummary. Labels and values are upper-cased
' and trimmed before they are compared. Nearly every method swallows exceptions in an empty Catch,
' so a failure leaves the ByRef outputs holding whatever had been assigned before the error.
Imports System.Text.RegularExpressions

Partial Public Class PageFetcher

#Region "Info Page Methods"

    ''' <param name="infoPage">The contents of the Info Page</param>
    ''' <returns>Nothing when no value is found</returns>
    Public Function ParseEntry(ByVal infoPage As String) As ParseResult?
        ' Because the return type is ParseResult?, Nothing here means a result with no value, and
        ' the caller must check HasValue before using it.
        Dim result As New ParseResult

        ' A field is filled only when its pattern matches exactly once; zero matches or several
        ' matches leave it as "".
        Dim firstRegEx As New Regex(StringTable.GetString(115864), RegexOptions.IgnoreCase)
        Dim secondRegEx As New Regex(StringTable.GetString(115915), RegexOptions.IgnoreCase)
        Dim thirdRegEx As New Regex(StringTable.GetString(115966), RegexOptions.IgnoreCase)
        Dim fourthRegEx As New Regex(StringTable.GetString(116017), RegexOptions.IgnoreCase)

        Dim firstMatch, _
        secondMatch, _
        thirdMatch, _
        fourthMatch _
        As MatchCollection

        Dim value As String

        Dim idx As Integer

        Try
            ' Set default values
            result.FirstText = ""
            result.SecondText = ""
            result.ThirdText = ""
            result.FourthText = ""

            firstMatch = firstRegEx.Matches(infoPage)
            If firstMatch.Count = 1 Then
                value = firstMatch.Item(0).Value
                value = value.ToUpper.Trim

                'Strip the prefix to isolate the value
                idx = value.IndexOf(Chr(34))  'Look for "
                ' Substring starts at the quote, so the quote character stays in value. If there
                ' is no quote, IndexOf gives -1 and Substring throws; the Catch then makes the
                ' whole method return Nothing, and any fields already filled are discarded.
                value = value.Substring(idx, value.Length - idx)
                ' The StringTable text is removed wherever it occurs in the upper-cased match. The
                ' value is then trimmed and stored.
                value = value.ToUpper.Replace(StringTable.GetString(35320), "")
                result.FirstText = value.ToUpper.Trim
            End If

            secondMatch = secondRegEx.Matches(infoPage)
            If secondMatch.Count = 1 Then
                value = secondMatch.Item(0).Value
                value = value.ToUpper.Trim

                'Strip the prefix to isolate the value
                idx = value.IndexOf(Chr(34))  'Look for "
                value = value.Substring(idx, value.Length - idx)
                value = value.ToUpper.Replace(StringTable.GetString(35320), "")
                result.SecondText = value.ToUpper.Trim
            End If

            thirdMatch = thirdRegEx.Matches(infoPage)
            If thirdMatch.Count = 1 Then
                value = thirdMatch.Item(0).Value
                value = value.ToUpper.Trim

                'Strip the prefix to isolate the value
                idx = value.IndexOf(Chr(34))  'Look for "
                value = value.Substring(idx, value.Length - idx)
                value = value.ToUpper.Replace(StringTable.GetString(35320), "")
                result.ThirdText = value.ToUpper.Trim
            End If

            fourthMatch = fourthRegEx.Matches(infoPage)
            If fourthMatch.Count = 1 Then
                value = fourthMatch.Item(0).Value
                value = value.ToUpper.Trim

                'Strip the prefix to isolate the value
                idx = value.IndexOf(Chr(34))  'Look for "
                value = value.Substring(idx, value.Length - idx)
                value = value.ToUpper.Replace(StringTable.GetString(35320), "")
                result.FourthText = value.ToUpper.Trim
            End If

        Catch
            ' Any exception in any of the four blocks discards all four fields, not just the one
            ' that failed.
            Return Nothing
        End Try

        ' A value is returned only if at least one of the four fields ended up non-empty.
        If String.IsNullOrEmpty(result.FirstText) AndAlso _
           String.IsNullOrEmpty(result.SecondText) AndAlso _
           String.IsNullOrEmpty(result.ThirdText) AndAlso _
           String.IsNullOrEmpty(result.FourthText) Then
            Return Nothing
        End If

        Return result
    End Function

    Public Sub ComputeDifference(ByVal infoPage As String, ByRef firstCount As String, ByRef difference As String, ByRef secondCount As String, ByRef thirdCount As String)
        ' Singleline lets "." cross line breaks. Group 1 of each match is read as a label and
        ' group 2 as its count.
        Dim counterRegEx As New Regex(StringTable.GetString(116068), RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ' Outputs that no label matches keep the values the caller passed in. The empty Catch
        ' leaves any partial assignments in place.
        Try
            Dim matches As MatchCollection = counterRegEx.Matches(infoPage)
            If matches.Count >= 1 Then
                For idx As Integer = 0 To matches.Count - 1
                    Dim label As String = matches(idx).Groups(1).Value.ToUpper.Trim
                    ' Labels must equal the StringTable texts exactly after upper-casing and
                    ' trimming. If a label repeats, the later match overwrites the earlier one.
                    Select Case label
                        Case StringTable.GetString(116270)
                            firstCount = matches(idx).Groups(2).Value.ToUpper.Trim
                        Case StringTable.GetString(116311)
                            secondCount = matches(idx).Groups(2).Value.ToUpper.Trim
                        Case StringTable.GetString(116352)
                            thirdCount = matches(idx).Groups(2).Value.ToUpper.Trim
                    End Select
                Next
                ' Val reads the leading number and gives 0 for text that does not start with one.
                ' For example, firstCount "120" and secondCount "45" give difference "75". This
                ' runs only when at least one match exists.
                difference = CStr(Val(firstCount) - Val(secondCount))
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds summary text from a caller-supplied pattern. Group 1 of each match is a label and
    ''' group 2 a value. Black and color totals are either taken directly from a total row or summed
    ''' from two part rows. The identifier is set when its label is seen.
    ''' </summary>
    Public Sub BuildSummary(ByVal page As String, ByVal pattern As String, ByVal mode As Short, ByRef summary As String, ByRef identifier As String)
        Dim summaryRegEx As New Regex(pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim matches As MatchCollection
        Dim blackTotal As String = ""
        Dim colorTotal As String = ""
        Dim idx As Integer
        Dim firstColor, secondColor, firstBlack, secondBlack As String
        Dim blackFound, colorFound As Boolean

        Try
            matches = summaryRegEx.Matches(page)
            ' With no matches, summary and identifier are left exactly as the caller passed them.
            If matches.Count >= 1 Then
                firstColor = ""
                secondColor = ""
                firstBlack = ""
                secondBlack = ""

                For idx = 0 To matches.Count - 1
                    ' Select Case True runs only the first branch whose condition holds, so a
                    ' label containing text from two branches is handled by the earlier one.
                    Select Case True
                        Case InStr(matches(idx).Groups(1).Value.ToUpper.Trim, StringTable.GetString(116397)) > 0, _
                             InStr(matches(idx).Groups(1).Value.ToUpper.Trim, StringTable.GetString(44553)) > 0, _
                             InStr(matches(idx).Groups(1).Value.ToUpper.Trim, StringTable.GetString(116412)) > 0
                            blackTotal = matches(idx).Groups(2).Value.ToUpper.Trim
                            blackFound = True
                        Case InStr(matches(idx).Groups(1).Value.ToUpper.Trim, StringTable.GetString(116423)) > 0, _
                             InStr(matches(idx).Groups(1).Value.ToUpper.Trim, StringTable.GetString(116448)) > 0
                            identifier = matches(idx).Groups(2).Value.ToUpper.Trim
                        Case InStr(matches(idx).Groups(1).Value.ToUpper.Trim, StringTable.GetString(44412)) > 0
                            colorTotal = matches(idx).Groups(2).Value.ToUpper.Trim
                            colorFound = True
                        Case InStr(matches(idx).Groups(1).Value.ToUpper.Trim, StringTable.GetString(116479)) > 0
                            ' Part rows are read only while no direct total has been seen, so an
                            ' earlier total row makes later part rows be skipped. After the loop,
                            ' any direct total wins regardless of row order.
                            If Not colorFound Then
                                firstColor = ExtractField(matches(idx).Groups(2).Value.ToUpper.Trim, StringTable.GetString(44412))
                            End If
                            If Not blackFound Then
                                firstBlack = ExtractField(matches(idx).Groups(2).Value.ToUpper.Trim, StringTable.GetString(116397))
                                ' The three black keys are tried in order: 116397, then 116412,
                                ' then 44553. The first one that gives a non-empty field is used.
                                If firstBlack = String.Empty Then
                                    firstBlack = ExtractField(matches(idx).Groups(2).Value.ToUpper.Trim, StringTable.GetString(116412))
                                    If firstBlack = String.Empty Then
                                        firstBlack = ExtractField(matches(idx).Groups(2).Value.ToUpper.Trim, StringTable.GetString(44553))
                                    End If
                                End If
                            End If
                        Case InStr(matches(idx).Groups(1).Value.ToUpper.Trim, StringTable.GetString(116514)) > 0
                            If Not colorFound Then
                                secondColor = ExtractField(matches(idx).Groups(2).Value.ToUpper.Trim, StringTable.GetString(44412))
                            End If
                            If Not blackFound Then
                                secondBlack = ExtractField(matches(idx).Groups(2).Value.ToUpper.Trim, StringTable.GetString(116397))
                                If secondBlack = String.Empty Then
                                    secondBlack = ExtractField(matches(idx).Groups(2).Value.ToUpper.Trim, StringTable.GetString(116412))
                                    If secondBlack = String.Empty Then
                                        secondBlack = ExtractField(matches(idx).Groups(2).Value.ToUpper.Trim, StringTable.GetString(44553))
                                    End If
                                End If
                            End If
                    End Select
                Next

                ' TryParse leaves 0 for empty or non-numeric parts. For example, firstBlack "12"
                ' and secondBlack "30" give blackTotal "42", while two empty parts give "0".
                If Not blackFound Then
                    Dim firstBlackCount, secondBlackCount As Integer
                    Integer.TryParse(secondBlack, secondBlackCount)
                    Integer.TryParse(firstBlack, firstBlackCount)
                    blackTotal = (firstBlackCount + secondBlackCount).ToString
                End If

                If Not colorFound Then
                    Dim firstColorCount, secondColorCount As Integer
                    Integer.TryParse(secondColor, secondColorCount)
                    Integer.TryParse(firstColor, firstColorCount)
                    colorTotal = (firstColorCount + secondColorCount).ToString
                End If

                ' A total adds a segment only when Val of it is above 0, so an empty summary means
                ' neither total was positive.
                summary = ""
                If Val(blackTotal) > 0 Then
                    summary = summary & StringTable.GetString(116553) & blackTotal & StringTable.GetString(23677)
                End If
                If Val(colorTotal) > 0 Then
                    summary = summary & StringTable.GetString(116590) & colorTotal & StringTable.GetString(23677)
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Splits text on ':' and finds the first piece that contains key. It returns the next piece
    ''' cut off just before the first occurrence of the StringTable terminator. If key is in the
    ''' last piece, or the terminator is missing, an exception occurs and "" is returned.
    ''' </summary>
    Private Function ExtractField(ByVal text As String, ByVal key As String) As String
        Dim result As String = ""

        Try
            Dim parts() As String = text.Split(":"c)
            For idx As Short = 0 To CShort(parts.GetUpperBound(0))
                If InStr(parts(idx).ToUpper, key) > 0 Then
                    ' If the terminator is at index 3 of the next piece, its first three
                    ' characters are returned untrimmed. InStr here is case-sensitive, and callers
                    ' pass upper-cased text.
                    result = parts(idx + 1).Substring(0, parts(idx + 1).IndexOf(StringTable.GetString(72915)))
                    Exit For
                End If
            Next
        Catch
            result = ""
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Fills up to four ByRef fields from label/value matches. Values have a StringTable text
    ''' removed and are trimmed, but keep their original case. Fields that no label matches keep the
    ''' caller's values, and repeated labels overwrite earlier ones.
    ''' </summary>
    Public Sub ExtractFields(ByVal infoPage As String, ByRef firstField As String, ByRef secondField As String, ByRef thirdField As String, ByRef fourthField As String)
        Dim fieldRegEx As New Regex(StringTable.GetString(116623), RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        Try
            Dim matches As MatchCollection = fieldRegEx.Matches(infoPage)
            If matches.Count >= 1 Then
                For idx As Integer = 0 To matches.Count - 1
                    ' The checks run in this order and only the first that fits applies. Note that
                    ' the second check fills thirdField and the third check fills secondField.
                    If InStr(matches(idx).Groups(1).Value.ToUpper.Trim, StringTable.GetString(1767)) > 0 Then
                        firstField = matches(idx).Groups(2).Value.Replace(StringTable.GetString(69450), "").Trim
                    ElseIf InStr(matches(idx).Groups(1).Value.ToUpper.Trim, StringTable.GetString(1778)) > 0 Then
                        thirdField = matches(idx).Groups(2).Value.Replace(StringTable.GetString(69450), "").Trim
                    ElseIf InStr(matches(idx).Groups(1).Value.ToUpper.Trim, StringTable.GetString(1787)) > 0 Then
                        secondField = matches(idx).Groups(2).Value.Replace(StringTable.GetString(69450), "").Trim
                    ElseIf InStr(matches(idx).Groups(1).Value.ToUpper.Trim, StringTable.GetString(1802)) > 0 Then
                        fourthField = matches(idx).Groups(2).Value.Replace(StringTable.GetString(69450), "").Trim
                    End If
                Next
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reads matches of a section, label and value. It sets identifier and detail only when both
    ''' label and section equal particular StringTable texts.
    ''' </summary>
    Public Sub ParseRecords(ByVal infoPage As String, ByRef identifier As String, ByRef reserved As String, ByRef detail As String)
        Dim recordRegEx As New Regex(StringTable.GetString(116799), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim matches As MatchCollection
        Dim idx As Integer
        Dim section As String = ""
        Dim label As String = ""
        Dim value As String = ""

        Try
            matches = recordRegEx.Matches(infoPage)
            If matches.Count >= 1 Then
                For idx = 0 To matches.Count - 1
                    ' An empty group 1 means the row belongs to the last non-empty section seen.
                    ' This is why section is declared outside the loop and is not reset for each
                    ' match.
                    If matches(idx).Groups(1).Value.ToUpper.Trim <> "" Then
                        section = matches(idx).Groups(1).Value.ToUpper.Trim
                    End If
                    label = matches(idx).Groups(2).Value.ToUpper.Trim
                    label = label.Replace(StringTable.GetString(85011), "")
                    value = matches(idx).Groups(3).Value.ToUpper.Trim
                    value = value.Replace(StringTable.GetString(85011), "")

                    ' The identifier has one StringTable text removed and another appended. A
                    ' later matching row replaces it entirely.
                    If label = StringTable.GetString(116423) And section = StringTable.GetString(10062) Then
                        identifier = value
                        identifier = identifier.Replace(StringTable.GetString(13140), "") & StringTable.GetString(109784)
                    ElseIf label = StringTable.GetString(116979) And section = StringTable.GetString(40625) Then
                        ' detail wraps the upper-cased value between two StringTable texts.
                        detail = StringTable.GetString(68685) & value & StringTable.GetString(68727)
                    End If
                Next
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same section-carrying scheme as ParseRecords, but with its own pattern, strip
    ''' text and section label. It sets only identifier.
    ''' </summary>
    Public Sub ParseLegacyRecords(ByVal infoPage As String, ByRef identifier As String, ByRef reserved As String, ByRef detail As String)
        Dim recordRegEx As New Regex(StringTable.GetString(117014), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim matches As MatchCollection
        Dim idx As Integer
        Dim section As String = ""
        Dim value As String = ""

        Try
            matches = recordRegEx.Matches(infoPage)
            If matches.Count >= 1 Then
                For idx = 0 To matches.Count - 1
                    If matches(idx).Groups(1).Value.ToUpper.Trim <> "" Then
                        section = matches(idx).Groups(1).Value.ToUpper.Trim
                    End If
                    ' The label and value have the StringTable 117206 text removed, not the 85011
                    ' text used by ParseRecords.
                    Dim label As String = matches(idx).Groups(2).Value.ToUpper.Trim.Replace(StringTable.GetString(117206), "")
                    value = matches(idx).Groups(3).Value.ToUpper.Trim
                    value = value.Replace(StringTable.GetString(117206), "")

                    ' Only the identifier label inside the 117219 section matches. Rows elsewhere
                    ' are ignored, and the last qualifying row wins.
                    If label = StringTable.GetString(116423) And section = StringTable.GetString(117219) Then
                        identifier = value
                        identifier = identifier.Replace(StringTable.GetString(13140), "") & StringTable.GetString(109784)
                    End If
                Next
            End If
        Catch
        End Try
    End Sub

#End Region

End Class
