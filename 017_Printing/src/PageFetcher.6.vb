Imports System.Text.RegularExpressions

Partial Public Class PageFetcher

    ''' <summary>
    ''' Four values a printer gives about itself, in order: from its info page, or from its IEEE 1284
    ''' device id (manufacturer, model, command set, class).
    ''' </summary>
    Public Structure ParseResult
        Public FirstText As String
        Public SecondText As String
        Public ThirdText As String
        Public FourthText As String

        ''' <summary>Reads a device id such as "MFG:Acme;MDL:Jet 10;CMD:PCL;CLS:PRINTER;"; fields it lacks stay "".</summary>
        Public Sub New(ByVal deviceId As String)
            FirstText = ""
            SecondText = ""
            ThirdText = ""
            FourthText = ""
            For Each field As String In If(deviceId, "").Split(";"c)
                Dim separator As Integer = field.IndexOf(":"c)
                If separator < 0 Then Continue For
                Dim value As String = field.Substring(separator + 1).Trim()
                Select Case field.Substring(0, separator).Trim().ToUpperInvariant()
                    Case "MFG", "MANUFACTURER"
                        FirstText = value
                    Case "MDL", "MODEL"
                        SecondText = value
                    Case "CMD", "COMMAND SET"
                        ThirdText = value
                    Case "CLS", "CLASS"
                        FourthText = value
                End Select
            Next
        End Sub

        ''' <summary>The manufacturer and model, as one description.</summary>
        Public ReadOnly Property Text() As String
            Get
                Return (FirstText & " " & SecondText).Trim()
            End Get
        End Property

        Public ReadOnly Property Level1() As String
            Get
                Return FirstText
            End Get
        End Property

        Public ReadOnly Property Level2() As String
            Get
                Return SecondText
            End Get
        End Property

        Public ReadOnly Property Level3() As String
            Get
                Return ThirdText
            End Get
        End Property

        Public ReadOnly Property Level4() As String
            Get
                Return FourthText
            End Get
        End Property
    End Structure

