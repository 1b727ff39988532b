Partial Public Class AgentScanner
    Implements IDisposable

    ''' <summary>Stops the requests still to come.</summary>
    Public Sub Cancel()
        _cancelled = True
    End Sub

    ''' <summary>
    ''' Stops further requests and lets go of the transport and the label codecs.
    ''' </summary>
    Private Sub Cleanup()
        _cancelled = True
        _ringBuffer.Dispose()
        _labelLookup = Nothing
        _jalrovikScanLabelsByInfo = Nothing
    End Sub

    ''' <summary>
    ''' A PML reply: each entry's address is mapped to its label, values grouped in reply order.
    ''' </summary>
    Private Function ReadGroupedEntries(ByVal data As String) As Dictionary(Of String, List(Of String))
        Dim values As New Dictionary(Of String, List(Of String))
        If String.IsNullOrEmpty(data) Then Return values
        For Each entry As Config.Buffers.ConfigEntry In New Config.Buffers.ProtocolReport(data, True).Entries
            AddGrouped(values, FindLabelForValue(entry.Code), entry.Value)
        Next
        Return values
    End Function

    ''' <summary>
    ''' A PJL report: each counter's name is mapped to its label, values grouped in report order.
    ''' </summary>
    Private Function ReadGroupedReport(ByVal data As String) As Dictionary(Of String, List(Of String))
        Dim values As New Dictionary(Of String, List(Of String))
        If String.IsNullOrEmpty(data) Then Return values
        For Each counter As Config.TextReport.TextCounter In New Config.TextReport(data, True).Data
            AddGrouped(values, FindLabelForValue(counter.Name), counter.Value)
        Next
        Return values
    End Function

    Private Shared Sub AddGrouped(ByVal values As Dictionary(Of String, List(Of String)), ByVal label As String, ByVal value As String)
        If String.IsNullOrEmpty(label) Then Return
        If Not values.ContainsKey(label) Then values.Add(label, New List(Of String))
        values(label).Add(value)
    End Sub

    ''' <summary>"name=value" settings separated by ";" or ",".</summary>
    Private Function ParseKeyValueSettings(ByVal packed As String) As Dictionary(Of String, String)
        Return SplitPairs(packed, New Char() {";"c, ","c}, "="c)
    End Function

    ''' <summary>"name:value" fields separated by ";" or line breaks.</summary>
    Private Function ParseColonSeparated(ByVal packed As String) As Dictionary(Of String, String)
        Return SplitPairs(packed, New Char() {";"c, ChrW(13), ChrW(10)}, ":"c)
    End Function

    ''' <summary>"name", tab, "value" on each line.</summary>
    Private Function ParseTabSeparated(ByVal packed As String) As Dictionary(Of String, String)
        Return SplitPairs(packed, New Char() {ChrW(13), ChrW(10)}, ChrW(9))
    End Function

    ''' <summary>
    ''' Items without the separator are skipped; a repeated name keeps its last value.
    ''' </summary>
    Private Shared Function SplitPairs(ByVal packed As String, ByVal itemSeparators As Char(), ByVal separator As Char) As Dictionary(Of String, String)
        Dim pairs As New Dictionary(Of String, String)
        For Each item As String In If(packed, "").Split(itemSeparators, StringSplitOptions.RemoveEmptyEntries)
            Dim split As Integer = item.IndexOf(separator)
            If split > 0 Then pairs(item.Substring(0, split).Trim()) = item.Substring(split + 1).Trim()
        Next
        Return pairs
    End Function

End Class
