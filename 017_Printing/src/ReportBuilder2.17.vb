' Builds a text summary of a networked device by querying it through the shared Parser with host,
' community and port, then joins the gathered entries into one string. BuildMediaSummary stores a
' scaled page count, a flag taken from ContainsMarker and a response text, then picks one reader
' by matching the upper-cased model against table strings and merges that reader's counters under
' a prefixed key. Any exception while gathering is swallowed, so entries stored before the failure
' are still formatted. RunProbeCommand fetches text through _pageFetcher from an address built
' around the host.
Partial Public Class ReportBuilder2
    Implements IDisposable

#Region "Public Methods"
    Public Function BuildMediaSummary(ByVal host As String, ByVal community As String, ByVal port As Integer, ByVal model As String) As String
        Dim result As String = ""
        Dim values As New PropertyBag(Of String)
        Dim counters As New Dictionary(Of String, String)
        Try
            Dim pageCount As Integer = 0
            Dim responseText As String
            Dim rawPageCount As Double
            Dim pageCountText As String = Parser.Query(host, StringTable.GetString(92349), community, port, False, False, False, False, ValueKinds.[Enum].None)
            rawPageCount = pageCount
            ' When the text cannot be parsed, TryParse sets rawPageCount to 0, so the page-count
            ' entry is skipped below.
            Double.TryParse(pageCountText, rawPageCount)
            ' CInt rounds to the nearest integer, with halves going to the even neighbour, so
            ' 2048.6 becomes 2049 and 2048.5 becomes 2048.
            pageCount = CInt(rawPageCount)
            If pageCount > 0 Then
                ' The / operator divides as floating point, so 3072 is stored as "3" and 1000 as
                ' "0.9765625".
                values.Entry(StringTable.GetString(92390)) = (pageCount / 1024).ToString
            End If
            ' IIf picks one of two table strings depending on whether ContainsMarker finds a
            ' matching value.
            values.Entry(StringTable.GetString(92425)) = IIf(ContainsMarker(host, community, port), StringTable.GetString(10217), StringTable.GetString(10226))
            responseText = New ResponseReader(host, community, port, Parser).Result
            If Not String.IsNullOrEmpty(responseText) Then
                values.Entry(StringTable.GetString(92460)) = responseText
            End If
            Dim modelUpper As String = model.ToUpper
            Dim matched As Boolean = True
            ' Select Case True runs only the first Case whose Contains test is True, so the order
            ' of the cases decides the result when a model holds several substrings. When no case
            ' matches, counters stays the empty dictionary created at the top.
            Select Case matched
                Case modelUpper.Contains(StringTable.GetString(68199))
                    counters = New ConfigValueRecord(host, community, port, Parser).Cache
                    Dim sanitizedText As String = New TextSanitizer(host, community, port, Parser).CleanedText
                    ' When the sanitizer yields nothing, the value from ParameterResolver is used
                    ' instead, and an entry is stored only if one of the two produced text.
                    If String.IsNullOrEmpty(sanitizedText) Then
                        sanitizedText = New ParameterResolver(host, community, port, Parser).Value
                    End If
                    If Not String.IsNullOrEmpty(sanitizedText) Then
                        values.Entry(StringTable.GetString(92503)) = sanitizedText
                    End If
                Case modelUpper.Contains(StringTable.GetString(68587))
                    counters = New FileSizeInfo(host, community, port, Parser).Cache
                Case modelUpper.Contains(StringTable.GetString(70155))
                    counters = New ContentLengthReader(host, community, port, Parser).Cache
                Case modelUpper.Contains(StringTable.GetString(68082))
                    counters = New ContainerParser(host, community, port, Parser).Cache
                Case modelUpper.Contains(StringTable.GetString(70861))
                    Dim statusEntries As New EntryDictionary(Of String, String)
                    statusEntries.AddRange(New ServiceStatusReader(host, community, port, Parser).Cache)
                    If Not IsNothing(statusEntries) Then
                        counters = New Dictionary(Of String, String)(statusEntries)
                    End If
                Case modelUpper.Contains(StringTable.GetString(92560))
                    Dim stateEntries As New EntryDictionary(Of String, String)
                    stateEntries.AddRange(New IntegerStateReader(host, community, port, Parser).Cache)
                    ' Entries from both readers are gathered into one collection before it is
                    ' copied into counters.
                    stateEntries.AddRange(New FlagParser(host, community, port, Parser).Cache)
                    If Not IsNothing(stateEntries) Then
                        counters = New Dictionary(Of String, String)(stateEntries)
                    End If
                Case modelUpper.Contains(StringTable.GetString(70170))
                    Dim sectionEntries As New EntryDictionary(Of String, String)
                    sectionEntries.AddRange(New PrinterStatusBase.PrinterStatusSection(host, community, port, Parser).Cache)
                    sectionEntries.AddRange(New ReportSectionBase.SizeKilobytesSection(host, community, port, Parser).Cache)
                    If Not IsNothing(sectionEntries) Then
                        counters = New Dictionary(Of String, String)(sectionEntries)
                    End If
                Case modelUpper.Contains(StringTable.GetString(70906))
                    ' For this model the division by 1024 is undone. For example, a stored "3"
                    ' becomes "3072", but the earlier CInt rounding cannot be reversed.
                    If values.ContainsKey(StringTable.GetString(92390)) Then
                        Dim storedPageCount As Double
                        Double.TryParse(values.Entry(StringTable.GetString(92390)), storedPageCount)
                        If storedPageCount > 0 Then values.Entry(StringTable.GetString(92390)) = (storedPageCount * 1024).ToString
                    End If

            End Select
            ' Counters with empty values are dropped, and each remaining one is stored under a
            ' table prefix joined to its own key.
            For Each entry As KeyValuePair(Of String, String) In counters
                If Not String.IsNullOrEmpty(entry.Value) Then
                    values.Entry(StringTable.GetString(69427) & entry.Key) = entry.Value
                End If
            Next
            modelUpper = Nothing
        Catch
        End Try
        If Not IsNothing(values) Then
            If values.Count > 0 Then
                ' Each line is the key, a separator, the value, an extra suffix when the key
                ' contains a table string, and then a terminator, in the order the values are
                ' enumerated. When nothing was stored, the method returns an empty string.
                For Each entry As KeyValuePair(Of String, String) In values
                    result = result & entry.Key & StringTable.GetString(35317) &
                        entry.Value &
                        IIf(entry.Key.Contains(StringTable.GetString(92573)), StringTable.GetString(92588), "") &
                        StringTable.GetString(23677)
                Next
            End If
        End If
        Return result
    End Function
    ''' <summary>
    ''' Queries a table OID with the seventh Parser flag set, reads the fourth token of the response
    ''' split on a table delimiter, and returns True when its Val equals either of two table
    ''' numbers. Val yields 0 for non-numeric text, and any exception returns False.
    ''' </summary>
    Private Function ContainsMarker(ByVal host As String, ByVal community As String, ByVal port As Integer) As Boolean
        Dim result As Boolean = False
        Try
            Dim oid As String = ""
            Dim response As String = ""
            oid = StringTable.GetString(92595)
            response = Parser.Query(host, oid, community, port, False, False, True, False, ValueKinds.[Enum].None)
            If Left(oid, Len(StringTable.GetString(92595))) = StringTable.GetString(92595) Then
                Do Until oid = ""
                    If Left(oid, Len(StringTable.GetString(92595))) <> StringTable.GetString(92595) Then
                        oid = ""
                        Exit Do
                    End If
                    If oid <> "" Then
                        ' The token replaces the whole response before the comparison, and the
                        ' next query then overwrites it again.
                        response = GetToken(response, 4, StringTable.GetString(45256))
                        If Val(response) = CDbl(StringTable.GetString(21309)) Or Val(response) = CDbl(StringTable.GetString(12806)) Then
                            result = True
                            Return result
                        End If
                    End If
                    response = Parser.Query(host, oid, community, port, False, False, True, False, ValueKinds.[Enum].None)
                Loop
            End If
        Catch
            Return False
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Builds a single address from two table strings around the host and returns the first
    ''' download whose trimmed text is not blank. When the download throws, the exception is
    ''' swallowed and the empty initial result is returned.
    ''' </summary>
    Private Function RunProbeCommand(ByVal host As String) As String
        Dim result As String = ""
        Dim addresses() As String = {StringTable.GetString(8596) & host & StringTable.GetString(92646)}
        Try
            For Each address As String In addresses
                result = _pageFetcher.DownloadTextWithHeaders(address, True)
                If result.Trim() <> "" Then
                    Exit For
                End If
            Next
        Catch
        End Try
        Return result
    End Function
#End Region

End Class