#Region " Page reads "

    Public Function FetchPage(ByVal host As String, ByVal pageUrl As String, ByVal timeout As Integer) As String
        _timeout = timeout
        Return FetchPage(host, pageUrl)
    End Function

    ''' <summary>The device's status page text, or "" when none of its pages answered.</summary>
    Public Function FetchStatusPage(ByVal address As String, ByVal timeout As Integer) As String
        Dim page As String = ""
        _timeout = timeout
        ResolveCachedPage(address, page)
        Return page
    End Function

    Public Function QueryStatus(ByVal address As String, ByVal timeout As Integer) As String
        Dim text As String = ""
        _timeout = timeout
        ResolveCachedPageFallback(address, text)
        Return text
    End Function

    Public Function QueryDevice(ByVal address As String, ByVal timeout As Integer) As String
        _timeout = timeout
        Return ReadValue(address)
    End Function

    ''' <summary>The four supply levels of the status page; Nothing when the page gives none.</summary>
    Public Function ReadLevels(ByVal address As String) As ParseResult?
        Dim page As String = ""
        ResolveCachedPage(address, page)
        Return ParseEntry(page)
    End Function

    Public Sub Fetch(ByVal address As String, ByRef value As String)
        ResolveCachedPage(address, value)
    End Sub

    Public Sub ParseStatus(ByVal page As String, ByRef result As String)
        ExtractSection(page, result)
    End Sub

    Public Sub ReadCounters(ByVal address As String, ByRef value1 As String, ByRef value2 As String, ByRef value3 As String, ByRef value4 As String, ByRef value5 As String, ByRef value6 As String, ByRef value7 As String, ByRef value8 As String, ByVal timeout As Integer)
        _timeout = timeout
        TryReadEntry(address, value1, value2, value3, value4, value5, value6, value7, value8)
    End Sub

    Public Sub ReadPageSettings(ByVal address As String, ByRef value1 As String, ByRef value2 As String, ByRef value3 As String, ByRef value4 As String, ByRef value5 As String, ByRef value6 As String, ByRef value7 As String, ByRef value8 As String, ByVal timeout As Integer)
        ReadCounters(address, value1, value2, value3, value4, value5, value6, value7, value8, timeout)
    End Sub

    ''' <summary>The counter page's eight values; the ninth has no field on the page and stays as it is.</summary>
    Public Sub ReadSettings(ByVal address As String, ByRef value1 As String, ByRef value2 As String, ByRef value3 As String, ByRef value4 As String, ByRef value5 As String, ByRef value6 As String, ByRef value7 As String, ByRef value8 As String, ByRef value9 As String, ByVal timeout As Integer)
        ReadCounters(address, value1, value2, value3, value4, value5, value6, value7, value8, timeout)
    End Sub

#End Region

#Region " Text helpers "

    ''' <summary>The field at a 1-based position of a delimited text; the last field when the position is past the end.</summary>
    Private Function GetPiece(ByVal text As String, ByVal position As Integer, ByVal delimiter As String) As String
        If String.IsNullOrEmpty(text) Then Return ""
        Dim pieces As String() = If(delimiter = "", New String() {text}, Split(text, delimiter))
        Return pieces(Math.Max(0, Math.Min(position, pieces.Length) - 1))
    End Function

    Private Function GetField(ByVal text As String, ByVal position As Integer, ByVal delimiter As String) As String
        Return GetPiece(text, position, delimiter)
    End Function

    Private Function GetListItem(ByVal text As String, ByVal position As Integer, ByVal delimiter As String) As String
        Return GetPiece(text, position, delimiter)
    End Function

    ''' <summary>The list's items trimmed, with empty items dropped: " 1, ,3" gives "1,3".</summary>
    Private Function NormalizeList(ByVal list As String, ByVal delimiter As String) As String
        Dim items As New List(Of String)
        For Each item As String In Split(list, delimiter)
            If item.Trim() <> "" Then items.Add(item.Trim())
        Next
        Return String.Join(delimiter, items)
    End Function

    Private Sub RemoveArrayItem(ByRef items As String(), ByVal index As Integer)
        Dim kept As New List(Of String)(items)
        kept.RemoveAt(index)
        items = kept.ToArray()
    End Sub

    ''' <summary>The text from a 1-based position to the end of its line.</summary>
    Private Function ExtractLine(ByVal text As String, ByVal start As Integer) As String
        Dim line As String = Mid(text, start)
        Dim lineEnd As Integer = line.IndexOfAny(New Char() {ChrW(13), ChrW(10)})
        Return If(lineEnd >= 0, line.Substring(0, lineEnd), line)
    End Function

    ''' <summary>The text after the first occurrence of key, any case; "" when key is absent.</summary>
    Private Function ExtractValue(ByVal text As String, ByVal key As String) As String
        Dim position As Integer = InStr(UCase(text), UCase(key), CompareMethod.Binary)
        Return If(position > 0, Mid(text, position + Len(key)), "")
    End Function

    ''' <summary>A page's text: its tags taken out and runs of blanks made one space.</summary>
    Private Function ExtractPageText(ByVal page As String) As String
        Dim text As String = Regex.Replace(page, "<[^>]*>", " ")
        Return Regex.Replace(Net.WebUtility.HtmlDecode(text), "\s+", " ").Trim()
    End Function

    Private Function ReadBlockAt(ByVal text As String, ByVal start As Integer) As String
        Return Mid(text, start)
    End Function

    ''' <summary>The block with every character of characters taken out.</summary>
    Private Function CleanBlock(ByVal block As String, ByVal characters As String) As String
        For Each character As Char In characters
            block = block.Replace(character, "")
        Next
        Return block
    End Function

    ''' <summary>The whole number that follows a name on a page, any case; "" when there is none.</summary>
    Public Function FindValue(ByVal page As String, ByVal name As String) As String
        Dim found As Match = Regex.Match(page, Regex.Escape(name) & "\D*?(\d+)", RegexOptions.IgnoreCase)
        Return If(found.Success, found.Groups(1).Value, "")
    End Function

    ''' <summary>The level that follows a name in a status text, at most maximum; "" when there is none.</summary>
    Public Function ExtractLevel(ByVal text As String, ByVal maximum As Integer, ByVal name As String) As String
        Dim level As String = FindValue(text, name)
        If level = "" Then Return ""
        Return CStr(Math.Min(CLng(level), maximum))
    End Function

    ''' <summary>The pairs of a page whose entries give their value before their id.</summary>
    Private Function ExtractFallbackPairs(ByVal text As String) As String
        Dim output As String = ""
        For Each pair As KeyValuePair(Of Long, Long) In ReadEntries(text, StringTable.GetString(111054), True)
            output &= StringTable.GetString(67833) & pair.Key & StringTable.GetString(35317) & pair.Value & StringTable.GetString(23677)
        Next
        Return output
    End Function

    ''' <summary>FindMatchingValue over the entries of the swapped-pairs marker.</summary>
    Private Function APSY(ByVal valueId As Long, ByVal pageText As String) As Long
        Return LookupEntry(ReadEntries(pageText, StringTable.GetString(111141), False), valueId)
    End Function

    ''' <summary>FindMatchingValue over entries that give their value before their id.</summary>
    Private Function APSZ(ByVal valueId As Long, ByVal pageText As String) As Long
        Return LookupEntry(ReadEntries(pageText, StringTable.GetString(111054), True), valueId)
    End Function

    Private Function LookupEntry(ByVal entries As List(Of KeyValuePair(Of Long, Long)), ByVal valueId As Long) As Long
        For Each pair As KeyValuePair(Of Long, Long) In entries
            If pair.Key = valueId Then Return pair.Value
        Next
        Return CLng(Val(StringTable.GetString(4414)))
    End Function

    ''' <summary>
    ''' The id and value pairs of a page: each entry follows marker, ends at the entry terminator and
    ''' holds two numbers split by the field separator, the id first unless swapped.
    ''' </summary>
    Private Function ReadEntries(ByVal pageText As String, ByVal marker As String, ByVal swapped As Boolean) As List(Of KeyValuePair(Of Long, Long))
        Dim entries As New List(Of KeyValuePair(Of Long, Long))
        Dim position As Integer = 1
        marker = UCase(marker)
        If marker = "" OrElse String.IsNullOrEmpty(pageText) Then Return entries
        Do
            position = InStr(position, UCase(pageText), marker, CompareMethod.Binary)
            If position = 0 Then Exit Do
            position += Len(marker)
            Dim entryEnd As Integer = InStr(position, UCase(pageText), StringTable.GetString(23674), CompareMethod.Binary)
            If entryEnd = 0 Then Exit Do
            Dim entry As String = Mid(pageText, position, entryEnd - position)
            Dim first As Long = CLng(Val(GetPiece(entry, 1, StringTable.GetString(72915))))
            Dim second As Long = CLng(Val(GetPiece(entry, 2, StringTable.GetString(72915))))
            entries.Add(If(swapped, New KeyValuePair(Of Long, Long)(second, first), New KeyValuePair(Of Long, Long)(first, second)))
        Loop
        Return entries
    End Function

#End Region

End Class
