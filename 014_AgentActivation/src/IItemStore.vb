''' <summary>
''' Store of items with history, reset and save operations.
''' </summary>
Public Interface IItemStore
    Function GetItems() As List(Of Object)
    Function GetHistory() As List(Of Object)
    Sub Reset()
    ''' <summary>
    ''' The default True is compiled into each caller, so changing it needs recompiling them.
    ''' </summary>
    Sub Save(ByVal item As Object, ByVal name As String, Optional ByVal overwrite As Boolean = True)
End Interface
