Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>A time read from a device, as UTC text in the sortable form yyyy-MM-ddTHH:mm:ss.</summary>
    Public Class ParsedEntry
        Public ReadOnly Timestamp As DateTime

        Public Sub New(ByVal timestamp As DateTime)
            Me.Timestamp = timestamp
        End Sub

        Public ReadOnly Property Value() As String
            Get
                Return Timestamp.ToString("s", Globalization.CultureInfo.InvariantCulture)
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return Value
            End Get
        End Property

        Public ReadOnly Property c375c633cbc0dc95efdb7c2d8e8157413() As String
            Get
                Return Value
            End Get
        End Property
    End Class
End Namespace
