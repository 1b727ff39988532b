''' <summary>
''' Builds a case-insensitive map from names to values by pairing, by position, the entries of two
''' tables fetched through the resolver. All the work happens in the constructor, and Status holds
''' the last problem recorded, which later rows may overwrite.
''' </summary>
Public Class LabelMapLoader
    Public ReadOnly Status As ValueKinds.Enum = ValueKinds.Enum.Good
    ''' <summary>
    ''' Keys compare case-insensitively under the current culture, so names that differ only in
    ''' case collide.
    ''' </summary>
    Public ReadOnly LabelMap As New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)

    Public Sub New(ByVal address As String, ByVal community As String, ByVal timeout As Integer, ByRef resolver As ValueResolver)
        Dim names As New List(Of String)
        Dim values As New List(Of String)

        ' Only the values are kept, in enumeration order, so pairing relies on both tables
        ' enumerating rows in matching order.
        For Each entry As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(26874), community, timeout, True, False)
            names.Add(entry.Value)
        Next
        For Each entry As KeyValuePair(Of String, String) In resolver.GetTable(address, StringTable.GetString(26929), community, timeout, True, False)
            values.Add(entry.Value)
        Next

        ' The loop below can still overwrite this Status.
        If names.Contains(Nothing) OrElse values.Contains(Nothing) Then
            Status = ValueKinds.Enum.QueryError
        ElseIf values.Count <> names.Count Then
            Status = ValueKinds.Enum.ValueError
        End If

        ' If values is shorter than names, values(index) throws, and that row sets ValueError.
        For index As Integer = 0 To names.Count - 1
            Try
                Dim value As String = values(index)
                Dim name As String = names(index)
                If name Is Nothing Then
                    Status = ValueKinds.Enum.QueryError
                ElseIf name.Trim() <> "" Then
                    ' A duplicate name, including one that differs only by case, makes Add throw,
                    ' so the row is skipped and ValueError is recorded.
                    LabelMap.Add(name, value)
                End If
            Catch ex As Exception
                Status = ValueKinds.Enum.ValueError
            End Try
        Next
    End Sub
End Class
