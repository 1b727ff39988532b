Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>Named values. Reading a missing name gives Nothing; writing a name adds it or replaces its value.</summary>
    Public Class PropertyBag(Of T)
        Inherits Dictionary(Of String, T)

        Default Public Shadows Property Item(ByVal name As String) As T
            Get
                Dim value As T = Nothing
                TryGetValue(name, value)
                Return value
            End Get
            Set(ByVal value As T)
                MyBase.Item(name) = value
            End Set
        End Property

        Public Property Entry(ByVal name As String) As T
            Get
                Return Item(name)
            End Get
            Set(ByVal value As T)
                Item(name) = value
            End Set
        End Property

        Public Property Value(ByVal name As String) As T
            Get
                Return Entry(name)
            End Get
            Set(ByVal value As T)
                Entry(name) = value
            End Set
        End Property

        Public Property Setting(ByVal name As String) As T
            Get
                Return Entry(name)
            End Get
            Set(ByVal value As T)
                Entry(name) = value
            End Set
        End Property
    End Class
End Namespace
