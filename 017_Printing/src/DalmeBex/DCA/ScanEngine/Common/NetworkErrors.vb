Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>The errors met while scanning a device, as one entry of the scan dictionary.</summary>
    Public Class NetworkErrors
        Inherits CacheEntry

        Public Sub New(ByVal kind As ValueKinds.[Enum], ByVal errors As List(Of Dictionary(Of String, String)))
            MyBase.New(kind, errors)
        End Sub

        Public ReadOnly Property Errors() As List(Of Dictionary(Of String, String))
            Get
                Return CType(Value, List(Of Dictionary(Of String, String)))
            End Get
        End Property
    End Class
End Namespace
