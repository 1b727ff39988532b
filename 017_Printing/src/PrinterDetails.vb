''' <summary>
''' Reads a set of positive integer values from one device through Reader, using the given address,
''' community and timeout, and stores them in Cache under fixed keys. The constructor fills Cache in
''' a fixed order: first five settings, each with a fallback query, then option values, then
''' paper-size entries. The paper-size entries come from two tables matched by position. Only
''' positive integers are stored, so a key missing from Cache means the device gave nothing usable
''' for it. PaperNameMapBuilder is separate: it pairs two tables read from the supplied
''' ValueResolver into a name-to-value map.
''' </summary>
Public Class PrinterOptions
    Inherits RecordParser

    ''' <summary>
    ''' These three fields are set before any query runs, because AddSetting, AddOption and
    ''' LoadPaperSizes all read them.
    ''' </summary>
    Private ip As String
    Private community As String
    Private timeout As Integer

    Public Sub New(ByVal ip As String, ByVal community As String, ByVal timeout As Integer, ByRef scanSource As ValueResolver, ByVal addExpectedOIDs As Boolean)
        MyBase.New(scanSource)
        Me.ip = ip
        Me.community = community
        Me.timeout = timeout

        ' Both queries in each pair store under the same key. The second query runs only when the
        ' first gives no positive integer, so each key gets at most one value from a pair.
        If Not AddSetting(StringTable.GetString(15318), StringTable.GetString(169)) Then
            AddSetting(StringTable.GetString(15331), StringTable.GetString(169))
        End If
        If Not AddSetting(StringTable.GetString(15344), StringTable.GetString(15357)) Then
            AddSetting(StringTable.GetString(15386), StringTable.GetString(15357))
        End If
        If Not AddSetting(StringTable.GetString(15399), StringTable.GetString(15412)) Then
            AddSetting(StringTable.GetString(15435), StringTable.GetString(15412))
        End If
        If Not AddSetting(StringTable.GetString(15448), StringTable.GetString(15461)) Then
            AddSetting(StringTable.GetString(15494), StringTable.GetString(15461))
        End If
        If Not AddSetting(StringTable.GetString(15507), StringTable.GetString(10086)) Then
            AddSetting(StringTable.GetString(15520), StringTable.GetString(10086))
        End If

        ' addExpectedOIDs only widens the option list. Settings and paper sizes are read either
        ' way.
        LoadOptions(addExpectedOIDs)
        LoadPaperSizes()
    End Sub

    ''' <summary>
    ''' Appends oid to a fixed prefix, queries Reader, and stores the parsed number under key only
    ''' when it is above zero. "0", negative, empty or non-numeric replies leave Cache untouched and
    ''' return False. The parsed number is stored, not the raw reply, so a reply of " 007" is stored
    ''' as "7".
    ''' </summary>
    Private Function AddOption(ByVal oid As String, ByVal key As String) As Boolean
        Dim count As Integer
        If Integer.TryParse(Reader.GetValue(ip, StringTable.GetString(13207) & oid, community, timeout, False, True, False, False, ValueKinds.[Enum].None), count) Then
            If count > 0 Then
                Cache.Add(key, CStr(count))
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Works the same way as AddOption but uses a different fixed prefix. The constructor uses the
    ''' Boolean result to decide whether to try the fallback query.
    ''' </summary>
    Private Function AddSetting(ByVal oid As String, ByVal key As String) As Boolean
        Dim count As Integer
        If Integer.TryParse(Reader.GetValue(ip, StringTable.GetString(13272) & oid, community, timeout, False, True, False, False, ValueKinds.[Enum].None), count) Then
            If count > 0 Then
                Cache.Add(key, CStr(count))
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Each of the four groups always runs four queries, and runs five more when addExpectedOIDs is
    ''' set. That makes 16 queries with the flag off and 36 with it on. Results are ignored, so a
    ''' failed query just leaves its key out.
    ''' </summary>
    Private Sub LoadOptions(ByVal addExpectedOIDs As Boolean)
        AddOption(StringTable.GetString(13329), StringTable.GetString(8456))
        AddOption(StringTable.GetString(13342), StringTable.GetString(13355))
        AddOption(StringTable.GetString(13374), StringTable.GetString(8494))
        AddOption(StringTable.GetString(13387), StringTable.GetString(13400))
        If addExpectedOIDs Then
            AddOption(StringTable.GetString(13421), StringTable.GetString(13434))
            AddOption(StringTable.GetString(13467), StringTable.GetString(13480))
            AddOption(StringTable.GetString(13501), StringTable.GetString(13514))
            AddOption(StringTable.GetString(13531), StringTable.GetString(13544))
            AddOption(StringTable.GetString(13567), StringTable.GetString(13580))
        End If

        AddOption(StringTable.GetString(13611), StringTable.GetString(13624))
        AddOption(StringTable.GetString(13659), StringTable.GetString(13672))
        AddOption(StringTable.GetString(13705), StringTable.GetString(13718))
        AddOption(StringTable.GetString(13747), StringTable.GetString(13760))
        If addExpectedOIDs Then
            AddOption(StringTable.GetString(13795), StringTable.GetString(13808))
            AddOption(StringTable.GetString(13855), StringTable.GetString(13868))
            AddOption(StringTable.GetString(13903), StringTable.GetString(13916))
            AddOption(StringTable.GetString(13947), StringTable.GetString(13960))
            AddOption(StringTable.GetString(13997), StringTable.GetString(14010))
        End If

        AddOption(StringTable.GetString(14055), StringTable.GetString(14068))
        AddOption(StringTable.GetString(14113), StringTable.GetString(14126))
        AddOption(StringTable.GetString(14169), StringTable.GetString(14182))
        AddOption(StringTable.GetString(14221), StringTable.GetString(14234))
        If addExpectedOIDs Then
            AddOption(StringTable.GetString(14279), StringTable.GetString(14292))
            AddOption(StringTable.GetString(14349), StringTable.GetString(14362))
            AddOption(StringTable.GetString(14407), StringTable.GetString(14420))
            AddOption(StringTable.GetString(14461), StringTable.GetString(14474))
            AddOption(StringTable.GetString(14521), StringTable.GetString(14534))
        End If

        AddOption(StringTable.GetString(14589), StringTable.GetString(14602))
        AddOption(StringTable.GetString(14651), StringTable.GetString(14664))
        AddOption(StringTable.GetString(14711), StringTable.GetString(14724))
        AddOption(StringTable.GetString(14767), StringTable.GetString(14780))
        If addExpectedOIDs Then
            AddOption(StringTable.GetString(14829), StringTable.GetString(14842))
            AddOption(StringTable.GetString(14903), StringTable.GetString(14916))
            AddOption(StringTable.GetString(14965), StringTable.GetString(14978))
            AddOption(StringTable.GetString(15023), StringTable.GetString(15036))
            AddOption(StringTable.GetString(15087), StringTable.GetString(15100))
        End If
    End Sub

    Private Sub LoadPaperSizes()
        Dim sizes As Dictionary(Of String, String)
        Dim counts As Dictionary(Of String, String)
        Dim values As String()
        Dim index As Integer
        Try
            ' The first table supplies size codes and the second the matching amounts. Entries are
            ' matched by position, not by key.
            sizes = Reader.GetTable(ip, StringTable.GetString(15159), community, timeout, False, False)
            counts = Reader.GetTable(ip, StringTable.GetString(15228), community, timeout, False, False)
            ' If either table is missing or empty, nothing is cached.
            If sizes IsNot Nothing AndAlso sizes.Count > 0 AndAlso counts IsNot Nothing AndAlso counts.Count > 0 Then
                ' Copying the values into an array lets the loop reach the counts by the same
                ' position it has reached in sizes.
                values = New String(counts.Values.Count - 1) {}
                counts.Values.CopyTo(values, 0)
                For Each entry As KeyValuePair(Of String, String) In sizes
                    If Not String.IsNullOrEmpty(entry.Value) Then
                        Dim name As String = GetPaperSizeName(entry.Value)
                        If Not String.IsNullOrEmpty(name) Then
                            Dim count As Integer = 0
                            If Integer.TryParse(values(index), count) Then
                                ' TryParse here is only a check. The raw text is what gets cached,
                                ' so "0025" is stored as "0025".
                                If CDbl(values(index)) > 0 Then
                                    ' A second entry that maps to a name already in Cache makes
                                    ' Add throw, and the Catch then ends the loop early.
                                    Cache.Add(name, values(index))
                                End If
                            End If
                        End If
                    End If
                    ' index advances for every sizes entry, including skipped ones, so the pairing
                    ' stays aligned. If counts is shorter than sizes, values(index) throws and the
                    ' Catch ends the loop. Entries cached before that point stay in Cache.
                    index += 1
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns a numeric code into an upper-case name. A code that matches a PaperSizes member gives
    ''' that member's name with one fixed substring removed. Any other integer gives a fixed prefix
    ''' followed by the number. Non-numeric input gives "", which LoadPaperSizes skips. For example,
    ''' "15" becomes A4, which then passes through the replacement and ToUpper.
    ''' </summary>
    Private Function GetPaperSizeName(ByVal value As String) As String
        Dim name As String = ""
        Try
            Dim number As Integer
            If Integer.TryParse(value, number) Then
                Dim sizeName As String = [Enum].ToObject(GetType(PaperSizes), number).ToString()
                ' For a value with no named member, Enum.ToString returns its digits. So "20"
                ' yields "20", this parse succeeds, and the prefix branch is chosen.
                If Not Integer.TryParse(sizeName, number) Then
                    name = sizeName.Replace(StringTable.GetString(99), "")
                Else
                    name = StringTable.GetString(15297) & CStr(number)
                End If
            End If
        Catch ex As Exception
        End Try
        Return name.ToUpper()
    End Function

    ''' <summary>
    ''' Codes the device may report for sizes and media. Names beginning with an underscore let a
    ''' leading digit form a valid identifier.
    ''' </summary>
    Private Enum PaperSizes As Integer
        other = 0
        unknown = 1
        A3 = 14
        A4 = 15
        A5 = 16
        A6 = 17
        B4 = 25
        B5 = 26
        B6 = 27
        Ledger = 31
        _11X14 = 33
        Legal = 37
        Letter = 39
        Executive = 42
        Statement = 43
        _4X6 = 47
        FLS = 50
        Chinese8K = 57
        Chinese16K = 58
        JPost = 61
        EnvelopeCom10 = 64
        EnvelopeDL = 66
        EnvelopeC6 = 68
        Yokuei1Gou = 71
        Yokuei4Gou = 74
        Yokuei6Gou = 76
        A3Wide = 114
        OtherMediaType = 208
        UnknownMediaType = 209
        PlainPaper = 210
        PlainPaper2Side = 211
        PlainPaperRecycled = 212
        PlainPaperExclusive = 214
        PlainPaperColor = 216
        Thick = 220
        Thick1 = 222
        Thick12Side = 223
        Thick2 = 224
        Thick22Side = 225
        Thick3 = 226
        Thick32Side = 227
        OHP = 230
        Thin = 236
        Envelope = 240
        Envelope2Side = 241
        Label = 242
        PostCard = 244
        Letterhead = 246
        Tab = 248
    End Enum
