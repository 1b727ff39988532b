''' <summary>
''' Collects printer data from a device through a ValueResolver and turns it into keyed results.
''' EntryMerger queries one table and merges its rows into a caller-owned EntryDictionary.
''' CountSummary and ValueReader read groups of values through RecordParser.ReadGroups and keep each
''' successful value. DirectoryListing walks one subtree and turns packed numbers into text paired
''' with a sequence number. KeywordMatcher is a standalone substring test. Each reader does all of
''' its querying in its constructor, so callers read Entries, Items or Status only after
''' construction.
''' </summary>
Public Class EntryMerger

    Public Shared Sub MergeFilteredEntries(ByRef target As EntryDictionary(Of String, ProgressTracker), ByVal address As String,
                                           ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)

        Dim foundEntries As New EntryDictionary(Of String, ProgressTracker)

        ' These flags record which of the three keyword strings occur, case-insensitively,
        ' anywhere in the freshly queried keys.
        Dim hasHp As Boolean = False
        Dim hasXerox As Boolean = False
        Dim hasJalrovik As Boolean = False
        ' The queried rows are copied into foundEntries first, so target is not touched until
        ' every row has been seen.
        For Each entry As KeyValuePair(Of String, ProgressTracker) In New PageCache(resolver.QueryTable(address, "1.3.6.1.2.1.2.2.1.2", community, port, True, False, False, False, ValueKinds.[Enum].None)).Entries
            foundEntries.AddPair(entry)
            If entry.Key.ToUpper().Contains("HP") Then
                hasHp = True
            End If
            If entry.Key.ToUpper().Contains("XEROX") Then
                hasXerox = True
            End If
            If entry.Key.ToUpper().Contains("JALROVIK") Then
                hasJalrovik = True
            End If
        Next

        ' If any keyword is found, every target key containing any of the three keywords is
        ' dropped, not only keys for the keyword that matched. Stale rows of that family then
        ' cannot survive next to the new ones.
        If hasHp OrElse hasXerox OrElse hasJalrovik Then
            ' Removal loops over the list returned by GetKeys rather than over target itself.
            Dim keys As List(Of String) = New StringMap(Of String, ProgressTracker)(target).GetKeys()
            For Each key As String In keys

                If key.ToUpper().Contains("HP") OrElse key.ToUpper().Contains("XEROX") OrElse key.ToUpper().Contains("JALROVIK") Then
                    target.Remove(key)
                End If

            Next
        End If

        ' Check if foundEntries is initialized
        If foundEntries IsNot Nothing Then
            ' Merging overwrites by key. A queried row replaces the existing value for the same
            ' key, and any other row is appended, so keys in target that were not removed above
            ' stay as they were.
            If foundEntries.Count > 0 Then
                ' Iterate over foundEntries
                For Each entry As KeyValuePair(Of String, ProgressTracker) In foundEntries
                    ' Check if key 'entry.Key' exists in target
                    If target.ContainsKey(entry.Key) Then
                        ' Replace the value in target
                        target(entry.Key) = entry.Value
                    Else
                        ' Add the key and value to target
                        target.AddPair(entry)
                    End If
                Next
            End If
        End If

    End Sub

End Class

''' <summary>
''' Reads seven values per group and records the successful ones, then adds grand totals when the
''' read reported itself complete.
''' </summary>
Public Class CountSummary
    Inherits RecordParser
    Public Entries As Dictionary(Of String, CacheEntry)
    Public Sub New(ByVal address As String,
                   ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)
        ' Keys are compared case-insensitively, so two group keys differing only in case collide,
        ' and Dictionary.Add throws on such a duplicate.
        Entries = New Dictionary(Of String, CacheEntry)(StringComparer.CurrentCultureIgnoreCase)
        Dim oids As String() = New String() {"1.3.6.1.2.1.43.10.2.1.9", "1.3.6.1.2.1.43.10.2.1.4", "1.3.6.1.2.1.43.7.1.1.1.1",
                                               "1.3.6.1.2.1.43.7.1.1.1.0", "1.3.6.1.2.1.43.9.2.1.1", "1.3.6.1.2.1.43.8.2.1.14",
                                               "1.3.6.1.2.1.2.2.1.14"}
        ' Each group's list is indexed positionally below, so its order follows this oids array.
        Dim result As RecordParser.GroupResult = ReadGroups(address, community, port, "default", oids)
        If result IsNot Nothing Then
            If result.Values.Count > 0 Then
                Dim totalPrinted As Integer = 0
                Dim totalScanned As Integer = 0
                For Each group As KeyValuePair(Of String, List(Of String)) In result.Values
                    If group.Key IsNot Nothing Then
                        Dim value0 As CacheEntry = CacheEntry.Parse(group.Value(0), True)
                        Dim value1 As CacheEntry = CacheEntry.Parse(group.Value(1), True)
                        Dim value2 As CacheEntry = CacheEntry.Parse(group.Value(2), True)
                        Dim value3 As CacheEntry = CacheEntry.Parse(group.Value(3), True)
                        Dim value4 As CacheEntry = CacheEntry.Parse(group.Value(4), True)
                        Dim value5 As CacheEntry = CacheEntry.Parse(group.Value(5), True)
                        Dim value6 As CacheEntry = CacheEntry.Parse(group.Value(6), True)
                        ' Only values whose Kind is Success are summed. A failed read adds
                        ' nothing, so a total can be low rather than wrong-typed.
                        If value1.Kind = ValueKinds.[Enum].Success Then
                            totalPrinted += value1.Amount
                        End If
                        If value2.Kind = ValueKinds.[Enum].Success Then
                            totalScanned += value2.Amount
                        End If
                        If value1.Kind = ValueKinds.[Enum].Success Then
                            Entries.Add(group.Key, value1)
                        End If
                        If value2.Kind = ValueKinds.[Enum].Success Then
                            ' Each successful value gets its own key built from the group key plus
                            ' a fixed suffix. Indexes 2 to 5 map to Tray 1 to Tray 4.
                            Entries.Add(group.Key & " (Tray 1)", value2)
                        End If
                        If value3.Kind = ValueKinds.[Enum].Success Then
                            Entries.Add(group.Key & " (Tray 2)", value3)
                        End If
                        If value4.Kind = ValueKinds.[Enum].Success Then
                            Entries.Add(group.Key & " (Tray 3)", value4)
                        End If
                        If value5.Kind = ValueKinds.[Enum].Success Then
                            Entries.Add(group.Key & " (Tray 4)", value5)
                        End If
                    End If
                Next

                ' Totals are parsed back through CacheEntry.Parse from their decimal text. For
                ' example, 500 printed and 120 scanned give a Total Copies of 380.
                If result.Complete Then
                    Entries.Add("Total Print Sheets", CacheEntry.Parse(CStr(totalPrinted), True))
                    Entries.Add("Total Scanned", CacheEntry.Parse(CStr(totalScanned), True))
                    Entries.Add("Total Copies", CacheEntry.Parse(CStr(totalPrinted - totalScanned), True))
                End If
            End If


        End If
    End Sub
End Class

''' <summary>
''' Builds Entries by turning the first value of each group returned by ReadGroups into a CacheEntry
''' through CacheEntry.FromText.
''' </summary>
Public Class ValueReader
    Inherits RecordParser
    Public Entries As Dictionary(Of String, CacheEntry)
    Public Sub New(ByVal address As String,
                   ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)
        Entries = New Dictionary(Of String, CacheEntry)(StringComparer.CurrentCultureIgnoreCase)
        ' Entries.Add throws if two groups share a key under the case-insensitive comparer.
        For Each group As KeyValuePair(Of String, List(Of String)) In ReadGroups(address, community, port, "1.3.6.1.2.1.2.2.1.14", New String() {"1.3.6.1.2.1.43.5.1.1.17"}).Values
            Dim text As String = group.Value(0)
            Entries.Add(group.Key, CacheEntry.FromText(text))
        Next

    End Sub
End Class

Public Class KeywordMatcher

    ''' <summary>
    ''' Upper-cases the text and tests for any of nine keyword substrings. Matching is by substring,
    ''' so "LOKIT" matches through "OKI". A Nothing argument throws at ToUpper.
    ''' </summary>
    Public Shared Function MatchesKnownKeyword(ByVal text As String) As Boolean
        text = text.ToUpper()
        If text.Contains("HP") OrElse text.Contains("XEROX") OrElse text.Contains("RICOH") OrElse
            text.Contains("JALROVIK") OrElse text.Contains("MINOLTA") OrElse text.Contains("LEXMARK") OrElse
            text.Contains("KONICA") OrElse text.Contains("OKI") OrElse text.Contains("TOSHIBA") Then
            Return True
        End If
        Return False
    End Function

End Class

Public Class DirectoryListing

    ''' <summary>
    ''' Holds one decoded value together with its optional sequence number.
    ''' </summary>
    Public Class ListingItem
        Public ReadOnly Value As String
        ''' <summary>
        ''' This is Nothing when the walk returned no sibling key to supply a sequence.
        ''' </summary>
        Public ReadOnly Sequence As Integer?
        Public Sub New(ByVal itemValue As String, ByVal itemSequence As Integer?)
            Me.Value = itemValue
            Me.Sequence = itemSequence
        End Sub
    End Class


    ''' <summary>
    ''' Status starts as Success and is lowered to Incomplete when the walk returns nothing or any
    ''' walked value is Nothing.
    ''' </summary>
    Public ReadOnly Status As ValueKinds.[Enum]
    Public ReadOnly Items As List(Of DirectoryListing.ListingItem)

    Public Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)
        Me.Status = ValueKinds.[Enum].Success
        Me.Items = New List(Of ListingItem)
        ' Up to three walks are tried, the last two starting from "" and then "0.0". A walk is
        ' retried when the previous result is Nothing, empty, or holds only the single key "".
        Dim values As Dictionary(Of String, String) = resolver.WalkValues(address, "1.3.6.1.2.1.6.19.1.7", community, port, True, False)
        If values Is Nothing OrElse values.Count = 0 OrElse values.Count = 1 AndAlso values.ContainsKey("") Then
            values = resolver.WalkValuesFrom(address, "1.3.6.1.2.1.6.19.1.7", "", community, port, True, False)
        End If
        If values Is Nothing OrElse values.Count = 0 OrElse values.Count = 1 AndAlso values.ContainsKey("") Then
            values = resolver.WalkValuesFrom(address, "1.3.6.1.2.1.6.19.1.7", "0.0", community, port, True, False)
        End If
        ' When all walks return Nothing, the constructor stops with Incomplete status and an empty
        ' Items list.
        If values Is Nothing Then
            Me.Status = ValueKinds.[Enum].Incomplete
            Return
        End If
        If values.ContainsValue(Nothing) Then
            Me.Status = ValueKinds.[Enum].Incomplete
        End If

        For Each entry As KeyValuePair(Of String, String) In values
            Dim key As String = entry.Key
            ' Only keys ending in .0 or .1 carry values. Their sequence is read from the sibling
            ' ending in .2 or .3, so "x.5.0" pairs with "x.5.2" and "x.5.1" pairs with "x.5.3".
            If key.EndsWith(".0") OrElse key.EndsWith(".1") Then
                Dim sequence As Integer? = New Integer?()
                Dim sequenceKey As String
                If key.EndsWith(".0") Then
                    sequenceKey = key.Substring(0, key.Length - 2) & ".2"
                Else
                    sequenceKey = key.Substring(0, key.Length - 2) & ".3"
                End If
                If values.ContainsKey(sequenceKey) Then
                    sequence = CInt(values.Item(sequenceKey))
                End If
                ' Values that are Nothing, empty or "0.0" are skipped. The rest are converted with
                ' CLng and formatted.
                If Not entry.Value Is Nothing AndAlso Not String.IsNullOrEmpty(entry.Value) AndAlso Not entry.Value.Trim() = "0.0" Then
                    ' Each item is inserted at index 0, so Items(0) is the last qualifying entry
                    ' in dictionary enumeration order.
                    Me.Items.Insert(0, New ListingItem(DirectoryListing.FormatValue(CLng(entry.Value)), sequence))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Looks only at Items(0). It returns that item's value when sequenceText parses as an integer
    ''' equal to its sequence, and "" otherwise, including when the sequence is Nothing, whose
    ''' ToString is "".
    ''' </summary>
    Default Public ReadOnly Property ItemValue(ByVal sequenceText As String) As String
        Get
            If Me.Items.Count > 0 AndAlso Integer.TryParse(sequenceText, New Integer()) AndAlso Integer.TryParse(Me.Items.Item(0).Sequence.ToString(), New Integer()) AndAlso Me.Items.Item(0).Sequence = CDbl(sequenceText) Then
                Return Me.Items.Item(0).Value
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Uses the same Items(0) match as ItemValue and returns the value and sequence under two fixed
    ''' keys. When nothing matches it returns an empty dictionary.
    ''' </summary>
    Public ReadOnly Property ItemValues(ByVal sequenceText As String) As Dictionary(Of String, String)
        Get
            If Me.Items.Count > 0 AndAlso Integer.TryParse(sequenceText, New Integer()) AndAlso Integer.TryParse(Me.Items.Item(0).Sequence.ToString(), New Integer()) AndAlso Me.Items.Item(0).Sequence = CDbl(sequenceText) Then
                Return New Dictionary(Of String, String) From {
                    {"1.3.6.1.2.1.1.2.0", Me.Items.Item(0).Value},
                    {"1.3.6.1.2.1.6.13.1.3.0.0.0.0.", Me.Items.Item(0).Sequence.ToString()}
                    }
            End If
            Return New Dictionary(Of String, String)()
        End Get
    End Property

    ''' <summary>
    ''' Renders the number as at least eight hex digits and reads the first four as a number to
    ''' choose a layout.
    ''' </summary>
    Private Shared Function FormatValue(ByVal rawValue As Long) As String
        Dim hexText As String = Hex(rawValue).PadLeft(8, "0"c)
        ' Each group of hex digits is converted from base 16.
        Dim yearPart As Integer = Convert.ToInt32(Left(hexText, 4), 16)
        ' The four listed values produce the number, a dot, and the next four hex digits as text.
        Select Case yearPart
            Case 68, 69, 79, 80
                Return CStr(yearPart) & "." & Mid(hexText, 5, 4)
            ' A first part of zero means the value fits in four hex digits. For example, 1234
            ' becomes "000004D2" and is returned as "1234".
            Case 0
                Return CStr(rawValue)
            Case Else
                ' Otherwise the remaining digit pairs become zero-padded fields. For example,
                ' &H07E80315 becomes "07E80315", which reads as 2024, 3 and 21 and gives
                ' "2024-03-21".
                Dim monthPart As Integer = Convert.ToInt32(Mid(hexText, 5, 2), 16)
                Dim dayPart As Integer = Convert.ToInt32(Mid(hexText, 7, 2), 16)
                Return CStr(yearPart) & "-" & monthPart.ToString().PadLeft(2, "0"c) & "-" & dayPart.ToString().PadLeft(2, "0"c)
        End Select
    End Function

End Class
