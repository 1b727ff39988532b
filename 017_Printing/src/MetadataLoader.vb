''' <summary>
''' Collects per-group values for supported models and caches them under two sets of prefixed keys.
''' The constructor first checks the model against a fixed list, then reads the groups for one fixed
''' key. Each group name is normalized, so alternative spellings of a name land on the same cache
''' key. Two of the normalized groups are also tallied. When the read reports itself complete and no
''' group already carries the total name, their sum is cached as a derived total under two further
''' keys.
''' </summary>
Public Class MetadataLoader : Inherits RecordParser

    Public Sub New(ByVal ipaddress As String, ByVal community As String, ByVal wake As Integer, ByRef scan As ValueResolver, ByVal model As String)
        MyBase.New(scan)

        Dim keys As String()
        Dim groups As RecordParser.GroupResult
        Dim hasTotal As Boolean
        Dim firstCount As Integer, secondCount As Integer

        ' An unsupported model leaves the cache untouched, and no read is made.
        If IsSupportedModel(model) Then
            keys = New String() {StringTable.GetString(19451)}
            groups = ReadGroups(ipaddress, community, wake, StringTable.GetString(19514), keys)
            ' A null result or an empty group set also adds nothing, not even a zero total.
            If groups IsNot Nothing Then
                If groups.Values.Count > 0 Then
                    hasTotal = False
                    firstCount = 0
                    secondCount = 0
                    For Each pair As KeyValuePair(Of String, List(Of String)) In groups.Values
                        Dim name As String = NormalizeName(pair.Key)
                        If name = StringTable.GetString(18450) Then
                            ' Only the first value of each group counts. An empty value leaves the
                            ' count where it was, which is 0 unless an earlier group with the same
                            ' normalized name set it. A later group with that name replaces the
                            ' count rather than adding to it.
                            If pair.Value(0) <> "" Then
                                firstCount = CInt(pair.Value(0))
                            End If
                        End If
                        If name = StringTable.GetString(10530) Then
                            If pair.Value(0) <> "" Then
                                secondCount = CInt(pair.Value(0))
                            End If
                        End If
                        If name = StringTable.GetString(12861) Then
                            hasTotal = True
                        End If
                        ' Each group is stored twice, under two prefixes, with the same normalized
                        ' name and the same first value.
                        Cache.Add(StringTable.GetString(19577) & name, pair.Value(0))
                        Cache.Add(StringTable.GetString(19600) & NormalizeName(pair.Key), pair.Value(0))
                    Next
                    ' The total is written only when the read is complete and no group normalized
                    ' to the total name. For counts 3 and 5, the string "8" goes under both keys.
                    If groups.Complete AndAlso Not hasTotal Then
                        Cache.Add(StringTable.GetString(19631), CStr(firstCount + secondCount))
                        Cache.Add(StringTable.GetString(19664), CStr(firstCount + secondCount))
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Matches on the upper-cased, trimmed key, so case and surrounding spaces don't matter. Two
    ''' pairs of spellings each collapse to one name. A key that matches no case comes back exactly
    ''' as given, with its original case and spaces.
    ''' </summary>
    Private Function NormalizeName(ByVal key As String) As String
        Dim result As String = ""

        Select Case key.ToUpper().Trim()
            Case StringTable.GetString(18345)
                result = StringTable.GetString(10521)
            Case StringTable.GetString(12861)
                result = StringTable.GetString(12861)
            Case StringTable.GetString(18366), StringTable.GetString(18387)
                result = StringTable.GetString(10530)
            Case StringTable.GetString(18408), StringTable.GetString(18429)
                result = StringTable.GetString(18450)
            Case Else
                result = key
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Builds the 44-entry list anew on each call and tests the model by exact, case-sensitive
    ''' equality, so a model name with different case or padding counts as unsupported.
    ''' </summary>
    Private Function IsSupportedModel(ByVal model As String) As Boolean
        Dim models As New List(Of String)

        With models
            .Add(StringTable.GetString(18471))
            .Add(StringTable.GetString(18502))
            .Add(StringTable.GetString(18533))
            .Add(StringTable.GetString(18578))
            .Add(StringTable.GetString(18609))
            .Add(StringTable.GetString(18640))
            .Add(StringTable.GetString(18671))
            .Add(StringTable.GetString(18702))
            .Add(StringTable.GetString(18733))
            .Add(StringTable.GetString(18750))
            .Add(StringTable.GetString(18767))
            .Add(StringTable.GetString(18784))
            .Add(StringTable.GetString(18803))
            .Add(StringTable.GetString(18822))
            .Add(StringTable.GetString(18843))
            .Add(StringTable.GetString(18862))
            .Add(StringTable.GetString(18881))
            .Add(StringTable.GetString(18900))
            .Add(StringTable.GetString(18919))
            .Add(StringTable.GetString(18938))
            .Add(StringTable.GetString(18959))
            .Add(StringTable.GetString(18980))
            .Add(StringTable.GetString(19001))
            .Add(StringTable.GetString(19022))
            .Add(StringTable.GetString(19043))
            .Add(StringTable.GetString(19064))
            .Add(StringTable.GetString(19085))
            .Add(StringTable.GetString(19104))
            .Add(StringTable.GetString(19123))
            .Add(StringTable.GetString(19144))
            .Add(StringTable.GetString(19167))
            .Add(StringTable.GetString(19188))
            .Add(StringTable.GetString(19209))
            .Add(StringTable.GetString(19230))
            .Add(StringTable.GetString(19247))
            .Add(StringTable.GetString(19268))
            .Add(StringTable.GetString(19287))
            .Add(StringTable.GetString(19306))
            .Add(StringTable.GetString(19325))
            .Add(StringTable.GetString(19344))
            .Add(StringTable.GetString(19365))
            .Add(StringTable.GetString(19388))
            .Add(StringTable.GetString(19409))
            .Add(StringTable.GetString(19430))
        End With

        Return models.Contains(model)
    End Function

End Class
