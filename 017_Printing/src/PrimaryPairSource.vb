' Builds a string-keyed table of device values when the object is constructed, by querying a
' ValueResolver with the given address, community and port. Fourteen entries each come straight
' from one query. Two more come either from direct queries or, for models that IsListedModel
' accepts, from comparing pairs of queried integers. A last, optional entry combines two of the
' stored counts. All the filling happens in New, and the class does not change Cache after that.
Imports DalmeBex.Common
Imports DalmeBex.DCA.Common
Imports DalmeBex.DCA.ScanEngine.Common

Public Class PrimaryPairSource

    ''' <summary>
    ''' Keys come from StringTable lookups. Values are whatever the resolver returned, so a value
    ''' may be empty or Nothing.
    ''' </summary>
    Public Cache As Dictionary(Of String, String)

    Public Sub New(ByVal address As String, ByVal community As String, _
                    ByVal port As Integer, ByRef resolver As ValueResolver, _
                    ByVal model As String)

        Cache = New Dictionary(Of String, String)

        ' Every query uses the same flags and ValueKinds.None. Dictionary.Add throws if a key is
        ' already present, so every looked-up key in this constructor must be distinct.
        Cache.Add(StringTable.Lookup(31048), _
            resolver.QueryValue(address, StringTable.Lookup(31103), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(31190), _
            resolver.QueryValue(address, StringTable.Lookup(31243), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(31330), _
            resolver.QueryValue(address, StringTable.Lookup(31383), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(31470), _
            resolver.QueryValue(address, StringTable.Lookup(31521), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(31608), _
            resolver.QueryValue(address, StringTable.Lookup(31661), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(31748), _
            resolver.QueryValue(address, StringTable.Lookup(31799), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(31886), _
            resolver.QueryValue(address, StringTable.Lookup(31937), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(32024), _
            resolver.QueryValue(address, StringTable.Lookup(32073), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(32160), _
            resolver.QueryValue(address, StringTable.Lookup(32207), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(32294), _
            resolver.QueryValue(address, StringTable.Lookup(32339), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(32426), _
            resolver.QueryValue(address, StringTable.Lookup(32501), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(32586), _
            resolver.QueryValue(address, StringTable.Lookup(32659), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(32744), _
            resolver.QueryValue(address, StringTable.Lookup(32817), community, port, False, True, False, False, ValueKinds.None))

        Cache.Add(StringTable.Lookup(32902), _
            resolver.QueryValue(address, StringTable.Lookup(32973), community, port, False, True, False, False, ValueKinds.None))

        ' Starting at "" means these two keys are always added below, with an empty value when
        ' nothing usable was found.
        Dim result1 As String = ""
        Dim result2 As String = ""

        ' Models that are not listed take their two values from direct queries. Listed models
        ' derive each value by comparing two other queried numbers.
        If Not IsListedModel(model) Then

            result1 = resolver.QueryValue(address, StringTable.Lookup(33058), community, port, False, True, False, False, ValueKinds.None)

            result2 = resolver.QueryValue(address, StringTable.Lookup(33143), community, port, False, True, False, False, ValueKinds.None)
        Else
            Dim paperFeederCapacity As String = resolver.QueryValue(address, StringTable.Lookup(33228), community, port, False, True, False, False, ValueKinds.None)

            Dim sheetFeederCapacity As String = resolver.QueryValue(address, StringTable.Lookup(33317), community, port, False, True, False, False, ValueKinds.None)

            If Not String.IsNullOrEmpty(paperFeederCapacity) Then
                If Not String.IsNullOrEmpty(sheetFeederCapacity) Then
                    ' Passing the literal 0 only tests whether the text parses. The parsed number
                    ' is thrown away, and Parse runs again below.
                    If Int32.TryParse(paperFeederCapacity, 0) Then
                        If Int32.TryParse(sheetFeederCapacity, 0) Then
                            ' Stores the Boolean as text. For example, "250" and "250" give
                            ' "True", while "250" and "500" give "False". If either value is empty
                            ' or not an integer, result1 stays "".
                            result1 = CStr(Int32.Parse(paperFeederCapacity) = Int32.Parse(sheetFeederCapacity))
                        End If
                    End If
                End If
            End If

            Dim paperPath1 As String = resolver.QueryValue(address, StringTable.Lookup(33406), community, port, False, True, False, False, ValueKinds.None)
            Dim paperPath2 As String = resolver.QueryValue(address, StringTable.Lookup(33495), community, port, False, True, False, False, ValueKinds.None)

            If Not String.IsNullOrEmpty(paperPath1) Then
                If Not String.IsNullOrEmpty(paperPath2) Then
                    If Int32.TryParse(paperPath1, 0) Then
                        If Int32.TryParse(paperPath2, 0) Then
                            ' The same rule as result1: "True" or "False" when both texts parse,
                            ' otherwise "".
                            result2 = CStr(Int32.Parse(paperPath1) = Int32.Parse(paperPath2))
                        End If
                    End If
                End If
            End If
        End If

        Cache.Add(StringTable.Lookup(33586), result1)
        Cache.Add(StringTable.Lookup(33675), result2)


        ' Both keys were added above, so the ContainsKey checks hold. The Nothing checks cover a
        ' resolver that returned Nothing for either query.
        If Cache.ContainsKey(StringTable.Lookup(32160)) AndAlso Cache(StringTable.Lookup(32160)) IsNot Nothing AndAlso Cache.ContainsKey(StringTable.Lookup(32294)) AndAlso Cache(StringTable.Lookup(32294)) IsNot Nothing Then
            Dim plex As Integer = 0
            ' The -1 defaults do not survive, because TryParse sets its output to 0 when parsing
            ' fails. Either way, non-positive counts are skipped below.
            Dim doubleSidedScanCount As Integer = -1
            Dim singleSidedScanCount As Integer = -1

            Int32.TryParse(Cache(StringTable.Lookup(32160)), doubleSidedScanCount)
            Int32.TryParse(Cache(StringTable.Lookup(32294)), singleSidedScanCount)

            ' The first count is weighted twice. For example, counts 3 and 5 give 3*2 + 5 = 11,
            ' and a count of 3 with an unparseable second value gives 6.
            If doubleSidedScanCount > 0 Then
                plex += doubleSidedScanCount * 2
            End If

            If singleSidedScanCount > 0 Then
                plex += singleSidedScanCount
            End If

            ' The entry is added only when the total is positive, so readers of Cache must handle
            ' this key being absent.
            If plex > 0 Then
                Cache.Add(StringTable.Lookup(33762), CStr(plex))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns whether the model, after being upper-cased and trimmed, exactly equals one of two
    ''' StringTable entries. For example, " abc " is compared as "ABC".
    ''' </summary>
    Private Function IsListedModel(ByVal model As String) As Boolean
        Dim models = New List(Of String)({StringTable.Lookup(31016), StringTable.Lookup(31027)})
        ' List.Contains uses exact, case-sensitive string equality, so any matching entry has to
        ' be stored upper-case with no surrounding spaces.
        Dim result As Boolean = models.Contains(model.ToUpper().Trim())

        If result Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
