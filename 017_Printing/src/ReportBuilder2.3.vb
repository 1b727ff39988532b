' Resolves one text value for a networked device from its host, manufacturer and model, mainly by
' queries through Parser, with other sources used as fallbacks. ResolveValue first normalizes the
' manufacturer and runs one vendor-specific branch. It then runs shared fallbacks in a fixed
' order: a generic query, extraction from a description, ResolveByType, ValidateFileName, and a
' downloaded page. Each fallback runs only while the result is empty or equals the string under
' key 4414, and that string is cleared to empty at the end. The method reads the fields
' _pjlValues, _pageFetcher, _port and Channel, may add to Statuses, and returns an empty string
' when an exception is caught inside the Try.
Imports System.Text.RegularExpressions

Partial Public Class ReportBuilder2
    Implements IDisposable

    Public Function ResolveValue(ByVal host As String, ByVal manufacturer As String, ByVal model As String, ByVal community As String, ByVal snmpVersion As Integer) As String
        Dim result As String = ""

        ' This call sits outside the Try, so an exception from it reaches the caller instead of
        ' producing an empty string. The fetched id is passed to ResolveByType further down.
        Dim enterpriseId As Long = Parser.GetEnterpriseId(host, community, snmpVersion)

        Try
            ' When the manufacturer equals key 68082 and the model contains key 69995, the
            ' manufacturer is rewritten to key 69995, so the Select takes the line-73 branch
            ' instead of the line-93 branch. The operator is And, not AndAlso, so both sides are
            ' evaluated; a Nothing model throws here, and the Catch then returns an empty string.
            If manufacturer = StringTable.GetString(68082) And model.ToUpper.Contains(StringTable.GetString(69995)) Then
                manufacturer = StringTable.GetString(69995)
            End If
            ' The manufacturer is trimmed and upper-cased before the comparison. Select Case
            ' checks the labels in order and takes the first one that is equal, so only one branch
            ' runs.
            Select Case UCase(Trim(manufacturer))
                Case StringTable.GetString(70844)
                    result = Parser.GetValue(host, StringTable.GetString(70928), community, snmpVersion, False, False, False, False)
                Case StringTable.GetString(68199)
                    result = Parser.GetValue(host, StringTable.GetString(70993), community, snmpVersion, False, False, False, False)
                    result = StripInvalidChars(result, StringTable.GetString(70511), False)
                Case StringTable.GetString(70861)
                    ' This branch looks the enterprise id up again instead of reusing
                    ' enterpriseId, and it picks the query key from that id.
                    Dim vendorId As Integer = Parser.GetEnterpriseId(host, community, snmpVersion)

                    If vendorId = 367 Then
                        result = Parser.GetValue(host, StringTable.GetString(71062), community, snmpVersion, False, False, False, False)
                    ElseIf vendorId = 130 Then
                        result = Parser.GetValue(host, StringTable.GetString(71121), community, snmpVersion, False, False, False, False)
                    Else
                        result = Parser.GetValue(host, StringTable.GetString(71121), community, snmpVersion, False, False, False, False)
                    End If
                Case StringTable.GetString(26844)
                    result = Parser.GetValue(host, StringTable.GetString(71188), community, snmpVersion, False, False, False, False)
                    ' The sources are tried in order: a second query, then the _pjlValues entry,
                    ' then a value extracted from the model string. Each one runs only while the
                    ' result so far is blank after trimming.
                    If Trim(result) = "" Then
                        result = Parser.GetValue(host, StringTable.GetString(71243), community, snmpVersion, False, False, False, False)
                    End If
                    If Trim(result) = "" AndAlso _pjlValues IsNot Nothing Then
                        Dim oidValue As String = FirstNonEmpty(_pjlValues.Entries(StringTable.GetString(71298)))
                        If Not String.IsNullOrEmpty(oidValue) Then
                            result = oidValue
                        End If
                    End If
                    If Trim(result) = "" Then result = SerialNumberParser.ExtractSerialNumber(model)
                    ' The removal applies to the result from whichever source supplied it.
                    result = result.Replace(StringTable.GetString(71345), "")
                Case StringTable.GetString(68545)
                    ' If the upper-cased model contains any listed key, the value comes from a
                    ' query. Otherwise it comes from _pageFetcher.QueryDevice, called with the
                    ' argument 5000.
                    If model.ToUpper.Contains(StringTable.GetString(71348)) OrElse model.ToUpper.Contains(StringTable.GetString(71373)) _
                        OrElse model.ToUpper.Contains(StringTable.GetString(71398)) OrElse model.ToUpper.Contains(StringTable.GetString(71423)) _
                        OrElse model.ToUpper.Contains(StringTable.GetString(71446)) OrElse model.ToUpper.Contains(StringTable.GetString(71471)) _
                        OrElse model.ToUpper.Contains(StringTable.GetString(71494)) OrElse model.ToUpper.Contains(StringTable.GetString(71519)) _
                        OrElse model.ToUpper.Contains(StringTable.GetString(71542)) OrElse model.ToUpper.Contains(StringTable.GetString(71567)) _
                        OrElse model.ToUpper.Contains(StringTable.GetString(71592)) OrElse model.ToUpper.Contains(StringTable.GetString(71615)) _
                        OrElse model.ToUpper.Contains(StringTable.GetString(71638)) OrElse model.ToUpper.Contains(StringTable.GetString(15663)) _
                        OrElse model.ToUpper.Contains(StringTable.GetString(71661)) OrElse model.ToUpper.Contains(StringTable.GetString(71684)) _
                        OrElse model.ToUpper.Contains(StringTable.GetString(71701)) OrElse model.ToUpper.Contains(StringTable.GetString(71718)) _
                        OrElse model.ToUpper.Contains(StringTable.GetString(71735)) OrElse model.ToUpper.Contains(StringTable.GetString(71752)) _
                        OrElse model.ToUpper.Contains(StringTable.GetString(71769)) OrElse model.ToUpper.Contains(StringTable.GetString(71792)) Then
                        result = Parser.GetValue(host, StringTable.GetString(71813), community, snmpVersion, False, False, False, False)
                    Else
                        result = _pageFetcher.QueryDevice(host, 5000)
                    End If
                Case StringTable.GetString(70155)
                    result = Parser.GetValue(host, StringTable.GetString(71888), community, snmpVersion, False, False, False, False)
                    ' When Channel.EnterpriseIds contains 367, the first query still runs, but its
                    ' result is overwritten by the query for key 71062.
                    If Channel.EnterpriseIds.Contains(367) Then
                        result = Parser.GetValue(host, StringTable.GetString(71062), community, snmpVersion, False, False, False, False)
                    End If
                Case StringTable.GetString(70140)
                    If model.ToUpper.IndexOf(StringTable.GetString(71949)) >= 0 Then
                        result = Parser.GetValue(host, StringTable.GetString(51553), community, snmpVersion, False, False, False, False)
                        result = result.Trim
                    Else
                        result = Parser.GetValue(host, StringTable.GetString(71972), community, snmpVersion, False, False, False, False)
                    End If
                Case StringTable.GetString(69995)
                    Dim candidate As String = Parser.GetValue(host, StringTable.GetString(72049), community, snmpVersion, False, False, False, False)
                    ' A candidate of five characters or fewer is discarded, so result stays "".
                    ' Len of Nothing is 0.
                    If Len(candidate) > 5 Then result = candidate
                Case StringTable.GetString(70872)
                    result = Parser.GetValue(host, StringTable.GetString(72124), community, snmpVersion, False, False, False, False)
                Case StringTable.GetString(70891)
                    result = Parser.GetValue(host, StringTable.GetString(72183), community, snmpVersion, False, False, False, False)
                Case StringTable.GetString(70906)
                    result = Parser.GetValue(host, StringTable.GetString(72224), community, snmpVersion, False, False, False, False)
                Case StringTable.GetString(67512)
                    ' This branch passes True in the fifth flag, unlike most other branches.
                    result = Parser.GetValue(host, StringTable.GetString(72295), community, snmpVersion, False, True, False, False)

                    If String.IsNullOrEmpty(result.Trim) Then
                        result = Parser.GetValue(host, StringTable.GetString(72346), community, snmpVersion, False, True, False, False)
                    End If

                    If String.IsNullOrEmpty(result.Trim) Then _pageFetcher.ResolveCachedPage(host, result)
                    ' IndexOf(...) <> 0 is true both when the key is absent (-1) and when it
                    ' appears after the start. Only a model that begins with the key skips this
                    ' step. If the pattern does not match, Groups(1).Value is "".
                    If String.IsNullOrEmpty(result.Trim) AndAlso model.ToUpper.IndexOf(StringTable.GetString(72399)) <> 0 Then
                        result = Regex.Match(Parser.GetValue(host, StringTable.GetString(72412), community, snmpVersion, False, True, False, False), StringTable.GetString(72465), RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.Multiline).Groups(1).Value
                    End If
                Case StringTable.GetString(68082)
                    result = Parser.GetValue(host, StringTable.GetString(72049), community, snmpVersion, False, False, False, False)
                Case StringTable.GetString(68574)
                    Dim lookup As New LookupResult(host, community, snmpVersion, Parser)
                    ' The value is taken only in the Valid state, and that state is recorded in
                    ' Statuses under key 71298.
                    If lookup.ValueState = ValueKinds.Enum.Valid Then
                        result = lookup.Value
                        Statuses.Add(StringTable.GetString(71298), ValueKinds.Enum.Valid)
                    End If
                Case StringTable.GetString(43287)
                    For Each pair As KeyValuePair(Of String, String) In Parser.GetValues(host, StringTable.GetString(72520), community, snmpVersion, True, False)
                        result = pair.Value
                    Next pair 'iterating is faster than accessing the indexer to get the value
                Case StringTable.GetString(70915)
                    result = Parser.GetValue(host, StringTable.GetString(72581), community, snmpVersion, False, True, False, False)
                ' This branch runs the same two steps as the case for key 68199.
                Case Else
                    result = Parser.GetValue(host, StringTable.GetString(70993), community, snmpVersion, False, False, False, False)
                    result = StripInvalidChars(result, StringTable.GetString(70511), False)
            End Select
            ' This generic query runs after any branch that produced nothing or produced the
            ' placeholder string.
            If String.IsNullOrEmpty(result) Or result = StringTable.GetString(4414) Then result = Parser.GetValue(host, StringTable.GetString(72295), community, snmpVersion, False, False, False, False)
            If InStr(UCase(model), StringTable.GetString(68587)) > 0 And (result = "" Or result = StringTable.GetString(72632)) Then
                Dim description As String = Parser.GetValue(host, StringTable.GetString(70789), community, snmpVersion, False, False, False, False)
                If description.Trim().Length > 0 Then
                    ' LastIndexOf is zero-based and Mid is one-based, so +2 starts just after a
                    ' one-character separator. Example: a separator at index 3 of a
                    ' seven-character description gives Mid a start of 5, which returns the last
                    ' three characters. If the separator is missing, the start is 1 and the whole
                    ' description is kept.
                    result = Mid(description, description.LastIndexOf(StringTable.GetString(23677)) + 2, description.Length)
                    result = result.Replace(StringTable.GetString(72643), "")
                    result = result.Replace(StringTable.GetString(96), "")
                    result = result.Trim
                End If
            End If
            If result = "" Or result = StringTable.GetString(4414) Then
                ' Or evaluates all four IndexOf checks. A match on either key in either the model
                ' or the manufacturer is enough to call ResolveByType.
                If model.ToUpper.IndexOf(StringTable.GetString(68215)) >= 0 Or model.ToUpper.IndexOf(StringTable.GetString(68204)) >= 0 Or manufacturer.ToUpper.IndexOf(StringTable.GetString(68215)) >= 0 Or manufacturer.ToUpper.IndexOf(StringTable.GetString(68204)) >= 0 Then
                    result = ResolveByType(model, enterpriseId, host, community, snmpVersion)
                End If
            End If

            If result = "" Or result = StringTable.GetString(4414) Then
                If model.ToUpper.IndexOf(StringTable.GetString(72650)) >= 0 Or manufacturer.ToUpper.IndexOf(StringTable.GetString(72650)) >= 0 Then
                    result = ValidateFileName(host, community, snmpVersion)
                End If
            End If
            ' The page is fetched only for matching models, when result is empty or holds the
            ' placeholder.
            If (result = "" Or result = StringTable.GetString(4414)) And (InStr(model, StringTable.GetString(70467)) > 0 OrElse InStr(model, StringTable.GetString(70478)) > 0) Then
                ' A new PageFetcher is built on _port for this step, separate from the
                ' _pageFetcher field. The address is a prefix key, then the host, then a suffix
                ' key.
                Dim fetcher As New PageFetcher(_port)
                Dim page = fetcher.DownloadText(StringTable.GetString(8596) & host & StringTable.GetString(72665))
                If Trim(page) <> "" Then fetcher.ComputeDifference(page, "", "", "", result)
            End If
            ' A placeholder that survived every fallback is returned as an empty string.
            If result = StringTable.GetString(4414) Then result = ""
        Catch ex As Exception
            result = ""
        End Try
        ' Surrounding whitespace is trimmed from every returned value.
        Return result.Trim
    End Function

End Class
