''' <summary>
''' Reader of this part's packed string table. The table is absent from the program's files and is
''' not rebuilt here: every string reads as String.Empty.
''' </summary>
Friend NotInheritable Class ResourceReader

    Public Shared Function ReadPackedString(ByVal offset As Integer) As String
        Return String.Empty
    End Function

End Class
