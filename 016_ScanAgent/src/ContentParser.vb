' Turns a text document of key/value entries into a map from descriptor key to a list of values.
' ParseDocument walks the entries once: nested entries are parsed recursively and merged, protocol
' entries are grouped through PrinterProtocolCatalog, indexed keys are rewritten into descriptor
' keys with ParsedData.BuildKey, and a few plain properties are renamed through
' PropertyDescriptorMap. The rewritten descriptors are then handed to ParsedData, whose
' constructors run a fixed chain of steps that consume raw indexed keys from its Data dictionary
' and add derived keys in their place. Every path appends to the same result lists, so a key
' reached by several paths collects several values.
Imports System.Text.RegularExpressions
Imports DalmeBex.DCA.Helpers

Public Class ContentParser

    ''' <summary>
    ''' Shared logger used by ParseDocument and also by the nested ParsedData class, which can reach
    ''' this private shared field.
    ''' </summary>
    Private Shared ReadOnly Log As New Logger(StringTable.GetString(12721), StringTable.GetString(411))

    ''' <summary>
    ''' Some properties do not follow the same key = value pattern as device descriptors.
    ''' This converts those properties into the descriptor pattern so that we can process everything 
    ''' uniformly later on.
    ''' </summary>
    Private Shared ReadOnly PropertyDescriptorMap As New Dictionary(Of String, String)() From { _
        {StringTable.GetString(12123), StringTable.GetString(12136)}, _
        {StringTable.GetString(12171), StringTable.GetString(12198)}, _
        {StringTable.GetString(12245), StringTable.GetString(12290)}, _
        {StringTable.GetString(12353), StringTable.GetString(1695)} _
    }

    ''' <summary>
    ''' Builds a key-to-values map from the document; a key may gather several values because every
    ''' branch appends to an existing list rather than replacing it. Entries whose key matches none
    ''' of the branches below are dropped.
    ''' </summary>
    Public Shared Function ParseDocument(ByVal document As String) As Dictionary(Of String, List(Of String))
        ' Null or empty input yields an empty dictionary, never Nothing, so callers can enumerate
        ' the result without a check.
        If String.IsNullOrEmpty(document) Then Return New Dictionary(Of String, List(Of String))

        ' These descriptors carry nested descriptor sets
        Dim nestedKeys As New List(Of String)(New String() {StringTable.GetString(3352), StringTable.GetString(12380)})
        Dim result As New Dictionary(Of String, List(Of String))()
        ' Holds descriptor-form entries until the loop ends, so ParsedData can process them all
        ' together; only the first value per descriptor key is kept.
        Dim converted As New Dictionary(Of String, String)() ' Device descriptors based on non-descriptor keys

        ' Any exception is logged and the partially built result is returned, so a failure part
        ' way through still yields the entries gathered before it.
        Try

            ' Parse out the set of <key, value> pairs that we are dealing with
            Dim entries = Config.Buffers.ParseEntries(document)

            If Not entries Is Nothing Then

                ' Loop through all of the key value pairs
                For Each entry In entries

                    Dim key = entry.Key
                    ' Appending "" turns a Nothing value into an empty string; Trim then strips
                    ' surrounding double quotes only, so a raw value of "abc" in quotes becomes
                    ' abc while spaces are kept.
                    Dim value = (entry.Value & "").Trim(""""c)

                    ' Empty values and one fixed placeholder value are skipped before any branch
                    ' can record them.
                    If value.Length = 0 OrElse value.Equals(StringTable.GetString(11768)) Then
                        Continue For
                    ElseIf nestedKeys.Contains(key) Then
                        ' The nested value is parsed as a document of its own; a failure inside it
                        ' is caught by that inner call, which hands back whatever it had parsed.
                        Dim nested As Dictionary(Of String, List(Of String)) = ParseDocument(value)
                        CollectionExtensions.Merge(Of String, List(Of String))(result, nested, False)
                    ElseIf key.StartsWith(StringTable.GetString(11988)) Then
                        ' Keys with the protocol prefix are grouped by catalog lookup; keys the
                        ' catalog does not place in a group are dropped.
                        Dim group = PrinterProtocolCatalog.FindProtocolGroup(key)
                        If String.IsNullOrEmpty(group) Then Continue For

                        ' Text matching the stored pattern is removed from the value before it is
                        ' appended under the group.
                        value = Regex.Replace(value, StringTable.GetString(12415), "")
                        If (result.ContainsKey(group)) Then
                            result(group).Add(value)
                        Else
                            result.Add(group, New List(Of String)(New String() {value}))
                        End If

                    Else
                        ' The key is tested case-insensitively for an index part; a match sends it
                        ' down the descriptor-conversion path instead of the property map.
                        Dim indexMatch As Match = Regex.Match(key, StringTable.GetString(12496), RegexOptions.IgnoreCase)
                        If indexMatch.Success Then

                            ' Need to add the index key
                            Dim suffix = indexMatch.Groups(0).Value
                            ' The whole match becomes the suffix, and only its first occurrence is
                            ' removed, case-sensitively, from the key; for instance key AB12 with
                            ' match 12 would give base key AB.
                            Dim baseKey = Replace(key, suffix, "", 1, 1, CompareMethod.Binary).Trim()
                            ' The matched suffix is passed as BuildKey's name argument and the
                            ' base key as its value, so BuildKey's name cases are tested against
                            ' the matched text.
                            Dim descriptorKey = ParsedData.BuildKey(suffix, baseKey)
                            ' BuildKey returns Nothing for names it does not know, and such
                            ' entries are dropped; for a repeated descriptor key the first value
                            ' wins.
                            If Not descriptorKey Is Nothing AndAlso Not converted.ContainsKey(descriptorKey) Then converted.Add(descriptorKey, value)

                        ElseIf PropertyDescriptorMap.ContainsKey(key) Then

                            ' If this is a non-descriptor property that is directly equivalent to a descriptor,
                            ' convert it to that descriptor
                            If result.ContainsKey(PropertyDescriptorMap(key)) Then
                                ' Mapped properties land under the same keys that BuildKey
                                ' produces for some descriptors, so both sources add to one list.
                                result(PropertyDescriptorMap(key)).Add(value)
                            Else
                                result.Add(PropertyDescriptorMap(key), New List(Of String)(New String() {value}))
                            End If
                        End If

                    End If

                Next

                ' Now process those properties which we did convert to descriptor form
                If converted.Count > 0 Then
                    ' The dictionary constructor runs its processing chain on converted itself,
                    ' consuming raw keys and adding derived ones, and then exposes the outcome
                    ' through Data.
                    Dim convertedData = New ParsedData(converted).Data
                    ' Each derived descriptor is appended the same way as the other branches, so
                    ' it joins any values already stored under that key.
                    For Each pair In convertedData
                        If result.ContainsKey(pair.Key) Then
                            result(pair.Key).Add(pair.Value)
                        Else
                            result.Add(pair.Key, New List(Of String)(New String() {pair.Value}))
                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            ' Only the message goes to the error log; the stack trace is written at debug level.
            Log.LogError(StringTable.GetString(12656), ex.Message)
            Log.LogDebug(ex.StackTrace)
        End Try

        ' On any failure this is still the dictionary built up to that point, never Nothing.
        Return result

    End Function

#Region "DeviceDescriptors"
    ''' <summary>
    ''' Holds descriptors as single-valued key/value pairs and rewrites groups of indexed raw keys
    ''' into summary keys. Both constructors fill Data, then run the same fixed chain of processing
    ''' steps.
    ''' </summary>
    Friend Class ParsedData

        ''' <summary>
        ''' Working set for every processing step: steps remove the raw keys they read and add their
        ''' derived keys, so after construction Data holds leftovers plus derived entries.
        ''' </summary>
        Property Data As Dictionary(Of String, String)

        Const DescriptorPattern As String = "^\s*([A-Za-z0-9_\-]+)\s+([^=]+)\s*=\s*([A-Za-z0-9_\s\-:;,\.""\\\/%]+)\s*$"

        ''' <summary>
        ''' Parses descriptor lines from free text; each regex match supplies a name, a second part
        ''' and a value.
        ''' </summary>
        Sub New(ByVal text As String)
            Data = New Dictionary(Of String, String)
            ' Multiline mode lets anchors in the pattern match at each line, so every descriptor
            ' line in the text yields its own match.
            Dim matches As MatchCollection = Regex.Matches(text, StringTable.GetString(19048), RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            For Each descriptor As Match In matches
                Dim key As String = BuildKey(descriptor.Groups(1).Value, descriptor.Groups(2).Value)
                ' Whitespace is trimmed before quotes so a quoted value with surrounding spaces
                ' still loses its quotes.
                Dim value As String = descriptor.Groups(3).Value.Trim.Trim(""""c)
                If Not key Is Nothing Then
                    ' The first value for a key is kept; later duplicates are only written to the
                    ' debug log.
                    Select Case True
                        Case Not Data.ContainsKey(key)
                            Data.Add(key, value)
                        Case Else
                            Log.LogDebug(String.Format(StringTable.GetString(19194), _
                                descriptor.Groups(1).Value, descriptor.Groups(2).Value, value, Data(key)))
                    End Select
                Else
                    ' Lines whose name BuildKey does not recognise are logged and left out of
                    ' Data.
                    Log.LogDebug(String.Format(StringTable.GetString(19372), _
                        descriptor.Groups(1).Value, descriptor.Groups(2).Value, value))
                End If
            Next
            ' Order matters: each step removes the keys it consumes, and JoinValues collects
            ' whatever prefixed keys the earlier steps left. Every step uses Data.Add, so a
            ' derived key already present throws ArgumentException.
            If Not Data Is Nothing AndAlso Data.Count > 0 Then
                ProcessPageCounts()
                ProcessIndexedValues()
                BuildTypedList()
                ProcessScanCounts()
                JoinValues()
                ProcessCounterTotals()
            End If
        End Sub

        ''' <summary>
        ''' Takes already-built descriptors, as ParseDocument passes them, and runs the same
        ''' processing chain.
        ''' </summary>
        Sub New(ByVal values As Dictionary(Of String, String))
            Data = New Dictionary(Of String, String)
            ' A Nothing argument leaves Data as an empty dictionary and skips processing.
            If values Is Nothing Then Return
            ' Data refers to the caller's dictionary itself, so the steps below add to and remove
            ' from that same object.
            Data = values
            If Data.Count > 0 Then
                ProcessPageCounts()
                ProcessIndexedValues()
                BuildTypedList()
                ProcessScanCounts()
                JoinValues()
                ProcessCounterTotals()
            End If
        End Sub


        ''' <summary>
        ''' True only when the trimmed, upper-cased value equals one stored constant; every other
        ''' value is False.
        ''' </summary>
        Public Shared Function IsAffirmative(ByVal value As String) As Boolean
            If value.Trim().ToUpper() = StringTable.GetString(8454) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Maps a descriptor name and value to a normalised key; cases are checked top to bottom
        ''' and the first true one wins. Unknown names return Nothing, which both constructors and
        ''' ParseDocument treat as skip.
        ''' </summary>
        Public Shared Function BuildKey(ByVal name As String, ByVal value As String) As String
            Select Case True
                Case name.Trim().ToUpper() = StringTable.GetString(15626)
                    Return StringTable.GetString(8811) & value.Trim()
                ' This fixed key is also the target of one PropertyDescriptorMap entry, and one of
                ' the values compared here is a map key there, so both paths meet under one result
                ' key.
                Case name.Trim().ToUpper() = StringTable.GetString(15639) AndAlso (value.Trim().ToUpper() = StringTable.GetString(15652) OrElse value.Trim().ToUpper() = StringTable.GetString(12353))
                    Return StringTable.GetString(1695)
                ' Values with the given prefix keep their identity by joining the trimmed name and
                ' value with a separator, so each such value gets its own key.
                Case name.Trim().ToUpper() = StringTable.GetString(15639) AndAlso value.Trim().ToUpper().StartsWith(StringTable.GetString(15679))
                    Return name.Trim() & StringTable.GetString(12808) & value.Trim()
                Case name.Trim().ToUpper() = StringTable.GetString(15639) AndAlso value.Trim().ToUpper() = StringTable.GetString(15688)
                    Return StringTable.GetString(15713)
                Case name.Trim().ToUpper() = StringTable.GetString(15639) AndAlso value.Trim().ToUpper() = StringTable.GetString(15770)
                    Return StringTable.GetString(15795)
                Case name.Trim().ToUpper() = StringTable.GetString(15639) AndAlso value.Trim().ToUpper() = StringTable.GetString(15840)
                    Return StringTable.GetString(12136)
                ' For these names the key is always name plus separator plus value, whatever the
                ' value is.
                Case name.Trim().ToUpper() = StringTable.GetString(15863) OrElse name.Trim().ToUpper() = StringTable.GetString(15886) OrElse name.Trim().ToUpper() = StringTable.GetString(15909) OrElse name.Trim().ToUpper() = StringTable.GetString(15946)
                    Return name.Trim() & StringTable.GetString(12808) & value.Trim()
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Missing or non-numeric values give 0, since TryParse leaves result at 0 on failure; like
        ''' TakeValue, reading removes the key.
        ''' </summary>
        Private Function GetInt(ByVal key As String) As Integer
            Dim result As Integer = 0
            Integer.TryParse(TakeValue(key), result)
            Return result
        End Function

        ''' <summary>
        ''' Returns the value for a key and removes that key from Data, so the raw entry cannot
        ''' reach later steps or the final output; a missing key gives Nothing.
        ''' </summary>
        Private Function TakeValue(ByVal key As String, Optional ByVal trimChar As String = Nothing) As String
            Dim result As String = Nothing
            If Not Data Is Nothing AndAlso Data.Count > 0 Then
                If Data.ContainsKey(key) Then
                    result = Data(key)
                    Dim removed As Boolean = Data.Remove(key)
                End If
            End If
            If Not trimChar Is Nothing AndAlso Not String.IsNullOrEmpty(result) Then
                ' CChar takes only the first character of trimChar, and trimming applies only to
                ' non-empty results.
                result = result.Trim(CChar(trimChar))
            End If
            Return result
        End Function

        ''' <summary>
        ''' Collects every pair whose key starts with the prefix and removes them from Data. Removal
        ''' happens in a second pass because changing a Dictionary while enumerating it throws.
        ''' </summary>
        Private Function ExtractByPrefix(ByVal prefix As String) As Dictionary(Of String, String)
            Dim extracted As Dictionary(Of String, String) = New Dictionary(Of String, String)
            If Not Data Is Nothing AndAlso Data.Count > 0 Then
                For Each pair As KeyValuePair(Of String, String) In Data
                    If pair.Key.StartsWith(prefix) Then
                        extracted.Add(pair.Key, pair.Value)
                    End If
                Next
                For Each pair As KeyValuePair(Of String, String) In extracted
                    Dim removed As Boolean = Data.Remove(pair.Key)
                Next
            End If
            Return extracted
        End Function

        ''' <summary>
        ''' For each page index it pulls two counts and up to four detail values, then writes either
        ''' category-specific keys or one ratio key, plus any meaningful details under index-based
        ''' keys.
        ''' </summary>
        Private Sub ProcessPageCounts()
            ' Reading the count through GetInt also removes its key from Data.
            Dim count As Integer = GetInt(StringTable.GetString(15981))
            Dim entries = ExtractByPrefix(StringTable.GetString(16040))
            For Each entry As KeyValuePair(Of String, String) In entries

                ' Extract the index
                Dim index As String = entry.Value.Trim.Trim(""""c)

                ' Extract the two counts and their ratio
                Dim firstCount As String = TakeValue(String.Format(StringTable.GetString(16073), index))
                Dim secondCount As String = TakeValue(String.Format(StringTable.GetString(16116), index))
                ' The ratio is first count over second count times 100, for example 30 and 120
                ' give 25; it is used only in the fallback case below. CDbl throws on non-numeric
                ' text, which aborts the constructor.
                Dim ratio As Double = CDbl(firstCount) / CDbl(secondCount) * 100.0R

                Dim firstDetail As String = TakeValue(String.Format(StringTable.GetString(16165), index), _
                    StringTable.GetString(8851))
                Dim secondDetail As String = TakeValue(String.Format(StringTable.GetString(16222), index), _
                    StringTable.GetString(8851))
                Dim thirdDetail As String = TakeValue(String.Format(StringTable.GetString(16269), index))
                Dim fourthDetail As String = TakeValue(String.Format(StringTable.GetString(16326), index), _
                    StringTable.GetString(8851))

                ' Determine page category
                Select Case True
                    ' Four known indexes store the two raw counts under fixed keys; any other
                    ' index gets one combined ratio entry instead.
                    Case index.Trim().ToUpper() = StringTable.GetString(16389)
                        ' Reassigning index means the detail keys added after the Select are built
                        ' from the category name, not the raw index.
                        index = StringTable.GetString(10226)
                        Data.Add(StringTable.GetString(3385), firstCount)
                        Data.Add(StringTable.GetString(4392), secondCount)
                    Case index.Trim().ToUpper() = StringTable.GetString(16402)
                        index = StringTable.GetString(10260)
                        Data.Add(StringTable.GetString(3674), firstCount)
                        Data.Add(StringTable.GetString(4577), secondCount)
                    Case index.Trim().ToUpper() = StringTable.GetString(16415)
                        index = StringTable.GetString(10269)
                        Data.Add(StringTable.GetString(3910), firstCount)
                        Data.Add(StringTable.GetString(4760), secondCount)
                    Case index.Trim().ToUpper() = StringTable.GetString(16428)
                        index = StringTable.GetString(10284)
                        Data.Add(StringTable.GetString(4152), firstCount)
                        Data.Add(StringTable.GetString(4949), secondCount)
                    Case Else
                        ' Combines the formatted ratio, with one substring replaced and rendered
                        ' under a fixed culture, and both raw counts into one value keyed by the
                        ' index.
                        Data.Add(String.Format(StringTable.GetString(16441), index), String.Format(StringTable.GetString(8983), Format(ratio, StringTable.GetString(9010)).Replace(StringTable.GetString(9981), StringTable.GetString(9154)).ToString(New Globalization.CultureInfo(StringTable.GetString(16462))), firstCount, secondCount))
                End Select

                ' The third detail is skipped when empty or equal to one constant; the other three
                ' details are compared upper-cased against a different constant.
                If Not String.IsNullOrEmpty(thirdDetail) AndAlso Not thirdDetail = StringTable.GetString(10104) Then
                    Data.Add(String.Format(StringTable.GetString(16473), index), thirdDetail)
                End If

                If Not String.IsNullOrEmpty(fourthDetail) AndAlso Not fourthDetail.ToUpper() = StringTable.GetString(16526) Then
                    Data.Add(String.Format(StringTable.GetString(16551), index), fourthDetail)
                End If

                If Not String.IsNullOrEmpty(firstDetail) AndAlso Not firstDetail.ToUpper() = StringTable.GetString(16526) Then
                    Data.Add(String.Format(StringTable.GetString(16598), index), firstDetail)
                End If

                If Not String.IsNullOrEmpty(secondDetail) AndAlso Not secondDetail.ToUpper() = StringTable.GetString(16526) Then
                    Data.Add(String.Format(StringTable.GetString(16635), index), secondDetail)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Each extracted entry names an index; the value stored for that index is taken and
        ''' re-added under a new index-based key, formatted together with a constant.
        ''' </summary>
        Private Sub ProcessIndexedValues()
            Dim count As Integer = GetInt(StringTable.GetString(16692))
            Dim entries = ExtractByPrefix(StringTable.GetString(16741))
            For Each entry As KeyValuePair(Of String, String) In entries
                Dim index As String = entry.Value.Trim(""""c)
                Dim value As String = TakeValue(String.Format(StringTable.GetString(16774), index))
                ' The raw value key was already removed by TakeValue, so only this derived key
                ' remains for the index.
                Data.Add(String.Format(StringTable.GetString(16817), index), String.Format(StringTable.GetString(10211), value, StringTable.GetString(10104)))
            Next
        End Sub

        ''' <summary>
        ''' Builds one summary string from index, amount and kind triples and stores it under a
        ''' fixed key.
        ''' </summary>
        Private Sub BuildTypedList()
            Dim count As Integer = GetInt(StringTable.GetString(16866))
            Dim entries = ExtractByPrefix(StringTable.GetString(16915))
            Dim summary As String = ""
            For Each entry As KeyValuePair(Of String, String) In entries

                ' Extract the index
                Dim index As String = entry.Value.Trim(""""c)
                Dim amount As String = TakeValue(String.Format(StringTable.GetString(16970), index))
                Dim kind As String = TakeValue(String.Format(StringTable.GetString(17031), index))
                ' Kind is normalised to trimmed upper case so the two listed spellings below match
                ' regardless of input case.
                If Not String.IsNullOrEmpty(kind) Then
                    kind = kind.ToUpper().Trim()
                End If
                ' Two kind values collapse to a single stored kind; any other kind is used as
                ' given.
                Select Case kind
                    Case StringTable.GetString(10165), StringTable.GetString(17094)
                        kind = StringTable.GetString(17103)
                End Select
                ' Each entry adds its kind, the index joined to its amount, and a trailing
                ' constant; the trailing semicolon is trimmed after the loop.
                summary = summary + String.Format(StringTable.GetString(17112), kind, index & StringTable.GetString(17149) & amount, StringTable.GetString(17156))
            Next

            ' Get rid of trailing semi-colon if present
            summary = summary.TrimEnd(";"c)
            ' The summary key is added even when no entries exist, with an empty string as its
            ' value.
            Data.Add(StringTable.GetString(9080), summary)

        End Sub

        ''' <summary>
        ''' Pairs each extracted entry with a name found by the index embedded in the entry's key,
        ''' and stores the name under a key built from the entry's value.
        ''' </summary>
        Private Sub ProcessScanCounts()
            Dim count As Integer = GetInt(StringTable.GetString(17159))
            Dim entries = ExtractByPrefix(StringTable.GetString(17206))
            For Each entry As KeyValuePair(Of String, String) In entries

                ' Get the Index
                Dim index As String = Regex.Match(entry.Key, StringTable.GetString(17251), RegexOptions.IgnoreCase Or RegexOptions.Singleline).Groups(1).Value

                ' The index comes from group 1 of a pattern run on the entry key, and picks which
                ' name key to take and trim.
                Dim name As String = TakeValue(String.Format(StringTable.GetString(17276), index), _
                    StringTable.GetString(8851))

                ' The entry's value, not its index, forms the new key, so two entries with the
                ' same value would make Add throw.
                Data.Add(String.Format(StringTable.GetString(17335), entry.Value), name)
            Next
        End Sub

        ''' <summary>
        ''' Concatenates all remaining values under one prefix into a single joined entry, then
        ''' normalises the timestamp descriptor if present.
        ''' </summary>
        Private Sub JoinValues()
            Dim entries = ExtractByPrefix(StringTable.GetString(17382))
            Dim joined As String = ""
            For Each entry As KeyValuePair(Of String, String) In entries
                If Not String.IsNullOrEmpty(entry.Value) Then
                    ' Empty values are left out, so no empty segments appear between separators.
                    joined = joined & entry.Value & StringTable.GetString(9182)
                End If
            Next

            ' Get rid of trailing semi-colon if present
            joined = joined.TrimEnd(";"c)
            ' The joined key is added even when nothing was found, holding an empty string.
            Data.Add(StringTable.GetString(3233), joined)

            ' Normalize the timestamp descriptor if present
            If Data.ContainsKey(StringTable.GetString(15795)) Then
                ' This is the fixed key BuildKey produces for one timestamp value, so descriptors
                ' routed there get the display form from ConvertTimestamp.
                Data(StringTable.GetString(15795)) = ConvertTimestamp(Data(StringTable.GetString(15795)))
            End If

        End Sub

        ''' <summary>
        ''' Reads a set of counters without removing them and writes each present counter under a
        ''' result key, plus a total of the first two.
        ''' </summary>
        Private Sub ProcessCounterTotals()
            Dim counter1 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(17405))
            Dim counter2 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(17464))
            Dim counter3 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(17521))
            Dim counter4 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(17602))
            Dim counter5 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(17693))
            Dim counter6 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(17786))
            Dim counter7 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(17865))
            Dim counter8 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(17954))
            Dim counter9 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(18045))
            Dim counter10 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(18132))
            Dim counter11 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(18229))
            Dim counter12 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(18328))
            Dim counter13 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(18411))
            Dim counter14 As Nullable(Of Integer) = GetNullableInt(StringTable.GetString(18504))
            ' Nullable arithmetic gives no value when either side is empty, so the total exists
            ' only when both counters parsed; for example 5 and 10 give 15, while 10 alone gives
            ' no total.
            Dim total As Nullable(Of Integer) = counter2
            If counter1.HasValue Then
                total = total + counter1
            End If
            If total.HasValue Then
                ' With no total, the total key is simply not written; the individual counters
                ' below are still written when present.
                Data.Add(StringTable.GetString(2066), CStr(total.Value))
            End If
            If counter2.HasValue Then
                Data.Add(StringTable.GetString(2527), CStr(counter2.Value))
            End If
            If counter1.HasValue Then
                Data.Add(StringTable.GetString(2879), CStr(counter1.Value))
            End If
            If counter3.HasValue Then
                Data.Add(StringTable.GetString(5610), CStr(counter3.Value))
            End If
            If counter4.HasValue Then
                Data.Add(StringTable.GetString(18599), CStr(counter4.Value))
            End If
            If counter5.HasValue Then
                Data.Add(StringTable.GetString(18630), CStr(counter5.Value))
            End If
            If counter6.HasValue Then
                Data.Add(StringTable.GetString(5692), CStr(counter6.Value))
            End If
            If counter7.HasValue Then
                Data.Add(StringTable.GetString(18663), CStr(counter7.Value))
            End If
            If counter8.HasValue Then
                Data.Add(StringTable.GetString(18696), CStr(counter8.Value))
            End If
            If counter9.HasValue Then
                Data.Add(StringTable.GetString(5954), CStr(counter9.Value))
            End If
            If counter10.HasValue Then
                Data.Add(StringTable.GetString(18731), CStr(counter10.Value))
            End If
            If counter11.HasValue Then
                Data.Add(StringTable.GetString(18758), CStr(counter11.Value))
            End If
        End Sub

        ''' <summary>
        ''' Unlike GetInt, this leaves the key in Data and returns Nothing, not 0, for a missing or
        ''' non-numeric value.
        ''' </summary>
        Private Function GetNullableInt(ByVal key As String) As Nullable(Of Integer)
            Dim result As Nullable(Of Integer) = Nothing
            If Data.ContainsKey(key) Then
                Dim text = Data(key)
                Dim parsed As Integer = 0
                If Integer.TryParse(text, parsed) Then
                    ' TryParse has already shown the text is an integer, so converting it again
                    ' gives the same number.
                    result = CInt(Data(key))
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Rebuilds a timestamp from ten regex groups: date and time parts, a fractional part, and
        ''' a signed hour and minute offset, then returns its display text.
        ''' </summary>
        Private Function ConvertTimestamp(ByVal text As String) As String
            Dim parts As Match = Regex.Match(text, StringTable.GetString(18787), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            ' The text must match the pattern; otherwise the groups are empty, Integer.Parse
            ' throws, and the exception leaves the constructor.
            Dim year As Integer = Integer.Parse(parts.Groups(1).Value)
            Dim month As Integer = Integer.Parse(parts.Groups(2).Value)
            Dim day As Integer = Integer.Parse(parts.Groups(3).Value)
            Dim hour As Integer = Integer.Parse(parts.Groups(4).Value)
            Dim minute As Integer = Integer.Parse(parts.Groups(5).Value)
            Dim second As Integer = Integer.Parse(parts.Groups(6).Value)
            ' The seventh group is multiplied by 100 to get milliseconds, so a group value of 5
            ' becomes 500.
            Dim millisecond As Integer = Integer.Parse(parts.Groups(7).Value) * 100
            Dim sign As String = parts.Groups(8).Value
            Dim offsetHours As Integer = Integer.Parse(parts.Groups(9).Value)
            Dim offsetMinutes As Integer = Integer.Parse(parts.Groups(10).Value)
            Dim moment As DateTime = New DateTime(year, month, day, hour, minute, second, millisecond, DateTimeKind.Utc)
            ' One sign subtracts the offset and the other adds it; an offset of 2 hours 30 minutes
            ' moves the time by 150 minutes.
            If sign = StringTable.GetString(19045) Then
                moment = moment.AddMinutes(-(offsetHours * 60 + offsetMinutes))
            Else
                moment = moment.AddMinutes(offsetHours * 60 + offsetMinutes)
            End If
            ' The DateTime is built as UTC and then shifted, and its display form comes from
            ' TimeStamp.
            Dim stamp As New TimeStamp(moment)
            If Not stamp Is Nothing Then Return stamp.Display
            Return ""
        End Function

    End Class
#End Region

End Class
