Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>A copy of a walked table, read back as lists in the table's order.</summary>
    Public Class StringMap(Of TKey, TValue)
        Inherits Dictionary(Of TKey, TValue)

        ''' <summary>A source of Nothing gives an empty map.</summary>
        Public Sub New(ByVal source As IDictionary(Of TKey, TValue))
            MyBase.New(If(source, New Dictionary(Of TKey, TValue)))
        End Sub

        Public Function GetKeys() As List(Of TKey)
            Return New List(Of TKey)(Keys)
        End Function

        Public Function ToValueList() As List(Of TValue)
            Return New List(Of TValue)(Values)
        End Function

        Public Function GetValues() As List(Of TValue)
            Return ToValueList()
        End Function

        Public Function GetValueList() As List(Of TValue)
            Return ToValueList()
        End Function

        Public Function VarbindCollection() As List(Of TValue)
            Return ToValueList()
        End Function

        Public Function c3b2612b57cc02bd1e03f0cecadcab02c() As List(Of TValue)
            Return ToValueList()
        End Function

        Public Function ce03f50955baaf3577a9b5d01ac4fbf01() As List(Of TKey)
            Return GetKeys()
        End Function
    End Class
End Namespace
