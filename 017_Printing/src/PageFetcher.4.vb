Imports System.Text.RegularExpressions


Partial Public Class PageFetcher

#Region "System Administration"

    ''' <summary>
    ''' result is set to "" when IMG ALIGN is missing, when no closing ] follows, or when any step
    ''' throws.
    ''' </summary>
    Public Sub ExtractSection(ByVal html As String, _
        ByRef result As String) 'Information Retervial

        ' should retern a error message code or "" if no error.
        Dim beginIndex As Integer 'beginig index
        Dim endIndex As Integer 'end index
        Dim line As String

        Try
            ' Each search starts just past the previous STATUS, so after five searches beginIndex
            ' sits at the fifth STATUS in the page.
            beginIndex = InStr(UCase(html), "STATUS", CompareMethod.Binary)

            beginIndex = beginIndex + Len("STATUS")
            beginIndex = InStr(beginIndex, UCase(html), "STATUS", CompareMethod.Binary)

            beginIndex = beginIndex + Len("STATUS")
            beginIndex = InStr(beginIndex, UCase(html), "STATUS", CompareMethod.Binary)

            beginIndex = beginIndex + Len("STATUS")
            beginIndex = InStr(beginIndex, UCase(html), "STATUS", CompareMethod.Binary)

            beginIndex = beginIndex + Len("STATUS")
            beginIndex = InStr(beginIndex, UCase(html), "STATUS", CompareMethod.Binary)

            ' The slice runs from the fifth STATUS through the first VALUE=" after it. If VALUE="
            ' is missing, the length goes negative, Mid throws and the catch empties result.
            endIndex = InStr(beginIndex, UCase(html), "VALUE=""", CompareMethod.Binary)

            endIndex = endIndex + Len("VALUE=""")


            html = Mid(html, beginIndex, endIndex - beginIndex)
            beginIndex = InStr(UCase(html), "IMG ALIGN", CompareMethod.Binary)
            If beginIndex > 0 Then

                ' get extract the line
                line = ExtractLine(html, beginIndex)
                ' get the values we need
                result = ExtractValue(line, "l=")

                ' start of status
                beginIndex = InStr(UCase(result), "VIEW[", CompareMethod.Binary)
                beginIndex = beginIndex + Len("View[")
                endIndex = InStr(beginIndex, result, "]", CompareMethod.Binary)
                If endIndex > 0 Then
                    result = Mid(result, beginIndex, endIndex - beginIndex)
                Else
                    result = ""
                End If


            Else
                result = ""
            End If

        Catch ex As Exception
            result = ""
        End Try

    End Sub

    Public Sub ExtractMatchedValue(ByVal html As String, _
        ByRef result As String) 'Information Retervial

        ' updated Vr 1.0.74
        ' this function is a general information retrieval function.
        ' general function to call it will go a text field and extract a information field 

        Dim re As New Regex("1351(.*)", RegexOptions.IgnoreCase)
        Dim matches As MatchCollection


        Try
            ' The dot does not cross line breaks, so a match runs from 1351 to the end of its
            ' line. The returned value is upper-cased.
            matches = re.Matches(html)
            ' Only a single match is used. With none or several, result keeps whatever the caller
            ' passed in.
            If matches.Count = 1 Then
                Dim s As String
                s = matches(0).Value
                s = s.ToUpper().Trim()
                ' If the match lacks == ", IndexOf gives -1 and Substring throws, so the catch
                ' returns "".
                Dim pos1 As Integer = s.IndexOf("== """)
                s = s.Substring(pos1, s.Length - pos1)
                s = s.ToUpper().Replace("== """, "")
                s = s.ToUpper().Replace("""/>", "")
                result = s.ToUpper().Trim()
            End If


        Catch ex As Exception

            result = ""

        End Try


    End Sub


    Public Function ParseKeyValueEntries(ByVal html As String) As String()


        Dim startTag As String
        Dim endTag As String
        Dim startPos As Integer = 0
        Dim endPos As Integer
        Dim entries() As String
        Dim sName As String
        Dim sType As String
        Try

            startPos = 1
            endPos = 1

            startTag = UCase("<DIV><INPUT type=hidden ")
            endTag = UCase("'>")

            ' Positions found in the upper-cased copy are used to cut the original text, so names
            ' and values keep their case.
            startPos = InStr(startPos, UCase(html), startTag, CompareMethod.Binary)

            startPos = startPos + Len(startTag)

            ' InStr returns 0 for a missing tag, which leaves startPos equal to Len(startTag).
            ' Only a larger value means the tag was found. Otherwise entries is never assigned and
            ' Nothing is returned.
            If startPos > Len(startTag) Then
                endPos = InStr(startPos, UCase(html), endTag, CompareMethod.Binary)
                ' The length is one less than the gap, so the character just before '> is left
                ' out. Pieces are split on a quote followed by a space.
                entries = Split(Mid(html, startPos, endPos - startPos - 1), """ ", -1, CompareMethod.Binary)

                'going to get the next feild after the sName////
                Dim index As Integer = 0
                ' The index advances only when an entry is kept, so after a removal the same slot
                ' is tested again.
                Do While index <= UBound(entries)
                    'remove items without sName
                    If InStr(UCase(entries(index)), UCase("sName="), CompareMethod.Binary) = 0 Then
                        RemoveArrayItem(entries, index)

                    Else
                        index = index + 1
                    End If
                Loop
                For index = 0 To UBound(entries)
                    startPos = 1
                    endPos = 1
                    startTag = UCase("sName=""")
                    endTag = UCase("""")
                    startPos = InStr(startPos, UCase(entries(index)), startTag, CompareMethod.Binary)
                    startPos = startPos + Len(startTag)
                    If startPos > Len(startTag) Then
                        endPos = InStr(startPos, UCase(entries(index)), endTag, CompareMethod.Binary)
                        If endPos > 0 Then
                            ' Val keeps only a leading number, so "12abc" gives "12" and
                            ' non-numeric text gives "0".
                            sName = Val(Mid(entries(index), startPos, endPos - startPos))
                        Else
                            sName = "0"
                        End If

                    End If

                    'going to get the next feild after the sValue///
                    sType = ""
                    startPos = 1
                    endPos = 1
                    startTag = UCase("sValue=""")
                    endTag = UCase("""")
                    startPos = InStr(startPos, UCase(entries(index)), startTag, CompareMethod.Binary)
                    startPos = startPos + Len(startTag)

                    If startPos > Len(startTag) Then
                        endPos = InStr(startPos, UCase(entries(index)), endTag, CompareMethod.Binary)
                        If endPos > 0 Then
                            sType = Mid(entries(index), startPos, endPos - startPos)
                        Else
                            sType = ""
                        End If

                    End If

                    ' Each kept entry becomes "name,value".
                    entries(index) = sName & "," & sType
                Next
            End If

        Catch ex As Exception

            entries = Nothing

        End Try

        Return entries
    End Function
    Public Function SplitTagSegments(ByVal html As String) As String()
        ' This Function will find all java script scripts and extract it out into an array

        Dim mJavaScripts() As String 'holds scripts
        Dim scriptCount As Integer = 0 ' hold count of matchs
        Dim startPos As Integer 'start postion 
        Dim endPos As Integer 'end holder
        Dim j0 As Integer 'lowest found
        Dim j1 As Integer 'lowest found tmp()
        Dim j2 As Integer 'lowest found tmp()
        Dim j3 As Integer 'lowest found tmp()

        Try
            startPos = 1
            endPos = 1

            Do While startPos <> 0
                ' The search is case-sensitive, so only upper-case <SCRIPT and </SCRIPT> tags are
                ' collected. Searching from endPos, which lies past the last closing tag, keeps a
                ' <SCRIPT inside a collected block from starting a new one.
                startPos = InStr(endPos, html, "<SCRIPT", CompareMethod.Binary)
                If startPos <> 0 Then
                    'start at end of current position. Thus removing itself
                    'and inside nested scripts
                    endPos = InStr(startPos, html, "</SCRIPT>", CompareMethod.Binary)
                    If endPos <> 0 Then
                        endPos = endPos + Len("</SCRIPT>")
                        ReDim Preserve mJavaScripts(scriptCount)
                        mJavaScripts(scriptCount) = Mid(html, startPos, endPos - startPos)
                        scriptCount = scriptCount + 1
                    Else
                        ' stop loop we canot match
                        startPos = 0
                    End If

                End If
            Loop
            'removes messy begining and end tags
            If Not mJavaScripts Is Nothing Then
                startPos = 1
                endPos = 1
                j0 = 1
                j1 = 1
                j2 = 1
                j3 = 1
                For scriptCount = 0 To UBound(mJavaScripts)

                    startPos = InStr(1, mJavaScripts(scriptCount), ">", CompareMethod.Binary)

                    If startPos <> 0 Then

                        startPos = startPos + Len(">")
                        'removes spaces, quotes, and tics
                        startPos = InStr(startPos, mJavaScripts(scriptCount), " ", CompareMethod.Binary)
                        startPos = startPos + Len(" ")
                        ' Chars is zero-based, so index startPos - 1 is the character at 1-based
                        ' position startPos. Only leading spaces and quotes are skipped. For
                        ' <SCRIPT>document.write 'abc'</SCRIPT> the cut yields abc' and keeps the
                        ' closing quote.
                        Do While mJavaScripts(scriptCount).Chars(startPos - 1) = " "c Or mJavaScripts(scriptCount).Chars(startPos - 1) = """"c Or mJavaScripts(scriptCount).Chars(startPos - 1) = "'"c
                            startPos = startPos + 1
                        Loop

                        ' finds where the script ends if it is all one line
                        j0 = InStr(startPos, mJavaScripts(scriptCount), "<", CompareMethod.Binary)
                        j1 = InStr(startPos, mJavaScripts(scriptCount), vbCrLf, CompareMethod.Binary)
                        j2 = InStr(startPos, mJavaScripts(scriptCount), Chr(10), CompareMethod.Binary)
                        j3 = InStr(startPos, mJavaScripts(scriptCount), Chr(13), CompareMethod.Binary)

                        If j0 > 0 Then
                            endPos = j0
                        End If
                        If endPos > j1 And j1 > 0 Then
                            endPos = j1
                        End If
                        If endPos > j2 And j2 > 0 Then
                            endPos = j2
                        End If
                        If endPos > j3 And j3 > 0 Then
                            endPos = j3
                        End If
                        If endPos <> 0 Then
                            mJavaScripts(scriptCount) = Mid(mJavaScripts(scriptCount), startPos, endPos - startPos)
                        End If
                    End If

                Next
            End If


        Catch ex As Exception

            ' Any failure, such as the skip loop running past the end of a script, discards every
            ' collected script.
            mJavaScripts = Nothing

        End Try

        Return mJavaScripts
    End Function

    Public Function SelectListItems(ByVal html As String, _
           ByVal indexList As String) As String

        ' this function will look at a java script function and return a certain array or arguments passed
        ' html should be the whole javascript function string starting at "function"
        ' and ending with " }" not including end "}"

        ' indexList should have the variable array indexes that you want
        ' if you need the first and third variable then send the string "0,2"

        Dim result As String = ""

        Dim mPassedVariables() As String = Nothing
        Dim definition As String = ""
        Dim functionStart As Integer
        Dim functionEnd As Integer
        Dim parenPos As Integer
        Dim j4 As Integer 'dummy variable
        Dim itemNumber As Integer
        Dim mReturnArray() As String = Nothing

        Try
            ' If html or indexList is blank, the result is "".
            If Trim(html) <> "" And Trim(indexList) <> "" Then

                indexList = NormalizeList(indexList, ",")


                j4 = 0 ' holder for the return index

                result = ""


                ' gets the beginig of the variable function
                functionStart = InStr(1, UCase(html), "FUNCTION", CompareMethod.Binary)

                If functionStart <= 0 Then
                    html = vbCrLf & html
                    functionStart = InStr(1, UCase(html), "FUNCTION", CompareMethod.Binary)


                End If


                ' If FUNCTION was still not found, functionStart is 0. InStr rejects a start below
                ' 1, and the catch returns the empty result.
                functionEnd = InStr(functionStart, UCase(html), " {", CompareMethod.Binary) + Len(" {")

                'travels to end of varible defintion
                If functionEnd <= Len(" {") Then

                    html = html & "}"

                    functionEnd = InStr(functionStart, UCase(html), " {", CompareMethod.Binary) + Len(" {")
                End If

                If functionStart > 0 And functionEnd > 0 Then

                    ' sets up the variable defintions starting portion
                    definition = Mid(html, functionStart, functionEnd - functionStart)

                    parenPos = InStr(1, definition, "(", CompareMethod.Binary)

                    ' The length works out to Len(definition) - parenPos + 1, so everything from
                    ' "(" onward is kept, including " {".
                    definition = Mid(definition, parenPos, Math.Abs(parenPos - Len(definition)) + 1)

                    'splits up all passed variables
                    mPassedVariables = Split(definition, ",", -1, CompareMethod.Binary)
                    ' The last split piece is cut at its ")", so the final parameter is kept
                    ' without ") {". For "function f(a, b, c) {" the items are "(a", " b" and " c".
                    mPassedVariables(UBound(mPassedVariables)) = Split(mPassedVariables(UBound(mPassedVariables)), ")")(0)

                    'putts the items we need into another array
                    For itemNumber = 1 To Len(indexList) - Len(Replace(indexList, ",", "", 1, -1, CompareMethod.Binary)) + 1

                        ' The value is lowered by one, so a list value of 1 selects element 0.
                        ' Values out of range are skipped without notice.
                        Dim itemIndex As Integer = CInt(Val(GetListItem(indexList, itemNumber, ",")) - 1)

                        If itemIndex <= UBound(mPassedVariables) And itemIndex >= 0 Then
                            ReDim Preserve mReturnArray(j4)
                            mReturnArray(j4) = mPassedVariables(itemIndex)
                            j4 = j4 + 1

                        End If

                    Next

                    If Not IsNothing(mReturnArray) Then
                        For j4 = 0 To UBound(mReturnArray)
                            If j4 <> 0 Then
                                result = result & " ,"
                            End If

                            ' Each item is followed by "," and items are joined with " ,". Picking
                            ' "(a" and " b" gives "(a, , b,".
                            result = result & mReturnArray(j4) & ","
                        Next
                    End If

                End If
            End If


        Catch ex As Exception
        End Try


        Return result

    End Function

#End Region

End Class
