Imports System.Runtime.CompilerServices

''' <summary>
''' Helpers for the parsers' dictionaries and texts.
''' </summary>
Public Module CollectionExtensions

    ''' <summary>
    ''' Adds the source's entries to the target. A key already in the target keeps its value
    ''' unless overwrite is set.
    ''' </summary>
    <Extension()>
    Public Sub Merge(Of TKey, TValue)(ByVal target As Dictionary(Of TKey, TValue), ByVal source As Dictionary(Of TKey, TValue), ByVal overwrite As Boolean)
        For Each pair In source
            If overwrite OrElse Not target.ContainsKey(pair.Key) Then target(pair.Key) = pair.Value
        Next
    End Sub

    Public Function IsNothing(ByVal text As String) As Boolean
        Return text Is Nothing
    End Function

    Public Function IsNullOrBlank(ByVal text As String) As Boolean
        Return String.IsNullOrEmpty(text) OrElse text.Trim().Length = 0
    End Function

End Module
