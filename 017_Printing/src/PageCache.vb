''' <summary>
''' Builds a dictionary of ProgressTracker objects, keyed by name, from the key/count pairs that the
''' PackedCounts base class exposes in Counts. For each pair, TranslateKey first maps the raw key to
''' the key that CreateTracker tests. CreateTracker then either encodes the integer value in one of
''' several ways, chosen by that key, or returns Nothing to drop the pair. NormalizeName folds
''' several keys onto one shared name, so more than one input pair can target the same Entries slot,
''' and the constructor decides which tracker wins. Entries is filled only in the constructor, but
''' it is a public, writable field.
''' </summary>
Public Class PageCache
Inherits PackedCounts

    ''' <summary>
    ''' Keyed by tracker Name with the default String comparer, so lookups are case-sensitive and
    ''' names differing only in case occupy separate slots.
    ''' </summary>
    Public Entries As New Dictionary(Of String, ProgressTracker)

    Public Sub New(ByVal packed As String)
        ' The base constructor must run first because the loop below reads Counts. What the True
        ' argument does is defined in PackedCounts.
        MyBase.New(packed, True)
        For Each item As KeyValuePair(Of String, Integer) In Counts
            Dim key As String = TranslateKey(item.Key)
            Dim tracker As ProgressTracker = CreateTracker(key, item.Value)
            If Not tracker Is Nothing Then
                If Not tracker.Name Is Nothing Then
                    ' The first tracker seen for a name is kept. A later tracker with the same
                    ' name replaces it only when its Current is zero or more and the stored
                    ' Current is negative. For example, stored -3 and new 2 means replace; stored
                    ' 1 and new 4 keeps 1; stored -3 and new -5 keeps -3.
                    If Not Entries.ContainsKey(tracker.Name) Then
                        Entries.Add(tracker.Name, tracker)
                    Else
                        If tracker.Current >= 0 Then
                            If Entries(tracker.Name).Current < 0 Then
                                Entries(tracker.Name) = tracker
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    Private Enum CacheState
        Idle
        Loading
        Ready
        Stale
        Evicted
    End Enum

    ''' <summary>
    ''' Turns one translated key and its raw count into a tracker. The Select on name picks the
    ''' encoding, and returning Nothing tells the constructor to skip the pair.
    ''' </summary>
    Private Function CreateTracker(ByVal name As String, ByVal value As Integer) As ProgressTracker
        Dim tracker As New ProgressTracker
        ' With holds the instance created above. Branches that assign a new ProgressTracker to
        ' tracker change what is returned, but With still points at the first instance, so those
        ' branches never use the dot members.
        With tracker
            Select Case name
                ' Total is fixed at -2 and Current is set from a value code: 1 gives -3, 2 gives
                ' -10002, 3, 5 and 6 give -10003, and 4 gives -5. Any other value leaves Current
                ' at whatever ProgressTracker starts with.
                Case StringTable.GetString(609), StringTable.GetString(630), StringTable.GetString(649), StringTable.GetString(674)
                    .Name = NormalizeName(name)
                    .Total = -2
                    Select Case value
                        Case 1
                            .Current = -3
                        Case 2
                            .Current = -10002
                        Case 3
                            .Current = -10003
                        Case 4
                            .Current = -5
                        Case 5
                            .Current = -10003
                        Case 6
                            .Current = -10003
                        Case Else
                            'do nothing
                    End Select
                Case StringTable.GetString(697), StringTable.GetString(714), StringTable.GetString(729), StringTable.GetString(750)
                    ' Hex gives uppercase digits with no padding. Three digits split as 1 + 2 and
                    ' four as 2 + 2, so Hex(2660) = "A64" gives "A" and "64". Longer text reads
                    ' only its first four digits, and shorter text is padded with leading zeros
                    ' to three digits.
                    Dim hexText As String = Hex(value).PadLeft(3, "0"c)
                    Dim current As Integer
                    Dim total As Integer
                    ' Hex(4660) is "1234", so Current comes from "12" and Total from "34". Hex(5)
                    ' pads to "005", so Current comes from "0" and Total from "05". Each part is
                    ' prefixed with string-table entry 164 and converted with CLng before being
                    ' narrowed to Integer.
                    If hexText.Length = 3 Then
                        current = CLng(StringTable.GetString(164) & hexText.Substring(0, 1))
                    Else
                        current = CLng(StringTable.GetString(164) & hexText.Substring(0, 2))
                    End If
                    If hexText.Length = 3 Then
                        total = CLng(StringTable.GetString(164) & hexText.Substring(1, 2))
                    Else
                        total = CLng(StringTable.GetString(164) & hexText.Substring(2, 2))
                    End If
                    .Name = NormalizeName(name)
                    .Total = total
                    .Current = current
                Case StringTable.GetString(769), StringTable.GetString(798), StringTable.GetString(858), StringTable.GetString(825), StringTable.GetString(908), StringTable.GetString(889), StringTable.GetString(948), StringTable.GetString(925)
                    ' The / operator is floating division in Visual Basic, so a value of 250
                    ' passes 2.5 before the constructor's parameter type applies, and 100 is
                    ' passed as the third argument. Only this branch normalizes the name; the next
                    ' two keep it as given.
                    tracker = New ProgressTracker(NormalizeName(name), value / 100, 100)
                Case StringTable.GetString(969), StringTable.GetString(986), StringTable.GetString(1003), StringTable.GetString(1022), StringTable.GetString(1041), StringTable.GetString(1058), StringTable.GetString(1073), StringTable.GetString(1088), StringTable.GetString(1103), StringTable.GetString(1118), StringTable.GetString(1143), StringTable.GetString(1174), StringTable.GetString(1203)
                    tracker = New ProgressTracker(name, value / 100, 100)
                Case StringTable.GetString(1230)
                    tracker = New ProgressTracker(name, value / 100, 100)
                ' Same scheme as the first branch, except the name is not normalized, value 4
                ' gives -10003 instead of -5, and only values 1 through 4 are coded.
                Case StringTable.GetString(1251)
                    .Name = name
                    .Total = -2
                    Select Case value
                        Case 1
                            .Current = -3
                        Case 2
                            .Current = -10002
                        Case 3
                            .Current = -10003
                        Case 4
                            .Current = -10003
                        Case Else
                            'do nothing
                    End Select
                ' This and the following Nothing branches make the constructor discard these keys
                ' entirely, so they never appear in Entries.
                Case StringTable.GetString(1280)
                    Return Nothing
                Case StringTable.GetString(1299), StringTable.GetString(1312), StringTable.GetString(1325), StringTable.GetString(1338)
                    Return Nothing
                Case StringTable.GetString(1353), StringTable.GetString(1370), StringTable.GetString(1395), StringTable.GetString(1426), StringTable.GetString(1455)
                    Return Nothing
                Case StringTable.GetString(1482), StringTable.GetString(1501), StringTable.GetString(1528), StringTable.GetString(1561), StringTable.GetString(1592)
                    Return Nothing
                Case StringTable.GetString(1621)
                    Return Nothing
                Case StringTable.GetString(1640)
                    Return Nothing
                Case StringTable.GetString(1657)
                    Return Nothing
                Case StringTable.GetString(1672)
                    Return Nothing
                Case StringTable.GetString(1687)
                    Return Nothing
                Case StringTable.GetString(1702)
                    Return Nothing
                Case StringTable.GetString(1727)
                    Return Nothing
                Case StringTable.GetString(1750)
                    Return Nothing
            End Select
        End With
        ' A key that matches no Case returns the untouched default tracker. The constructor keeps
        ' it only if ProgressTracker's default Name is not Nothing.
        Return tracker
    End Function

    ''' <summary>
    ''' Candidates are tested in order and the first match wins. The input is trimmed and uppercased
    ''' before the Contains check, but the table entry is compared as stored. On a match the table
    ''' entry itself is returned, so different inputs containing it collapse to one name; otherwise
    ''' the input is returned unchanged and untrimmed.
    ''' </summary>
    Private Function NormalizeName(ByVal text As String) As String
        Select Case True
            Case text.Trim.ToUpper.Contains(StringTable.GetString(1767))
                Return StringTable.GetString(1767)
            Case text.Trim.ToUpper.Contains(StringTable.GetString(1778))
                Return StringTable.GetString(1778)
            Case text.Trim.ToUpper.Contains(StringTable.GetString(1787))
                Return StringTable.GetString(1787)
            Case text.Trim.ToUpper.Contains(StringTable.GetString(1802))
                Return StringTable.GetString(1802)
            Case Else
                Return text
        End Select
    End Function

    ''' <summary>
    ''' Maps raw keys from Counts onto the keys that CreateTracker's cases test, including the keys
    ''' whose trackers CreateTracker then discards by returning Nothing.
    ''' </summary>
    Private Function TranslateKey(ByVal key As String) As String
        Select Case key
            Case StringTable.GetString(1815)
                Return StringTable.GetString(1482)
            Case StringTable.GetString(1820)
                Return StringTable.GetString(609)
            Case StringTable.GetString(1825)
                Return StringTable.GetString(630)
            Case StringTable.GetString(1830)
                Return StringTable.GetString(649)
            Case StringTable.GetString(1835)
                Return StringTable.GetString(674)
            Case StringTable.GetString(1840)
                Return StringTable.GetString(1299)
            Case StringTable.GetString(1845)
                Return StringTable.GetString(1312)
            Case StringTable.GetString(1850)
                Return StringTable.GetString(1325)
            Case StringTable.GetString(1855)
                Return StringTable.GetString(969)
            Case StringTable.GetString(1860)
                Return StringTable.GetString(1621)
            Case StringTable.GetString(1865)
                Return StringTable.GetString(1640)
            Case StringTable.GetString(1870)
                Return StringTable.GetString(1657)
            Case StringTable.GetString(1875)
                Return StringTable.GetString(1280)
            Case StringTable.GetString(1880)
                Return StringTable.GetString(1251)
            Case StringTable.GetString(1885)
                Return StringTable.GetString(1672)
            Case StringTable.GetString(1890)
                Return StringTable.GetString(1687)
            Case StringTable.GetString(1895)
                Return StringTable.GetString(1702)
            Case StringTable.GetString(1900)
                Return StringTable.GetString(1727)
            Case StringTable.GetString(1905)
                Return StringTable.GetString(1353)
            Case StringTable.GetString(1910)
                Return StringTable.GetString(1338)
            Case StringTable.GetString(1915)
                Return StringTable.GetString(1750)
            Case StringTable.GetString(1920)
                Return StringTable.GetString(986)
            Case StringTable.GetString(1925)
                Return StringTable.GetString(1003)
            Case StringTable.GetString(1930)
                Return StringTable.GetString(1022)
            Case StringTable.GetString(1935)
                Return StringTable.GetString(1041)
            Case StringTable.GetString(1940)
                Return StringTable.GetString(1058)
            Case StringTable.GetString(1945)
                Return StringTable.GetString(1073)
            Case StringTable.GetString(1950)
                Return StringTable.GetString(769)
            Case StringTable.GetString(1955)
                Return StringTable.GetString(798)
            Case StringTable.GetString(1960)
                Return StringTable.GetString(825)
            Case StringTable.GetString(1965)
                Return StringTable.GetString(858)
            Case StringTable.GetString(1970)
                Return StringTable.GetString(1501)
            Case StringTable.GetString(1975)
                Return StringTable.GetString(1528)
            Case StringTable.GetString(1980)
                Return StringTable.GetString(1561)
            Case StringTable.GetString(1985)
                Return StringTable.GetString(1370)
            Case StringTable.GetString(1990)
                Return StringTable.GetString(1395)
            Case StringTable.GetString(1995)
                Return StringTable.GetString(1426)
            Case StringTable.GetString(2000)
                Return StringTable.GetString(1118)
            Case StringTable.GetString(2005)
                Return StringTable.GetString(1143)
            Case StringTable.GetString(2010)
                Return StringTable.GetString(1174)
            Case StringTable.GetString(2015)
                Return StringTable.GetString(1088)
            Case StringTable.GetString(2020)
                Return StringTable.GetString(1103)
            Case StringTable.GetString(2025)
                Return StringTable.GetString(1592)
            Case StringTable.GetString(2030)
                Return StringTable.GetString(1455)
            Case StringTable.GetString(2035)
                Return StringTable.GetString(1203)
            Case StringTable.GetString(2040)
                Return StringTable.GetString(889)
            Case StringTable.GetString(2045)
                Return StringTable.GetString(908)
            Case StringTable.GetString(2050)
                Return StringTable.GetString(925)
            Case StringTable.GetString(2055)
                Return StringTable.GetString(948)
            Case StringTable.GetString(2060)
                Return StringTable.GetString(1230)
            Case StringTable.GetString(493)
                Return StringTable.GetString(697)
            Case StringTable.GetString(2065)
                Return StringTable.GetString(714)
            Case StringTable.GetString(2070)
                Return StringTable.GetString(729)
            Case StringTable.GetString(2075)
                Return StringTable.GetString(750)
            ' An unlisted key is appended to entry 164 and converted with CLng, and the resulting
            ' number is appended to entry 444. Text that does not convert makes CLng throw
            ' InvalidCastException, which escapes through the constructor. The resulting key may
            ' also match no case in CreateTracker.
            Case Else
                Return StringTable.GetString(444) & CLng(StringTable.GetString(164) & key)
        End Select
    End Function

End Class
