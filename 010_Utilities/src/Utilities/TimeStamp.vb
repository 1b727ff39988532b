' Wraps one DateTime and renders it as display text.
Namespace Utilities
	Public Class TimeStamp
		Private _time As DateTime = New DateTime
		Private Const DisplayFormat As String = "MM/dd/yyyy HH:mm:ss"
		Public Sub New(value As DateTime)
			Try
				Me._time = value
			Catch
				Me._time = DateTime.UtcNow
			End Try
		End Sub
		Public ReadOnly Property Display As String
			Get
				Return Me.FormatDisplay()
			End Get
		End Property
		Private Function FormatDisplay() As String
			' UTC values get a different format suffix than local or unspecified ones, and a
			' resource substring is then removed from the formatted text.
			Dim format As String = EmbeddedResources.ReadLengthPrefixedString(11957)
			If Me._time.Kind = DateTimeKind.Utc Then
				format &= EmbeddedResources.ReadLengthPrefixedString(11990)
			Else
				format &= EmbeddedResources.ReadLengthPrefixedString(11999)
			End If
			Return Me._time.ToString(format).Replace(EmbeddedResources.ReadLengthPrefixedString(8137), "")
		End Function
	End Class
End Namespace
