''' <summary>
''' Makes one call to resolver.ce1fda039adb546ca37c54a9b02b5fb55 at construction, with the object
''' identifier taken from string-table entry 8709. It keeps the returned string for read-only access
''' through Value and never re-reads it afterward.
''' </summary>
Public Class ParameterResolver

    Private _value As String

#Region "constructor"

    Public Sub New( _
            ByVal address As String, _
            ByVal community As String, _
            ByVal port As Integer, _
            ByRef resolver As ValueResolver _
        )
        Me._value = _
            resolver.ce1fda039adb546ca37c54a9b02b5fb55 _
            (address, _
            StringTable.c8c581470eeb1be83d13fdcf348b6746b(8709), _
            community, _
            port, _
            False, _
            True, _
            False, _
            False, _
            ValueKinds.Enum.None)
    End Sub

#End Region

#Region "properties"

    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property

#End Region

End Class
