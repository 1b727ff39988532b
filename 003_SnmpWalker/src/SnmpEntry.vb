''' <summary>
''' One value a walk found: its OID, its SMI type name and its value as text, and the value as the
''' agent sent it (an SnmpSharpNet AsnType; Nothing on an entry made from text).
''' </summary>
Public Class SnmpEntry

    Public Sub New(ByVal oid As String)
        Me.OidString = oid
    End Sub

    Public Property OidString As String
    Public Property DataType As String = ""
    Public Property Value As String = ""
    Public Property InternalValue As Object

    ''' <summary>InternalValue as text, "" when there is none.</summary>
    Public ReadOnly Property InternalString As String
        Get
            Return If(InternalValue Is Nothing, "", InternalValue.ToString())
        End Get
    End Property

End Class
