' Reads device counters through the resolver and turns them into a dictionary of named counts. The
' constructor runs three queries against the device at ipAddress, community and port, and keeps
' each result's Value in one of three parallel lists: a count-type code, a unit code and an
' impression count, matched by index. Status records whether any value is missing and whether the
' list lengths agree. Each index is then parsed into paperGeneralCountType and UnitsTC.
' KeysFromEnum turns that pair into a key, so the constructor depends on it to decide which counts
' are stored, skipped or logged.
Imports DalmeBex.DCA.ScanEngine.Network.Vendors.Lexmark

Public Class PaperCountReader
    Inherits RecordParser

    ''' <summary>
    ''' Stays ok unless the constructor finds Nothing values, lists of unequal length, or an index
    ''' that throws while it is processed.
    ''' </summary>
    Public ReadOnly Status As ValueKinds.[Enum] = ValueKinds.[Enum].ok
    ''' <summary>
    ''' Maps a key built by KeysFromEnum to a count. The count is Nothing when the device returned
    ''' text that is not an integer.
    ''' </summary>
    Public ReadOnly Counts As New Dictionary(Of String, Integer?)

    ''' <summary>
    ''' All of the querying and parsing happens here, so both Status and Counts are complete once
    ''' the object has been constructed.
    ''' </summary>
    Public Sub New(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)
        Dim results As New List(Of String)
        Dim units As New List(Of String)
        Dim impressions As New List(Of String)
        ' The three lists are only paired by position. Their order must therefore match across the
        ' three queries.
        For Each item In resolver.QueryValues(ipAddress, StringTable.GetString(24317), community, port, True, False)
            results.Add(item.Value)
        Next
        For Each item In resolver.QueryValues(ipAddress, StringTable.GetString(24376), community, port, True, False)
            units.Add(item.Value)
        Next
        For Each item In resolver.QueryValues(ipAddress, StringTable.GetString(24435), community, port, True, False)
            impressions.Add(item.Value)
        Next
        ' A missing value takes priority over a length mismatch. The loop still runs afterwards,
        ' so any intact indexes are still read.
        If results.Contains(Nothing) OrElse units.Contains(Nothing) OrElse impressions.Contains(Nothing) Then
            Status = ValueKinds.[Enum].missingData
        ElseIf impressions.Count <> results.Count OrElse impressions.Count <> units.Count Then
            Status = ValueKinds.[Enum].unknownFormat
        End If
        ' The loop runs over the count-type list. With a shorter impressions or units list, the
        ' later indexes throw ArgumentOutOfRangeException and hit the Catch. Extra entries in
        ' longer lists are ignored.
        For i As Integer = 0 To results.Count - 1
            Try
                Dim counterName As String
                Dim valueCounter As Integer?
                valueCounter = Nothing
                Dim intValue As Integer = 0
                ' TryParse checks the text first, so text like "abc" leaves valueCounter as
                ' Nothing instead of failing the whole index.
                If Integer.TryParse(impressions(i), intValue) Then
                    valueCounter = CInt(impressions(i))
                End If

                ' Enum.Parse accepts either a member name or a numeric string. Text that is
                ' neither throws and marks Status as unknownFormat.
                Dim type As paperGeneralCountType = CType(CInt([Enum].Parse(GetType(paperGeneralCountType), results(i))), paperGeneralCountType)
                Dim unit As UnitsTC = CType(CInt([Enum].Parse(GetType(UnitsTC), units(i))), UnitsTC)
                ' Nothing means the pair has no key and is logged. An empty string means the type
                ' is deliberately not counted.
                counterName = KeysFromEnum(type, unit)
                If counterName Is Nothing Then
                    Logger.LogWarning(String.Format(StringTable.GetString(24494), results(i), units(i)))
                Else
                    ' Keys that are empty or whitespace are dropped silently, with no warning.
                    If counterName.Trim <> "" Then
                        Counts.Add(counterName, valueCounter)
                    End If
                End If
            Catch ex As Exception
                ' This also catches Dictionary.Add throwing on a duplicate key. In that case the
                ' first value is kept and processing continues with the next index.
                Status = ValueKinds.[Enum].unknownFormat
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Builds the Counts key for a count type and unit pair. Each counting type gives a fixed
    ''' string-table key for sides. For other units, it joins a prefix for the type, the unit's enum
    ''' name and a shared suffix. The blank, printNHold, usbDirect and page-count types give "". Any
    ''' value not listed gives Nothing.
    ''' </summary>
    Private Function KeysFromEnum(ByVal countType As paperGeneralCountType, unit As UnitsTC) As String
        Dim result As String
        ' Select Case True tests each Case in order and takes the first one that is true. Each
        ' count type therefore matches exactly one branch.
        Select Case True
            Case countType = paperGeneralCountType.totalPicked
                ' totalPicked has no special case for sides, so every unit, sides included, uses
                ' the prefix plus name plus suffix pattern. ProperCase capitalises the first
                ' letter of each word and lowercases the rest.
                result = StringTable.GetString(23987) & StrConv(System.Enum.GetName(GetType(UnitsTC), unit), VbStrConv.ProperCase) & StringTable.GetString(23674)
            Case countType = paperGeneralCountType.totalSafe
                ' For sides, the key comes from a single string-table entry and not from the
                ' unit's name.
                If unit = UnitsTC.sides Then
                    result = StringTable.GetString(169)
                Else
                    result = StringTable.GetString(24016) & StrConv(System.Enum.GetName(GetType(UnitsTC), unit), VbStrConv.ProperCase) & StringTable.GetString(23674)
                End If
            Case countType = paperGeneralCountType.totalMonoSafe
                If unit = UnitsTC.sides Then
                    result = StringTable.GetString(188)
                Else
                    result = StringTable.GetString(24031) & StrConv(System.Enum.GetName(GetType(UnitsTC), unit), VbStrConv.ProperCase) & StringTable.GetString(23674)
                End If
            Case countType = paperGeneralCountType.totalColorSafe
                If unit = UnitsTC.sides Then
                    result = StringTable.GetString(215)
                Else
                    result = StringTable.GetString(24056) & StrConv(System.Enum.GetName(GetType(UnitsTC), unit), VbStrConv.ProperCase) & StringTable.GetString(23674)
                End If
            Case countType = paperGeneralCountType.printTotal
                If unit = UnitsTC.sides Then
                    result = StringTable.GetString(8528)
                Else
                    result = StringTable.GetString(24083) & StrConv(System.Enum.GetName(GetType(UnitsTC), unit), VbStrConv.ProperCase) & StringTable.GetString(23674)
                End If
            Case countType = paperGeneralCountType.printMono
                If unit = UnitsTC.sides Then
                    result = StringTable.GetString(13355)
                Else
                    result = StringTable.GetString(24110) & StrConv(System.Enum.GetName(GetType(UnitsTC), unit), VbStrConv.ProperCase) & StringTable.GetString(23674)
                End If
            Case countType = paperGeneralCountType.printColor
                If unit = UnitsTC.sides Then
                    result = StringTable.GetString(13480)
                Else
                    result = StringTable.GetString(24135) & StrConv(System.Enum.GetName(GetType(UnitsTC), unit), VbStrConv.ProperCase) & StringTable.GetString(23674)
                End If
            Case countType = paperGeneralCountType.copyTotal
                If unit = UnitsTC.sides Then
                    result = StringTable.GetString(24162)
                Else
                    result = StringTable.GetString(24185) & StrConv(System.Enum.GetName(GetType(UnitsTC), unit), VbStrConv.ProperCase) & StringTable.GetString(23674)
                End If
            Case countType = paperGeneralCountType.copyMono
                If unit = UnitsTC.sides Then
                    result = StringTable.GetString(8456)
                Else
                    result = StringTable.GetString(24210) & StrConv(System.Enum.GetName(GetType(UnitsTC), unit), VbStrConv.ProperCase) & StringTable.GetString(23674)
                End If
            Case countType = paperGeneralCountType.copyColor
                ' Only sides has a copyColor key; any other unit is unmapped and gets the
                ' constructor's warning.
                If unit = UnitsTC.sides Then
                    result = StringTable.GetString(8371)
                Else
                    result = Nothing
                End If
            Case countType = paperGeneralCountType.faxTotal
                If unit = UnitsTC.sides Then
                    result = StringTable.GetString(24233)
                Else
                    result = StringTable.GetString(24250) & StrConv(System.Enum.GetName(GetType(UnitsTC), unit), VbStrConv.ProperCase) & StringTable.GetString(23674)
                End If
            Case countType = paperGeneralCountType.faxMono
                If unit = UnitsTC.sides Then
                    result = StringTable.GetString(8494)
                Else
                    result = StringTable.GetString(24273) & StrConv(System.Enum.GetName(GetType(UnitsTC), unit), VbStrConv.ProperCase) & StringTable.GetString(23674)
                End If
            Case countType = paperGeneralCountType.faxColor
                If unit = UnitsTC.sides Then
                    result = StringTable.GetString(13514)
                Else
                    result = StringTable.GetString(24294) & StrConv(System.Enum.GetName(GetType(UnitsTC), unit), VbStrConv.ProperCase) & StringTable.GetString(23674)
                End If
            ' The empty string tells the constructor to skip this counter without logging a
            ' warning.
            Case countType = paperGeneralCountType.blankTotal
                result = ""
            Case countType = paperGeneralCountType.blankPrint
                result = ""
            Case countType = paperGeneralCountType.blankCopy
                result = ""
            Case countType = paperGeneralCountType.blankFax
                result = ""
            Case countType = paperGeneralCountType.printNHold
                result = ""
            Case countType = paperGeneralCountType.usbDirect
                result = ""
            Case countType = paperGeneralCountType.printerPageCount
                result = ""
            Case countType = paperGeneralCountType.modularPageCount
                result = ""
            ' This covers numeric codes that Enum.Parse accepted but that match no listed member.
            ' The constructor logs these with the raw type and unit text.
            Case Else
                result = Nothing
        End Select
        Return result
    End Function
End Class
