' Converts numbers between base-2-to-36 text, hex, binary strings, character codes and byte
' arrays, where a digit's value is its index in "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ". Each
' function works only on its own arguments and keeps no state between calls. Failure handling
' differs: some functions return an empty string, some raise or throw, and HexStringToBytes
' returns Nothing for odd lengths.
Namespace Utilities
    Public Class BaseConverter
        ''' <summary>
        ''' Sums each digit's table index times radix to the power of its distance from the right:
        ''' "1F" in radix 16 is 15 + 1*16 = 31, returned as "31". Empty input makes Mid fail on
        ''' start 0, which jumps to L0 and returns "".
        ''' </summary>
        Public Shared Function FromBase(ByVal value As String, Optional ByVal radix As Byte = 16) As String
            On Error GoTo L0
            Dim csngDec As Double
            Dim cintCount As Short
            FromBase = ""
            If radix < 2 Or radix > 36 Then Exit Function
            cintCount = 0
            Do
                csngDec = (InStr(1, "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", Mid(value, Len(value) - cintCount, 1)) - 1) * (radix ^ cintCount) + csngDec
                cintCount = cintCount + 1
            Loop Until cintCount = Len(value)
            FromBase = csngDec
L0:
        End Function

        ''' <summary>
        ''' Prepends the remainder's digit and divides until nothing is left: 31 in radix 16 gives
        ''' "F", then "1", so "1F". Math.Abs drops the sign, and zero still runs the loop once to
        ''' return "0".
        ''' </summary>
        Public Shared Function ToBase(ByVal value As Double, Optional ByVal radix As Byte = 16) As String
            On Error GoTo L0
            Dim cstrTmp As String, csngTmp As Double
            ToBase = ""
            If radix < 2 Or radix > 36 Then Exit Function
            value = Math.Abs(value)
            Do
                csngTmp = value - radix * Int(value / radix)
                ToBase = Mid("0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", csngTmp + 1, 1) & ToBase
                value = Int(value / radix)
            Loop Until value <= 0
            Exit Function
