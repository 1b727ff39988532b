' Fetches a web page and pulls numeric values and an embedded text fragment out of page text.
' FetchPage first sends a request built from the host, unless LastStatus already holds a cached
' result. It keeps the first field of one response header in LastStatus and sends it as a header
' on the real page request. The parsing methods work on page text of the kind FetchPage returns,
' and they search an upper-cased copy for markers held in StringTable. ComputeRemainingValues
' calls FindMatchingValue, then APSY and APSZ, for the ids PrimaryLimit, SecondaryLimit and
' TertiaryLimit, and derives a single missing value from the other two.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports DalmeBex.Common.Utilities
Imports DalmeBex.DCA.Common

Partial Public Class PageFetcher

    ''' <summary>
    ''' Returns the page body, or an empty string after any failure. When LastStatus is empty, one
    ''' extra request is sent first, so only the first successful call in a run pays for it.
    ''' </summary>
    Public Function FetchPage(ByVal host As String, ByVal pageUrl As String) As String


        Dim request As HttpWebRequest = Nothing
        Dim response As HttpWebResponse = Nothing
        Dim responseStream As Stream = Nothing

        Dim result As String
        Dim buffer As Byte() = New Byte(999) {}
        Dim headers As New WebHeaderCollection
        Dim reader As StreamReader = Nothing


        Try
            Try
                result = ""
                ' LastStatus is set only when the first request succeeds, so an earlier failure
                ' there makes the next call try again.
                If LastStatus = "" Then
                    request = CType(WebRequest.Create(StringTable.GetString(8596) & host & StringTable.GetString(88434)), HttpWebRequest)
                    request.AllowAutoRedirect = True
                    headers.Add(StringTable.GetString(111762), StringTable.GetString(111793))
                    headers.Add(StringTable.GetString(111822), StringTable.GetString(111853))
                    headers.Add(StringTable.GetString(111878), StringTable.GetString(111907))
                    headers.Add(StringTable.GetString(111541), StringTable.GetString(111968))
                    request.Headers = headers
                    request.UserAgent = StringTable.GetString(111975)
                    request.Accept = StringTable.GetString(111562)
                    request.KeepAlive = True
                    request.Timeout = _timeout
                    response = CType(request.GetResponse, HttpWebResponse)
                    Dim headerValue As String = response.GetResponseHeader(StringTable.GetString(112157))
                    Dim fieldIndex As Integer = 1
                    ' GetField with index 1 keeps only the first delimited part of the header
                    ' value; for "a;b" with delimiter ";" the result would be "a".
                    result = GetField(headerValue, fieldIndex, StringTable.GetString(23677))
                    LastStatus = result
                    Try
                        response.Close()
                    Catch

                    End Try
                Else
                    result = LastStatus

                End If
                request = CType(WebRequest.Create(pageUrl), HttpWebRequest)
                request.AllowAutoRedirect = True
                ' A fresh collection is built because the earlier one was handed to the first
                ' request; this one also carries the value taken from the header.
                headers = New WebHeaderCollection
                headers.Add(StringTable.GetString(111762), StringTable.GetString(111793))
                headers.Add(StringTable.GetString(111822), StringTable.GetString(111853))
                headers.Add(StringTable.GetString(111878), StringTable.GetString(111907))
                headers.Add(StringTable.GetString(111541), StringTable.GetString(111968))
                headers.Add(StringTable.GetString(112178), result)
                request.Headers = headers
                request.UserAgent = StringTable.GetString(111975)
                request.Accept = StringTable.GetString(111562)
                ' The Referer is the same host-based URL that the first request targets, whether
                ' or not that request ran in this call.
                request.Referer = StringTable.GetString(8596) & host & StringTable.GetString(88434)
                request.KeepAlive = True
                request.Timeout = _timeout
                response = CType(request.GetResponse, HttpWebResponse)
                responseStream = request.GetResponse.GetResponseStream
                reader = New StreamReader(responseStream)
                result = reader.ReadToEnd
            Catch ex As Exception
                ' Any failure in either request gives an empty result, but LastStatus keeps
                ' whatever value it already held.
                result = ""
            Finally
                ' Each cleanup step has its own Try, so a failure closing one object does not stop
                ' the others from being released.
                Try
                    If Not IsNothing(reader) Then reader.Close()
                Catch

                End Try
                Try
                    If Not IsNothing(request) Then request.Abort()
                Catch

                End Try
                Try
                    If Not IsNothing(response) Then response.Close()
                Catch

                End Try
                Try
                    If Not IsNothing(responseStream) Then responseStream.Close()
                Catch

                End Try
                headers = Nothing
                request = Nothing
                response = Nothing
            End Try
        Catch ex As Exception
            result = ""
        End Try
        Return result
    End Function
    ''' <summary>
    ''' A value counts as missing when it is blank or equals the string at table entry 4414. Three
    ''' lookup sources are tried in turn before any arithmetic. otherValue1 to otherValue5 are
    ''' written only in the Catch.
    ''' </summary>
    Public Sub ComputeRemainingValues(ByVal pageText As String, ByRef totalValue As String, ByRef firstPartValue As String, ByRef secondPartValue As String, ByRef otherValue1 As String, ByRef otherValue2 As String, ByRef otherValue3 As String, ByRef otherValue4 As String, ByRef otherValue5 As String)
        Try
            totalValue = CStr(FindMatchingValue(PrimaryLimit, pageText))
            firstPartValue = CStr(FindMatchingValue(SecondaryLimit, pageText))
            secondPartValue = CStr(FindMatchingValue(TertiaryLimit, pageText))
            If totalValue.Trim = "" Or totalValue.Trim = StringTable.GetString(4414) Then
                totalValue = CStr(APSY(PrimaryLimit, pageText))
            End If
            If firstPartValue.Trim = "" Or firstPartValue.Trim = StringTable.GetString(4414) Then
                firstPartValue = CStr(APSY(SecondaryLimit, pageText))
            End If
            If secondPartValue.Trim = "" Or secondPartValue.Trim = StringTable.GetString(4414) Then
                secondPartValue = CStr(APSY(TertiaryLimit, pageText))
            End If
            ' APSZ is consulted only for values that both FindMatchingValue and APSY left missing.
            If totalValue.Trim = "" Or totalValue.Trim = StringTable.GetString(4414) Then
                totalValue = CStr(APSZ(PrimaryLimit, pageText))
            End If
            If firstPartValue.Trim = "" Or firstPartValue.Trim = StringTable.GetString(4414) Then
                firstPartValue = CStr(APSZ(SecondaryLimit, pageText))
            End If
            If secondPartValue.Trim = "" Or secondPartValue.Trim = StringTable.GetString(4414) Then
                secondPartValue = CStr(APSZ(TertiaryLimit, pageText))
            End If
            ' Only a single missing value can be derived; if two are missing, none of these three
            ' branches runs. For example, if the first part is 30 and the second is 12, the total
            ' becomes "42". Once the total is derived this way, the next two conditions fail
            ' because both parts are present.
            If (totalValue.Trim = "" Or totalValue.Trim = StringTable.GetString(4414)) And (firstPartValue.Trim <> "" And firstPartValue.Trim <> StringTable.GetString(4414)) And (secondPartValue.Trim <> "" And secondPartValue.Trim <> StringTable.GetString(4414)) Then
                totalValue = CStr((Val(firstPartValue) + Val(secondPartValue)))
            End If
            ' With a total of 100 and a second part of 40, the first part becomes "60". Val reads
            ' only the leading numeric text, so a value like "40 units" counts as 40.
            If (firstPartValue.Trim = "" Or firstPartValue.Trim = StringTable.GetString(4414)) And (totalValue.Trim <> "" And totalValue.Trim <> StringTable.GetString(4414)) And (secondPartValue.Trim <> "" And secondPartValue.Trim <> StringTable.GetString(4414)) Then
                firstPartValue = CStr((Val(totalValue) - Val(secondPartValue)))
            End If
            If (secondPartValue.Trim = "" Or secondPartValue.Trim = StringTable.GetString(4414)) And (totalValue.Trim <> "" And totalValue.Trim <> StringTable.GetString(4414)) And (firstPartValue.Trim <> "" And firstPartValue.Trim <> StringTable.GetString(4414)) Then
                secondPartValue = CStr((Val(totalValue) - Val(firstPartValue)))
            End If
        Catch ex As Exception
            ' On an exception, all eight outputs are set to the missing marker; without one, the
            ' five other values keep what the caller passed in.
            totalValue = StringTable.GetString(4414)
            firstPartValue = StringTable.GetString(4414)
            secondPartValue = StringTable.GetString(4414)
            otherValue1 = StringTable.GetString(4414)
            otherValue2 = StringTable.GetString(4414)
            otherValue3 = StringTable.GetString(4414)
            otherValue4 = StringTable.GetString(4414)
            otherValue5 = StringTable.GetString(4414)
        End Try
    End Sub

    ''' <summary>
    ''' Walks each marker occurrence in the page and reads the text up to the next terminator. Field
    ''' 1 of that text is the id and field 2 is the value. The value of the first entry whose id
    ''' equals valueId is returned; if no id matches, or on any error, the number parsed from table
    ''' entry 4414 is returned.
    ''' </summary>
    Public Function FindMatchingValue(ByVal valueId As Long, ByVal pageText As String) As Long
        On Error GoTo ErrorHandler
        FindMatchingValue = CLng(StringTable.GetString(4414))
        Dim searchPosition, endPosition, fieldIndex As Integer
        Dim searchKey, entryText, entryId, entryValue As String
        searchPosition = 1
        endPosition = 1
        searchKey = UCase(StringTable.GetString(111054))
NextEntry:
        ' When InStr finds nothing it returns 0, so searchPosition becomes exactly Len(searchKey).
        ' The check below then fails and the loop ends. With a key of length 5, a miss gives 5,
        ' which ends the loop, and a hit at 10 gives 15, which continues.
        searchPosition = InStr(searchPosition, UCase(pageText), searchKey, CompareMethod.Binary)
        searchPosition = searchPosition + Len(searchKey)
        If searchPosition > Len(searchKey) Then
            ' Offsets found in the upper-cased copy are used with Mid on the original text, so the
            ' entry keeps its original case.
            endPosition = InStr(searchPosition, UCase(pageText), StringTable.GetString(23674), CompareMethod.Binary)
            If endPosition > 0 Then
                entryText = Mid(pageText, searchPosition, endPosition - searchPosition)
                fieldIndex = 1
                ' Val turns non-numeric text into 0, so a malformed id reads as 0 rather than an
                ' empty string.
                entryId = CStr(Val(GetField(entryText, fieldIndex, StringTable.GetString(72915))))
                fieldIndex = 2
                entryValue = CStr(Val(GetField(entryText, fieldIndex, StringTable.GetString(72915))))
                If Not ((entryId = "" Or entryId = StringTable.GetString(4414))) Then
                    If Val(Trim(entryId)) = valueId Then
                        FindMatchingValue = CLng(Val(entryValue))
                        Exit Function
                    End If
                End If
            End If
            ' An occurrence without a terminator is skipped, and the next search starts after that
            ' occurrence's marker.
            GoTo NextEntry
        End If
        Exit Function
ErrorHandler:
        FindMatchingValue = CLng(StringTable.GetString(4414))
        Exit Function
    End Function

    ''' <summary>
    ''' pageText is passed ByVal, so trimming it below does not affect the caller. embeddedData is
    ''' set to an empty string whenever a step fails to find its closing marker or throws.
    ''' </summary>
    Public Sub ExtractEmbeddedData(ByVal pageText As String, ByRef embeddedData As String)
        Try
            ' These steps skip four occurrences of the same marker and land on the fifth. If an
            ' occurrence is missing, InStr returns 0 and the next search restarts near the
            ' beginning of the text.
            Dim startPosition As Integer = InStr(UCase(pageText), StringTable.GetString(112191), CompareMethod.Binary)
            startPosition = startPosition + Len(StringTable.GetString(112191))
            startPosition = InStr(startPosition, UCase(pageText), StringTable.GetString(112191), CompareMethod.Binary)
            startPosition = startPosition + Len(StringTable.GetString(112191))
            startPosition = InStr(startPosition, UCase(pageText), StringTable.GetString(112191), CompareMethod.Binary)
            startPosition = startPosition + Len(StringTable.GetString(112191))
            startPosition = InStr(startPosition, UCase(pageText), StringTable.GetString(112191), CompareMethod.Binary)
            startPosition = startPosition + Len(StringTable.GetString(112191))
            startPosition = InStr(startPosition, UCase(pageText), StringTable.GetString(112191), CompareMethod.Binary)
            Dim endPosition As Integer = InStr(startPosition, UCase(pageText), StringTable.GetString(112204), CompareMethod.Binary)
            ' The end marker is included in the slice because the end is moved past its length.
            endPosition = endPosition + Len(StringTable.GetString(112204))
            pageText = Mid(pageText, startPosition, endPosition - startPosition)
            startPosition = InStr(UCase(pageText), StringTable.GetString(112221), CompareMethod.Binary)
            If startPosition > 0 Then
                ' ReadBlockAt and CleanBlock reduce the slice to a single block before the final
                ' cut.
                Dim blockText As String = ReadBlockAt(pageText, startPosition)
                embeddedData = CleanBlock(blockText, StringTable.GetString(21309))
                ' The start marker is matched against an upper-cased copy, but the end marker at
                ' 201 is matched case-sensitively on the cleaned text itself.
                startPosition = InStr(UCase(embeddedData), StringTable.GetString(112234), CompareMethod.Binary)
                startPosition = startPosition + Len(StringTable.GetString(112234))
                endPosition = InStr(startPosition, embeddedData, StringTable.GetString(112243), CompareMethod.Binary)
                ' Without an end marker, the result is empty rather than running to the end of the
                ' block.
                If endPosition > 0 Then
                    embeddedData = Mid(embeddedData, startPosition, endPosition - startPosition)
                Else
                    embeddedData = ""
                End If
            Else
                embeddedData = ""
            End If
        Catch ex As Exception
            embeddedData = ""
        End Try
    End Sub

End Class
