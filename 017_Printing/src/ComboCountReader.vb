''' <summary>
''' Same three-list pattern as PaperCountReader, but each key is built from a media type name
''' and a paper size name.
''' </summary>
Public Class ComboCountReader
    Inherits RecordParser

    Public ReadOnly Status As ValueKinds.[Enum] = ValueKinds.[Enum].ok
    Public ReadOnly Counts As New Dictionary(Of String, Integer?)

    Public Sub New(ByVal ipAddress As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver)
        MyBase.New(resolver)
        Dim results As New List(Of String)
        Dim units As New List(Of String)
        Dim impressions As New List(Of String)
        For Each item In resolver.QueryValues(ipAddress, StringTable.GetString(24599), community, port, True, False)
            results.Add(item.Value)
        Next
        For Each item In resolver.QueryValues(ipAddress, StringTable.GetString(24654), community, port, True, False)
            units.Add(item.Value)
        Next
        For Each item In resolver.QueryValues(ipAddress, StringTable.GetString(24709), community, port, True, False)
            impressions.Add(item.Value)
        Next
        If results.Contains(Nothing) OrElse units.Contains(Nothing) OrElse impressions.Contains(Nothing) Then
            Status = ValueKinds.[Enum].missingData
        ElseIf units.Count <> results.Count OrElse units.Count <> impressions.Count Then
            Status = ValueKinds.[Enum].unknownFormat
        End If
        ' The bound here is units.Count. A shorter results or impressions list throws on the
        ' index and is caught as unknownFormat.
        For i As Integer = 0 To units.Count - 1
            Try
                Dim counterName As String = Nothing
                Dim valueCounter As Integer?
                valueCounter = Nothing
                Dim intValue As Integer = 0
                If Integer.TryParse(impressions(i), intValue) Then
                    valueCounter = CInt(impressions(i))
                End If
                Dim type As PaperSizes.[Enum] = CType(CInt([Enum].Parse(GetType(PaperSizes.[Enum]), results(i))), PaperSizes.[Enum])
                Dim unit As MediaTypeNames.[Enum] = CType(CInt([Enum].Parse(GetType(MediaTypeNames.[Enum]), units(i))), MediaTypeNames.[Enum])
                Dim typeName As String = PaperSizes.GetDisplayName(type)
                Dim unitName As String = MediaTypeNames.GetMediaTypeName(unit)
                ' If either name lookup returns Nothing, the row is logged and skipped rather
                ' than added.
                If typeName Is Nothing OrElse unitName Is Nothing Then
                    Logger.LogWarning(String.Format(StringTable.GetString(24764), results(i), units(i)))
                Else
                    ' Key is media type name, separator, size name, then suffix. A repeated
                    ' pair throws on Add, sets unknownFormat and keeps the first value.
                    counterName = unitName & StringTable.GetString(99) & typeName & StringTable.GetString(24867)
                    Counts.Add(counterName, valueCounter)
                End If
            Catch ex As Exception
                Status = ValueKinds.[Enum].unknownFormat
            End Try
        Next
    End Sub
End Class
