' Three parsers each fill the inherited Cache dictionary in their constructors from values fetched
' through the ValueResolver for one address, community and port. FlagParser reads one integer and
' records, for each named bit, which of two strings applies. ErrorCodeParser2 reads two integers
' and records the text mapped to each known code. RecordValidator walks six tables, joins them row
' by row and sets State. The first two replace Cache with an empty dictionary when anything in
' their constructors throws, while RecordValidator lets exceptions escape to its caller.
#Region "Models"
Public Class FlagParser
    Inherits RecordParser

#Region "Variables"
    ''' <summary>
    ''' Bit masks tested against the fetched integer. Bits &amp;H10 to &amp;H80 and those above
    ''' &amp;H400 have no name here, so they produce no entries.
    ''' </summary>
    Private Const FlagValue1 As Integer = &H1
    Private Const FlagValue2 As Integer = &H2
    Private Const FlagValue4 As Integer = &H4
    Private Const FlagValue8 As Integer = &H8

    Private Const FlagValue256 As Integer = &H100
    Private Const FlagValue512 As Integer = &H200
    Private Const FlagValue1024 As Integer = &H400

    ''' <summary>
    ''' Built only after the fetched value parses, so it stays Nothing when parsing fails.
    ''' </summary>
    Private flagMap As Dictionary(Of String, Integer)
#End Region

#Region "Constructors"
    Public Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef client As ValueResolver)
        MyBase.New(client)

        Try
            Dim searchResult As Integer
            Dim oid As String = StringTable.GetString(10135)
            Dim flag1 As Boolean = False
            Dim flag2 As Boolean = False
            Dim flag3 As Boolean = False
            Dim flag4 As Boolean = False
            Dim valueType As ValueKinds.[Enum] = Nothing
            ' Entries are added only when the returned text parses as an integer; otherwise this
            ' constructor adds nothing to Cache.
            If Integer.TryParse(client.GetValue(address, oid, community, port, flag1, flag2, flag3, flag4, valueType), searchResult) Then
                InitializeVariables()
                For Each entry As KeyValuePair(Of String, Integer) In flagMap
                    ' Each key is a shared prefix plus the flag name, and its value is one of two
                    ' strings chosen by whether the mask bit is set. For example, a result of 257
                    ' (&H101) sets the FlagValue1 and FlagValue256 entries to the first string and
                    ' the other five entries to the second.
                    Cache.Add(String.Concat(StringTable.GetString(10198), entry.Key), CStr(IIf((entry.Value And searchResult) <> 0, StringTable.GetString(10217), StringTable.GetString(10226))))
                Next
            End If
        Catch
            ' Any exception, whether from GetValue or from a duplicate key in Add, throws away
            ' entries already added by replacing Cache with an empty dictionary.
            Cache = New Dictionary(Of String, String)
        End Try
    End Sub

    Private Sub InitializeVariables()
        flagMap = New Dictionary(Of String, Integer)
        flagMap.Add(StringTable.GetString(10062), FlagValue1)
        flagMap.Add(StringTable.GetString(10077), FlagValue2)
        flagMap.Add(StringTable.GetString(10086), FlagValue4)
        flagMap.Add(StringTable.GetString(10095), FlagValue8)
        flagMap.Add(StringTable.GetString(10102), FlagValue256)
        flagMap.Add(StringTable.GetString(10111), FlagValue512)
        flagMap.Add(StringTable.GetString(10124), FlagValue1024)
    End Sub
#End Region

End Class

Public Class ErrorCodeParser2
    Inherits RecordParser

#Region "Variables"
    ''' <summary>
    ''' Only these eleven codes have text. Any other code adds nothing, including the 0 left by a
    ''' failed parse.
    ''' </summary>
    Private Const Code3 As Integer = 3
    Private Const Code4 As Integer = 4
    Private Const Code5 As Integer = 5
    Private Const Code7 As Integer = 7
    Private Const Code9 As Integer = 9
    Private Const Code11 As Integer = 11
    Private Const Code12 As Integer = 12
    Private Const Code13 As Integer = 13
    Private Const Code14 As Integer = 14
    Private Const Code15 As Integer = 15
    Private Const Code16 As Integer = 16

    Private codeMap As Dictionary(Of Integer, String)
#End Region

#Region "Constructors"
    Public Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef client As ValueResolver)
        MyBase.New(client)

        Try
            ' Built before the queries because both lookups below depend on it.
            InitializeVariables()
            Dim firstResult As Integer
            Dim baseOid As String = StringTable.GetString(10396)

            Dim flag1 As Boolean = False
            Dim flag2 As Boolean = False
            Dim flag3 As Boolean = False
            Dim flag4 As Boolean = False
            Dim valueType As ValueKinds.[Enum] = Nothing
            Dim firstOid As String = baseOid & StringTable.GetString(4409)
            ' The TryParse result is ignored. On failure firstResult is 0, which is not in
            ' codeMap, so no entry is added. For example, a reply of "7" adds the text for Code7
            ' under the first key.
            Integer.TryParse(client.GetValue(address, firstOid, community, port, flag1, flag2, flag3, flag4, valueType), firstResult)
            If (codeMap.ContainsKey(firstResult)) Then
                Cache.Add(StringTable.GetString(10463), codeMap(firstResult))
            End If

            Dim secondResult As Integer
            ' Resets the arguments so the second query starts from the same inputs as the first.
            flag2 = False
            flag4 = False
            flag1 = False
            flag3 = False
            valueType = Nothing
            Dim secondOid As String = baseOid & StringTable.GetString(4395)
            Integer.TryParse(client.GetValue(address, secondOid, community, port, flag1, flag2, flag3, flag4, valueType), secondResult)
            If (codeMap.ContainsKey(secondResult)) Then
                Cache.Add(StringTable.GetString(10492), codeMap(secondResult))
            End If
        Catch
            ' An exception in the second query also drops the entry already added from the first
            ' query.
            Cache = New Dictionary(Of String, String)
        End Try
    End Sub

    Private Sub InitializeVariables()
        codeMap = New Dictionary(Of Integer, String)
        codeMap.Add(Code3, StringTable.GetString(10237))
        codeMap.Add(Code4, StringTable.GetString(10248))
        codeMap.Add(Code5, StringTable.GetString(10259))
        codeMap.Add(Code7, StringTable.GetString(10274))
        codeMap.Add(Code9, StringTable.GetString(10291))
        codeMap.Add(Code11, StringTable.GetString(10302))
        codeMap.Add(Code12, StringTable.GetString(10319))
        codeMap.Add(Code13, StringTable.GetString(10336))
        codeMap.Add(Code14, StringTable.GetString(10351))
        codeMap.Add(Code15, StringTable.GetString(10370))
        codeMap.Add(Code16, StringTable.GetString(10385))
    End Sub
#End Region
End Class

Public Class RecordValidator
    Inherits RecordParser

#Region "Variables"
    Public ReadOnly Property State() As ValueKinds.[Enum]
        Get
            Return currentState
        End Get
    End Property
    ''' <summary>
    ''' Left at the enum's default when typeList is empty and no list holds Nothing.
    ''' </summary>
    Private currentState As ValueKinds.[Enum] = Nothing
