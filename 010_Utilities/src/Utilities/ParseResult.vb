' Holds a parsed value with a state from the state enum; the Parse and ParseSimple factories build
' these results from raw strings. Value, ToString and the conversion and concatenation operators
' let a result stand in for its text.
Namespace Utilities
    Public Class ParseResult

        Protected Friend objValue As Object = Nothing ' This is protected so that it will not be exposed when overriding
        Public _state As c4852bb70a98d792557e995c6ffd893f0.[Enum] = c4852bb70a98d792557e995c6ffd893f0.[Enum].Unknown

        Public Sub New()

        End Sub

        Public Sub New(ByVal eNewCode As c4852bb70a98d792557e995c6ffd893f0.[Enum], ByVal ValueObject As Object)
            Me._state = eNewCode
            Me.objValue = ValueObject
        End Sub

        Public Shared Function Create(ByVal eCode As c4852bb70a98d792557e995c6ffd893f0.[Enum], ByVal ValueObject As Object) As ParseResult
            Return New ParseResult(eCode, ValueObject)
        End Function

        Public Shared Function Parse(ByVal value As String, Optional ByVal iAllowEmpty As Boolean = False) As ParseResult
            ' Nothing maps to Timeout and blank or whitespace-only text to NotExist, each keeping
            ' the original value.
            If value Is Nothing Then Return New ParseResult(c4852bb70a98d792557e995c6ffd893f0.[Enum].Timeout, value)
            Select Case value.Trim
                Case ""
                    Return New ParseResult(c4852bb70a98d792557e995c6ffd893f0.[Enum].NotExist, value)
                Case Else
                    Dim iValue As Integer = 0
                    ' Examples: " 42 " gives Complete with the Integer 42; "-3" gives Unknown
                    ' unless iAllowEmpty is True; "abc" gives Unknown holding "abc".
                    If Int32.TryParse(value, iValue) = True Then
                        If iAllowEmpty = False Then If Int32.Parse(value) < 0 Then Return New ParseResult(c4852bb70a98d792557e995c6ffd893f0.[Enum].Unknown, value)
                        Return New OptionValue(c4852bb70a98d792557e995c6ffd893f0.[Enum].Complete, CInt(value))
                    End If
                    Return New ParseResult(c4852bb70a98d792557e995c6ffd893f0.[Enum].Unknown, value)
            End Select
        End Function

        Public Shared Function ParseSimple(ByVal value As String) As ParseResult
            ' Any non-blank text is Complete and keeps its untrimmed form.
            If value Is Nothing Then Return New ParseResult(c4852bb70a98d792557e995c6ffd893f0.[Enum].Timeout, value)
            Select Case value.Trim
                Case ""
                    Return New ParseResult(c4852bb70a98d792557e995c6ffd893f0.[Enum].NotExist, value)
                Case Else
                    Return New ParseResult(c4852bb70a98d792557e995c6ffd893f0.[Enum].Complete, value)
            End Select
        End Function

        Public Overridable ReadOnly Property Value() As Object
            Get
                Return objValue
            End Get
        End Property

        ''' <summary>
        ''' Goes through the overridable Value, while ToString reads objValue directly, so a
        ''' subclass that overrides Value can make the two differ.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal result As ParseResult) As String
            Return result.Value.ToString()
        End Operator

        ''' <summary>
        ''' Both concatenation operators use ToString, so "Count: " &amp; result gives "Count: 42"
        ''' for an Integer 42.
        ''' </summary>
        Public Shared Operator &(ByVal result As ParseResult, ByVal text As String) As String
            Return result.ToString() & text
        End Operator

        Public Shared Operator &(ByVal text As String, ByVal result As ParseResult) As String
            Return text & result.ToString()
        End Operator

        Public Overrides Function ToString() As String
            ' CType turns a boxed Integer into its decimal text and leaves Nothing as Nothing.
            Return CType(objValue, String)
        End Function
    End Class
End Namespace
