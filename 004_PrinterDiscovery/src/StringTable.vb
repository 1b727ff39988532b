''' <summary>
''' Reader of this part's numbered string table. The table is absent from the program's files and
''' is not rebuilt here: every string reads as String.Empty.
''' </summary>
Friend NotInheritable Class StringTable

    Public Shared Function ReadString(ByVal offset As Integer) As String
        Return String.Empty
    End Function

End Class