End Class

''' <summary>
''' Builds a lookup from one table's values to another's, matched by their order in each table.
''' </summary>
Public Class PaperNameMapBuilder
    ''' <summary>
    ''' Filled only by the constructor. ReadOnly fixes the reference, not the contents.
    ''' </summary>
    Public ReadOnly PaperNameMap As Dictionary(Of String, String)

    Public Sub New(ByVal ip As String, ByVal community As String, ByVal timeout As Integer, ByRef scanSource As ValueResolver)
        PaperNameMap = New Dictionary(Of String, String)
        Dim names As New List(Of String)
        Dim values As List(Of String)

        ' A Nothing table is replaced by an empty dictionary, so the loop runs zero times. Only
        ' the values are kept and the keys are dropped.
        For Each entry As KeyValuePair(Of String, String) In If(scanSource.GetTable(ip, StringTable.GetString(15533), community, timeout, True, False), New Dictionary(Of String, String))
            names.Add(entry.Value)
        Next

        values = New List(Of String)
        ' The second table is read the same way. Its entries line up with names only by position.
        For Each entry As KeyValuePair(Of String, String) In If(scanSource.GetTable(ip, StringTable.GetString(15598), community, timeout, True, False), New Dictionary(Of String, String))
            values.Add(entry.Value)
        Next

        ' Pairing stops at the shorter list, so if values is longer its extra entries are dropped.
        ' If either table is empty, the map stays empty.
        For index As Integer = 0 To Math.Min(names.Count, values.Count) - 1
            ' Dictionary.Add throws if a name appears twice. A name with no value at the same
            ' position is left out.
            PaperNameMap.Add(names(index), values(index))
        Next
    End Sub
End Class
