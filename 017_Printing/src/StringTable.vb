' The numbered string table this part reads is absent from the source and is not rebuilt:
' every member returns String.Empty.
Friend NotInheritable Class StringTable
    Public Shared Function GetString(ByVal id As Integer) As String
        Return String.Empty
    End Function

    Public Shared Function [Get](ByVal id As Integer) As String
        Return String.Empty
    End Function

    Public Shared Function Lookup(ByVal id As Integer) As String
        Return String.Empty
    End Function

    Public Shared Function GetMsg(ByVal id As Integer) As String
        Return String.Empty
    End Function

    Public Shared Function c8c581470eeb1be83d13fdcf348b6746b(ByVal id As Integer) As String
        Return String.Empty
    End Function
End Class
