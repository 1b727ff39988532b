''' <summary>
''' One value read from a device: its OID, its SMI type as text, the value as text, the raw bytes
''' of a string value and how the read went.
''' </summary>
Public Class MibResult

    Public Sub New(ByVal oid As String)
        Me.Oid = oid
    End Sub

    Public Property Oid As String
    Public Property DataType As String = ""
    Public Property ReturnedValue As String = ""
    Public Property HexValue As Byte()
    Public Property ValueState As MibStatus.ValueState = MibStatus.ValueState.Unknown

    ''' <summary>HexValue as two hex digits a byte, "" when there is none.</summary>
    Public ReadOnly Property HexValueAsString As String
        Get
            If HexValue Is Nothing Then Return ""
            Return BitConverter.ToString(HexValue).Replace("-", "")
        End Get
    End Property

End Class
