' Reads device settings through the shared Parser and turns them into report values. ApplySettings
' must run first: it builds an AlertIndex and stores its FirstRecord on Parser, and HasFeature and
' GetLanguage read that record directly. FormatValue and GetTimeout query through the same Parser
' via ConfigReader and StatusResolver. The private helpers split field records into out-parameters
' and progress trackers while recording each entry's value kind in the shared Statuses dictionary.
' They also rewrite model identifiers according to Channel.Segments and check strings and tracker
' progress.
Partial Public Class ReportBuilder2
    Implements IDisposable


#Region " Public Methods "
    Public Sub ApplySettings(ByVal IP As String, ByVal community As String, ByVal timeout As Integer, ByVal MOID As String, ByVal vendor As String)
        ' The AlertIndex is given Parser and Channel.Segments along with the connection settings;
        ' only its FirstRecord is kept afterwards.
        Dim index As New AlertIndex(IP, community, timeout, Parser, MOID, Channel.Segments, vendor)
        Parser.FirstRecord = index.FirstRecord
    End Sub

    ''' <summary>
    ''' Depends on ApplySettings having set Parser.FirstRecord; if that record is Nothing, this
    ''' member access throws, as does the one in GetLanguage.
    ''' </summary>
    Public Function HasFeature() As Boolean
        Return Parser.FirstRecord.HasFeature
    End Function

    Public Function GetLanguage() As String
        Return Parser.FirstRecord.Language
    End Function

    ''' <summary>
    ''' Only one MOID matches the Select Case, so any other MOID leaves value empty and the function
    ''' returns "". On a match, a non-blank reading is wrapped between two string-table values; a
    ''' blank reading also gives "".
    ''' </summary>
    Public Function FormatValue(ByVal IP As String, ByVal MOID As String, ByVal community As String, ByVal vendor As String, ByVal timeout As Integer) As String
        Dim value As String = ""
        Select Case MOID
            Case StringTable.GetString(68082)
                value = CStr(ConfigReader.ReadValue(IP, community, timeout, Parser))
        End Select

        ' The Nothing check runs before Trim so that a reading converted to Nothing by CStr does
        ' not throw.
        If value IsNot Nothing Then
            If value.Trim() <> "" Then
                Return StringTable.GetString(109531) & value & StringTable.GetString(23677)
            End If
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Returns the caller's timeout unchanged unless the resolved status is Partial and the timeout
    ''' is below DefaultTimeoutMs. In that case the default is returned, so a Partial result never
    ''' gets less than the default wait.
    ''' </summary>
    Public Function GetTimeout(ByVal IP As String, ByVal community As String, ByVal timeout As Integer) As Integer
        Dim status As CacheEntry = StatusResolver.ResolveStatus(IP.ToString(), community, timeout, Parser)
        Dim kind As StatusResolver.ResolveKind = CType(status.Status, StatusResolver.ResolveKind)
        If kind = StatusResolver.ResolveKind.[Partial] Then
            If timeout < StatusResolver.DefaultTimeoutMs Then
                timeout = StatusResolver.DefaultTimeoutMs
            End If
        End If

        Return timeout
    End Function
#End Region

