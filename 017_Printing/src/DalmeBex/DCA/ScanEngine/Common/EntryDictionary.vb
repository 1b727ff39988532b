Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>A dictionary that takes whole pairs and other dictionaries; a repeated key keeps the later value.</summary>
    Public Class EntryDictionary(Of TKey, TValue)
        Inherits Dictionary(Of TKey, TValue)

        Public Sub New()
        End Sub

        Public Sub New(ByVal source As IDictionary(Of TKey, TValue))
            MyBase.New(source)
        End Sub

        Public Function GetKeys() As List(Of TKey)
            Return New List(Of TKey)(Keys)
        End Function

        Public Function GetValues() As List(Of TValue)
            Return New List(Of TValue)(Values)
        End Function

        Public Sub AddPair(ByVal pair As KeyValuePair(Of TKey, TValue))
            Me(pair.Key) = pair.Value
        End Sub

        Public Sub AddRange(ByVal source As IEnumerable(Of KeyValuePair(Of TKey, TValue)))
            If source Is Nothing Then Return
            For Each pair As KeyValuePair(Of TKey, TValue) In source
                AddPair(pair)
            Next
        End Sub
    End Class
End Namespace
