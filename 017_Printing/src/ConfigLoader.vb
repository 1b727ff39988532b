''' <summary>
''' Collects one device's counters into Cache: four direct reads, then a walk of the counter
''' table, then two group totals. Any exception ends the constructor, writes its message,
''' skips later steps and leaves Loaded False.
''' </summary>
Public Class ConfigLoader
    Inherits RecordParser
    ''' <summary>
    ''' Ends True only when the counter-table walk returns True and neither group total throws
    ''' afterwards, because the constructor's handler resets it to False.
    ''' </summary>
    Public Loaded As Boolean = False

    Public Sub New(ByVal sAddress As String, ByVal sCommunityString As String, ByVal iVersion As Integer, ByRef oResolver As ValueResolver)
        MyBase.New(oResolver)
        Try

            Cache.Add(StringTable.Lookup(169), oResolver._GetValue(sAddress, StringTable.Lookup(40098), sCommunityString, iVersion, False, True, False, False, ValueKinds.[Enum].STRING))
            Cache.Add(StringTable.Lookup(8528), oResolver._GetValue(sAddress, StringTable.Lookup(40159), sCommunityString, iVersion, False, True, False, False, ValueKinds.[Enum].STRING))
            Cache.Add(StringTable.Lookup(24233), oResolver._GetValue(sAddress, StringTable.Lookup(40220), sCommunityString, iVersion, False, True, False, False, ValueKinds.[Enum].STRING))
            Cache.Add(StringTable.Lookup(24162), oResolver._GetValue(sAddress, StringTable.Lookup(40281), sCommunityString, iVersion, False, True, False, False, ValueKinds.[Enum].STRING))

            ' The walk must run before the totals below, since both SumCounters calls read names
            ' that only table rows add to Cache; the totals run whatever the walk returns.
            Loaded = LoadCounterTable(sAddress, sCommunityString, iVersion, oResolver)

            ' The first argument is the key that receives the total and the rest are the keys
            ' summed; keys missing from Cache count as nothing.
            SumCounters(StringTable.Lookup(188), StringTable.Lookup(8456), StringTable.Lookup(13355), StringTable.Lookup(8494), StringTable.Lookup(39923))
            SumCounters(StringTable.Lookup(215), StringTable.Lookup(13434), StringTable.Lookup(38815), StringTable.Lookup(38770), StringTable.Lookup(38696), StringTable.Lookup(38743))

        Catch ex As Exception
            Loaded = False
            Console.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds up the numeric values of whichever listed keys are cached and stores the sum under
    ''' sTotalKey, overwriting any earlier value there.
    ''' </summary>
    Private Sub SumCounters(ByVal sTotalKey As String, ByVal ParamArray sKeys As String())
        Dim iTotal As Integer = 0
        For Each sKey As String In sKeys
            If Cache.ContainsKey(sKey) Then
                ' Val reads the leading number of the cached text and gives 0 for text with none,
                ' so "12" and "30" add up to 42 while "n/a" adds 0; a sum past Integer range makes
                ' CInt throw, which the constructor's handler catches.
                iTotal = CInt(iTotal + Val(Cache(sKey)))
            End If
        Next
        ' A zero total writes nothing, so an earlier value under sTotalKey stays and an absent key
        ' stays absent.
        If iTotal > 0 Then
            If Cache.ContainsKey(sTotalKey) Then
                Cache(sTotalKey) = iTotal.ToString()
            Else
                Cache.Add(sTotalKey, iTotal.ToString())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the walk reaches an OID outside the table prefix. On an empty OID, or
    ''' on any exception, it returns False; exceptions get that value as the Boolean default after
    ''' their message is written.
    ''' </summary>
    Private Function LoadCounterTable(ByVal sAddress As String, ByVal sCommunityString As String, ByVal iVersion As Integer, ByRef oResolver As ValueResolver) As Boolean
        Dim sOid As String = ""
        Dim sResult As String = ""
        Try
            sOid = StringTable.Lookup(38566)
            ' The loop ends only through the returns below, an exception, or sOid becoming empty.
            While sOid <> ""
                sResult = oResolver._GetValue(sAddress, sOid, sCommunityString, iVersion, False, False, True, False, ValueKinds.[Enum].STRING)
                If sOid = "" Then
                    Return False
                End If
                ' Reaching an OID that no longer starts with the table prefix counts as finishing
                ' the table.
                If Left(sOid, StringTable.Lookup(38566).Length) <> StringTable.Lookup(38566) Then
                    Return True
                End If
                If sOid <> "" Then
                    ' The counter code is the fourth tab-separated field of the result. Fewer
                    ' fields, or text CInt can't convert, throws and ends the whole walk through
                    ' the handler below.
                    Dim iCode As Integer = CInt(sResult.Split(ControlChars.Tab)(3))
                    Dim sValue As String
                    Dim sName As String
                    ' The value's OID is a second prefix plus what remains of sOid once every
                    ' occurrence of the table prefix is removed.
                    sValue = oResolver._GetValue(sAddress, StringTable.Lookup(38631) & sOid.Replace(StringTable.Lookup(38566), ""), sCommunityString, iVersion, False, True, False, False, ValueKinds.[Enum].STRING)
                    ' Codes with no entry in GetCounterName give "", and the check below skips
                    ' those rows.
                    sName = GetCounterName(iCode)
                    If sName.Trim() <> "" Then
                        ' The first value stored under a name wins. Codes 201, 605 and 620 share
                        ' one name, so only the earliest of those rows is kept, and direct reads
                        ' from the constructor are never replaced.
                        If Not Cache.ContainsKey(sName) Then
                            Cache(sName) = sValue
                        End If
                    End If
                End If
            End While
            If sOid = "" Then
                LoadCounterTable = False
            End If
        Catch ex As Exception
            Console.Write(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maps a numeric counter code from the table to its Cache key and returns "" for any code not
    ''' listed. Several codes share a key, such as 203 and 623, or 401, 607 and 640.
    ''' </summary>
    Private Function GetCounterName(ByVal iCode As Integer) As String
        Dim sName As String = ""
        Select Case iCode
            ' Codes 10, 200, 300 and 400 map to the same keys the constructor fills by direct
            ' reads, so rows with these codes never change those entries.
            Case 10
                sName = StringTable.Lookup(169)
            Case 200
                sName = StringTable.Lookup(24162)
            Case 201
                sName = StringTable.Lookup(8456)
            Case 202
                sName = StringTable.Lookup(38696)
            Case 203
                sName = StringTable.Lookup(13434)
            Case 300
                sName = StringTable.Lookup(24233)
            Case 301
                sName = StringTable.Lookup(8494)
            Case 302
                sName = StringTable.Lookup(38743)
            Case 400
                sName = StringTable.Lookup(8528)
            Case 401
                sName = StringTable.Lookup(13355)
            Case 402
                sName = StringTable.Lookup(38770)
            Case 403
                sName = StringTable.Lookup(38815)
            Case 600
                sName = StringTable.Lookup(38846)
            Case 601
                sName = StringTable.Lookup(38885)
            Case 602
                sName = StringTable.Lookup(38916)
            Case 603
                sName = StringTable.Lookup(38951)
            Case 604
                sName = StringTable.Lookup(8371)
            Case 605
                sName = StringTable.Lookup(8456)
            Case 606
                sName = StringTable.Lookup(13480)
            Case 607
                sName = StringTable.Lookup(13355)
            Case 608
                sName = StringTable.Lookup(38984)
            Case 609
                sName = StringTable.Lookup(39021)
            Case 610
                sName = StringTable.Lookup(39056)
            Case 611
                sName = StringTable.Lookup(39095)
            Case 612
                sName = StringTable.Lookup(38815)
            Case 613
                sName = StringTable.Lookup(39156)
            Case 614
                sName = StringTable.Lookup(39203)
            Case 620
                sName = StringTable.Lookup(8456)
            Case 621
                sName = StringTable.Lookup(39244)
            Case 622
                sName = StringTable.Lookup(39277)
            Case 623
                sName = StringTable.Lookup(13434)
            Case 630
                sName = StringTable.Lookup(8494)
            Case 631
                sName = StringTable.Lookup(38743)
            Case 640
                sName = StringTable.Lookup(13355)
            Case 641
                sName = StringTable.Lookup(38770)
            Case 642
                sName = StringTable.Lookup(38815)
            Case 650
                sName = StringTable.Lookup(39308)
            Case 651
                sName = StringTable.Lookup(39343)
            Case 652
                sName = StringTable.Lookup(39390)
            Case 653
                sName = StringTable.Lookup(39435)
            Case 700
                sName = StringTable.Lookup(39482)
            Case 701
                sName = StringTable.Lookup(6775)
            Case 702
                sName = StringTable.Lookup(39493)
            Case 703
                sName = StringTable.Lookup(39508)
            Case 870
                sName = StringTable.Lookup(39517)
            Case 871
                sName = StringTable.Lookup(39538)
            Case 873
                sName = StringTable.Lookup(39557)
            Case 874
                sName = StringTable.Lookup(39588)
            Case 822
                sName = StringTable.Lookup(39617)
            Case 823
                sName = StringTable.Lookup(39648)
            Case 854
                sName = StringTable.Lookup(39677)
            Case 855
                sName = StringTable.Lookup(39710)
            Case 856
                sName = StringTable.Lookup(39743)
            Case 900
                sName = StringTable.Lookup(39776)
            Case 901
                sName = StringTable.Lookup(39803)
            Case 902
                sName = StringTable.Lookup(39836)
            Case 903
                sName = StringTable.Lookup(39863)
            Case 904
                sName = StringTable.Lookup(39894)
            ' Code 905's name is also one of the keys summed by the first group total in the
            ' constructor.
            Case 905
                sName = StringTable.Lookup(39923)
            Case 906
                sName = StringTable.Lookup(39968)
            Case 1613
                sName = StringTable.Lookup(39999)
            Case 1614
                sName = StringTable.Lookup(40032)
            Case 1615
                sName = StringTable.Lookup(40065)
        End Select
        Return sName
    End Function

End Class