#Region " Private Methods "
    ' <StripLineBreaks> strip out carriage returns, line feeds and form feeds
    Private Function StripLineBreaks(ByVal strToClean As String) As String
        Dim sCleaned As String = ""
        ' Builds the result one character at a time, dropping carriage returns, line feeds, form
        ' feeds (Chr(12)) and any character equal to the string-table entry; all other characters
        ' keep their order.
        For Each c As Char In strToClean
            If c <> ControlChars.Cr Then
                If c <> StringTable.GetString(109526) AndAlso c <> Chr(12) AndAlso c <> ControlChars.Lf Then
                    If c <> StringTable.GetString(109526) Then
                        sCleaned += c
                    End If
                End If
            End If
        Next
        Return sCleaned
    End Function

    'This k/v pair helper function will force the key to be unique.
    Private Sub AddOrUpdateStatus(ByVal key As String, ByVal value As ValueKinds.[Enum])
        ' Overwriting instead of calling Add avoids the exception Add throws on a duplicate key;
        ' the last value written for a key wins.
        If Statuses.ContainsKey(key) Then
            Statuses(key) = value
        Else
            Statuses.Add(key, value)
        End If

    End Sub

    ''' <summary>
    ''' The four named kinds fill their ByRef pair and record two status keys, one for each of two
    ''' prefixes joined with the entry index. Any other kind becomes a ProgressTracker and records
    ''' one key under a third prefix. A pair whose kind is absent keeps the caller's value. Every
    ''' record is cast to FieldEntry, so a value of another type throws InvalidCastException.
    ''' </summary>
    Private Function ParseRecords(ByVal records As Dictionary(Of FieldKind, FieldRecord), ByRef firstCurrent As String, ByRef firstTotal As String, ByRef secondCurrent As String, ByRef secondTotal As String, ByRef thirdCurrent As String, ByRef thirdTotal As String, ByRef fourthCurrent As String, ByRef fourthTotal As String) As List(Of ProgressTracker)
        Dim trackers As New List(Of ProgressTracker)

        For Each pair As KeyValuePair(Of FieldKind, FieldRecord) In records
            Dim data As FieldRecord = pair.Value

            Select Case data.FieldType
                Case FieldKind.Primary
                    firstCurrent = CStr(data.Current)
                    firstTotal = CStr(data.Total)
                    AddOrUpdateStatus(StringTable.GetString(109431) & CType(data, FieldEntry).Index, CType(data, FieldEntry).ValueKind)
                    AddOrUpdateStatus(StringTable.GetString(109474) & CType(data, FieldEntry).Index, CType(data, FieldEntry).ValueKind)
                Case FieldKind.Secondary
                    secondCurrent = CStr(data.Current)
                    secondTotal = CStr(data.Total)
                    AddOrUpdateStatus(StringTable.GetString(109431) & CType(data, FieldEntry).Index, CType(data, FieldEntry).ValueKind)
                    AddOrUpdateStatus(StringTable.GetString(109474) & CType(data, FieldEntry).Index, CType(data, FieldEntry).ValueKind)
                Case FieldKind.Tertiary
                    thirdCurrent = CStr(data.Current)
                    thirdTotal = CStr(data.Total)
                    AddOrUpdateStatus(StringTable.GetString(109431) & CType(data, FieldEntry).Index, CType(data, FieldEntry).ValueKind)
                    AddOrUpdateStatus(StringTable.GetString(109474) & CType(data, FieldEntry).Index, CType(data, FieldEntry).ValueKind)
                Case FieldKind.Quaternary
                    fourthCurrent = CStr(data.Current)
                    fourthTotal = CStr(data.Total)
                    AddOrUpdateStatus(StringTable.GetString(109431) & CType(data, FieldEntry).Index, CType(data, FieldEntry).ValueKind)
                    AddOrUpdateStatus(StringTable.GetString(109474) & CType(data, FieldEntry).Index, CType(data, FieldEntry).ValueKind)
                Case Else
                    trackers.Add(New ProgressTracker(CType(data, FieldEntry).Index, data.Current, data.Total) With {.Percent = data.Percent, .State = CType(data.Category, ParameterMap.ParameterKind)})
                    AddOrUpdateStatus(StringTable.GetString(109511) & CType(data, FieldEntry).Index, CType(data, FieldEntry).ValueKind)
            End Select
        Next

        Return trackers
    End Function

    ''' <summary>
    ''' Both inputs are uppercased, so matching is done on the uppercased OID. Each case returns a
    ''' replacement only when its extra condition holds; otherwise control falls through and the
    ''' uppercased OID is returned. hasSlash is set only in one branch and otherwise keeps the
    ''' caller's value.
    ''' </summary>
    Private Function NormalizeValue(ByVal modelOid As String, ByVal modelName As String, ByRef hasSlash As Boolean) As Object
        modelName = modelName.ToUpper()
        modelOid = modelOid.ToUpper()
        Select Case modelOid
            Case StringTable.GetString(68199)
                If modelName.Contains(StringTable.GetString(72650)) Or modelOid.Contains(StringTable.GetString(72650)) Or (modelName.Contains(StringTable.GetString(73132)) AndAlso Channel.Segments.Contains(StringTable.GetString(76315))) Then
                    Return StringTable.GetString(72650)
                End If
            Case StringTable.GetString(70155)
                ' The model name is trimmed before the exception-list lookup, so surrounding
                ' spaces do not stop a match.
                If ExceptionLists.RicohExceptions.Contains(modelName.Trim()) Then
                    Return StringTable.GetString(70861)
                End If
            Case StringTable.GetString(70861)
                If modelName.Contains(StringTable.GetString(26844)) Then
                    hasSlash = True
                    Return StringTable.GetString(26844)
                End If
            Case StringTable.GetString(70140)
                If modelName.Contains(StringTable.GetString(68082)) AndAlso Channel.Segments.Contains(StringTable.GetString(73123)) Then
                    Return StringTable.GetString(68082)
                End If
            Case StringTable.GetString(68545)
                If Channel.Segments.Contains(StringTable.GetString(76324)) Then
                    Return StringTable.GetString(26844)
                End If
        End Select

        Return modelOid

    End Function

    ''' <summary>
    ''' Returns False only when the key exists and its tracker is mid-way. For example, Current 3 of
    ''' Total 10 gives False, while 10 of 10, 0 of 10, or a missing key gives True.
    ''' </summary>
    Private Function IsEntryValid(ByVal entries As Dictionary(Of String, ProgressTracker), ByVal key As String) As Boolean
        If entries.ContainsKey(key) Then
            If entries(key).Current <= 0 OrElse entries(key).Current = entries(key).Total Then
                Return True
            End If
            Return False
        End If

        Return True
    End Function

    Private Function IsPrefixed(ByVal value As String) As Boolean
        ' Trims and uppercases before the prefix test, so leading spaces and letter case do not
        ' matter; a Nothing value throws here.
        If value.Trim().ToUpper().StartsWith(StringTable.GetString(91227)) Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

End Class
