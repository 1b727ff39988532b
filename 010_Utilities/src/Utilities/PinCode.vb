Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports DalmeBex.Common

Namespace Utilities
    <Diagnostics.DebuggerDisplay("PFPinCode: {ToString()}")> _
    Public Class PinCode
        Private _value As String
        Private _pinLength As Integer
        ''' <summary>
        ''' One generator is shared by all instances. NextRandom locks on it for every draw so that
        ''' concurrent callers never use it at once.
        ''' </summary>
        Private Shared ReadOnly _randomSource As RandomNumberGenerator = RandomNumberGenerator.Create()

        ''' <summary>
        ''' Creates a hexadecimal pin of the given length (3 to 32 characters)
        ''' </summary>
        ''' <param name="pinLength">Number of random characters in the pin </param>
        Public Sub New(ByVal pinLength As Integer)
            Me.New(pinLength, PinStyle.Hexadecimal)
        End Sub

        ''' <summary>
        ''' Creates a pin of the given length (3 to 32 characters) in the given style
        ''' </summary>
        ''' <param name="pinLength">Number of random characters in the pin </param>
        ''' <param name="style">Hexadecimal returns hexadecimal characters, Mixed returns upper case letters followed by digits</param>
        Public Sub New(ByVal pinLength As Integer, ByVal style As PinStyle)

            If pinLength < 3 Or pinLength > 32 Then Throw New ArgumentException(EmbeddedResources.ReadLengthPrefixedString(14388))
            Me._pinLength = pinLength

            Select Case style

                Case PinStyle.Mixed
                    ' Letters take the larger half and digits the smaller: length 7 gives 4
                    ' letters (Ceiling of 3.5) then 3 digits (Floor of 3.5), so the total always
                    ' equals the length. The / operator yields a Double, which is what lets
                    ' Ceiling and Floor split odd lengths.
                    Me.Value = Me.GenerateRandomCharacters(CInt(Math.Ceiling(Me._pinLength / 2)), CStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ")) & Me.GenerateRandomDigits(CInt(Math.Floor(Me._pinLength / 2)))
                Case Else
                    ' Dashes are removed before cutting so that only the value's own characters
                    ' are kept. Substring throws if fewer than pinLength characters remain.
                    Me.Value = New PFGuid().ToString.Replace("-", "").Substring(0, pinLength)
            End Select

        End Sub

        ''' <summary>
        ''' Creates a pin from an existing value
        ''' </summary>
        ''' <param name="pinLength">Number of characters in the pin </param>
        ''' <param name="pinValue">The pin's characters</param>
        Public Sub New(ByVal pinLength As Integer, ByVal pinValue As String)
            ' The length must be assigned before Value, because the setter validates against it.
            ' This constructor does not apply the 3 to 32 range.
            Me._pinLength = pinLength
            Me.Value = pinValue
        End Sub

        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                value = value.ToUpperInvariant.Replace("-", "").Replace("I", "L").Replace("O", "0")
                'succeeds only if the pin holds the expected number of word characters
                If Not Regex.Match(value, "\A\w{" & _pinLength & "}\z", RegexOptions.IgnoreCase).Success Then _
                    Throw New ArgumentException(EmbeddedResources.ReadLengthPrefixedString(14237))
                _value = value
            End Set
        End Property

        ''' <summary>
        ''' Pins are grouped so that
        ''' a pin of up to 24 characters whose length is a multiple of 4 is formatted in groups of 4
        ''' a pin of 10 or more characters whose length leaves a remainder of at most 2 when divided by 5, or any pin of 15 or more characters, is formatted in groups of 5
        ''' any other pin is formatted in groups of 4 or 3
        ''' </summary>
        ''' <returns>the pin formatted as groups of characters separated with a '-'</returns>
        Public Overrides Function ToString() As String
            ' Worked cases: 8 and 12 give fours, 10 and 11 give fives, 13 gives fours, 14 falls
            ' through to fours, 6 and 7 give threes, and every length from 15 not caught by the
            ' first test gives fives.
            If _pinLength <= 24 AndAlso _pinLength Mod 4 = 0 Then Return FormatInGroupsOfFour()
            If _pinLength >= 10 AndAlso _pinLength Mod 5 <= 2 Then
                Return FormatInGroupsOfFive()
            ElseIf _pinLength >= 15 AndAlso _pinLength Mod 5 <= 4 Then
                Return FormatInGroupsOfFive()
            End If
            If _pinLength Mod 4 <= 1 Then Return FormatInGroupsOfFour()
            If _pinLength Mod 3 <= 1 Then Return FormatInGroupsOfThree()
            Return FormatInGroupsOfFour()
        End Function

        Private Function FormatInGroupsOfThree() As String
            Dim job As String = Value
            Dim i As Integer
            i = 3
            ' A dash goes in only if at least three characters follow it, so a leftover of one or
            ' two joins the last group: 7 characters give "ABC-DEFG". The step of 4 skips three
            ' characters plus the dash just inserted.
            Do While i < job.Length - 2
                job = job.Insert(i, "-")
                i += 4
            Loop
            Return job
        End Function

        Private Function FormatInGroupsOfFour() As String
            Dim job As String = Value
            Dim i As Integer
            i = 4
            ' A dash goes in only if at least four characters follow it: 9 characters give
            ' "ABCD-EFGHI".
            Do While i < job.Length - 3
                job = job.Insert(i, "-")
                i += 5
            Loop
            Return job
        End Function

        Private Function FormatInGroupsOfFive() As String
            Dim job As String = Value
            Dim i As Integer
            i = 5
            ' A dash goes in only if at least five characters follow it: 11 characters give
            ' "ABCDE-FGHIJK".
            Do While i < job.Length - 4
                job = job.Insert(i, "-")
                i += 6
            Loop
            Return job
        End Function

        ''' <summary>
        ''' Returns a sample pin for each length from 3 to 32
        ''' </summary>
        ''' <returns>one sample pin for each length between 3 and 32, one per line</returns>
        ''' <remarks>DO NOT USE, strictly for string extraction</remarks>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
        Public Shared Function BuildReferenceTable() As String
            Dim sb As New System.Text.StringBuilder
            Dim i As Integer
            For i = 3 To 32
                sb.AppendLine("PinCodeAsword: " & i & ": " & New PinCode(CInt(i)).ToString)
            Next
            Return sb.ToString
        End Function

        Public Shared Operator =(ByVal pinCode1 As PinCode, ByVal pinCode2 As PinCode) As Boolean
            ' This compares the normalised stored values, so pins entered with different case or
            ' dashes are equal. Reading Value on a Nothing operand throws. Visual Basic requires =
            ' and <> to be declared together.
            Return pinCode1.Value = pinCode2.Value
        End Operator

        Public Shared Operator <>(ByVal pinCode1 As PinCode, ByVal pinCode2 As PinCode) As Boolean
            Return pinCode1.Value <> pinCode2.Value
        End Operator

        ''' <summary>
        ''' returns a random string of the intended length selected from the characters of 'characterSet'
        ''' </summary>
        ''' <param name="length">length of the string to be returned</param>
        ''' <param name="characterSet">the set of characters that will be used to create the pin</param>
        ''' <returns>the pin of the intended length constructed randomly of a selection of the supplied set</returns>
        Private Function GenerateRandomCharacters(ByVal length As Integer, Optional ByVal characterSet As String = "ABCDEF") As String
            Dim result As String = ""
            For n As Integer = 1 To length
                result &= characterSet(NextRandom(characterSet.Length))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Returns a string of random numeric characters of the given length
        ''' </summary>
        ''' <param name="length">the number of characters to use in the string</param>
        ''' <returns>the digits of the intended length constructed randomly</returns>
        Private Function GenerateRandomDigits(ByVal length As Integer) As String
            Dim result As String = ""
            For n As Integer = 1 To length
                result &= NextRandom(10).ToString
            Next
            Return result
        End Function

        Private Shared Function NextRandom(ByVal maxExclusive As Integer) As Integer
            ' A bound of zero or less returns 0 without drawing, so Mod never divides by zero.
            If maxExclusive <= 0 Then Return 0
            Dim buffer(3) As Byte
            SyncLock _randomSource
                _randomSource.GetBytes(buffer)
            End SyncLock
            ' Four random bytes read as one UInt32 are reduced to 0 to maxExclusive - 1. For
            ' example, 1000 with a bound of 9 gives 1.
            Return CInt(BitConverter.ToUInt32(buffer, 0) Mod CUInt(maxExclusive))
        End Function


        ''' <summary>
        ''' The constructor treats any style other than Mixed as Hexadecimal.
        ''' </summary>
        Public Enum PinStyle
            ''' <summary>
            ''' e.g. "B0E696"
            ''' </summary>
            Hexadecimal = 0
            ''' <summary>
            ''' e.g. "BEQ482"
            ''' </summary>
            Mixed = 1
        End Enum

        Public Shared Function BuildSampleReport() As String
            Dim sb As New System.Text.StringBuilder
            Dim i As Integer
            ' Each length is listed twice, first in the default style and then as Mixed. Values
            ' are random, so the report differs on every call.
            For i = 3 To 32
                sb.AppendLine("PinCodeAnupper: " & i & ": " & New PinCode(CInt(i)).ToString)
            Next
            For i = 3 To 32
                sb.AppendLine("PinCodeAnupper: " & i & EmbeddedResources.ReadLengthPrefixedString(14309) & New PinCode(CInt(i), PinCode.PinStyle.Mixed).ToString)
            Next
            Return sb.ToString
        End Function

    End Class

End Namespace
