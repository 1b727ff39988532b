' Collects supply level and maximum values for one networked device into name-keyed
' ProgressTracker entries, then hands four main keys back through ByRef strings and returns the
' rest as a list. LoadEntries classifies the device with NormalizeValue, and two classes can go
' straight to request objects and ParseRecords. Every other path reads seven Parser tables, pairs
' their rows by position, and resolves a display name and rank for each row. A class-specific
' branch then gathers extra values from web pages, single queries or helper parsers, and these
' replace table rows with the same key when the two sets are merged. Per-name validity is written
' into the shared Statuses dictionary along the way, and any exception yields an empty list.
Partial Public Class ReportBuilder2
    Implements IDisposable

#Region " Functions "

    ''' <summary>
    ''' pIp, pCommunity and pSnmpVersion go unchanged to every Parser query, pModel steers most
    ''' branch choices, and pMode only sets modeMatched. The eight ByRef strings are filled in the
    ''' final loop, or handed to ParseRecords on the early-return paths. pMode is upper-cased before
    ''' the Try block, so a Nothing pMode raises out of the method instead of producing an empty
    ''' list.
    ''' </summary>
    Public Function LoadEntries(ByVal pIp As String, ByVal pType As String, ByVal pModel As String, ByVal pMode As String, ByVal pCommunity As String, ByVal pSnmpVersion As Integer, ByRef pLevel1 As String, ByRef pLevel2 As String, ByRef pLevel3 As String, ByRef pLevel4 As String, ByRef pMax1 As String, ByRef pMax2 As String, ByRef pMax3 As String, ByRef pMax4 As String) As List(Of ProgressTracker)
        ' entries holds rows built from the device tables, keyed by display name. extraEntries
        ' holds values from the class-specific sources. In the merge near the end it replaces any
        ' entry with the same key, or becomes the whole result when no table rows were found.
        Dim entries As New EntryDictionary(Of String, ProgressTracker)
        Dim extraEntries As New EntryDictionary(Of String, ProgressTracker)
        ' modeMatched is True only when the trimmed, upper-cased mode equals StringTable entry
        ' 12861. It is passed to ProbeRequest, FindCategory, GetLabel and the usage and page count
        ' parsers. In the 67512 class branch it also widens the condition for reading levels from
        ' _pageFetcher.
        Dim modeMatched As Boolean = pMode.ToUpper.Trim = StringTable.GetString(12861)
        ' NormalizeValue receives skipDefault by reference and may set it. The flag is read only
        ' in the branch for classes 26844 and 73101, where True skips both the alert snapshot and
        ' the status query.
        Dim skipDefault As Boolean = False
        ' deviceClass is typed as Object, so the class Select Case further down reads its members
        ' late-bound through CallByName.
        Dim deviceClass As Object = NormalizeValue(pType, pModel, skipDefault)

        ' Everything up to the Catch runs inside this one Try, including the early returns. A
        ' failed query or a CInt on non-numeric text anywhere below therefore ends in an empty
        ' list rather than an exception.
        Try
            Dim maxTable, levelTable, nameTable, codeTable, kindTable, indexTable, labelTable As StringMap(Of String, String)

            ' Here deviceClass itself is compared with strings, while the later Select Case reads
            ' a nested property of it. Both cases return at once and skip the table reading, the
            ' Statuses updates and the final ByRef loop. The first case returns only for models
            ' that pass IsPrimaryFormat or IsSecondaryFormat; any other model falls through to the
            ' generic table reading.
            Select Case deviceClass
                Case StringTable.GetString(43287)
                    Dim isPrimary As Boolean = FileChecks.IsPrimaryFormat(pModel)
                    If isPrimary OrElse FileChecks.IsSecondaryFormat(pModel) Then
                        ' isPrimary tells the request which of the two formats pModel matched. The
                        ' request is given Parser.ReadValue and Parser.ReadCount as callbacks
                        ' together with the community string, and it is executed before
                        ' ParseRecords receives it.
                        Dim request As New Global.Printing.PageRequest(pModel, isPrimary, New ReaderCallbacks.ValueGetter(AddressOf Parser.ReadValue), New ReaderCallbacks.CountGetter(AddressOf Parser.ReadCount), pCommunity)
                        DirectCast(request, IDataRequest).Execute()
                        Return ParseRecords(request, pLevel1, pMax1, pLevel2, pMax2, pLevel3, pMax3, pLevel4, pMax4)
                    End If
                Case StringTable.GetString(68082)
                    ' Unlike the case above, this class always returns here, and the probe
                    ' receives modeMatched where the other request receives isPrimary.
                    Dim probe As New ProbeRequest(pModel, modeMatched, New ReaderCallbacks.ValueGetter(AddressOf Parser.ReadValue), New ReaderCallbacks.CountGetter(AddressOf Parser.ReadCount), pCommunity)
                    DirectCast(probe, IDataRequest).Execute()
                    Return ParseRecords(probe, pLevel1, pMax1, pLevel2, pMax2, pLevel3, pMax3, pLevel4, pMax4)
            End Select

            ' Both branches fill the same seven StringMap variables, so the code below behaves the
            ' same whichever table set IsEligible picks. The eligible set reads its labels from
            ' table 67394, which is also the fallback name source below.
            If ClassifierUtils.IsEligible(pType, Channel, pModel) Then
                maxTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(66970), pCommunity, pSnmpVersion, True, False))
                levelTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(67076), pCommunity, pSnmpVersion, True, False))
                nameTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(67182), pCommunity, pSnmpVersion, True, False))
                codeTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(67288), pCommunity, pSnmpVersion, True, False))
                kindTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(107449), pCommunity, pSnmpVersion, True, False))
                indexTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(78568), pCommunity, pSnmpVersion, True, False))
                labelTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(67394), pCommunity, pSnmpVersion, True, False))
            Else
                maxTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(107500), pCommunity, pSnmpVersion, True, False))
                levelTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(107547), pCommunity, pSnmpVersion, True, False))
                nameTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(107594), pCommunity, pSnmpVersion, True, False))
                codeTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(107641), pCommunity, pSnmpVersion, True, False))
                kindTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(107688), pCommunity, pSnmpVersion, True, False))
                indexTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(107735), pCommunity, pSnmpVersion, True, False))
                labelTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(107782), pCommunity, pSnmpVersion, True, False))
            End If

            ' When the chosen name table comes back empty, names are read from table 67394
            ' instead. In the eligible set that is also the label table, so names and labels then
            ' come from the same data.
            If nameTable Is Nothing OrElse nameTable.Count = 0 Then
                nameTable = New StringMap(Of String, String)(Parser.GetTable(pIp, StringTable.GetString(67394), pCommunity, pSnmpVersion, True, False))
            End If

            ' With no names there are no table rows, and entries stays empty. The class branch
            ' below can still supply everything through extraEntries.
            If nameTable IsNot Nothing AndAlso nameTable.Count > 0 Then
                ' The tables are paired by position, not by key: the value at position i in each
                ' table is taken to belong to the i-th name. Only the name count bounds the loop.
                ' A shorter table therefore yields defaults for the trailing rows, and a table
                ' with a gap pairs every later value with the wrong name.
                Dim names As List(Of String) = nameTable.GetValues()
                Dim levels As List(Of String) = levelTable.GetValues()
                Dim maxima As List(Of String) = maxTable.GetValues()
                Dim codes As List(Of String) = codeTable.GetValues()
                Dim kinds As List(Of String) = kindTable.GetValues()
                Dim indexes As List(Of String) = indexTable.GetValues()

                ' Each pass builds one ProgressTracker from the same row index of every table and
                ' adds it to entries, renaming it when its name is already taken.
                For index As Integer = 0 To names.Count - 1
                    Dim entry As New ProgressTracker()

                    Dim name As String
                    ' Every column follows the same pattern. A present, non-Nothing value gives
                    ' Valid; a present but Nothing value gives Missing; a column shorter than
                    ' names gives a default text with Missing. These kinds are combined further
                    ' down into the row's status.
                    Dim nameKind As ValueKinds.[Enum] = ValueKinds.[Enum].None
                    If names.Count - 1 >= index Then
                        name = names(index)
                        If name Is Nothing Then
                            nameKind = ValueKinds.[Enum].Missing
                        Else
                            nameKind = ValueKinds.[Enum].Valid
                        End If
                    Else
                        name = ""
                        nameKind = ValueKinds.[Enum].Missing
                    End If

                    Dim levelText As String
                    Dim levelKind As ValueKinds.[Enum] = ValueKinds.[Enum].None
                    ' A short level or maximum column falls back to StringTable entry 67500, while
                    ' the code and type columns fall back to an empty string. For example, with
                    ' four names and three levels, row 3 gets the 67500 text and levelKind
                    ' Missing. A Nothing value keeps Nothing as its text, which the parsing below
                    ' rejects.
                    If levels.Count - 1 >= index Then
                        levelText = levels(index)
                        If levelText Is Nothing Then
                            levelKind = ValueKinds.[Enum].Missing
                        Else
                            levelKind = ValueKinds.[Enum].Valid
                        End If
                    Else
                        levelText = StringTable.GetString(67500)
                        levelKind = ValueKinds.[Enum].Missing
                    End If

                    Dim maxText As String
                    Dim maxKind As ValueKinds.[Enum] = ValueKinds.[Enum].None
                    If maxima.Count - 1 >= index Then
                        maxText = maxima(index)
                        If maxText Is Nothing Then
                            maxKind = ValueKinds.[Enum].Missing
                        Else
                            maxKind = ValueKinds.[Enum].Valid
                        End If
                    Else
                        maxText = StringTable.GetString(67500)
                        maxKind = ValueKinds.[Enum].Missing
                    End If

                    Dim codeText As String
                    Dim codeKind As ValueKinds.[Enum] = ValueKinds.[Enum].None
                    If codes.Count - 1 >= index Then
                        codeText = codes(index)
                        If codeText Is Nothing Then
                            codeKind = ValueKinds.[Enum].Missing
                        Else
                            codeKind = ValueKinds.[Enum].Valid
                        End If
                    Else
                        codeText = ""
                        codeKind = ValueKinds.[Enum].Missing
                    End If

                    Dim typeText As String
                    Dim typeKind As ValueKinds.[Enum] = ValueKinds.[Enum].None
                    If kinds.Count - 1 >= index Then
                        typeText = kinds(index)
                        If typeText Is Nothing Then
                            typeKind = ValueKinds.[Enum].Missing
                        Else
                            typeKind = ValueKinds.[Enum].Valid
                        End If
                    Else
                        typeText = ""
                        typeKind = ValueKinds.[Enum].Missing
                    End If

                    ' The index column gets no kind of its own, so a missing index only loses the
                    ' label lookup and never affects the row's status. A Nothing value and a
                    ' missing row both leave indexText empty.
                    Dim indexText As String = String.Empty
                    If indexes.Count - 1 >= index Then
                        If indexes(index) IsNot Nothing Then
                            indexText = indexes(index)
                        End If
                    Else
                        indexText = ""
                    End If

                    With entry
                        ' Each text is checked with Integer.TryParse, whose parsed value is
                        ' discarded into a literal, and only then converted with CInt. So Nothing,
                        ' blank or non-numeric text leaves the nullable at Nothing instead of
                        ' throwing. For example, "85" gives 85, "-3" gives -3, and "85%" or ""
                        ' gives Nothing.
                        Dim levelValue As Integer? = Nothing
                        If Integer.TryParse(levelText, 0) Then
                            levelValue = CInt(levelText)
                        End If

                        Dim maxValue As Integer? = Nothing
                        If Integer.TryParse(maxText, 0) Then
                            maxValue = CInt(maxText)
                        End If

                        Dim codeValue As Integer? = Nothing
                        If Integer.TryParse(codeText, 0) Then
                            codeValue = CInt(codeText)
                        End If

                        Dim typeValue As Integer? = Nothing
                        If Integer.TryParse(typeText, 0) Then
                            typeValue = CInt(typeText)
                        End If

                        Dim indexValue As Integer? = Nothing
                        If Integer.TryParse(indexText, 0) Then
                            indexValue = CInt(indexText)
                        End If

                        ' The label key is StringTable entry 30109 followed by the parsed index,
                        ' so index 2 looks up that prefix joined with "2". A row without a parsed
                        ' index, or without a matching key, keeps an empty label.
                        Dim label As String = String.Empty
                        If indexValue.HasValue AndAlso labelTable IsNot Nothing Then
                            If labelTable.ContainsKey(StringTable.GetString(30109) & indexValue) Then
                                label = labelTable(StringTable.GetString(30109) & indexValue)
                            End If
                        End If

                        ' Level, maximum and the type code cast to ParameterMap.ParameterKind are
                        ' passed to Update together with 1. Any of the first three may be Nothing
                        ' when its text did not parse.
                        .Update(levelValue, maxValue, CType(typeValue, ParameterMap.ParameterKind?), 1)

                        Dim parts As New List(Of String)(nameTable.GetKeys()(index).Split("."c))
                        For position As Integer = parts.Count - 1 To 0 Step -1
                            .Rank = CInt(parts(position))
                            If CDbl(parts(position)) <> 0 Then
                                Exit For
                            End If
                        Next

                        ' notSpecial is False only when pType equals entry 68587. It is passed to
                        ' IsKnownCode and CountKnownCodes.
                        Dim notSpecial As Boolean = pType <> StringTable.GetString(68587)

                        ' A Nothing name becomes empty before the replacement, so the comparisons
                        ' and lookups below never see Nothing from the name column.
                        name = If(name, String.Empty).Replace(StringTable.GetString(23677), StringTable.GetString(96))

                        ' The display name is chosen in priority order. A non-blank label wins
                        ' when pModel contains a ClassifierUtils keyword. Otherwise, for prefixed
                        ' models or rows whose code IsKnownCode accepts, the name is mapped to a
                        ' category. Every other row keeps its raw name.
                        If ClassifierUtils.ContainsKeyword(pModel) AndAlso Not ValueChecks.IsBlank(label) Then
                            name = label
                            name = name.Replace(StringTable.GetString(23677), StringTable.GetString(96))
                            .Name = name
                        ElseIf IsPrefixed(pModel) OrElse (codeValue.HasValue AndAlso ClassifierUtils.IsKnownCode(codeValue.Value, notSpecial)) Then
                            ' CountKnownCodes scans the whole code column, so its result is the
                            ' same for every row. When exactly one code is known and this row's
                            ' name equals entry 67505, the row takes the first main key, 1767,
                            ' directly.
                            If name.Trim.ToUpper = StringTable.GetString(67505) AndAlso ClassifierUtils.CountKnownCodes(codes, notSpecial) = 1 Then
                                .Name = StringTable.GetString(1767)
                            Else
                                ' Fallback chain: FindCategory first, then a non-blank label, and
                                ' finally GetLabel built from pType, the name and the row index.
                                .Name = ClassifierUtils.FindCategory(name, modeMatched)
                                If String.IsNullOrEmpty(.Name) AndAlso Not ValueChecks.IsBlank(label) Then
                                    .Name = label
                                End If
                                If String.IsNullOrEmpty(.Name) Then
                                    .Name = ClassifierUtils.GetLabel(pType, name, index, modeMatched)
                                End If
                            End If
                        Else
                            .Name = name
                        End If

                        ' Five column kinds are folded together with ValueKinds.Combine, starting
                        ' from None; the index column takes no part. The result is the kind
                        ' Statuses records for this row.
                        Dim kind As ValueKinds.[Enum] = ValueKinds.[Enum].None
                        kind = ValueKinds.Combine(kind, nameKind)
                        kind = ValueKinds.Combine(kind, levelKind)
                        kind = ValueKinds.Combine(kind, maxKind)
                        kind = ValueKinds.Combine(kind, codeKind)
                        kind = ValueKinds.Combine(kind, typeKind)

                        ' For the four main keys, a status is stored only when the combined kind
                        ' is exactly Valid, under two keys formatted from entries 107829 and
                        ' 107872. A second Valid row for the same main key finds the first
                        ' formatted key already present. It is then renamed through GetLabel and
                        ' recorded under the ordinary 107921 status key instead. Because this
                        ' renaming happens before the duplicate check on entries, such a row
                        ' usually avoids colliding with the first.
                        If .Name.ToUpper.Equals(StringTable.GetString(1767)) OrElse .Name.ToUpper.Equals(StringTable.GetString(1778)) OrElse .Name.ToUpper.Equals(StringTable.GetString(1787)) OrElse .Name.ToUpper.Equals(StringTable.GetString(1802)) Then
                            If kind = ValueKinds.[Enum].Valid Then
                                Dim firstKey As String = String.Format(StringTable.GetString(107829), .Name.ToUpper)
                                Dim secondKey As String = String.Format(StringTable.GetString(107872), .Name.ToUpper)
                                If Statuses.ContainsKey(firstKey) Then
                                    .Name = ClassifierUtils.GetLabel(pType, name, index, modeMatched)
                                    Statuses.Add(String.Format(StringTable.GetString(107921), .Name), kind)
                                Else
                                    Statuses.Add(firstKey, kind)
                                    Statuses.Add(secondKey, kind)
                                End If
                            End If
                        Else
                            ' Other names are recorded under a 107921 status key. When that key
                            ' already exists, the earlier and the current status each get their
                            ' row's rank appended between separators 67523 and 23674. This mirrors
                            ' the renaming done on entries below. For example, two rows named N
                            ' with ranks 1 and 2 end with status keys for N plus rank 1 and N plus
                            ' rank 2, and the plain key is freed.
                            Dim statusKey As String = String.Format(StringTable.GetString(107921), .Name)
                            If Statuses.ContainsKey(statusKey) Then
                                ' The earlier entry is read under its plain name here, before the
                                ' entries renaming after this With block runs.
                                Dim existing As ProgressTracker = entries(.Name)
                                Dim existingKind As ValueKinds.[Enum] = Statuses(statusKey)
                                Statuses.Remove(statusKey)
                                Dim renamedKey As String = statusKey & StringTable.GetString(67523) & CStr(existing.Rank.Value) & StringTable.GetString(23674)
                                Statuses.Add(renamedKey, existingKind)
                                statusKey = statusKey & StringTable.GetString(67523) & CStr(.Rank.Value) & StringTable.GetString(23674)
                                Statuses.Add(statusKey, kind)
                            Else
                                Statuses.Add(statusKey, kind)
                            End If
                        End If
                    End With

                    ' Duplicate display names are resolved by suffixing both the stored entry and
                    ' the new one with their ranks, using the same separators as the status keys.
                    ' The plain name is then free, so a third row with that name is added under
                    ' the plain name with no suffix.
                    If entries.ContainsKey(entry.Name) Then
                        Dim previous As ProgressTracker = entries(entry.Name)
                        entries.Remove(entry.Name)
                        previous.Name &= StringTable.GetString(67523) & CStr(previous.Rank.Value) & StringTable.GetString(23674)
                        entries.Add(previous.Name, previous)
                        entry.Name &= StringTable.GetString(67523) & CStr(entry.Rank.Value) & StringTable.GetString(23674)
                        entries.Add(entry.Name, entry)
                    Else
                        entries.Add(entry.Name, entry)
                    End If
                Next
            End If

            ' Select Case True runs only the first case whose test holds. Every test reads the
            ' same late-bound chain: property 107942 of deviceClass, then property 107951 of that
            ' result, compared with a class string. A class matching none of the tests adds
            ' nothing here.
            Select Case True
                Case CallByName(CallByName(deviceClass, StringTable.GetString(107942), CallType.Get), StringTable.GetString(107951), CallType.Get) = StringTable.GetString(68199)
                    ' For models containing either substring, a page is downloaded from a URL
                    ' built around pIp. A blank page adds nothing.
                    If pModel.ToUpper.Contains(StringTable.GetString(70467)) OrElse pModel.ToUpper.Contains(StringTable.GetString(70478)) Then
                        Dim page As String = _pageFetcher.DownloadText(StringTable.GetString(8596) & pIp & StringTable.GetString(107966))
                        If page.Trim <> "" Then
                            Dim fieldA As String = ""
                            Dim fieldB As String = ""
                            Dim fieldC As String = ""
                            Dim fieldD As String = ""
                            ' ExtractFields fills its outputs in the order fieldA, fieldC, fieldB,
                            ' fieldD. Its second output therefore lands on key 1787 and its third
                            ' on key 1778. Each field that parses as an integer becomes an entry
                            ' with maximum 100.
                            _pageFetcher.ExtractFields(page, fieldA, fieldC, fieldB, fieldD)
                            If Integer.TryParse(fieldA, 0) Then
                                extraEntries.Add(StringTable.GetString(1767), New ProgressTracker(StringTable.GetString(1767), CInt(fieldA), 100))
                            End If
                            If Integer.TryParse(fieldB, 0) Then
                                extraEntries.Add(StringTable.GetString(1778), New ProgressTracker(StringTable.GetString(1778), CInt(fieldB), 100))
                            End If
                            If Integer.TryParse(fieldC, 0) Then
                                extraEntries.Add(StringTable.GetString(1787), New ProgressTracker(StringTable.GetString(1787), CInt(fieldC), 100))
                            End If
                            If Integer.TryParse(fieldD, 0) Then
                                extraEntries.Add(StringTable.GetString(1802), New ProgressTracker(StringTable.GetString(1802), CInt(fieldD), 100))
                            End If
                        End If
                    End If

                    ' For one exact model, the 1767 and 108064 entries are rebuilt with their
                    ' current value and maximum 100. Both keys are read without a ContainsKey
                    ' check, so this relies on the tables having produced them.
                    If pModel.ToUpper = StringTable.GetString(108021) Then
                        entries(StringTable.GetString(1767)) = New ProgressTracker(entries(StringTable.GetString(1767)).Name, entries(StringTable.GetString(1767)).Current, 100)
                        entries(StringTable.GetString(108064)) = New ProgressTracker(entries(StringTable.GetString(108064)).Name, entries(StringTable.GetString(108064)).Current, 100)
                    ElseIf pModel.Trim.ToUpper.Contains(StringTable.GetString(108111)) OrElse pModel.Trim.ToUpper.Contains(StringTable.GetString(108148)) Then
                        If entries.ContainsKey(StringTable.GetString(1767)) AndAlso IsValidRange(entries(StringTable.GetString(1767))) Then
                            entries(StringTable.GetString(1767)) = New ProgressTracker(entries(StringTable.GetString(1767)).Name, entries(StringTable.GetString(1767)).Current, 100)
                        End If
                        If entries.ContainsKey(StringTable.GetString(1778)) AndAlso IsValidRange(entries(StringTable.GetString(1778))) Then
                            entries(StringTable.GetString(1778)) = New ProgressTracker(entries(StringTable.GetString(1778)).Name, entries(StringTable.GetString(1778)).Current, 100)
                        End If
                        If entries.ContainsKey(StringTable.GetString(1787)) AndAlso IsValidRange(entries(StringTable.GetString(1787))) Then
                            entries(StringTable.GetString(1787)) = New ProgressTracker(entries(StringTable.GetString(1787)).Name, entries(StringTable.GetString(1787)).Current, 100)
                        End If
                        If entries.ContainsKey(StringTable.GetString(1802)) AndAlso IsValidRange(entries(StringTable.GetString(1802))) Then
                            entries(StringTable.GetString(1802)) = New ProgressTracker(entries(StringTable.GetString(1802)).Name, entries(StringTable.GetString(1802)).Current, 100)
                        End If
                    End If

                    ' Levels from PrinterStatus on pIp and _port are keyed by name and added to
                    ' extraEntries. A Nothing result adds nothing.
                    If HasSecureToken(pModel) Then
                        Dim supplyLevels As List(Of ProgressTracker) = New PrinterStatus(pIp, _port).GetAllSupplyLevels()
                        Dim levelMap As New EntryDictionary(Of String, ProgressTracker)
                        For Each level As ProgressTracker In If(supplyLevels, New List(Of ProgressTracker))
                            levelMap.Add(level.Name, level)
                        Next
                        If supplyLevels IsNot Nothing Then
                            extraEntries.AddRange(levelMap)
                        End If
                    End If

                    ' The slot count comes from query 108185, and each slot from 1 to that count
                    ' is read with its number spliced into the query text. DescribeFlags turns the
                    ' code of the first character of a slot's value, plus the slot count, into a
                    ' name. The slot's level is stored under that name with maximum 100, replacing
                    ' any earlier value of the same name. For example, count "3" reads slots 1, 2
                    ' and 3.
                    If MatchesFilter(StringTable.GetString(68199), pModel) AndAlso Not StringChecks.ContainsKnownModel(pModel) Then
                        Dim countText As String = Parser.GetSingle(pIp, StringTable.GetString(108185), pCommunity, pSnmpVersion, False, False, False, False, ValueKinds.[Enum].None)
                        If IsNumeric(countText) Then
                            For position As Double = 1 To Val(countText)
                                Dim value As String = Parser.GetSingle(pIp, StringTable.GetString(108262) & CStr(position) & StringTable.GetString(108333), pCommunity, pSnmpVersion, False, False, False, False, ValueKinds.[Enum].None)
                                If Not ValueChecks.IsBlank(value) Then
                                    Dim code As String = CStr(IIf(ValueChecks.IsBlank(value), "", Asc(value)))
                                    Dim level As String = Parser.GetSingle(pIp, StringTable.GetString(108342) & CStr(position) & StringTable.GetString(4400), pCommunity, pSnmpVersion, False, False, False, False, ValueKinds.[Enum].None)
                                    ' A non-blank level that is not numeric makes CInt throw,
                                    ' which empties the whole result through the Catch.
                                    If level.Trim <> "" Then
                                        Dim colorName As String = DescribeFlags(CInt(code), CInt(countText)).ToUpper
                                        If Not String.IsNullOrEmpty(colorName) Then
                                            If extraEntries.ContainsKey(colorName) Then
                                                extraEntries(colorName) = New ProgressTracker(colorName, CInt(level), 100)
                                            Else
                                                extraEntries.Add(colorName, New ProgressTracker(colorName, CInt(level), 100))
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' Both values must parse as Double, but CInt then rounds them to whole numbers
                    ' with banker's rounding, so "12.5" becomes 12 and "13.5" becomes 14. The
                    ' entry is stored under key 108563 with ParameterKind.Option2 and 2.
                    Dim tonerLevel As String = Parser.GetSingle(pIp, StringTable.GetString(108413), pCommunity, pSnmpVersion, False, True, False, False, ValueKinds.[Enum].None)
                    Dim tonerMax As String = Parser.GetSingle(pIp, StringTable.GetString(108488), pCommunity, pSnmpVersion, False, True, False, False, ValueKinds.[Enum].None)
                    If Double.TryParse(tonerLevel, 0) AndAlso Double.TryParse(tonerMax, 0) Then
                        extraEntries.Add(StringTable.GetString(108563), New ProgressTracker(StringTable.GetString(108563), CInt(tonerLevel), CInt(tonerMax), ParameterMap.ParameterKind.Option2, 2))
                    End If

                Case CallByName(CallByName(deviceClass, StringTable.GetString(107942), CallType.Get), StringTable.GetString(107951), CallType.Get) = StringTable.GetString(72650)
                    ' This class works directly on entries through EntryMerger and adds nothing to
                    ' extraEntries.
                    EntryMerger.MergeFilteredEntries(entries, pIp, pCommunity, pSnmpVersion, Parser)

                ' Two class strings share this branch, and a skipDefault set by NormalizeValue
                ' skips it entirely.
                Case CallByName(CallByName(deviceClass, StringTable.GetString(107942), CallType.Get), StringTable.GetString(107951), CallType.Get) = StringTable.GetString(26844) OrElse CallByName(CallByName(deviceClass, StringTable.GetString(107942), CallType.Get), StringTable.GetString(107951), CallType.Get) = StringTable.GetString(73101)
                    If Not skipDefault Then
                        ' Snapshot rows are added to extraEntries under the category name
                        ' FindCategory returns, when it returns one. Repeated names are suffixed
                        ' with rank. With three rows named A of ranks 1, 2 and 3, the first is
                        ' added as A. The second moves a clone of the first to A with rank 1 and
                        ' adds itself with rank 2. The third finds no plain A left, so only itself
                        ' is added, with rank 3.
                        If _alertSnapshot IsNot Nothing AndAlso _alertSnapshot.Rows IsNot Nothing AndAlso _alertSnapshot.Rows.Count > 0 Then
                            Dim seenNames As New List(Of String)
                            For Each item As ProgressTracker In _alertSnapshot.Rows
                                Dim resolved As String = ClassifierUtils.FindCategory(item.Name, modeMatched)
                                If Not String.IsNullOrEmpty(resolved) Then
                                    item.Name = resolved
                                End If
                                If Not seenNames.Contains(item.Name) Then
                                    extraEntries.Add(item.Name, item)
                                    seenNames.Add(item.Name)
                                Else
                                    If extraEntries.ContainsKey(item.Name) Then
                                        Dim copy As ProgressTracker = extraEntries(item.Name).Clone()
                                        extraEntries.Remove(item.Name)
                                        Dim newName As String = item.Name & StringTable.GetString(67523) & CStr(copy.Rank.Value) & StringTable.GetString(23674)
                                        copy.Name = newName
                                        extraEntries.Add(newName, copy)
                                    End If
                                    resolved = item.Name & StringTable.GetString(67523) & CStr(item.Rank.Value) & StringTable.GetString(23674)
                                    item.Name = resolved
                                    extraEntries.Add(resolved, item)
                                End If
                            Next
                        End If

                        ' The device status is queried through _pageFetcher on pIp and _port only
                        ' when the snapshot gave nothing. Each of the four main keys whose
                        ' extracted text parses as an integer is added with maximum 100.
                        If extraEntries.Count = 0 Then
                            Dim statusText As String = _pageFetcher.QueryStatus(pIp, _port)
                            If Not String.IsNullOrEmpty(statusText.Trim) Then
                                Dim firstText As String = _pageFetcher.ExtractLevel(statusText, 100, StringTable.GetString(1767))
                                Dim secondText As String = _pageFetcher.ExtractLevel(statusText, 100, StringTable.GetString(1778))
                                Dim thirdText As String = _pageFetcher.ExtractLevel(statusText, 100, StringTable.GetString(1787))
                                Dim fourthText As String = _pageFetcher.ExtractLevel(statusText, 100, StringTable.GetString(1802))
                                If Integer.TryParse(firstText, 0) Then
                                    extraEntries.Add(StringTable.GetString(1767), New ProgressTracker(StringTable.GetString(1767), CInt(firstText), 100))
                                End If
                                If Integer.TryParse(secondText, 0) Then
                                    extraEntries.Add(StringTable.GetString(1778), New ProgressTracker(StringTable.GetString(1778), CInt(secondText), 100))
                                End If
                                If Integer.TryParse(thirdText, 0) Then
                                    extraEntries.Add(StringTable.GetString(1787), New ProgressTracker(StringTable.GetString(1787), CInt(thirdText), 100))
                                End If
                                If Integer.TryParse(fourthText, 0) Then
                                    extraEntries.Add(StringTable.GetString(1802), New ProgressTracker(StringTable.GetString(1802), CInt(fourthText), 100))
                                End If
                            End If
                        End If
                    End If

                Case CallByName(CallByName(deviceClass, StringTable.GetString(107942), CallType.Get), StringTable.GetString(107951), CallType.Get) = StringTable.GetString(70861)
                    ' StatusTable's pairs are copied in first, so the status page below only fills
                    ' main keys that StatusTable did not supply.
                    For Each pair As KeyValuePair(Of String, ProgressTracker) In New StatusTable(pIp, pCommunity, pSnmpVersion, Parser).Statuses
                        extraEntries.AddPair(pair)
                    Next

                    ' The page is fetched, with 10000 as the second argument, only when at least
                    ' one of the four main keys is still missing. Each value found is multiplied
                    ' by 100 before it is stored with maximum 100. A found value of 1 gives
                    ' Current 100 of 100, and 0 gives 0.
                    If Not (extraEntries.ContainsKey(StringTable.GetString(1767)) AndAlso extraEntries.ContainsKey(StringTable.GetString(1778)) AndAlso extraEntries.ContainsKey(StringTable.GetString(1787)) AndAlso extraEntries.ContainsKey(StringTable.GetString(1802))) Then
                        Dim statusPage As String = _pageFetcher.FetchStatusPage(pIp, 10000)
                        If Not String.IsNullOrEmpty(statusPage) Then
                            Dim firstCount As Integer
                            Dim secondCount As Integer
                            Dim thirdCount As Integer
                            Dim fourthCount As Integer

                            If Integer.TryParse(_pageFetcher.FindValue(statusPage, StringTable.GetString(1767)), firstCount) AndAlso Not extraEntries.ContainsKey(StringTable.GetString(1767)) Then
                                firstCount = firstCount * 100
                                extraEntries.Add(StringTable.GetString(1767), New ProgressTracker(StringTable.GetString(1767), firstCount, 100))
                            End If
                            If Integer.TryParse(_pageFetcher.FindValue(statusPage, StringTable.GetString(1778)), secondCount) AndAlso Not extraEntries.ContainsKey(StringTable.GetString(1778)) Then
                                secondCount = secondCount * 100
                                extraEntries.Add(StringTable.GetString(1778), New ProgressTracker(StringTable.GetString(1778), secondCount, 100))
                            End If
                            If Integer.TryParse(_pageFetcher.FindValue(statusPage, StringTable.GetString(1787)), thirdCount) AndAlso Not extraEntries.ContainsKey(StringTable.GetString(1787)) Then
                                thirdCount = thirdCount * 100
                                extraEntries.Add(StringTable.GetString(1787), New ProgressTracker(StringTable.GetString(1787), thirdCount, 100))
                            End If
                            If Integer.TryParse(_pageFetcher.FindValue(statusPage, StringTable.GetString(1802)), fourthCount) AndAlso Not extraEntries.ContainsKey(StringTable.GetString(1802)) Then
                                fourthCount = fourthCount * 100
                                extraEntries.Add(StringTable.GetString(1802), New ProgressTracker(StringTable.GetString(1802), fourthCount, 100))
                            End If
                        End If
                    End If

                ' Only models matching IsSecondaryMatch are read here. Each of the four single
                ' queries that parses as an integer adds its main key with maximum 100 and sets
                ' two fixed status keys to Valid, inserting them when absent. A query that fails
                ' to parse leaves its status keys untouched.
                Case CallByName(CallByName(deviceClass, StringTable.GetString(107942), CallType.Get), StringTable.GetString(107951), CallType.Get) = StringTable.GetString(68545)
                    If NameFilter.IsSecondaryMatch(pModel) Then
                        Dim firstLevel As Integer
                        Dim secondLevel As Integer
                        Dim thirdLevel As Integer
                        Dim fourthLevel As Integer

                        If Integer.TryParse(Parser.GetSingle(pIp, StringTable.GetString(108594), pCommunity, pSnmpVersion, False, True, False, False, ValueKinds.[Enum].None), firstLevel) Then
                            extraEntries.Add(StringTable.GetString(1767), New ProgressTracker(StringTable.GetString(1767), firstLevel, 100))
                            If Statuses.ContainsKey(StringTable.GetString(108669)) Then
                                Statuses(StringTable.GetString(108669)) = ValueKinds.[Enum].Valid
                            Else
                                Statuses.Add(StringTable.GetString(108669), ValueKinds.[Enum].Valid)
                            End If
                            If Statuses.ContainsKey(StringTable.GetString(108716)) Then
                                Statuses(StringTable.GetString(108716)) = ValueKinds.[Enum].Valid
                            Else
                                Statuses.Add(StringTable.GetString(108716), ValueKinds.[Enum].Valid)
                            End If
                        End If

                        If Integer.TryParse(Parser.GetSingle(pIp, StringTable.GetString(108769), pCommunity, pSnmpVersion, False, True, False, False, ValueKinds.[Enum].None), secondLevel) Then
                            extraEntries.Add(StringTable.GetString(1778), New ProgressTracker(StringTable.GetString(1778), secondLevel, 100))
                            If Statuses.ContainsKey(StringTable.GetString(108844)) Then
                                Statuses(StringTable.GetString(108844)) = ValueKinds.[Enum].Valid
                            Else
                                Statuses.Add(StringTable.GetString(108844), ValueKinds.[Enum].Valid)
                            End If
                            If Statuses.ContainsKey(StringTable.GetString(108889)) Then
                                Statuses(StringTable.GetString(108889)) = ValueKinds.[Enum].Valid
                            Else
                                Statuses.Add(StringTable.GetString(108889), ValueKinds.[Enum].Valid)
                            End If
                        End If

                        If Integer.TryParse(Parser.GetSingle(pIp, StringTable.GetString(108940), pCommunity, pSnmpVersion, False, True, False, False, ValueKinds.[Enum].None), thirdLevel) Then
                            extraEntries.Add(StringTable.GetString(1787), New ProgressTracker(StringTable.GetString(1787), thirdLevel, 100))
                            If Statuses.ContainsKey(StringTable.GetString(109015)) Then
                                Statuses(StringTable.GetString(109015)) = ValueKinds.[Enum].Valid
                            Else
                                Statuses.Add(StringTable.GetString(109015), ValueKinds.[Enum].Valid)
                            End If
                            If Statuses.ContainsKey(StringTable.GetString(109066)) Then
                                Statuses(StringTable.GetString(109066)) = ValueKinds.[Enum].Valid
                            Else
                                Statuses.Add(StringTable.GetString(109066), ValueKinds.[Enum].Valid)
                            End If
                        End If

                        If Integer.TryParse(Parser.GetSingle(pIp, StringTable.GetString(109123), pCommunity, pSnmpVersion, False, True, False, False, ValueKinds.[Enum].None), fourthLevel) Then
                            extraEntries.Add(StringTable.GetString(1802), New ProgressTracker(StringTable.GetString(1802), fourthLevel, 100))
                            If Statuses.ContainsKey(StringTable.GetString(109198)) Then
                                Statuses(StringTable.GetString(109198)) = ValueKinds.[Enum].Valid
                            Else
                                Statuses.Add(StringTable.GetString(109198), ValueKinds.[Enum].Valid)
                            End If
                            If Statuses.ContainsKey(StringTable.GetString(109247)) Then
                                Statuses(StringTable.GetString(109247)) = ValueKinds.[Enum].Valid
                            Else
                                Statuses.Add(StringTable.GetString(109247), ValueKinds.[Enum].Valid)
                            End If
                        End If
                    End If

                Case CallByName(CallByName(deviceClass, StringTable.GetString(107942), CallType.Get), StringTable.GetString(107951), CallType.Get) = StringTable.GetString(67512)
                    ' Depending on substrings of pModel, the table rows are discarded and replaced
                    ' by the results of the usage count parser or the page count parser. A model
                    ' matching neither keeps its table rows.
                    If pModel.Contains(StringTable.GetString(109302)) Then
                        entries.Clear()
                        entries.AddRange(UsageCountParser.ParseUsageCounts(pIp, pCommunity, pSnmpVersion, modeMatched, Parser))
                    ElseIf pModel.Contains(StringTable.GetString(109327)) Or pModel.Contains(StringTable.GetString(109344)) Then
                        entries.Clear()
                        entries.AddRange(PageCountParser.ParsePageCounts(pIp, pCommunity, pSnmpVersion, modeMatched, Parser))
                    End If

                    ' Levels are read from _pageFetcher when the 1767 entry is valid, or when
                    ' modeMatched holds and any other main entry is valid. The non-short-circuit
                    ' And evaluates all three IsEntryValid calls even when modeMatched is False.
                    ' The four levels go into extraEntries, so they replace the matching entries
                    ' in the merge.
                    If IsEntryValid(entries, StringTable.GetString(1767)) OrElse (modeMatched And (IsEntryValid(entries, StringTable.GetString(1778)) OrElse IsEntryValid(entries, StringTable.GetString(1787)) OrElse IsEntryValid(entries, StringTable.GetString(1802)))) Then
                        Dim readLevels As PageFetcher.ParseResult? = _pageFetcher.ReadLevels(pIp)
                        If readLevels.HasValue Then
                            With readLevels.Value
                                extraEntries.Add(StringTable.GetString(1767), New ProgressTracker(StringTable.GetString(1767), CInt(.Level1), 100))
                                extraEntries.Add(StringTable.GetString(1778), New ProgressTracker(StringTable.GetString(1778), CInt(.Level2), 100))
                                extraEntries.Add(StringTable.GetString(1787), New ProgressTracker(StringTable.GetString(1787), CInt(.Level3), 100))
                                extraEntries.Add(StringTable.GetString(1802), New ProgressTracker(StringTable.GetString(1802), CInt(.Level4), 100))
                            End With
                        End If
                    End If

                Case CallByName(CallByName(deviceClass, StringTable.GetString(107942), CallType.Get), StringTable.GetString(107951), CallType.Get) = StringTable.GetString(70140)
                    ' For each main key whose Total is -2 and whose Current is zero or more, the
                    ' entry is rebuilt with maximum 100. A Nothing Total or Current makes the
                    ' nullable comparison Nothing, which If treats as False, so such entries stay
                    ' unchanged. The -2 written by the final loop comes later and is never seen
                    ' here.
                    If entries.ContainsKey(StringTable.GetString(1767)) Then
                        If entries(StringTable.GetString(1767)).Total = -2 Then
                            If entries(StringTable.GetString(1767)).Current >= 0 Then
                                entries(StringTable.GetString(1767)) = New ProgressTracker(StringTable.GetString(1767), entries(StringTable.GetString(1767)).Current, 100)
                            End If
                        End If
                    End If
                    If entries.ContainsKey(StringTable.GetString(1778)) Then
                        If entries(StringTable.GetString(1778)).Total = -2 Then
                            If entries(StringTable.GetString(1778)).Current >= 0 Then
                                entries(StringTable.GetString(1778)) = New ProgressTracker(StringTable.GetString(1778), entries(StringTable.GetString(1778)).Current, 100)
                            End If
                        End If
                    End If
                    If entries.ContainsKey(StringTable.GetString(1787)) Then
                        If entries(StringTable.GetString(1787)).Total = -2 Then
                            If entries(StringTable.GetString(1787)).Current >= 0 Then
                                entries(StringTable.GetString(1787)) = New ProgressTracker(StringTable.GetString(1787), entries(StringTable.GetString(1787)).Current, 100)
                            End If
                        End If
                    End If
                    If entries.ContainsKey(StringTable.GetString(1802)) Then
                        If entries(StringTable.GetString(1802)).Total = -2 Then
                            If entries(StringTable.GetString(1802)).Current >= 0 Then
                                entries(StringTable.GetString(1802)) = New ProgressTracker(StringTable.GetString(1802), entries(StringTable.GetString(1802)).Current, 100)
                            End If
                        End If
                    End If

                Case CallByName(CallByName(deviceClass, StringTable.GetString(107942), CallType.Get), StringTable.GetString(107951), CallType.Get) = StringTable.GetString(11146)
                    ' For two exact models, Current is treated as a percentage of Total and turned
                    ' into an absolute amount while Total stays the same. Total 2000 and Current
                    ' 40 give 800; Total 7 and Current 50 give 3.5, which CType rounds to 4. If
                    ' either value is Nothing, the nullable arithmetic yields Nothing for the new
                    ' Current.
                    If pModel.ToUpper.Trim = StringTable.GetString(109361) OrElse pModel.ToUpper.Trim = StringTable.GetString(109396) Then
                        If entries.ContainsKey(StringTable.GetString(1767)) Then
                            entries(StringTable.GetString(1767)) = New ProgressTracker(StringTable.GetString(1767), CType(entries(StringTable.GetString(1767)).Total * (entries(StringTable.GetString(1767)).Current / 100), Integer?), entries(StringTable.GetString(1767)).Total)
                        End If
                        If entries.ContainsKey(StringTable.GetString(1778)) Then
                            entries(StringTable.GetString(1778)) = New ProgressTracker(StringTable.GetString(1778), CType(entries(StringTable.GetString(1778)).Total * (entries(StringTable.GetString(1778)).Current / 100), Integer?), entries(StringTable.GetString(1778)).Total)
                        End If
                        If entries.ContainsKey(StringTable.GetString(1787)) Then
                            entries(StringTable.GetString(1787)) = New ProgressTracker(StringTable.GetString(1787), CType(entries(StringTable.GetString(1787)).Total * (entries(StringTable.GetString(1787)).Current / 100), Integer?), entries(StringTable.GetString(1787)).Total)
                        End If
                        If entries.ContainsKey(StringTable.GetString(1802)) Then
                            entries(StringTable.GetString(1802)) = New ProgressTracker(StringTable.GetString(1802), CType(entries(StringTable.GetString(1802)).Total * (entries(StringTable.GetString(1802)).Current / 100), Integer?), entries(StringTable.GetString(1802)).Total)
                        End If
                    End If
            End Select

            ' With table rows present, each extra entry replaces the entry of the same key or is
            ' added. For the four main keys, the two formatted status keys are first set to the
            ' status stored under the bare key, or to None when Statuses has no bare key. That
            ' None overwrites a Valid recorded for the key earlier in the row loop.
            If entries IsNot Nothing AndAlso entries.Count > 0 Then
                If extraEntries IsNot Nothing AndAlso extraEntries.Count > 0 Then
                    For Each pair As KeyValuePair(Of String, ProgressTracker) In extraEntries
                        If pair.Key.ToUpper.Equals(StringTable.GetString(1767)) OrElse pair.Key.ToUpper.Equals(StringTable.GetString(1778)) OrElse pair.Key.ToUpper.Equals(StringTable.GetString(1787)) OrElse pair.Key.ToUpper.Equals(StringTable.GetString(1802)) Then
                            Dim firstKey As String = String.Format(StringTable.GetString(107829), pair.Key.ToUpper)
                            Dim secondKey As String = String.Format(StringTable.GetString(107872), pair.Key.ToUpper)
                            Dim pairKind As ValueKinds.[Enum] = If(Statuses.ContainsKey(pair.Key), Statuses(pair.Key), ValueKinds.[Enum].None)
                            If Statuses.ContainsKey(firstKey) Then
                                Statuses(firstKey) = pairKind
                            Else
                                Statuses.Add(firstKey, pairKind)
                            End If
                            If Statuses.ContainsKey(secondKey) Then
                                Statuses(secondKey) = pairKind
                            Else
                                Statuses.Add(secondKey, pairKind)
                            End If
                        End If

                        If entries.ContainsKey(pair.Key) Then
                            entries(pair.Key) = pair.Value
                        Else
                            entries.AddPair(pair)
                        End If
                    Next
                End If
            ElseIf extraEntries IsNot Nothing AndAlso extraEntries.Count > 0 Then
                ' With no table rows, extraEntries becomes the result as it is, and the status
                ' update for main keys above is skipped.
                entries = New EntryDictionary(Of String, ProgressTracker)(extraEntries)
            End If

            ' In this final pass, an entry whose Current and Total both equal entry 4414 gets -2
            ' in both. The four main keys are then moved into the ByRef outputs.
            For Each key As String In entries.GetKeys()
                If entries(key).Current = StringTable.GetString(4414) Then
                    If entries(key).Total = StringTable.GetString(4414) Then
                        entries(key).Current = -2
                        entries(key).Total = -2
                    End If
                End If

                ' The four main supplies leave the list here and go into the ByRef outputs, so
                ' the returned list holds only the remaining supplies. An output whose key
                ' never appears keeps whatever the caller passed in. A Nothing Current or
                ' Total likewise leaves that output as the caller passed it.
                Select Case True
                    Case key.ToUpper.Equals(StringTable.GetString(1767))
                        If entries(key).Current.HasValue Then pLevel1 = CStr(entries(key).Current.Value)
                        If entries(key).Total.HasValue Then pMax1 = CStr(entries(key).Total.Value)
                        entries.Remove(key)
                    Case key.ToUpper.Equals(StringTable.GetString(1778))
                        If entries(key).Current.HasValue Then pLevel2 = CStr(entries(key).Current.Value)
                        If entries(key).Total.HasValue Then pMax2 = CStr(entries(key).Total.Value)
                        entries.Remove(key)
                    Case key.ToUpper.Equals(StringTable.GetString(1787))
                        If entries(key).Current.HasValue Then pLevel3 = CStr(entries(key).Current.Value)
                        If entries(key).Total.HasValue Then pMax3 = CStr(entries(key).Total.Value)
                        entries.Remove(key)
                    Case key.ToUpper.Equals(StringTable.GetString(1802))
                        If entries(key).Current.HasValue Then pLevel4 = CStr(entries(key).Current.Value)
                        If entries(key).Total.HasValue Then pMax4 = CStr(entries(key).Total.Value)
                        entries.Remove(key)
                End Select
            Next
        Catch ex As Exception
            entries = New EntryDictionary(Of String, ProgressTracker)()
        End Try

        ' The remaining entries, without the four main keys, are returned as a list; after a
        ' failure this list is empty.
        Return entries.GetValues()
    End Function

#End Region

End Class