#End Region

#Region "Constructors"
    Public Sub New(ByVal address As String, ByVal community As String, ByVal port As Integer, ByRef client As ValueResolver)
        MyBase.New(client)

        ' Each walked table is reduced to a list of its values, and rows are matched across the
        ' six lists by position alone.
        Dim typeList As List(Of String) = New StringMap(Of String, String)(client.WalkTable(address, StringTable.GetString(10653), community, port, True, False)).ToValueList()
        Dim unitList As List(Of String) = New StringMap(Of String, String)(client.WalkTable(address, StringTable.GetString(10724), community, port, True, False)).ToValueList()
        Dim valueList As List(Of String) = New StringMap(Of String, String)(client.WalkTable(address, StringTable.GetString(10795), community, port, True, False)).ToValueList()
        Dim valueList2 As List(Of String) = New StringMap(Of String, String)(client.WalkTable(address, StringTable.GetString(10866), community, port, True, False)).ToValueList()
        Dim valueList3 As List(Of String) = New StringMap(Of String, String)(client.WalkTable(address, StringTable.GetString(10937), community, port, True, False)).ToValueList()
        Dim valueList4 As List(Of String) = New StringMap(Of String, String)(client.WalkTable(address, StringTable.GetString(11008), community, port, True, False)).ToValueList()

        ' The Nothing check below runs after this one, so a Nothing in any list overrides hp_style
        ' with hp_style_halt.
        If (typeList.Count >= 1) Then
            currentState = ValueKinds.[Enum].hp_style
        End If
        If (typeList.Contains(Nothing) OrElse
            unitList.Contains(Nothing) OrElse
            valueList.Contains(Nothing) OrElse
            valueList2.Contains(Nothing) OrElse
            valueList3.Contains(Nothing) OrElse
            valueList4.Contains(Nothing)) Then
            currentState = ValueKinds.[Enum].hp_style_halt
        End If

        ' Rows are driven by typeList. Rows past the end of unitList are skipped. Where a value
        ' list is shorter, its value becomes "", and AddValue skips that value.
        For i As Integer = 0 To typeList.Count - 1
            Dim unitValue As String
            If (unitList.Count - 1 >= i) Then
                unitValue = unitList(i)
            Else : Continue For
            End If
            Dim typeValue As String
            If (typeList.Count - 1 >= i) Then
                typeValue = typeList(i)
            Else : typeValue = ""
            End If
            Dim value1 As String
            If (valueList.Count - 1 >= i) Then
                value1 = valueList(i)
            Else : value1 = ""
            End If
            Dim value2 As String
            If (valueList2.Count - 1 >= i) Then
                value2 = valueList2(i)
            Else : value2 = ""
            End If
            Dim value3 As String
            If (valueList3.Count - 1 >= i) Then
                value3 = valueList3(i)
            Else : value3 = ""
            End If
            Dim value4 As String
            If (valueList4.Count - 1 >= i) Then
                value4 = valueList4(i)
            Else : value4 = ""
            End If
            ' CInt throws on text that is not numeric, and nothing in this constructor catches it.
            ' For example, unit 1 and type 2 give GetString(10629) & GetString(10530), and an
            ' unlisted type 5 gives GetString(444) & "5".
            Dim key As String = String.Concat(GetUnitName(CInt(unitValue)), GetTypeName(CInt(typeValue)))
            AddValue(key, value1, Cache)
            ' The other three values use the same row key behind distinct prefixes, so each row
            ' yields up to four entries.
            AddValue(String.Concat(StringTable.GetString(11079), key), value2, Cache)
            AddValue(String.Concat(StringTable.GetString(11094), key), value3, Cache)
            AddValue(String.Concat(StringTable.GetString(11119), key), value4, Cache)
        Next
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' A code without a case gets the shared text followed by the code's decimal digits, so unknown
    ''' codes still produce distinct names.
    ''' </summary>
    Private Function GetTypeName(ByVal code As Integer) As String
        Dim result As String = ""
        Select Case (code)
            Case 1
                result = StringTable.GetString(10521)
            Case 2
                result = StringTable.GetString(10530)
            Case 6
                result = StringTable.GetString(10551)
            Case 7
                result = StringTable.GetString(10570)
            Case 8
                result = StringTable.GetString(10589)
            Case Else
                result = StringTable.GetString(444) & code
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Same pattern as GetTypeName, here for unit codes 0 to 4.
    ''' </summary>
    Private Function GetUnitName(ByVal code As Integer) As String
        Dim result As String = ""
        Select Case (code)
            Case 0
                result = StringTable.GetString(10608)
            Case 1
                result = StringTable.GetString(10629)
            Case 2
                result = StringTable.GetString(10642)
            Case 3
                result = StringTable.GetString(10102)
            Case 4
                result = StringTable.GetString(10095)
            Case Else
                result = StringTable.GetString(444) & code
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Skips null, empty and one reserved value. Keeps the first value stored for a key, so when
    ''' two rows produce the same key, the later row's value is dropped.
    ''' </summary>
    Private Sub AddValue(ByVal key As String, ByVal value As String, ByRef target As Dictionary(Of String, String))
        If (Not String.IsNullOrEmpty(value)) Then
            If (Not value = StringTable.GetString(10057)) Then
                If (Not target.ContainsKey(key)) Then
                    target.Add(key, value)
                End If
            End If
        End If
    End Sub
#End Region

End Class
#End Region
