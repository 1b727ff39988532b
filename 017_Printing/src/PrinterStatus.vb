' Reads a printer's status from an XML block embedded in a page downloaded from the device and
' turns it into supply levels, replacement counts, page counters and error details. The
' constructor fetches the candidate pages, keeps the first regex match and loads it into an
' XPathNavigator. Every getter then runs an XPath query on that navigator, wraps each matched
' node's inner XML between two StringTable fragments, and deserializes it with XmlSerializer into
' one of the nested entry classes. The public methods merge the private results into lists or
' dictionaries. If no XML was found, the navigator stays Nothing and every getter returns 0,
' Nothing or an empty collection.
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization

#Region " Class: PrinterStatus "

''' <summary>
''' All XPath expressions, wrapper fragments, URL parts and dictionary keys come from StringTable by
''' numeric index, so the record shapes and key names are set there, not in this class.
''' </summary>
Public Class PrinterStatus
    Inherits StatusBase

    ''' <summary>
    ''' Created once in the constructor with the caller's timeout and used only by ExtractXml.
    ''' </summary>
    Private _pageFetcher As PageFetcher
    Private Const _root As String = "xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"""

    ' Source XML document
    Private _doc As XPathDocument = Nothing
    ''' <summary>
    ''' Stays Nothing when no XML block was extracted; each getter tests it before querying, which
    ''' is what makes an unreachable device yield empty results instead of exceptions.
    ''' </summary>
    Private _nav As XPathNavigator = Nothing
    ''' <summary>
    ''' Shared by every getter and overwritten by each Select call, so a method that calls another
    ''' getter must do so before running its own Select.
    ''' </summary>
    Private _iter As XPathNodeIterator = Nothing

#Region " Constructor "
    ''' <summary>
    ''' Constructs an instance of the parser and loads the XML document from the device
    ''' </summary>
    ''' <param name="host">Address of the device</param>
    ''' <param name="timeout">Value passed on to the page fetcher</param>
    Public Sub New(ByVal host As String, ByVal timeout As Integer)
        Dim xmlStrings As String()
        Dim responseXml As String
        ' The fetcher must exist before ExtractXml runs, because ExtractXml uses it to download
        ' each URL.
        _pageFetcher = New PageFetcher(timeout)

        ' Builds two candidate URLs from the same StringTable prefix, the host and two different
        ' suffixes; ExtractXml tries them in this order.
        xmlStrings = New String() {StringTable.GetString(8596) & host & StringTable.GetString(8611), _
                                   StringTable.GetString(8596) & host & StringTable.GetString(8650)}

        ' The result is Nothing when neither page contained a match, or a blank string when the
        ' match held only whitespace.
        responseXml = ExtractXml(xmlStrings, timeout)

        ' Blank or empty text is not parsed, which leaves _doc and _nav as Nothing rather than
        ' throwing on an empty XPathDocument.
        If Not String.IsNullOrEmpty(responseXml) AndAlso responseXml.Trim() <> "" Then
            _doc = New XPathDocument(New IO.StringReader(responseXml))
            _nav = _doc.CreateNavigator
        End If
    End Sub
#End Region

