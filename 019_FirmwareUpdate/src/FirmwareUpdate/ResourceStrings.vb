''' <summary>
''' The numbered string table this part reads. Its table is absent from the code and is not
''' rebuilt: every string is empty.
''' </summary>
Friend NotInheritable Class ResourceStrings
    Public Shared Function GetResourceString(ByVal offset As Integer) As String
        Return String.Empty
    End Function
End Class
