Namespace Utilities
    ' The string table this reader served is absent from the code and is not rebuilt: every
    ' string reads as String.Empty.
    Public NotInheritable Class EmbeddedResources
        Public Shared Function ReadLengthPrefixedString(ByVal offset As Integer) As String
            Return String.Empty
        End Function
    End Class
End Namespace
