' Holds a mutable pair of strings, exposed through public read-write properties and a
' parameterless constructor.
Namespace Utilities

    <Obsolete("Only used for old PFO 2.2 beta web service. Please do not use this for anything new")>
    Public Class LegacyStringPair

        '***************************************************************************************************
        '   Fields
        '***************************************************************************************************
        Private _firstValue As String
        Private _secondValue As String


        '***************************************************************************************************
        '   Methods
        '***************************************************************************************************
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Assigns through the properties rather than the fields. With the parameterless
        ''' constructor, both values stay Nothing until they are set.
        ''' </summary>
        Public Sub New(ByVal firstValueIn As String, ByVal secondValueIn As String)
            FirstValue = firstValueIn
            SecondValue = secondValueIn
        End Sub

        Public Property FirstValue() As String
            Get
                Return _firstValue
            End Get
            Set(ByVal value As String)
                _firstValue = value
            End Set
        End Property

        Public Property SecondValue() As String
            Get
                Return _secondValue
            End Get
            Set(ByVal value As String)
                _secondValue = value
            End Set
        End Property

    End Class
End Namespace
