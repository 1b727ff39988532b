''' <summary>
''' Builds named usage counters for the device at ip from the same four groups that ParsePageCounts
''' reads, pairing entries by position and giving each row Current, Total, Percent and a Rank. Names
''' come from ClassifierUtils when a row's duplex value is a known code, and from the primary entry
''' otherwise. A row whose name is already taken is relabelled, held back and added at the end, with
''' Rank appended to tell it apart.
''' </summary>
Public Class UsageCountParser

    Public Shared Function ParseUsageCounts(ByVal ip As String, ByVal readCommunity As String, ByVal version As Integer, ByVal strictMatch As Boolean, ByRef manager As ValueResolver) As EntryDictionary(Of String, ProgressTracker)
        Dim toReturn As New EntryDictionary(Of String, ProgressTracker)
        Dim toReturnLateBound As New List(Of ProgressTracker)

        ' As in ParsePageCounts, entries line up by index; a short current or total list falls
        ' back to table entry 67500 and a short duplex list gives an empty string.
        Dim totalGroup As New StringMap(Of String, String)(manager.cf2b2e7dfe7791be8992f471f72fc2787(ip, StringTable.c8c581470eeb1be83d13fdcf348b6746b(66970), StringTable.c8c581470eeb1be83d13fdcf348b6746b(67021), readCommunity, version, True, False))
        Dim currentGroup As New StringMap(Of String, String)(manager.cf2b2e7dfe7791be8992f471f72fc2787(ip, StringTable.c8c581470eeb1be83d13fdcf348b6746b(67076), StringTable.c8c581470eeb1be83d13fdcf348b6746b(67127), readCommunity, version, True, False))
        Dim primaryGroup As New StringMap(Of String, String)(manager.cf2b2e7dfe7791be8992f471f72fc2787(ip, StringTable.c8c581470eeb1be83d13fdcf348b6746b(67182), StringTable.c8c581470eeb1be83d13fdcf348b6746b(67233), readCommunity, version, True, False))
        Dim duplexGroup As New StringMap(Of String, String)(manager.cf2b2e7dfe7791be8992f471f72fc2787(ip, StringTable.c8c581470eeb1be83d13fdcf348b6746b(67288), StringTable.c8c581470eeb1be83d13fdcf348b6746b(67339), readCommunity, version, True, False))

        If primaryGroup Is Nothing OrElse primaryGroup.Count <= 0 Then
            primaryGroup = New StringMap(Of String, String)(manager.cf2b2e7dfe7791be8992f471f72fc2787(ip, StringTable.c8c581470eeb1be83d13fdcf348b6746b(67394), StringTable.c8c581470eeb1be83d13fdcf348b6746b(67445), readCommunity, version, True, False))
        End If

        If Not primaryGroup Is Nothing Then
            If primaryGroup.Count > 0 Then
                Dim primaryKeys As List(Of String) = primaryGroup.c3b2612b57cc02bd1e03f0cecadcab02c()
                Dim currentKeys As List(Of String) = currentGroup.c3b2612b57cc02bd1e03f0cecadcab02c()
                Dim totalKeys As List(Of String) = totalGroup.c3b2612b57cc02bd1e03f0cecadcab02c()
                Dim duplexKeys As List(Of String) = duplexGroup.c3b2612b57cc02bd1e03f0cecadcab02c()
                For i As Integer = 0 To primaryKeys.Count - 1
                    Dim newCounters As New ProgressTracker
                    Dim oid As String = String.Empty
                    Dim currentCount As String = String.Empty
                    Dim totalCount As String = String.Empty
                    Dim duplex As String = String.Empty

                    If primaryKeys.Count - 1 >= i Then
                        oid = primaryKeys(i)
                    End If
                    If currentKeys.Count - 1 >= i Then
                        currentCount = currentKeys(i)
                    Else
                        currentCount = StringTable.c8c581470eeb1be83d13fdcf348b6746b(67500)
                    End If
                    If totalKeys.Count - 1 >= i Then
                        totalCount = totalKeys(i)
                    Else
                        totalCount = StringTable.c8c581470eeb1be83d13fdcf348b6746b(67500)
                    End If
                    If duplexKeys.Count - 1 >= i Then
                        duplex = duplexKeys(i)
                    Else
                        duplex = String.Empty
                    End If

                    With newCounters
                        If Integer.TryParse(currentCount, Nothing) Then
                            .Current = CInt(currentCount)
                        End If
                        If Integer.TryParse(totalCount, Nothing) Then
                            .Total = CInt(totalCount)
                        End If

                        Dim duplexValue As Integer? = Nothing
                        If Integer.TryParse(duplex, Nothing) Then
                            duplexValue = CInt(duplex)
                        End If

                        ' Rank comes from the string at position i of
                        ' primaryGroup.ce03f50955baaf3577a9b5d01ac4fbf01(), split on dots and
                        ' walked backwards until a nonzero part: "1.4.0" sets 0, then 4 and stops;
                        ' "0.0" ends with 0. Split returns at least one part, so Rank is assigned
                        ' at least once.
                        Dim indexStr As New List(Of String)(primaryGroup.ce03f50955baaf3577a9b5d01ac4fbf01()(i).Split("."c))
                        For index As Integer = indexStr.Count - 1 To 0 Step -1
                            .Rank = CInt(indexStr(index))
                            If CDbl(indexStr(index)) <> 0 Then Exit For
                        Next

                        If .Current.HasValue Then
                            If .Total.HasValue Then
                                newCounters.Percent = (.Current / .Total).Value * 100
                            End If
                        End If

                        ' Classifier naming applies only when the duplex value parses and
                        ' ClassifierUtils.IsKnownCode accepts it; any other row is named by its
                        ' primary entry itself.
                        If duplexValue.HasValue AndAlso ClassifierUtils.IsKnownCode(duplexValue.Value, True) Then
                            ' The fixed name, the same entry ParsePageCounts gives row 0, is used
                            ' only when the trimmed, upper-cased primary entry equals table entry
                            ' 67505 and exactly one duplex entry counts as a known code.
                            If oid.Trim.ToUpper = StringTable.c8c581470eeb1be83d13fdcf348b6746b(67505) AndAlso ClassifierUtils.CountKnownCodes(duplexKeys, True) = 1 Then
                                .Name = StringTable.c8c581470eeb1be83d13fdcf348b6746b(1767)
                            Else
                                .Name = ClassifierUtils.FindCategory(oid, strictMatch)

                                If String.IsNullOrEmpty(.Name) Then
                                    ' Second try: the string read for table entry 30109 with the
                                    ' 1-based row number appended is classified the same way; &
                                    ' binds looser than +, so row 2 appends "3".
                                    .Name = ClassifierUtils.FindCategory(manager.ce1fda039adb546ca37c54a9b02b5fb55(ip, StringTable.c8c581470eeb1be83d13fdcf348b6746b(30109) & i + 1, readCommunity, version, False, False, False, False, Nothing), strictMatch)
                                End If

                                If String.IsNullOrEmpty(.Name) Then
                                    ' Last resort: a label built by GetLabel from table entry
                                    ' 67512, the primary entry and the row index.
                                    .Name = ClassifierUtils.GetLabel(StringTable.c8c581470eeb1be83d13fdcf348b6746b(67512), oid, i, strictMatch)
                                End If
                            End If
                        Else
                            .Name = oid
                        End If
                    End With

                    ' A stored name is never overwritten: the row is relabelled with the GetLabel
                    ' form and held back until every row has been read.
                    If toReturn.ContainsKey(newCounters.Name) Then
                        newCounters.Name = ClassifierUtils.GetLabel(StringTable.c8c581470eeb1be83d13fdcf348b6746b(67512), oid, i, strictMatch)
                        toReturnLateBound.Add(newCounters)
                    Else
                        toReturn.Add(newCounters.Name, newCounters)
                    End If
                Next
                'Fix the duplicate descriptions
                If Not toReturnLateBound Is Nothing AndAlso toReturnLateBound.Count > 0 Then
                    ' Each held-back row gets entries 67523 and 23674 around its Rank appended to
                    ' its name; if its name is already a key, the stored row is first removed and
                    ' re-added under the same kind of suffix, so both differ by Rank.
                    For Each tmpCounter As ProgressTracker In toReturnLateBound
                        If toReturn.ContainsKey(tmpCounter.Name) Then
                            Dim tmp As ProgressTracker = toReturn(tmpCounter.Name)
                            toReturn.Remove(tmpCounter.Name)
                            tmp.Name &= StringTable.c8c581470eeb1be83d13fdcf348b6746b(67523) & tmp.Rank.Value & StringTable.c8c581470eeb1be83d13fdcf348b6746b(23674)
                            toReturn.Add(tmp.Name, tmp)
                        End If
                        tmpCounter.Name &= StringTable.c8c581470eeb1be83d13fdcf348b6746b(67523) & tmpCounter.Rank.Value & StringTable.c8c581470eeb1be83d13fdcf348b6746b(23674)
                        toReturn.Add(tmpCounter.Name, tmpCounter)
                    Next
                End If
            End If
        End If

        Return toReturn
    End Function

End Class
