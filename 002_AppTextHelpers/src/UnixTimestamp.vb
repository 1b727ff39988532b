''' <summary>
''' A point in time as Unix time: Value is the whole seconds since 1970-01-01 UTC, as text.
''' </summary>
Public Class UnixTimestamp

    Private Shared ReadOnly Epoch As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

    Private ReadOnly _time As DateTime

    Public Sub New(ByVal time As DateTime)
        _time = time
    End Sub

    Public ReadOnly Property Value() As String
        Get
            Return CLng(Math.Floor((_time.ToUniversalTime() - Epoch).TotalSeconds)).ToString(Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

End Class
