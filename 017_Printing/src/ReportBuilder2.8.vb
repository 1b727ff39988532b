' Turns a free-form description string into a shorter, normalized identification text. It tests
' the string against a fixed sequence of markers fetched from StringTable, then reshapes it with
' GetToken, Replace and Mid. NormalizeValue uses no fields directly, so its result depends on its
' four arguments and on what StringTable and GetToken return. The upper branches work on an
' uppercased copy and return uppercase text, while the lower branches slice the original string
' and keep its case. Several branches fall back to the original description when their result
' trims to empty, but the last catch-all can return an empty string.
Partial Public Class ReportBuilder2 : Implements IDisposable

#Region "Functions/Subroutines"

    ''' <summary>
    ''' Returns the identification text in normalized form. Branches are tried in order and the
    ''' first match wins, so moving a branch changes results for inputs matching more than one
    ''' marker. The default enterpriseNumber of 0 matches none of the enterpriseNumber checks, and
    ''' modelSTR is read only when enterpriseNumber is 367.
    ''' </summary>
    Public Function NormalizeValue(ByVal descriptionSTR As String, ByVal vendorSTR As String, Optional ByVal enterpriseNumber As Integer = 0, Optional ByVal modelSTR As String = "") As String
        ' Every branch of the If chain assigns returnVal before the final Return. The early
        ' Returns inside the last branch skip that final line.
        Dim returnVal As String
        Dim posStart As Integer
        ' posStart and posEnd stay 0 unless set, and the prefix branch relies on posEnd staying 0
        ' when posStart is not found.
        Dim posEnd As Integer
        ' The result here is built from GetToken at index 2 on the uppercased text, so it comes
        ' back uppercase unless the empty fallback restores the original.
        If InStr(UCase(descriptionSTR), StringTable.GetString(77131)) > 0 Then
            Dim s As String = UCase(descriptionSTR)
            Dim vs As Short = 2
            Dim es As String = StringTable.GetString(77363)
            Dim midSTR As String = Trim(GetToken(s, vs, es))
            ' Only the first of these three markers found in midSTR narrows it again, to GetToken
            ' index 1. In the first and third cases es and s swap roles: es carries the text and s
            ' the marker, so GetToken(es, vs, s) still passes the text first.
            If InStr(UCase(midSTR), StringTable.GetString(23677)) > 0 Then
                es = UCase(midSTR)
                vs = 1
                s = StringTable.GetString(23677)
                midSTR = Trim(GetToken(es, vs, s))
            ElseIf InStr(UCase(midSTR), StringTable.GetString(77378)) > 0 Then
                s = UCase(midSTR)
                vs = 1
                es = StringTable.GetString(77378)
                midSTR = Trim(GetToken(s, vs, es))
            ElseIf InStr(UCase(midSTR), StringTable.GetString(67523)) > 0 Then
                es = UCase(midSTR)
                vs = 1
                s = StringTable.GetString(67523)
                midSTR = Trim(GetToken(es, vs, s))
            End If
            s = UCase(midSTR)
            vs = 3
            es = StringTable.GetString(96)
            ' When GetToken at index 3 equals the GetString(68215) text, midSTR is rebuilt from
            ' only the index 1 and index 2 results, joined by the GetString(96) text.
            If GetToken(s, vs, es) = StringTable.GetString(68215) Then
                es = UCase(midSTR)
                vs = 1
                s = StringTable.GetString(96)
                Dim step1 As String = Trim(GetToken(es, vs, s))
                Dim stepM As String = StringTable.GetString(96)
                s = UCase(midSTR)
                vs = 2
                es = StringTable.GetString(96)
                midSTR = step1 & stepM & Trim(GetToken(s, vs, es))
            End If
            ' This replacement runs after the rejoin, so it sees the joined text including the
            ' separator.
            midSTR = Replace(midSTR, StringTable.GetString(77385), StringTable.GetString(77400))
            ' On an empty result the fallback is the caller's descriptionSTR in its original case,
            ' not the uppercased copy.
            If Trim(midSTR) = "" Then
                midSTR = descriptionSTR
            End If
            returnVal = midSTR
        ElseIf InStr(UCase(descriptionSTR), StringTable.GetString(77415)) > 0 Or InStr(UCase(descriptionSTR), StringTable.GetString(77434)) > 0 Then
            Dim s As String = UCase(descriptionSTR)
            Dim vs As Short = 2
            Dim es As String = StringTable.GetString(77453)
            Dim midSTR As String = Trim(GetToken(s, vs, es))
            s = UCase(midSTR)
            vs = 1
            es = StringTable.GetString(96)
            Dim step1 As String = Trim(GetToken(s, vs, es))
            Dim stepM As String = StringTable.GetString(96)
            s = UCase(midSTR)
            vs = 2
            es = StringTable.GetString(96)
            midSTR = step1 & stepM & Trim(GetToken(s, vs, es))
            ' The two replacements run in sequence, so the second one sees the output of the
            ' first.
            midSTR = Replace(midSTR, StringTable.GetString(77464), StringTable.GetString(77485))
            midSTR = Replace(midSTR, StringTable.GetString(77506), StringTable.GetString(77527))
            If Trim(midSTR) = "" Then
                midSTR = descriptionSTR
            End If
            returnVal = midSTR
        ElseIf InStr(UCase(descriptionSTR), StringTable.GetString(77548)) > 0 Then
            Dim s As String = UCase(descriptionSTR)
            Dim vs As Short = 2
            Dim es As String = StringTable.GetString(77579)
            Dim midSTR As String = Trim(GetToken(s, vs, es))
            es = UCase(midSTR)
            vs = 1
            s = StringTable.GetString(96)
            Dim step1 As String = Trim(GetToken(es, vs, s))
            Dim stepM As String = StringTable.GetString(96)
            s = UCase(midSTR)
            vs = 2
            es = StringTable.GetString(96)
            Dim step2 As String = Trim(GetToken(s, vs, es))
            Dim stepM2 As String = StringTable.GetString(96)
            es = UCase(midSTR)
            vs = 3
            s = StringTable.GetString(96)
            midSTR = step1 & stepM & step2 & stepM2 & Trim(GetToken(es, vs, s))
            midSTR = Replace(midSTR, StringTable.GetString(23677), "")
            midSTR = Replace(midSTR, StringTable.GetString(77612), StringTable.GetString(77635))
            midSTR = Replace(midSTR, StringTable.GetString(77658), StringTable.GetString(77667))
            If Trim(midSTR) = "" Then
                midSTR = descriptionSTR
            End If
            returnVal = midSTR
        ElseIf InStr(UCase(descriptionSTR), StringTable.GetString(77612)) > 0 Then
            Dim s As String = UCase(descriptionSTR)
            Dim vs As Short = 2
            Dim es As String = StringTable.GetString(77676)
            Dim midSTR As String = Trim(GetToken(s, vs, es))
            es = UCase(midSTR)
            vs = 1
            s = StringTable.GetString(96)
            Dim step1 As String = Trim(GetToken(es, vs, s))
            Dim stepM As String = StringTable.GetString(96)
            s = UCase(midSTR)
            vs = 2
            es = StringTable.GetString(96)
            midSTR = step1 & stepM & Trim(GetToken(s, vs, es))
            midSTR = Replace(midSTR, StringTable.GetString(23677), "")
            midSTR = Replace(midSTR, StringTable.GetString(77612), StringTable.GetString(77635))
            If Trim(midSTR) = "" Then
                midSTR = descriptionSTR
            End If
            returnVal = midSTR
        ElseIf InStr(UCase(descriptionSTR), StringTable.GetString(77701)) > 0 Then
            Dim s As String = UCase(descriptionSTR)
            Dim vs As Short = 2
            Dim es As String = StringTable.GetString(77734)
            Dim midSTR As String = Trim(GetToken(s, vs, es))
            s = UCase(midSTR)
            vs = 1
            es = StringTable.GetString(96)
            Dim step1 As String = Trim(GetToken(s, vs, es))
            Dim stepM As String = StringTable.GetString(96)
            es = UCase(midSTR)
            vs = 2
            s = StringTable.GetString(96)
            Dim step2 As String = Trim(GetToken(es, vs, s))
            Dim stepM2 As String = StringTable.GetString(96)
            s = UCase(midSTR)
            vs = 3
            es = StringTable.GetString(96)
            midSTR = step1 & stepM & step2 & stepM2 & Trim(GetToken(s, vs, es))
            midSTR = Replace(midSTR, StringTable.GetString(23677), "")
            midSTR = Replace(midSTR, StringTable.GetString(77769), StringTable.GetString(77788))
            midSTR = Replace(midSTR, StringTable.GetString(77807), StringTable.GetString(77822))
            If Trim(midSTR) = "" Then
                midSTR = descriptionSTR
            End If
            returnVal = midSTR
        ElseIf Left(UCase(Trim(descriptionSTR)), 4) = StringTable.GetString(77187) Then
            Dim s As String = UCase(descriptionSTR)
            Dim vs As Short = 2
            Dim es As String = StringTable.GetString(23674)
            Dim midSTR As String = Trim(GetToken(s, vs, es))
            If Trim(midSTR) = "" Then
                midSTR = descriptionSTR
            End If
            ' posStart is searched in the narrowed midSTR, while posEnd is searched in the full
            ' descriptionSTR from that position. The cut below happens only when both are found.
            posStart = InStr(midSTR, StringTable.GetString(67523))
            If posStart > 0 Then
                posEnd = InStr(posStart, descriptionSTR, StringTable.GetString(23674))
            End If
            If posStart > 0 And posEnd > 0 Then
                ' Keeps the text before the marker. For example, a marker at position 8 gives
                ' Mid(midSTR, 1, 7). A marker at position 1 gives length 0 and an empty result,
                ' because the empty fallback has already run.
                midSTR = Trim(Mid(midSTR, 1, posStart - 1))
            End If
            returnVal = midSTR
        ElseIf InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(77144)) > 0 Or InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(77151)) > 0 Then
            returnVal = descriptionSTR
        ElseIf enterpriseNumber = 1347 Then
            returnVal = descriptionSTR
        ElseIf InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(77158)) > 0 Then
            ' The result is uppercase. If nothing but the marker and whitespace were present, it
            ' trims to empty and the original is returned.
            returnVal = Trim(Replace(UCase(descriptionSTR), StringTable.GetString(77158), ""))
            If returnVal = "" Then
                returnVal = descriptionSTR
            End If
        Else
            ' If this check matches but the GetString(13140) text is absent, control falls through
            ' to the checks below instead of returning.
            If InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(77218)) > 0 Or InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(77243)) > 0 Then
                posStart = InStr(descriptionSTR, StringTable.GetString(13140))
                If posStart > 0 Then
                    ' Starts two characters after where the match begins. The requested length
                    ' exceeds what remains, and Mid stops at the end of the string. For example,
                    ' with Len 20 and posStart 6, Mid starts at 8, asks for 16 characters and
                    ' returns the 13 that remain.
                    returnVal = Mid(descriptionSTR, posStart + 2, Len(descriptionSTR) - posStart + 2)
                    Return returnVal
                End If
            End If
            ' From here on GetToken runs on the original descriptionSTR, so results keep the
            ' input's case and have no empty fallback. This branch joins indices 2, 3 and 4 and
            ' drops index 1.
            If InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(77837)) > 0 Then
                Dim vs As Short = 2
                Dim es As String = StringTable.GetString(96)
                Dim midSTR As String = Trim(GetToken(descriptionSTR, vs, es))
                vs = 3
                es = StringTable.GetString(96)
                midSTR = midSTR & StringTable.GetString(96) & Trim(GetToken(descriptionSTR, vs, es))
                vs = 4
                es = StringTable.GetString(96)
                midSTR = midSTR & StringTable.GetString(96) & Trim(GetToken(descriptionSTR, vs, es))
                returnVal = midSTR
            ElseIf InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(77876)) > 0 Or InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(77895)) > 0 Or InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(77914)) > 0 Or InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(77933)) > 0 Or InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(77952)) > 0 Then
                Dim vs As Short = 2
                Dim es As String = StringTable.GetString(96)
                Dim midSTR As String = Trim(GetToken(descriptionSTR, vs, es))
                vs = 1
                es = StringTable.GetString(26841)
                midSTR = Trim(GetToken(midSTR, vs, es))
                returnVal = midSTR
            ElseIf InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(77971)) > 0 Or InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(78002)) > 0 Or InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(78033)) > 0 Then
                Dim vs As Short = 2
                Dim es As String = StringTable.GetString(96)
                Dim midSTR As String = Trim(GetToken(descriptionSTR, vs, es))
                vs = 3
                es = StringTable.GetString(96)
                midSTR = midSTR & StringTable.GetString(96) & Trim(GetToken(descriptionSTR, vs, es))
                returnVal = midSTR
            ElseIf InStr(UCase(Trim(descriptionSTR)), StringTable.GetString(78070)) > 0 Then
                Dim vs As Short = 2
                Dim es As String = StringTable.GetString(96)
                Dim midSTR As String = Trim(GetToken(descriptionSTR, vs, es))
                vs = 3
                es = StringTable.GetString(96)
                midSTR = midSTR & StringTable.GetString(96) & Trim(GetToken(descriptionSTR, vs, es))
                vs = 4
                es = StringTable.GetString(96)
                midSTR = midSTR & StringTable.GetString(96) & Trim(GetToken(descriptionSTR, vs, es))
                returnVal = midSTR
            ElseIf enterpriseNumber = 2001 Then
                returnVal = descriptionSTR
            Else
                If enterpriseNumber = 367 Then
                    ' Returns the text unchanged when modelSTR has the GetString(77289) text but
                    ' the description lacks it. And evaluates both InStr calls.
                    If InStr(UCase(modelSTR), StringTable.GetString(77289)) > 0 And InStr(UCase(descriptionSTR), StringTable.GetString(77289)) <= 0 Then
                        returnVal = descriptionSTR
                        Return returnVal
                    End If
                End If
                ' vendorSTR and descriptionSTR must not be Nothing here, because Trim is called on them
                ' as instance methods.
                If vendorSTR.Trim().ToUpper() = StringTable.GetString(70140) And descriptionSTR.Trim().IndexOf(StringTable.GetString(96)) < 0 Then
                    returnVal = descriptionSTR
                    Return returnVal
                End If

                ' The vendor test uses trimmed, uppercased vendorSTR, and Contains uses the
                ' uppercased description, so both ignore case.
                If vendorSTR.Trim().ToUpper() = StringTable.GetString(68199) And descriptionSTR.ToUpper().Contains(StringTable.GetString(3864)) Then
                    returnVal = descriptionSTR
                    Return returnVal
                End If

                Try
                    Dim i As Integer = 0
                    returnVal = ""
                    ' CompareMethod.Binary makes this search case-sensitive. If the separator is
                    ' absent, returnVal stays empty and is returned with no fallback.
                    i = InStr(1, descriptionSTR, StringTable.GetString(96), CompareMethod.Binary)
                    If i > 0 Then
                        i = i + 1
                        ' Takes the text from one character after where the match begins. For
                        ' example, a match at position 5 in 12 characters gives i = 6 and length
                        ' 12 - 6 + 1 = 7, which is characters 6 to 12.
                        returnVal = Mid(descriptionSTR, i, Len(descriptionSTR) - i + 1)
                    End If
                    returnVal = Trim(returnVal)
                Catch
                    ' Any exception raised during extraction yields an empty result instead of
                    ' propagating.
                    returnVal = ""
                End Try
            End If
        End If
        Return returnVal
    End Function

#End Region

End Class
