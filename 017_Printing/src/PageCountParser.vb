''' <summary>
''' Builds named page counters for the device at ip by reading four groups through the ValueResolver
''' (total, current, primary and duplex) and pairing their entries by position. The primary group
''' decides how many rows are made. Each row becomes a ProgressTracker with Current, Total and
''' Percent, named by its position through GetCounterName, and a row whose name was already used is
''' dropped.
''' </summary>
Public Class PageCountParser

    Public Shared Function ParsePageCounts(ByVal ip As String, ByVal readCommunity As String, ByVal version As Integer, ByVal strictMatch As Boolean, ByRef manager As ValueResolver) As EntryDictionary(Of String, ProgressTracker)
        Dim toReturn As New EntryDictionary(Of String, ProgressTracker)
        Dim matchingPrinterCounters As New List(Of ProgressTracker)

        ' Each group is read as a StringMap from a pair of table entries; rows are later matched
        ' only by index, so a row's counts come from the same position in each group's list.
        Dim totalGroup As New StringMap(Of String, String)(manager.cf2b2e7dfe7791be8992f471f72fc2787(ip, StringTable.c8c581470eeb1be83d13fdcf348b6746b(66970), StringTable.c8c581470eeb1be83d13fdcf348b6746b(67021), readCommunity, version, True, False))
        Dim currentGroup As New StringMap(Of String, String)(manager.cf2b2e7dfe7791be8992f471f72fc2787(ip, StringTable.c8c581470eeb1be83d13fdcf348b6746b(67076), StringTable.c8c581470eeb1be83d13fdcf348b6746b(67127), readCommunity, version, True, False))
        Dim primaryGroup As New StringMap(Of String, String)(manager.cf2b2e7dfe7791be8992f471f72fc2787(ip, StringTable.c8c581470eeb1be83d13fdcf348b6746b(67182), StringTable.c8c581470eeb1be83d13fdcf348b6746b(67233), readCommunity, version, True, False))
        Dim duplexGroup As New StringMap(Of String, String)(manager.cf2b2e7dfe7791be8992f471f72fc2787(ip, StringTable.c8c581470eeb1be83d13fdcf348b6746b(67288), StringTable.c8c581470eeb1be83d13fdcf348b6746b(67339), readCommunity, version, True, False))

        ' When the first query gives no entries, a second pair of table entries is read for the
        ' primary group; if that is empty too, the method returns an empty dictionary.
        If primaryGroup Is Nothing OrElse primaryGroup.Count <= 0 Then
            primaryGroup = New StringMap(Of String, String)(manager.cf2b2e7dfe7791be8992f471f72fc2787(ip, StringTable.c8c581470eeb1be83d13fdcf348b6746b(67394), StringTable.c8c581470eeb1be83d13fdcf348b6746b(67445), readCommunity, version, True, False))
        End If

        If Not primaryGroup Is Nothing Then
            If primaryGroup.Count > 0 Then
                Dim primaryKeys As List(Of String) = primaryGroup.c3b2612b57cc02bd1e03f0cecadcab02c()
                Dim currentKeys As List(Of String) = currentGroup.c3b2612b57cc02bd1e03f0cecadcab02c()
                Dim totalKeys As List(Of String) = totalGroup.c3b2612b57cc02bd1e03f0cecadcab02c()
                Dim duplexKeys As List(Of String) = duplexGroup.c3b2612b57cc02bd1e03f0cecadcab02c()
                Dim usedNames As New HashSet(Of String)
                For i As Integer = 0 To primaryKeys.Count - 1
                    Dim newCounters As New ProgressTracker
                    Dim oid As String = String.Empty
                    Dim currentCount As String = String.Empty
                    Dim totalCount As String = String.Empty
                    Dim duplexCount As String = String.Empty

                    ' This check always holds inside the loop. The other lists may be shorter: a
                    ' missing current or total falls back to table entry 67500 and a missing
                    ' duplex entry becomes empty.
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
                        duplexCount = duplexKeys(i)
                    Else
                        duplexCount = String.Empty
                    End If

                    Dim duplexValue As Integer?

                    With newCounters
                        ' Current and Total are assigned only when their string parses as an
                        ' Integer, so a fallback or non-numeric value leaves them as the new
                        ' tracker had them and can skip Percent.
                        If Integer.TryParse(currentCount, Nothing) Then
                            .Current = CInt(currentCount)
                        End If
                        If Integer.TryParse(totalCount, Nothing) Then
                            .Total = CInt(totalCount)
                        End If
                        If Integer.TryParse(duplexCount, Nothing) Then
                            duplexValue = CInt(duplexCount)
                        End If

                        ' Percent needs both values; for example Current 250 and Total 1000 give
                        ' 250 / 1000 * 100 = 25.
                        If .Current.HasValue Then
                            If .Total.HasValue Then
                                newCounters.Percent = (.Current / .Total).Value * 100
                            End If
                        End If

                        ' Names depend only on row position: rows 0 to 3 get fixed names and
                        ' every later row gets an empty name, so only the first of those is kept.
                        .Name = GetCounterName(i)
                    End With

                    ' HashSet.Add returns False for a name already seen, so the first row with
                    ' each name is kept and later ones are dropped without error.
                    If usedNames.Add(newCounters.Name) Then
                        toReturn.Add(newCounters.Name, newCounters)
                    End If
                Next
            End If
        End If

        Return toReturn
    End Function

    ''' <summary>
    ''' Maps a row position to a fixed name from the string table: positions 0 to 3 each have their
    ''' own entry and any other position gets an empty string.
    ''' </summary>
    Private Shared Function GetCounterName(ByVal counterType As Integer) As String
        Select Case counterType
            Case 0
                Return StringTable.c8c581470eeb1be83d13fdcf348b6746b(1767)
            Case 1
                Return StringTable.c8c581470eeb1be83d13fdcf348b6746b(1778)
            Case 2
                Return StringTable.c8c581470eeb1be83d13fdcf348b6746b(1787)
            Case 3
                Return StringTable.c8c581470eeb1be83d13fdcf348b6746b(1802)
            Case Else
                Return String.Empty
        End Select
    End Function

End Class
