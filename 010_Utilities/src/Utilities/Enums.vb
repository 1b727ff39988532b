' Typed results built on ParseResult. Each constructor stores a ResultState value and a payload in
' the base fields, and a shadowing Value property reads the payload back as the specific type.
Namespace Utilities
	Public Class OptionValue
		Inherits ParseResult
		Public Sub New()
		End Sub
		Public Sub New(state As ResultState.[Enum], optionValue As Integer?)
			Me._state = state
			Me.objValue = optionValue
		End Sub
		Public Shadows ReadOnly Property Value As Integer?
			Get
				Dim stored As Object = Me.objValue
				' A stored Nothing comes back as an empty Integer? rather than failing the cast.
				Return If(stored Is Nothing, Nothing, CType(stored, Integer?))
			End Get
		End Property

		Public Overrides Function ToString() As String
			Return CStr(Me.objValue)
		End Function
	End Class

	Public Class RecordListValue
		Inherits ParseResult
		Public Sub New()
		End Sub
		Public Sub New(state As ResultState.[Enum], records As List(Of Dictionary(Of String, String)))
			Me._state = state
			Me.objValue = records
		End Sub
		Public Shadows ReadOnly Property Value As List(Of Dictionary(Of String, String))
			Get
				Return CType(Me.objValue, List(Of Dictionary(Of String, String)))
			End Get
		End Property

		Public Overrides Function ToString() As String
			' Flattens every pair of every record into one string, each pair formatted by a
			' resource template and joined by a resource separator; no records gives an empty
			' string.
			Dim result As String = ""
			If Me.Value IsNot Nothing Then
				For Each record As Dictionary(Of String, String) In Me.Value
					For Each pair As KeyValuePair(Of String, String) In record
						Dim entry As String = String.Format(EmbeddedResources.ReadLengthPrefixedString(11938), pair.Key, pair.Value)
						If String.IsNullOrEmpty(result) Then
							result = entry
						Else
							result &= EmbeddedResources.ReadLengthPrefixedString(8170) & entry
						End If
					Next
				Next
			End If
			Return result
		End Function
	End Class

End Namespace
