' Requests a page for an address through a fixed chain of up to seven URLs, then turns the first
' non-blank page into results. TryReadEntry and ReadValue share this chain. Each URL is built from
' string-table pieces, the address and a timestamp, and goes to FetchPage with either the bare
' address or the address plus a suffix. TryReadEntry passes a found page to ComputeRemainingValues
' to fill eight ByRef outputs. ReadValue tries ExtractPairs, then ExtractSwappedPairs, then
' ExtractFallbackPairs, stopping at the first that returns non-blank text. The two extractors
' shown scan for a start marker, cut the text up to a terminator and append one formatted pair per
' entry.
Partial Public Class PageFetcher

#Region " Fields "

    Private _timeout As Integer
    Public LastStatus As String

#End Region

#Region " Constructors "

    Public Sub New(ByVal timeout As Integer)
        _timeout = timeout
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Reads and writes the same field the constructor sets, so assigning Code replaces the value
    ''' passed to New.
    ''' </summary>
    Public Property Code() As Integer
        Get
            Return _timeout
        End Get
        Set(ByVal value As Integer)
            _timeout = value
        End Set
    End Property

#End Region

#Region " Class Methods "

    ''' <summary>
    ''' Sets all eight outputs on every path: from the page when one is found, otherwise to one
    ''' shared string-table value. Each attempt runs only while the page so far trims to blank, so
    ''' the first non-blank response wins and no later URL is requested.
    ''' </summary>
    Public Sub TryReadEntry(ByVal address As String, ByRef value1 As String, ByRef value2 As String, ByRef value3 As String, ByRef value4 As String, ByRef value5 As String, ByRef value6 As String, ByRef value7 As String, ByRef value8 As String)

        ' The trailing number is the whole seconds since a date parsed from the string table,
        ' times 1000, so it moves in steps of 1000; 90 seconds gives "90000". It is recomputed for
        ' each attempt, so URLs built a second apart differ.
        Dim url As String = StringTable.GetString(8596) & address & StringTable.GetString(110591) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
        Dim page As String = FetchPage(address, url)

        If page.Trim = "" Then
            url = StringTable.GetString(8596) & address & StringTable.GetString(110663) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
            ' Attempts differ in the URL suffix and in FetchPage's first argument. Attempts one
            ' and three pass the bare address. Two and four share one address suffix, five and six
            ' share another, and seven uses a third.
            page = FetchPage(address & StringTable.GetString(110714), url)
        End If
        If page.Trim = "" Then
            url = StringTable.GetString(8596) & address & StringTable.GetString(110725) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
            page = FetchPage(address, url)
        End If
        If page.Trim = "" Then
            url = StringTable.GetString(8596) & address & StringTable.GetString(110782) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
            page = FetchPage(address & StringTable.GetString(110714), url)
        End If
        If page.Trim = "" Then
            url = StringTable.GetString(8596) & address & StringTable.GetString(110849) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
            page = FetchPage(address & StringTable.GetString(110902), url)
        End If
        If page.Trim = "" Then
            url = StringTable.GetString(8596) & address & StringTable.GetString(110915) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
            page = FetchPage(address & StringTable.GetString(110902), url)
        End If
        If page.Trim = "" Then
            url = StringTable.GetString(8596) & address & StringTable.GetString(110984) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
            page = FetchPage(address & StringTable.GetString(111043), url)
        End If

        ' A page of only whitespace counts as not found here, as it does in the chain above.
        If Trim(page) <> "" Then
            ComputeRemainingValues(page, value1, value2, value3, value4, value5, value6, value7, value8)
            Return
        End If

        ' No attempt returned text, so every output gets the same string-table value instead of
        ' keeping what the caller passed in.
        value1 = StringTable.GetString(4414)
        value2 = StringTable.GetString(4414)
        value3 = StringTable.GetString(4414)
        value4 = StringTable.GetString(4414)
        value5 = StringTable.GetString(4414)
        value6 = StringTable.GetString(4414)
        value7 = StringTable.GetString(4414)
        value8 = StringTable.GetString(4414)

    End Sub

    ''' <summary>
    ''' Returns an empty string when all seven attempts come back blank.
    ''' </summary>
    Public Function ReadValue(ByVal address As String) As String

        Dim url As String = ""
        Dim page As String = ""
        Dim result As String = ""

        url = StringTable.GetString(8596) & address & StringTable.GetString(110591) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
        page = FetchPage(address, url)

        If page.Trim = "" Then
            url = StringTable.GetString(8596) & address & StringTable.GetString(110663) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
            page = FetchPage(address & StringTable.GetString(110714), url)
        End If
        If page.Trim = "" Then
            url = StringTable.GetString(8596) & address & StringTable.GetString(110725) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
            page = FetchPage(address, url)
        End If
        If page.Trim = "" Then
            url = StringTable.GetString(8596) & address & StringTable.GetString(110782) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
            page = FetchPage(address & StringTable.GetString(110714), url)
        End If
        If page.Trim = "" Then
            url = StringTable.GetString(8596) & address & StringTable.GetString(110849) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
            page = FetchPage(address & StringTable.GetString(110902), url)
        End If
        If page.Trim = "" Then
            url = StringTable.GetString(8596) & address & StringTable.GetString(110915) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
            page = FetchPage(address & StringTable.GetString(110902), url)
        End If
        If page.Trim = "" Then
            url = StringTable.GetString(8596) & address & StringTable.GetString(110984) & CStr(DateDiff(DateInterval.Second, CDate(StringTable.GetString(110632)), Now) * 1000L)
            page = FetchPage(address & StringTable.GetString(111043), url)
        End If

        ' Extractors run in order, and a later one runs only if the earlier result trims to blank.
        ' The fallback extractor's result is returned as is.
        If Trim(page) <> "" Then
            result = ExtractPairs(page)
            If result.Trim = "" Then
                result = ExtractSwappedPairs(page)
            End If
            If result.Trim = "" Then
                result = ExtractFallbackPairs(page)
            End If
        Else
            result = ""
        End If

        Return result

    End Function

    ''' <summary>
    ''' Appends one formatted entry for each start marker that has the terminator after it. An
    ''' exception at any point discards everything gathered so far and returns an empty string.
    ''' </summary>
    Public Function ExtractPairs(ByVal text As String) As String

        Dim marker As String = ""
        Dim startPos, endPos As Integer
        Dim count As Integer = 0
        Dim entry As String = ""
        Dim first As String = ""
        Dim second As String = ""
        Dim output As String = ""

        Try
            count = 0
            startPos = 1
            endPos = 1
            marker = UCase(StringTable.GetString(111054))

            Do
                ' The search runs on an uppercased copy while Mid below cuts from the original
                ' text, so positions match only while uppercasing keeps the length. Entries keep
                ' their original case.
                startPos = InStr(startPos, UCase(text), marker, CompareMethod.Binary)
                startPos = startPos + Len(marker)
                ' InStr returns 0 when the marker is absent, which leaves startPos equal to
                ' Len(marker) and ends the loop. A hit at p gives p + Len(marker), which is
                ' larger; a 5-character marker found at 12 makes startPos 17, and the next search
                ' starts there.
                If startPos <= Len(marker) Then
                    Exit Do
                End If

                endPos = InStr(startPos, UCase(text), StringTable.GetString(23674), CompareMethod.Binary)
                ' A marker with no terminator after it adds nothing, and the search continues from
                ' just past that marker.
                If endPos > 0 Then
                    entry = Mid(text, startPos, endPos - startPos)
                    ' Val reads each piece's leading number, so a non-numeric piece becomes "0"
                    ' and "12abc" becomes "12". Only the first piece decides whether the entry is
                    ' kept.
                    first = CStr(Val(GetPiece(entry, 1, StringTable.GetString(72915))))
                    second = CStr(Val(GetPiece(entry, 2, StringTable.GetString(72915))))
                    If first <> "" And first <> StringTable.GetString(4414) Then
                        output = output & StringTable.GetString(67833) & first & StringTable.GetString(35317) & second & StringTable.GetString(23677)
                        count = count + 1
                    End If
                End If
            Loop
        Catch ex As Exception
            output = ""
        End Try

        Return output

    End Function

    ''' <summary>
    ''' Works like ExtractPairs but with a different start marker. The output still lists the first
    ''' piece before the second, in the same format.
    ''' </summary>
    Public Function ExtractSwappedPairs(ByVal text As String) As String

        Dim marker As String = ""
        Dim startPos, endPos As Integer
        Dim entry As String = ""
        Dim first As String = ""
        Dim second As String = ""
        Dim output As String = ""

        Try
            startPos = 1
            endPos = 1
            marker = UCase(StringTable.GetString(111141))

            Do
                startPos = InStr(startPos, UCase(text), marker, CompareMethod.Binary)
                startPos = startPos + Len(marker)
                If startPos <= Len(marker) Then
                    Exit Do
                End If

                endPos = InStr(startPos, UCase(text), StringTable.GetString(23674), CompareMethod.Binary)
                If endPos > 0 Then
                    entry = Mid(text, startPos, endPos - startPos)
                    first = CStr(Val(GetPiece(entry, 1, StringTable.GetString(72915))))
                    second = CStr(Val(GetPiece(entry, 2, StringTable.GetString(72915))))
                    ' Skips entries whose first value equals the string-table value that
                    ' TryReadEntry assigns when nothing is found.
                    If first <> "" And first <> StringTable.GetString(4414) Then
                        output = output & StringTable.GetString(67833) & first & StringTable.GetString(35317) & second & StringTable.GetString(23677)
                    End If
                End If
            Loop
        Catch ex As Exception
            ' As in ExtractPairs, an exception drops any partial output, so ReadValue goes on to
            ' the fallback extractor.
            output = ""
        End Try

        Return output

    End Function

#End Region

End Class
