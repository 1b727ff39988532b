' Builds delimited text fragments describing a network device by querying it through Parser and a
' DeviceStatusReader; each entry is a key and a value wrapped in separators from StringTable.
' CollectEntries and FormatRecords walk a subtree: they start at a base OID, fetch the next value
' repeatedly, and stop when the returned OID is empty or leaves the base prefix. FormatRecords
' also makes extra lookups for each row, keyed by the row index. MatchesFilter decides from vendor
' and sysObjectId whether a device belongs to a known set, and BuildValueSummary reports default
' values looked up for a sysObjectId. Every function except BuildValueSummary catches all
' exceptions and returns an empty string or False.
Partial Public Class ReportBuilder2
    Implements IDisposable

    Private Function FlattenPairs(ByVal address As String, ByVal community As String, ByVal maxRepititions As Integer) As String
        Dim retVal As String = ""

        Try
            ' Each cache entry becomes an opening separator, the key, a key/value separator, the
            ' value and a closing separator, so an empty cache yields an empty string.
            For Each rv As KeyValuePair(Of String, String) In New DeviceStatusReader(address, community, maxRepititions, Parser).Cache
                retVal = retVal & StringTable.GetString(88767) & rv.Key & StringTable.GetString(35317) & rv.Value & StringTable.GetString(23677)
            Next
        Catch
            ' Any failure while reading or iterating discards what was already built, so callers
            ' get either the full list or nothing.
            retVal = ""
        End Try

        Return retVal
    End Function

    Private Function MatchesFilter(ByVal vendor As String, ByVal sysObjectId As String) As Boolean
        Dim retVal As Boolean = False

        Try
            ' Trimming and upper-casing make the vendor test ignore case and surrounding spaces. A
            ' null vendor or sysObjectId throws a NullReferenceException, which the Catch turns
            ' into False.
            Dim vendorUpper As String = vendor.Trim().ToUpper()
            Select Case vendorUpper
                Case StringTable.GetString(70861)
                    ' Only the first vendor accepts several sysObjectId fragments, and any one of
                    ' the three is enough. A vendor that matches no Case leaves retVal False.
                    If sysObjectId.ToUpper.Contains(StringTable.GetString(90695)) _
                        Or sysObjectId.ToUpper.Contains(StringTable.GetString(90738)) _
                        Or sysObjectId.ToUpper.Contains(StringTable.GetString(90763)) Then retVal = True
                    Exit Select
                Case StringTable.GetString(67512)
                    If sysObjectId.ToUpper.Contains(StringTable.GetString(91227)) Then retVal = True
                    Exit Select
                Case StringTable.GetString(68199)
                    If sysObjectId.ToUpper.Contains(StringTable.GetString(3864)) Then retVal = True
                    Exit Select
            End Select
        Catch
            retVal = False
        End Try

        Return retVal
    End Function

    Private Function CollectEntries(ByVal address As String, ByVal community As String, ByVal maxRepetitions As Integer) As String
        Dim retVal As String = ""

        Try
            Dim currentOid As String = ""
            Dim value As String = ""
            Dim name As String = ""
            Dim data As String = ""

            currentOid = StringTable.GetString(67182)
            ' This first call positions currentOid at the first entry under the base. If that
            ' entry already lies outside the base prefix, nothing is collected.
            value = Parser.GetNextValue(address, currentOid, community, maxRepetitions, False, False, True, False, ValueKinds.[Enum].None)
            If Left(currentOid, Len(StringTable.GetString(67182))) = StringTable.GetString(67182) Then
                ' The walk depends on each GetNextValue call moving currentOid forward. It ends
                ' when currentOid is empty or no longer starts with the base prefix.
                Do While currentOid <> ""
                    If Left(currentOid, Len(StringTable.GetString(67182))) <> StringTable.GetString(67182) Then
                        currentOid = ""
                        Exit Do
                    End If
                    If currentOid <> "" Then
                        Dim parts() As String
                        ' Only the token that GetToken picks at position 4 of the raw reply is
                        ' kept. After the split, only the first two parts are used and anything
                        ' after a second separator is dropped.
                        value = GetToken(value, 4, StringTable.GetString(45256))
                        parts = value.Split(New String() {StringTable.GetString(91246)}, StringSplitOptions.None)
                        ' A row with no separator ends the walk and returns the entries
                        ' already collected.
                        If parts.Length <= 1 Then
                            Return retVal
                        End If
                        name = parts(0)
                        data = parts(1)
                        ' A row with blank data is skipped, but the walk continues to the next
                        ' row.
                        If data.Trim() <> "" Then
                            retVal &= StringTable.GetString(91255) & name.Replace(StringTable.GetString(96), StringTable.GetString(99)) & StringTable.GetString(35317) & data & StringTable.GetString(23677)
                        End If
                    End If
                    ' This call advances to the next row, and it is the only place that updates
                    ' currentOid for the loop test.
                    value = Parser.GetNextValue(address, currentOid, community, maxRepetitions, False, False, True, False, ValueKinds.[Enum].None)
                Loop
            End If
        Catch
            retVal = ""
        End Try

        Return retVal
    End Function

    Private Function BuildValueSummary(ByVal sysObjectId As String) As String
        Dim retVal As String = String.Empty

        ' There is no Try here, so lookup or parsing errors reach the caller instead of producing
        ' an empty string.
        Dim results As ResultSet = Parser.GetOidLookupDictionary(StringTable.GetString(91284), sysObjectId, True, False)
        For Each prop As ResultItem In results
            If prop.Type = ValueKinds.[Enum].[Default] Then
                Dim intVal As New KeyValuePair(Of String, Single)
                If Not prop.DefaultValue Is Nothing Then
                    ' An item is reported only if its DefaultValue is set and GetTextValue
                    ' succeeds. The output uses the key and number that GetTextValue puts into
                    ' intVal, and the Single is formatted with the current culture.
                    If ValueParser.GetTextValue(StringTable.GetString(91284), prop.OidString, prop.DefaultValue, intVal) Then retVal &= StringTable.GetString(91357) & intVal.Key & StringTable.GetString(35317) & intVal.Value.ToString() & StringTable.GetString(23677)
                End If
            End If
        Next

        Return retVal
    End Function

    Public Function FormatRecords(ByVal address As String, ByVal deviceType As String, ByVal community As String, ByVal maxRepetitions As Integer) As String
        Dim retVal As String = ""

        Try
            Dim currentOid As String = ""
            Dim value As String = ""
            Dim description As String = ""
            Dim sizeText As String = ""
            Dim levelText As String = ""

            currentOid = StringTable.GetString(91392)
            value = Parser.GetNextValue(address, currentOid, community, maxRepetitions, False, False, True, False, ValueKinds.[Enum].None)
            If Left(currentOid, Len(StringTable.GetString(91392))) = StringTable.GetString(91392) Then
                Do While currentOid <> ""
                    If Left(currentOid, Len(StringTable.GetString(91392))) <> StringTable.GetString(91392) Then
                        currentOid = ""
                        Exit Do
                    End If
                    If currentOid <> "" Then
                        ' The row index is the walked OID with a base string removed. For example,
                        ' if currentOid is that base followed by 3, index is "3", and the size and
                        ' description OIDs below are their own bases with "3" appended.
                        Dim index As String = currentOid.Replace(StringTable.GetString(91441), "")
                        levelText = GetToken(value, 4, StringTable.GetString(45256))
                        sizeText = Parser.GetNextValue(address, StringTable.GetString(91492) & index, community, maxRepetitions, False, False, False, False, ValueKinds.[Enum].None)
                        description = Parser.GetNextValue(address, StringTable.GetString(91545) & index, community, maxRepetitions, False, False, False, False, ValueKinds.[Enum].None)
                        ' If the first description is blank, a second description OID is tried,
                        ' then a fixed placeholder, so every row gets a label.
                        If description.Trim() = "" Then
                            description = Parser.GetNextValue(address, StringTable.GetString(91598) & index, community, maxRepetitions, False, False, False, False, ValueKinds.[Enum].None)
                        End If
                        If description.Trim() = "" Then
                            description = StringTable.GetString(44751)
                        End If
                        ' When the label equals the placeholder, the index is appended so unnamed
                        ' rows stay distinct. Val turns size and level text into numbers: "512
                        ' bytes" gives 512, and empty or non-numeric text gives 0.
                        retVal &= StringTable.GetString(91651) & description.Replace(StringTable.GetString(96), StringTable.GetString(99)) & IIf(description.ToUpper().Trim() = StringTable.GetString(44751), StringTable.GetString(88) & index, "") & StringTable.GetString(35317) & Val(sizeText) & StringTable.GetString(88434) & Val(levelText) & StringTable.GetString(23677)
                    End If
                    value = Parser.GetNextValue(address, currentOid, community, maxRepetitions, False, False, True, False, ValueKinds.[Enum].None)
                Loop
            End If
        Catch
            retVal = ""
        End Try

        Return retVal
    End Function

End Class
