' Converts between text and base-36 forms and applies a reversible character shift. Scramble and
' Unscramble place digits and uppercase letters in one band of 36 codes. They shift each character
' by the next entry of a shared offset table, wrap within the band and map back, so Unscramble
' undoes Scramble. ParseRadix and FormatRadix do positional conversion against an alphabet read
' from embedded resources, while the other helpers go through BaseConverter.
Namespace Utilities
	Public Class Base36Codec
		''' <summary>
		''' Indexes 1 to 9 hold the shifts, and both ciphers cycle through them one per character.
		''' </summary>
		Private Shared _offsets As Integer() = New Integer(10) {}

		Shared Sub New()
			Base36Codec.InitializeOffsets()
		End Sub

		Private Shared Sub InitializeOffsets()
			Base36Codec._offsets(1) = 3
			Base36Codec._offsets(2) = -6
			Base36Codec._offsets(3) = 2
			Base36Codec._offsets(4) = -5
			Base36Codec._offsets(5) = 8
			Base36Codec._offsets(6) = -1
			Base36Codec._offsets(7) = 9
			Base36Codec._offsets(8) = -7
			Base36Codec._offsets(9) = 4
		End Sub

		<Obsolete("This is extremely weak security! Do not use for anything new")> Public Shared Function Scramble(ByVal text As String) As String
			Dim result As String = String.Empty
			Dim position, code, overflow As Short
			Dim keyIndex As Short = 1
			Base36Codec.InitializeOffsets()
			Dim character As String
			For position = 1S To CType(Len(text), Short)
				character = Mid(text, CInt(position), 1)
				code = CType(Asc(character), Short)
				' Closing the gap between '9' and 'A' puts 0-9 at 48-57 and A-Z at 58-83: 'A'
				' becomes 58, plus offset 3 is 61, which maps back to 68, 'D'.
				If code >= 65S Then
					code -= 7S
				End If
				code = CType(code + Base36Codec._offsets(CInt(keyIndex)), Short)
				' Wrapping keeps the code in 48-83: '0' in second place gives 42, an overflow of
				' 6, so 78, which maps to 'U'.
				If code < 48S Then
					overflow = CType(48S - code, Short)
					code = CType(84S - overflow, Short)
				ElseIf code > 83S Then
					overflow = CType(code - 83S, Short)
					code = CType(47S + overflow, Short)
				End If
				If code >= 58S Then
					code += 7S
				End If
				result &= Chr(CInt(code))
				keyIndex += 1S
				If keyIndex = 10S Then
					keyIndex = 1S
				End If
			Next
			' Only 0-9 and A-Z come back unchanged from Unscramble; other characters start outside
			' the band and wrap onto different ones.
			Return result.Trim()
		End Function

		<Obsolete("This is extremely weak security! Do not use for anything new")> Public Shared Function Unscramble(ByVal text As String) As String
			Dim result As String = ""
			Dim position As Integer
			Dim code As Integer
			Dim overflow As Integer
			Dim keyIndex As Integer
			Dim character As String = ""
			keyIndex = 1
			Base36Codec.InitializeOffsets()
			For position = 1 To Len(text)
				character = Mid(text, position, 1)
				code = Asc(character)
				If code >= 65 Then
					code -= 7
				End If
				' Subtracting the same offset at the same position undoes the shift: 'U' gives 78,
				' minus -6 is 84, which wraps to 48, '0'.
				code -= Base36Codec._offsets(keyIndex)
				If code < 48 Then
					overflow = 48 - code
					code = 84 - overflow
				ElseIf code > 83 Then
					overflow = code - 83
					code = 47 + overflow
				End If
				If code >= 58 Then
					code += 7
				End If
				result &= Chr(code)
				keyIndex += 1
				If keyIndex = 10 Then
					keyIndex = 1
				End If
			Next
			Return result
		End Function

		Public Shared Function EncodeChars(ByVal text As String) As String
			Dim position As Short
			Dim result As String = ""
			For position = 1S To CType(Len(text), Short)
				Dim code As Integer = Asc(Mid(text, CInt(position), 1))
				' Codes below 36 get a leading base-36 zero so each character takes the two digits
				' that DecodeChars reads; 65, for instance, is 1 × 36 + 29.
				result &= If(code < 36, BaseConverter.ToBase(0, 36), "") & BaseConverter.ToBase(code, 36)
			Next
			Return result
		End Function

		Public Shared Function DecodeChars(ByVal encoded As String) As String
			' Any failure jumps to the end and returns Nothing rather than a partial string.
			On Error GoTo L0
			Dim position As Integer
			Dim result As String = ""
			Dim code As Integer
			For position = 1 To Len(encoded) Step 2
				code = CInt(BaseConverter.FromBase(Mid(encoded, position, 2), 36))
				result &= Chr(code)
			Next
			Return result
L0:
		End Function

		Public Shared Function ToBase36(ByVal value As Long, ByRef lengthCode As String) As String
			Dim result As String = BaseConverter.ToBase(CDbl(value), 36)
			Dim length As Short = CType(Len(result), Short)
			' lengthCode is the digit count in base 36: 1000 is 27 × 36 + 28, which is two digits.
			lengthCode = BaseConverter.ToBase(CDbl(length), 36)
			Return result
		End Function

		Public Shared Function ToBase36(ByVal value As Integer, ByRef lengthCode As String) As String
			Dim result As String = BaseConverter.ToBase(CDbl(value), 36)
			Dim length As Short = CType(Len(result), Short)
			lengthCode = BaseConverter.ToBase(CDbl(length), 36)
			Return result
		End Function

		Public Shared Function EncodeText(ByVal value As String, ByRef lengthCode As String) As String
			Dim text As String = value
			Dim result As String = text
			Dim length As Short = CType(Len(text), Short)
			lengthCode = BaseConverter.ToBase(CDbl(length), 36)
			Return result
		End Function

		Public Shared Function NumericToBase36(ByVal value As String) As String
			If IsNumeric(value) Then
				Return BaseConverter.ToBase(CDbl(value), 36)
			End If
			Return EmbeddedResources.ReadLengthPrefixedString(12647)
		End Function

		Public Shared Function DecodeBase36(ByVal value As String) As String
			Return Base36Codec.ParseRadix(value, 36)
		End Function

		Public Shared Function ParseRadix(ByVal digits As String, Optional ByVal radix As Byte = 16) As String
			Dim number As Double
			Try
				If radix < 2 Or radix > 36 Then
					Return Nothing
				End If
				Dim position As Integer = 0
				Do
					' Reads from right to left; each character's zero-based position in the
					' alphabet is weighted by radix to the power of its distance from the right
					' end.
					number = (InStr(1, EmbeddedResources.ReadLengthPrefixedString(11612), Mid(digits, Len(digits) - position, 1), CompareMethod.Binary) - 1) * (CDbl(radix) ^ CDbl(position)) + number
					position += 1
				Loop Until position = Len(digits)
			Catch
				' Empty input fails at the first Mid call and, like any other error, yields "0".
				number = 0R
			End Try
			Return CStr(number)
		End Function

		Public Shared Function FormatRadix(ByVal value As Double, Optional ByVal radix As Byte = 16) As String
			On Error GoTo L0
			Dim remainder As Double
			Dim result As String = ""
			If radix < 2 Or radix > 36 Then
			Else
				value = Math.Abs(value)
				Do
					' Each remainder picks a digit that is prepended to the result. In radix 16,
					' 255 gives remainder 15 twice, producing two copies of the alphabet's
					' sixteenth character. Zero still yields one digit because the loop tests at
					' the end.
					remainder = value - radix * Int(value / radix)
					result = Mid(EmbeddedResources.ReadLengthPrefixedString(11612), CInt(remainder + 1.0), 1) & result
					value = Int(value / radix)
				Loop While value > 0.0
			End If
			Return result
L0:
		End Function
	End Class
End Namespace
