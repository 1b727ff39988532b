''' <summary>
''' The numbered string table TableWalker reads. Its table is absent from the code and is not
''' rebuilt: every string is empty.
''' </summary>
Friend Class Resources
    Public Shared Function GetString(ByVal offset As Integer) As String
        Return String.Empty
    End Function
End Class
