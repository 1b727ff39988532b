Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>A CacheEntry whose value is an object rather than a reply.</summary>
    Public Class AttributeValue
        Inherits CacheEntry

        Public Sub New(ByVal kind As ValueKinds.[Enum], ByVal value As Object)
            MyBase.New(kind, value)
        End Sub

        Public Shared Shadows Function Create(ByVal kind As ValueKinds.[Enum], ByVal value As Object) As AttributeValue
            Return New AttributeValue(kind, value)
        End Function
    End Class
End Namespace