#Region " Private methods "
    ''' <summary>
    ''' Get the device page count
    ''' </summary>
    Private Function GetPageCount() As Integer
        ' Starting from an empty string means no matching node leads to a failed TryParse and a
        ' count of 0.
        Dim value As String = ""
        Dim pageCount As Integer

        If Not _nav Is Nothing Then
            _iter = _nav.Select(StringTable.GetString(4696))

            ' Each pass overwrites value, so when several nodes match, the last one's text is the
            ' one parsed.
            While _iter.MoveNext
                value = _iter.Current.Value
            End While

            ' TryParse already sets pageCount to 0 on failure; the explicit assignment keeps that
            ' result clear for a non-numeric value.
            If Not Integer.TryParse(value, pageCount) Then
                pageCount = 0
            End If
        End If

        Return pageCount
    End Function

    ''' <summary>
    ''' Get the toner/ink cartridge levels
    ''' </summary>
    Private Function GetCartridgeLevels() As List(Of ProgressTracker)
        ' Returned empty, not Nothing, when there is no document or no cartridge nodes, so callers
        ' can append to it directly.
        Dim retval As New List(Of ProgressTracker)
        Dim ser As XmlSerializer, reader As XmlReader

        If Not _nav Is Nothing Then
            _iter = _nav.Select(StringTable.GetString(4856))

            While _iter.MoveNext
                ' A new serializer and reader are built for each node, so each cartridge is
                ' deserialized on its own.
                ser = New XmlSerializer(GetType(Cartridge))
                ' CheckCharacters = False lets the reader accept characters that XML 1.0 would
                ' otherwise reject.
                reader = XmlReader.Create( _
                    New IO.StringReader( _
                        StringTable.GetString(4961) & _
                        _iter.Current.InnerXml & _
                        StringTable.GetString(5183)), _
                    New XmlReaderSettings() With {.CheckCharacters = False})

                ' XmlSerializer maps child elements to fields by name; an element that is absent
                ' leaves its field as Nothing.
                Dim cart As Cartridge = _
                    DirectCast(ser.Deserialize(reader), Cartridge)

                Dim percentLevel As Integer
                ' A missing or non-numeric percentage becomes 0; the Boolean result is ignored on
                ' purpose.
                Integer.TryParse( _
                    cart.Percent_Level, _
                    percentLevel)
                Dim maximumCapacity As Integer
                Integer.TryParse( _
                    cart.Max_Capacity, _
                    maximumCapacity)
                ' The current amount is derived from the percentage using floating division, then
                ' CInt rounds it. For example, 40 percent of a capacity of 500 gives 200, and 33
                ' percent of 10 gives 3.3, which rounds to 3. A capacity of 0 always gives 0. The
                ' label is the colour upper-cased.
                retval.Add(New ProgressTracker(cart.Color_ID.ToUpper, CInt(percentLevel / 100 * maximumCapacity), maximumCapacity))
            End While
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Get the printheads status
    ''' </summary>
    Private Function GetPrintheadsStatus() As List(Of ProgressTracker)
        ' Printheads report only a status string, so these trackers use the label-and-status
        ' constructor rather than an amount and a capacity.
        Dim retval As New List(Of ProgressTracker)
        Dim ser As XmlSerializer, reader As XmlReader

        If Not _nav Is Nothing Then
            _iter = _nav.Select(StringTable.GetString(5208))

            While _iter.MoveNext
                ser = New XmlSerializer(GetType(Printhead))
                reader = XmlReader.Create( _
                    New IO.StringReader( _
                        StringTable.GetString(5313) & _
                        _iter.Current.InnerXml & _
                        StringTable.GetString(5535)), _
                    New XmlReaderSettings() With {.CheckCharacters = False})

                Dim ph As Printhead = _
                    DirectCast(ser.Deserialize(reader), Printhead)

                ' The StringTable suffix on the upper-cased colour is the same suffix
                ' GetPrintheadReplacement and GetPrinterSummary append, which keeps printhead
                ' labels consistent across the results.
                retval.Add(New ProgressTracker(ph.Color_ID.ToUpper() & StringTable.GetString(5560), ph.Status))
            End While
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Get the cartridge replacement counts
    ''' </summary>
    Private Function GetCartridgeReplacement() As Dictionary(Of String, String)
        ' Keys are colour IDs as given in the XML, not upper-cased, and values are integers
        ' written back as strings.
        Dim retval As New Dictionary(Of String, String)
        Dim replacement As CartridgeReplacement
        Dim replacementCount As Integer
        Dim ser As XmlSerializer, reader As XmlReader

        If Not _nav Is Nothing Then
            _iter = _nav.Select(StringTable.GetString(5581))
            While _iter.MoveNext
                ser = New XmlSerializer(GetType(CartridgeReplacement))
                reader = XmlReader.Create(New IO.StringReader(StringTable.GetString(5680) & _
                                                              _iter.Current.InnerXml & _
                                                              StringTable.GetString(5924)), _
                                          New XmlReaderSettings() With {.CheckCharacters = False})

                replacement = _
                    DirectCast(ser.Deserialize(reader), CartridgeReplacement)

                ' An unparsable count leaves replacementCount as 0, so that entry records "0".
                Integer.TryParse( _
                    replacement.Total_Cartridges_Used, _
                    replacementCount)

                ' Dictionary.Add throws on a repeated key, so each replacement node must carry a
                ' distinct colour ID.
                retval.Add( _
                    replacement.Color_ID, CStr(replacementCount))
            End While
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Get the printhead replacement counts
    ''' </summary>
    Private Function GetPrintheadReplacement() As Dictionary(Of String, String)
        ' Keys are the colour ID plus the printhead suffix, so GetAllReplacements can merge them
        ' with the cartridge keys.
        Dim retval As New Dictionary(Of String, String)
        Dim phReplacement As PrintheadReplacement
        Dim phReplacementCount As Integer
        Dim ser As XmlSerializer, reader As XmlReader

        If Not _nav Is Nothing Then
            _iter = _nav.Select(StringTable.GetString(5971))

            While _iter.MoveNext
                ser = New XmlSerializer(GetType(PrintheadReplacement))
                reader = XmlReader.Create(New IO.StringReader(StringTable.GetString(6070) & _
                                                              _iter.Current.InnerXml & _
                                                              StringTable.GetString(6314)), _
                                          New XmlReaderSettings() With {.CheckCharacters = False})
                phReplacement = _
                    DirectCast(ser.Deserialize(reader), PrintheadReplacement)

                Integer.TryParse( _
                    phReplacement.Total_Printheads_Used, _
                    phReplacementCount)
                ' The colour is not upper-cased here, unlike in GetPrintheadsStatus, so the key
                ' keeps the XML's own casing.
                retval.Add( _
                    phReplacement.Color_ID & StringTable.GetString(5560), _
                    CStr(phReplacementCount))
            End While
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Every counter key is the entry's label with a StringTable prefix in front; the value is the
    ''' parsed count as a string, or "0" when it is not numeric.
    ''' </summary>
    Private Function GetCounters() As Dictionary(Of String, String)
        Dim retval As New Dictionary(Of String, String)
        Dim ser As XmlSerializer, reader As XmlReader

        If Not _nav Is Nothing Then
            ' Uses the same wrapper fragments as GetTotalCounter, since both deserialize into
            ' CounterEntry.
            _iter = _nav.Select(StringTable.GetString(6361))

            While _iter.MoveNext
                ser = New XmlSerializer(GetType(CounterEntry))
                reader = XmlReader.Create( _
                    New IO.StringReader( _
                        StringTable.GetString(6438) & _
                        _iter.Current.InnerXml & _
                        StringTable.GetString(6656)), _
                    New XmlReaderSettings() With {.CheckCharacters = False})

                Dim entry As CounterEntry = _
                    DirectCast(ser.Deserialize(reader), CounterEntry)

                Dim count As Integer
                Integer.TryParse(entry.Count, count)
                ' The label comes straight from the XML, so two counter entries with the same
                ' label would collide on Add.
                retval.Add(StringTable.GetString(6677) & entry.Label, CStr(count))
            End While
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Every matched node is added under the same fixed key, so this works only when the query
    ''' matches at most one node.
    ''' </summary>
    Private Function GetTotalCounter() As Dictionary(Of String, String)
        Dim retval As New Dictionary(Of String, String)
        Dim ser As XmlSerializer, reader As XmlReader

        If Not _nav Is Nothing Then
            _iter = _nav.Select(StringTable.GetString(6686))

            While _iter.MoveNext
                ser = New XmlSerializer(GetType(CounterEntry))
                reader = XmlReader.Create( _
                    New IO.StringReader( _
                        StringTable.GetString(6438) & _
                        _iter.Current.InnerXml & _
                        StringTable.GetString(6656)), _
                    New XmlReaderSettings() With {.CheckCharacters = False})

                Dim count As Integer
                ' Only the parsed count is used here; the entry's label is ignored.
                Integer.TryParse(DirectCast(ser.Deserialize(reader), CounterEntry).Count, count)
                retval.Add(StringTable.GetString(6775), CStr(count))
            End While
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Keys are the entry's category upper-cased, so categories that differ only in case would
    ''' collide.
    ''' </summary>
    Private Function GetCategoryCounters() As Dictionary(Of String, String)
        Dim retval As New Dictionary(Of String, String)
        Dim ser As XmlSerializer, reader As XmlReader

        If Not _nav Is Nothing Then
            _iter = _nav.Select(StringTable.GetString(6788))

            While _iter.MoveNext
                ser = New XmlSerializer(GetType(CategoryCounterEntry))
                reader = XmlReader.Create( _
                    New IO.StringReader( _
                        StringTable.GetString(6889) & _
                        _iter.Current.InnerXml & _
                        StringTable.GetString(7115)), _
                    New XmlReaderSettings() With {.CheckCharacters = False})

                Dim entry As CategoryCounterEntry = _
                    DirectCast(ser.Deserialize(reader), CategoryCounterEntry)

                Dim count As Integer
                Integer.TryParse(entry.Count, count)
                ' The Label field is deserialized but not used; only the category and count reach
                ' the result.
                retval.Add(entry.Category.ToUpper(), CStr(count))
            End While
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Returns colour-to-count pairs keyed by the upper-cased colour. GetPrinterSummary appends the
    ''' printhead suffix to these keys, so they stay apart from the toner pulls.
    ''' </summary>
    Private Function GetPrintheadPulls() As Dictionary(Of String, String)
        Dim dicColorPulls As New Dictionary(Of String, String)
        Dim ser As XmlSerializer, reader As XmlReader

        If Not _nav Is Nothing Then
            _iter = _nav.Select(StringTable.GetString(7144))

            While _iter.MoveNext
                ser = New XmlSerializer(GetType(ColorCounterEntry))
                reader = XmlReader.Create( _
                    New IO.StringReader( _
                        StringTable.GetString(7259) & _
                        _iter.Current.InnerXml & _
                        StringTable.GetString(7483)), _
                    New XmlReaderSettings() With {.CheckCharacters = False})

                Dim entry As ColorCounterEntry = _
                    DirectCast(ser.Deserialize(reader), ColorCounterEntry)

                Dim pullsCount As Integer
                Integer.TryParse(entry.Count, pullsCount)
                ' Upper-casing the colour makes the key match the upper-cased colour labels used
                ' by the supply trackers.
                dicColorPulls.Add(entry.Color.ToUpper(), CStr(pullsCount))
            End While
        End If

        Return dicColorPulls
    End Function

    ''' <summary>
    ''' Has the same shape as GetPrintheadPulls but uses a different XPath query; GetPrinterSummary
    ''' adds these keys unchanged.
    ''' </summary>
    Private Function GetTonerPulls() As Dictionary(Of String, String)
        Dim dicColorPulls As New Dictionary(Of String, String)
        Dim ser As XmlSerializer, reader As XmlReader

        If Not _nav Is Nothing Then
            _iter = _nav.Select(StringTable.GetString(7510))

            While _iter.MoveNext
                ser = New XmlSerializer(GetType(ColorCounterEntry))
                reader = XmlReader.Create( _
                    New IO.StringReader( _
                        StringTable.GetString(7259) & _
                        _iter.Current.InnerXml & _
                        StringTable.GetString(7483)), _
                    New XmlReaderSettings() With {.CheckCharacters = False})

                Dim entry As ColorCounterEntry = _
                    DirectCast(ser.Deserialize(reader), ColorCounterEntry)

                Dim pullsCount As Integer
                Integer.TryParse(entry.Count, pullsCount)
                dicColorPulls.Add(entry.Color.ToUpper(), CStr(pullsCount))
            End While
        End If

        Return dicColorPulls
    End Function

    ''' <summary>
    ''' Downloads each page in turn and returns the first XML block found
    ''' </summary>
    Private Function ExtractXml(ByVal xmlStrings As String(), ByVal timeout As Integer) As String
        ' Nothing is returned when no page yields a match, which the constructor treats as no
        ' document.
        Dim retval As String = Nothing
        Dim response As String = ""

        ' A download is made for each URL until one gives a non-blank match, so the second page is
        ' fetched only when the first fails.
        For Each url As String In xmlStrings
            response = _pageFetcher.DownloadText(url)
            ' IgnoreCase and Singleline let the pattern match across line breaks and in any letter
            ' case; only the first match is kept.
            Dim pattern As New Regex(StringTable.GetString(8549), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim matches As MatchCollection = pattern.Matches(response)
            If matches.Count >= 1 Then
                retval = matches(0).Value
            End If

            ' A match of only whitespace does not stop the loop, so the next URL is still tried.
            If Not String.IsNullOrEmpty(retval) AndAlso retval.Trim() <> "" Then
                Exit For
            End If
        Next

        ' When the loop ends without Exit For, this is whatever the last page produced: Nothing,
        ' or a blank match.
        Return retval
    End Function
#End Region

#Region " Public methods "
    ''' <summary>
    ''' When several nodes match, the last one's text wins; the result is Nothing when there is no
    ''' document or no node matches.
    ''' </summary>
    Public Function GetDeviceModel() As String
        Dim model As String = Nothing
        If Not _nav Is Nothing Then
            _iter = _nav.Select(StringTable.GetString(7607))
            While _iter.MoveNext
                model = _iter.Current.Value
            End While
        End If
        Return model
    End Function

    ''' <summary>
    ''' Works the same way as GetDeviceModel, but with a different query.
    ''' </summary>
    Public Function GetDeviceSerial() As String
        Dim serial As String = Nothing
        If Not _nav Is Nothing Then
            _iter = _nav.Select(StringTable.GetString(7737))
            While _iter.MoveNext
                serial = _iter.Current.Value
            End While
        End If
        Return serial
    End Function

    ''' <summary>
    ''' Get the error code of the event logged at the current page count, if any
    ''' </summary>
    ''' <returns>The error code, or Nothing if none found</returns>
    Public Function GetErrorCode() As String
        ' Stays Nothing when no event's page count equals the current page count.
        Dim location As String = Nothing
        If Not _nav Is Nothing Then
            ' This must run before the Select below, because GetPageCount replaces the shared
            ' _iter.
            Dim pageCount As Integer = GetPageCount()
            _iter = _nav.Select(StringTable.GetString(7875))
            While _iter.MoveNext
                Dim ed As [Event]
                Dim ser As XmlSerializer
                Dim reader As XmlReader

                ser = New XmlSerializer(GetType([Event]))
                reader = XmlReader.Create( _
                    New IO.StringReader( _
                        StringTable.GetString(7968) & _
                        _iter.Current.InnerXml & _
                        StringTable.GetString(8182)), _
                    New XmlReaderSettings() With {.CheckCharacters = False})

                ' Each event node is deserialized into an Event record through its own wrapper
                ' fragments.
                ed = _
                    DirectCast(ser.Deserialize(reader), [Event])

                Dim currPageCount As Integer
                ' An event without a numeric page count is treated as page 0, so it matches only
                ' when the current page count is also 0.
                If Not Integer.TryParse(ed.Page_Count, currPageCount) Then
                    currPageCount = 0
                End If

                ' Later matches overwrite earlier ones, so with several events at the same page
                ' count the last one in document order is returned.
                If pageCount = currPageCount Then
                    location = ed.Error_Code
                End If
            End While
        End If
        Return location
    End Function

    ''' <summary>
    ''' Returns the fields of the event logged at the current page count, under six StringTable
    ''' keys, or an empty dictionary when no event matches.
    ''' </summary>
    Public ReadOnly Property Errors() As Dictionary(Of String, String)
        Get
            Dim retval As New Dictionary(Of String, String)
            Dim ed As [Event]
            Dim ser As XmlSerializer
            Dim reader As XmlReader

            If Not _nav Is Nothing Then
                ' As in GetErrorCode, the page count is read before the event query because both
                ' use _iter.
                Dim pageCount As Integer = GetPageCount()
                _iter = _nav.Select(StringTable.GetString(7875))
                While _iter.MoveNext
                    ser = New XmlSerializer(GetType([Event]))
                    reader = XmlReader.Create( _
                        New IO.StringReader( _
                            StringTable.GetString(7968) & _
                            _iter.Current.InnerXml & _
                            StringTable.GetString(8182)), _
                        New XmlReaderSettings() With {.CheckCharacters = False})

                    ed = _
                        DirectCast(ser.Deserialize(reader), [Event])

                    Dim currPageCount As Integer
                    If Not Integer.TryParse(ed.Page_Count, currPageCount) Then
                        currPageCount = 0
                    End If

                    ' Assigning through the indexer instead of Add lets a later matching event
                    ' overwrite an earlier one without an exception, so the last match in document
                    ' order wins.
                    If pageCount = currPageCount Then
                        retval(StringTable.GetString(8199)) = ed.Number
                        retval(StringTable.GetString(8212)) = ed.Error_Code
                        retval(StringTable.GetString(8233)) = ed.Page_Count
                        retval(StringTable.GetString(8254)) = ed.Error_ID
                        retval(StringTable.GetString(8271)) = ed.Time_Stamp
                        retval(StringTable.GetString(8292)) = ed.Detail
                    End If
                End While
            End If

            Return retval
        End Get
    End Property

    ''' <summary>
    ''' Get the cartridge levels and printhead states
    ''' </summary>
    Public Function GetAllSupplyLevels() As List(Of ProgressTracker)
        ' The cartridge list is reused as the result, and the printhead entries are added after
        ' all cartridges.
        Dim retval As List(Of ProgressTracker) = GetCartridgeLevels()

        ' Printhead trackers come after the cartridge trackers, so callers can rely on cartridges
        ' appearing first.
        For Each item As ProgressTracker In GetPrintheadsStatus()
            retval.Add( _
                item)
        Next

        Return retval
    End Function

    ''' <summary>
    ''' Get the cartridge and printhead replacement counts
    ''' </summary>
    Public Function GetAllReplacements() As Dictionary(Of String, String)
        ' The cartridge dictionary is the one returned. Printhead keys carry a suffix, which keeps
        ' them apart from the plain colour keys when merged.
        Dim retval As Dictionary(Of String, String) = GetCartridgeReplacement()

        ' A printhead key equal to a cartridge key would make Add throw.
        For Each kvp As KeyValuePair(Of String, String) In GetPrintheadReplacement()
            retval.Add(kvp.Key, kvp.Value)
        Next

        Return retval
    End Function

    ''' <summary>
    ''' Get the page count and the page counters
    ''' </summary>
    Public Function GetPrinterSummary() As Dictionary(Of String, String)
        ' Builds a single dictionary in a fixed order: page count, counters, total, categories,
        ' printhead pulls, toner pulls, and then derived totals.
        Dim retval As New Dictionary(Of String, String)
        Dim simplexTotal As Integer = 0
        Dim duplexTotal As Integer = 0
        Dim movedCount As Integer = 0
        Dim otherCount As Integer = 0

        ' GetPageCount is called here and again at the end; both calls read the same loaded
        ' document.
        retval.Add(StringTable.GetString(169), CStr(GetPageCount()))

        For Each kvp As KeyValuePair(Of String, String) In GetCounters()
            retval.Add( _
                kvp.Key, _
                kvp.Value)
        Next

        For Each kvp As KeyValuePair(Of String, String) In GetTotalCounter()
            retval.Add( _
                kvp.Key, _
                kvp.Value)
        Next

        For Each kvp As KeyValuePair(Of String, String) In GetCategoryCounters()
            retval.Add( _
                kvp.Key, _
                kvp.Value)
        Next

        ' The printhead suffix is added so these colour keys differ from the toner-pull keys
        ' merged next.
        For Each kvp As KeyValuePair(Of String, String) In GetPrintheadPulls()
            retval.Add( _
                kvp.Key & StringTable.GetString(5560), _
                kvp.Value)
        Next

        ' Toner-pull keys are the upper-cased colours with no suffix added.
        For Each kvp As KeyValuePair(Of String, String) In GetTonerPulls()
            retval.Add( _
                kvp.Key, _
                kvp.Value)
        Next

        ' The simplex total is added only when at least one of its two source keys exists; a
        ' missing or non-numeric part counts as 0.
        If retval.ContainsKey(StringTable.GetString(8305)) OrElse retval.ContainsKey(StringTable.GetString(8342)) Then
            Dim first As Integer
            ' The ContainsKey check comes first so the indexer is never used on a missing key.
            If Not retval.ContainsKey(StringTable.GetString(8305)) OrElse Not Integer.TryParse(retval(StringTable.GetString(8305)), first) Then
                first = 0
            End If

            Dim second As Integer
            If Not retval.ContainsKey(StringTable.GetString(8342)) OrElse Not Integer.TryParse(retval(StringTable.GetString(8342)), second) Then
                second = 0
            End If

            ' For example, parts of 600 and 40 give a simplex total of 640; with only the first
            ' key present, the total is 600.
            simplexTotal = first + second
            retval.Add(StringTable.GetString(8371), CStr(simplexTotal))
        End If

        ' The duplex total follows the same rule as the simplex total, using a different pair of
        ' source keys.
        If retval.ContainsKey(StringTable.GetString(8394)) OrElse retval.ContainsKey(StringTable.GetString(8429)) Then
            Dim first As Integer
            If Not retval.ContainsKey(StringTable.GetString(8394)) OrElse Not Integer.TryParse(retval(StringTable.GetString(8394)), first) Then
                first = 0
            End If

            Dim second As Integer
            If Not retval.ContainsKey(StringTable.GetString(8429)) OrElse Not Integer.TryParse(retval(StringTable.GetString(8429)), second) Then
                second = 0
            End If

            duplexTotal = first + second
            retval.Add(StringTable.GetString(8456), CStr(duplexTotal))
        End If

        ' The value is moved to a new key and the old key is removed, so the summary shows it only
        ' under the new name.
        If retval.ContainsKey(StringTable.GetString(8477)) Then
            retval.Add(StringTable.GetString(8494), retval(StringTable.GetString(8477)))
            Dim removed As Boolean = retval.Remove(StringTable.GetString(8477))
            ' The moved value is converted with CInt; it was already stored as a parsed integer
            ' string by one of the counter getters.
            movedCount = CInt(retval(StringTable.GetString(8494)))
        End If

        ' This value is subtracted from the remainder but left in the dictionary under its own
        ' key.
        If Not retval.ContainsKey(StringTable.GetString(8509)) OrElse Not Integer.TryParse(retval(StringTable.GetString(8509)), otherCount) Then
            otherCount = 0
        End If

        ' The remainder is the page count minus every subtotal already counted. For example, 1000
        ' pages minus 640 simplex, 300 duplex, 30 moved and 20 other gives 10. Overlapping
        ' subtotals can make the result negative.
        retval.Add(StringTable.GetString(8528), CStr(GetPageCount() - simplexTotal - duplexTotal - movedCount - otherCount))

        Return retval
    End Function
#End Region

#Region " Serializable classes "
    ''' <summary>
    ''' The field names must match the child element names inside each wrapped event, because
    ''' XmlSerializer binds elements to public fields by name.
    ''' </summary>
    <Serializable()> _
    Public Class [Event]
        Public Number As String
        Public Error_Code As String
        Public Page_Count As String
        Public Error_ID As String
        Public Time_Stamp As String
        Public Detail As String
    End Class

    <Serializable()> _
    Public Class Cartridge
        ''' <summary>
        ''' The XmlElement attribute binds the upper-case ID element to this field; the other fields
        ''' bind by their own names.
        ''' </summary>
        <XmlElement("ID")> _
        Public Id As String
        Public Color_ID As String
        Public Product_Number As String
        Public [Status] As String
        Public Supply_Units As String
        Public Max_Capacity As String
        Public Percent_Level As String
    End Class

    <Serializable()> _
    Public Class Printhead
        <XmlElement("ID")> _
        Public Id As String
        Public Color_ID As String
        Public Product_Number As String
        Public [Status] As String
    End Class

    <Serializable()> _
    Public Class CartridgeReplacement
        <XmlElement("ID")> _
        Public Id As String
        Public Color_ID As String
        Public Supply_Units As String
        Public Total_Usage As String
        Public Total_Cartridges_Used As String
    End Class

    <Serializable()> _
    Public Class PrintheadReplacement
        <XmlElement("ID")> _
        Public Id As String
        Public Color_ID As String
        Public Supply_Units As String
        Public Total_Usage As String
        Public Total_Printheads_Used As String
    End Class

    ''' <summary>
    ''' Used by both GetCounters and GetTotalCounter; all values stay strings and are parsed by the
    ''' callers.
    ''' </summary>
    Public Class CounterEntry
        Public Label As String
        Public Count As String
    End Class

    Public Class CategoryCounterEntry
        Public Label As String
        Public Category As String
        Public Count As String
    End Class

    ''' <summary>
    ''' Shared by the printhead-pull and toner-pull getters, which differ only in their XPath query.
    ''' </summary>
    Public Class ColorCounterEntry
        Public Label As String
        Public Color As String
        Public Count As String
    End Class
#End Region
End Class
#End Region
