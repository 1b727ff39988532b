' Turns one device's four parallel query tables into a dictionary of scan counters, plus an
' overall status. The constructor fetches paper-size names, scan-type names and two count columns
' through the resolver, and keeps each table's values in the order it returned them. It then walks
' the rows by index and pairs entries across the four lists. Each valid row gives two dictionary
' keys built from string-table pieces, with GetScanTypeName supplying the scan-type text. Rows
' whose names cannot be shown are logged and skipped.
Imports DalmeBex.DCA.ScanEngine.Network.Vendors.Lexmark

Public Class LexmarkScanCounters
    Inherits RecordParser

    ''' <summary>
    ''' Starts as Good and is changed only inside the constructor; the last assignment wins, so a
    ''' row failure in the loop replaces an earlier QueryError with ValueError.
    ''' </summary>
    Public ReadOnly Status As ValueKinds.Enum = ValueKinds.Enum.Good
    ''' <summary>
    ''' A count that did not parse as an integer is stored as Nothing, so callers must handle a key
    ''' whose value is missing.
    ''' </summary>
    Public ReadOnly ScanCounts As New Dictionary(Of String, Integer?)

    ''' <summary>
    ''' All four queries use the same address, community and timeout, and rows are matched purely by
    ''' position in the returned tables.
    ''' </summary>
    Public Sub New(ByVal address As String, ByVal community As String, ByVal timeout As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)
        Dim sizeNames As New List(Of String)
        Dim typeNames As New List(Of String)
        Dim firstCounts As New List(Of String)
        Dim secondCounts As New List(Of String)

        ' Only the values are kept, in enumeration order; the table keys are dropped, so the four
        ' tables must come back in matching row order.
        For Each entry As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(26514), community, timeout, True, False)
            sizeNames.Add(entry.Value)
        Next
        For Each entry As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(26569), community, timeout, True, False)
            typeNames.Add(entry.Value)
        Next
        For Each entry As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(26624), community, timeout, True, False)
            firstCounts.Add(entry.Value)
        Next
        For Each entry As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(26679), community, timeout, True, False)
            secondCounts.Add(entry.Value)
        Next

        ' A Nothing value in any table marks a failed query. Otherwise, unequal list lengths mark
        ' a value error, but the loop still runs over typeNames.
        If sizeNames.Contains(Nothing) OrElse typeNames.Contains(Nothing) OrElse firstCounts.Contains(Nothing) OrElse secondCounts.Contains(Nothing) Then
            Status = ValueKinds.Enum.QueryError
        ElseIf typeNames.Count <> sizeNames.Count OrElse typeNames.Count <> firstCounts.Count OrElse typeNames.Count <> secondCounts.Count Then
            Status = ValueKinds.Enum.ValueError
        End If

        ' When another list is shorter than typeNames, indexing it throws, and the Catch marks
        ' ValueError for that row instead of stopping the loop.
        For index As Integer = 0 To typeNames.Count - 1
            Try
                Dim firstCount As Integer? = Nothing
                Dim firstText As String = firstCounts(index)
                Dim parsed As Integer = 0
                ' TryParse guards the conversion, so text such as "n/a" leaves the count as
                ' Nothing rather than throwing; "42" becomes 42.
                If Integer.TryParse(firstText, parsed) Then
                    firstCount = CInt(firstCounts(index))
                End If
                Dim secondCount As Integer? = Nothing
                Dim secondText As String = secondCounts(index)
                parsed = 0
                If Integer.TryParse(secondText, parsed) Then
                    secondCount = CInt(secondCounts(index))
                End If
                ' Size and type texts are parsed as enum member names. Text that matches no member
                ' throws, and the row is counted as a value error.
                Dim sizeValue As Integer = CInt(System.Enum.Parse(GetType(PaperSizes.Enum), sizeNames(index)))
                Dim scanType As scanCountType = CType(System.Enum.Parse(GetType(scanCountType), typeNames(index)), scanCountType)
                Dim sizeName As String = PaperSizes.GetDisplayName(CType(sizeValue, PaperSizes.Enum))
                Dim scanName As String = GetScanTypeName(scanType)
                ' A size or scan type with no display text is logged with its raw names, and it
                ' adds no keys.
                If sizeName Is Nothing OrElse scanName Is Nothing Then
                    Logger.Log(String.Format(StringTable.GetString(26734), sizeNames(index), typeNames(index)))
                Else
                    ' Both keys share the prefix, scan-type text, separator and size text, and
                    ' differ only in the final suffix. If a key is already present, Add throws,
                    ' and the Catch sets ValueError.
                    ScanCounts.Add(StringTable.GetString(12809) & scanName & StringTable.GetString(99) & sizeName & StringTable.GetString(26823), firstCount)
                    ScanCounts.Add(StringTable.GetString(12809) & scanName & StringTable.GetString(99) & sizeName & StringTable.GetString(24867), secondCount)
                End If
            Catch ex As Exception
                Status = ValueKinds.Enum.ValueError
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Maps each of the fifteen ADF, flatbed and duplex scan types to its string-table text. Any
    ''' other value returns Nothing, which the constructor logs and skips.
    ''' </summary>
    Private Function GetScanTypeName(ByVal scanType As scanCountType) As String
        Dim result As String
        Select Case True
            Case scanType = scanCountType.copyAdf
                result = StringTable.GetString(26015)
            Case scanType = scanCountType.faxAdf
                result = StringTable.GetString(26032)
            Case scanType = scanCountType.scanToEmailAdf
                result = StringTable.GetString(26047)
            Case scanType = scanCountType.scanToNetAdf
                result = StringTable.GetString(26082)
            Case scanType = scanCountType.scanToLocalHostAdf
                result = StringTable.GetString(26113)
            Case scanType = scanCountType.copyFlatbed
                result = StringTable.GetString(26158)
            Case scanType = scanCountType.faxFlatbed
                result = StringTable.GetString(26183)
            Case scanType = scanCountType.scanToEmailFlatbed
                result = StringTable.GetString(26206)
            Case scanType = scanCountType.scanToNetFlatbed
                result = StringTable.GetString(26249)
            Case scanType = scanCountType.scanToLocalHostFlatbed
                result = StringTable.GetString(26288)
            Case scanType = scanCountType.copyDuplex
                result = StringTable.GetString(26341)
            Case scanType = scanCountType.faxDuplex
                result = StringTable.GetString(26364)
            Case scanType = scanCountType.scanToEmailDuplex
                result = StringTable.GetString(26385)
            Case scanType = scanCountType.scanToNetDuplex
                result = StringTable.GetString(26426)
            Case scanType = scanCountType.scanToLocalHostDuplex
                result = StringTable.GetString(26463)
            Case Else
                result = Nothing
        End Select
        Return result
    End Function
End Class