L0:         ToBase = ""
        End Function

        ''' <summary>
        ''' After stripping spaces and "0x", "0x1F" becomes "1F" and sums 15 + 1*16 = 31; any
        ''' exception returns "".
        ''' </summary>
        Public Shared Function HexToDecimal(ByVal hexValue As String) As String
            Dim cintLP As Short
            Dim cRetVal = Nothing
            Try
                hexValue = Replace(hexValue, " ", "")
                hexValue = Replace(hexValue, "0x", "")
                For cintLP = Len(hexValue) To 1 Step -1
                    cRetVal = cRetVal + (InStr(1, "0123456789ABCDEF", UCase(Mid(hexValue, cintLP, 1))) - 1) * 16 ^ (Len(hexValue) - cintLP)
                Next
                HexToDecimal = cRetVal
            Catch ex As Exception
                HexToDecimal = ""
            End Try
        End Function

        ''' <summary>
        ''' The width grows by 8 bits until the value fits, so 300 uses 16 bits; each bit from bit 0
        ''' upward becomes 0 or 1 and is prepended, giving "0000000100101100".
        ''' </summary>
        Public Shared Function ToBinary(ByVal value As Long, Optional ByVal bitCount As Integer = 8) As String
            Dim bit As Integer
            Dim result As String = Nothing
            Do Until value <= (2 ^ bitCount) - 1
                bitCount = bitCount + 8
            Loop
            For bit = 0 To bitCount - 1
                result = (value And (2 ^ bit)) / (2 ^ bit) & result
            Next
            ToBinary = result
        End Function

        ''' <summary>
        ''' The String return value converts to Long, which reads the "&amp;H" literal as hex, so
        ''' "FF" returns 255.
        ''' </summary>
        Public Shared Function ParseHexLiteral(ByVal hexValue As String) As Long
            If Left(hexValue, 2) <> "&H" Then
                hexValue = "&H" & hexValue
            End If

            Return hexValue
        End Function

        ''' <summary>
        ''' Characters other than "0" or "1" (ASCII 48 and 49) raise error 1002; each "1" adds 2 to
        ''' the power of its distance from the right end. "101" sums to 5, returned as "&amp;H5",
        ''' but "11111111" gives "FF" without the prefix.
        ''' </summary>
        Public Shared Function BinaryStringToHex(ByVal binaryValue As String) As String
            Dim cintLen As Integer
            Dim cintCount As Integer
            Dim clngRetVal As Object = Nothing
            cintLen = Len(binaryValue)
            For cintCount = cintLen To 1 Step -1
                If Asc(Mid(binaryValue, cintCount, 1)) < 48 Or Asc(Mid(binaryValue, cintCount, 1)) > 49 Then
                    clngRetVal = ""
                    Err.Raise(1002, "BaseConverter", "Not a Binary Number")
                End If
                If CLng(Mid(binaryValue, cintCount, 1)) And 1 Then _
                        clngRetVal = clngRetVal + (2 ^ Math.Abs(cintCount - cintLen))
            Next
            ' With no "1" bits, including empty input, the sum is still Nothing.
            If clngRetVal Is Nothing Then
                BinaryStringToHex = "&H00"
            Else
                BinaryStringToHex = Hex(clngRetVal)
                If Len(BinaryStringToHex) = 1 Then BinaryStringToHex = "&H" & Hex(clngRetVal)
            End If
        End Function

        ''' <summary>
        ''' Codes are padded to two hex digits, so "A" followed by a line feed gives "410A", which
        ''' HexToString turns back into the same two characters.
        ''' </summary>
        Public Shared Function StringToHex(ByVal text As String) As String
            Dim charCode As Long
            Dim result As String = ""
            For i As Long = 1 To Len(text)
                charCode = Asc(Mid(text, i, 1))
                Select Case charCode
                    ' Codes 0 to 15 get a leading "0" as the second digit; other codes
                    ' give plain hex, such as "41" for "A".
                    Case Is <= 15 : result = result & "0" & Hex(charCode)
                    Case Else : result = result & Hex(charCode)
                End Select
            Next
            StringToHex = result
        End Function

        Public Shared Function HexToString(ByVal hexValue As String) As String
            Dim cinxHex As Long
            Dim cRetVal = ""
            ' An odd length gets a leading "0" so the text splits into whole pairs: "141" becomes
            ' "0141", decoding to Chr(1) then "A".
            If Len(hexValue) Mod 2 Then hexValue = "0" & hexValue
            For cinxHex = 1 To Len(hexValue) Step 2
                cRetVal = cRetVal & Chr(CLng("&H" & Mid(hexValue, cinxHex, 2)))
            Next
            HexToString = cRetVal
        End Function

        ''' <summary>
        ''' Spaces are removed first, so "0A FF" gives bytes 10 and 255. An odd length returns
        ''' Nothing, empty input returns an empty array, and a pair that is not hex throws with the
        ''' original text in the message.
        ''' </summary>
        Public Shared Function HexStringToBytes(ByVal hexValue As String) As Byte()
            Dim rVal() As Byte = Nothing

            ' remove & sanitize string
            Dim sanitized As String = hexValue.Replace(" ", String.Empty).Trim

            ' check for an even number of characters
            If sanitized.Length Mod 2 = 0 Then
                Dim lVal As New List(Of Byte)

                ' loop through the string two characters at a time
                For i As Integer = 0 To (sanitized.Length / 2) - 1
                    Dim s As String = sanitized.Substring(i * 2, 2)
                    Dim by As Byte = 0

                    ' try and parse substring into a byte
                    If Byte.TryParse(s, Globalization.NumberStyles.HexNumber, Nothing, by) = False Then
                        Throw New ApplicationException("Unable to convert '" & hexValue & "' to byte array.")
                    Else
                        ' add byte to the list
                        lVal.Add(by)
                    End If
                Next

                ' copy and return list as an array
                rVal = lVal.ToArray
            End If

            Return rVal
        End Function

        ''' <summary>
        ''' One hasher instance, created with the type, serves both overloads, which only pass their
        ''' argument to its ComputeHash.
        ''' </summary>
        Public MustInherit Class EncodingHelper
            Private Shared hasher As New Md5Hasher

            Public Shared Function Encode(ByVal data() As Byte) As String
                Return hasher.ComputeHash(data)
            End Function

            Public Shared Function Encode(ByVal data As String) As String
                Return hasher.ComputeHash(data)
            End Function
        End Class

    End Class
End Namespace
