' Text wrappers that each render one JSON value through ITextSerializable.ToString, plus an array
' that is itself a list of such wrappers. JsonArray.ToString calls ToString on every element in
' order, so nested arrays produce nested output. The AppendValue overloads choose the wrapper from
' the argument type and return the same array, so calls can be chained. The null text and the
' array's delimiters come from EmbeddedResources rather than literals.
Imports System.Text

Namespace Utilities
#Region "Marshalable classes"

#Region "Marshalable string"

''' <summary>
''' Holds text that is emitted unchanged, so the caller must supply it already in JSON form, such as
''' a pre-built object or an already quoted string.
''' </summary>
<Obsolete("Use a JSON serializer intead")>
Public Class JsonString
    Implements ITextSerializable

    Public Sub New(ByVal value As String)
        Me.Value = value
    End Sub

    Private m_Value As String
    Public Property Value() As String
        Get
            Return m_Value
        End Get
        Set(ByVal value As String)
            m_Value = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Value with no quoting or escaping, so a Nothing value yields Nothing rather than
    ''' text.
    ''' </summary>
    Public Overrides Function ToString() As String Implements ITextSerializable.ToString

        Return Value

    End Function

End Class

#End Region

#Region "Marshalable string escaped"

''' <summary>
''' Wraps plain text whose output is produced by JsonEncoder.Escape; this is the form AppendValue
''' uses for strings unless raw is requested.
''' </summary>
<Obsolete("Use a JSON serializer intead")>
Public Class JsonStringWrapper
    Implements ITextSerializable

    Public Sub New(ByVal value As String)
        Me.Value = value
    End Sub

    Private m_Value As String
    Public Property Value() As String
        Get
            Return m_Value
        End Get
        Set(ByVal value As String)
            m_Value = value
        End Set
    End Property
    Public Overrides Function ToString() As String Implements ITextSerializable.ToString

        Return JsonEncoder.Escape(Value)

    End Function

    Public Shared Function ConvertToString(ByVal value As JsonStringWrapper) As String
        Return value.ToString()
    End Function

    ''' <summary>
    ''' Stores the given text as is, and escaping happens only when ToString runs.
    ''' </summary>
    Public Shared Function ConvertFromString(ByVal value As String) As JsonStringWrapper
        Return New JsonStringWrapper(value)
    End Function
End Class

#End Region

#Region "Marshalable number"

''' <summary>
''' Every numeric input is stored as Decimal, so the Integer and Double constructors convert on
''' entry, and a Double outside Decimal's range throws OverflowException there.
''' </summary>
<Obsolete("Use a JSON serializer intead")>
Public Class JsonNumber
    Implements ITextSerializable

    Public Sub New(ByVal value As Integer)
        Me.Value = value
    End Sub
    Public Sub New(ByVal value As Double)
        Me.Value = value
    End Sub
    Public Sub New(ByVal value As Decimal)
        Me.Value = value
    End Sub

    Private m_Value As Decimal
    Public Property Value() As Decimal
        Get
            Return m_Value
        End Get
        Set(ByVal value As Decimal)
            m_Value = value
        End Set
    End Property

    Public Overrides Function ToString() As String Implements ITextSerializable.ToString

        ' Whole values print without a fractional part, so 42.0 becomes "42". CLng throws
        ' OverflowException when a whole value lies outside the Long range. Other values are
        ' written with the invariant culture, so the decimal separator is always a point.
        If Math.Floor(Value) = Value Then
            Return CStr(CLng(Math.Floor(Value)))
        Else
            Return Value.ToString(Globalization.CultureInfo.InvariantCulture)
        End If

    End Function

End Class

#End Region

#Region "Marshalable boolean"

<Obsolete("Use a JSON serializer intead")>
Public Class JsonBoolean
    Implements ITextSerializable

    Public Sub New(ByVal value As Boolean)
        Me.Value = value
    End Sub

    Private m_Value As Boolean
    Public Property Value() As Boolean
        Get
            Return m_Value
        End Get
        Set(ByVal value As Boolean)
            m_Value = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean.ToString gives "True" or "False", which is lowercased here to "true" or "false".
    ''' </summary>
    Public Overrides Function ToString() As String Implements ITextSerializable.ToString

        Return Value.ToString().ToLower()

    End Function

End Class

#End Region

#Region "Marshalable null"

''' <summary>
''' Value is always Nothing, and the null is expressed only by the text ToString reads from embedded
''' resources.
''' </summary>
<Obsolete("Use a JSON serializer intead")>
Public Class JsonNull
    Implements ITextSerializable

    Public ReadOnly Property Value() As Object
        Get
            Return Nothing
        End Get
    End Property
    Public Overrides Function ToString() As String Implements ITextSerializable.ToString

        Return EmbeddedResources.ReadLengthPrefixedString(9142)

    End Function
End Class

#End Region

#Region "Marshalable list"

''' <summary>
''' The list items are the array elements, and their insertion order is the output order.
''' </summary>
<Obsolete("Use a JSON serializer intead")>
Public Class JsonArray
    Inherits System.Collections.Generic.List(Of ITextSerializable)
    Implements ITextSerializable

    Public Overrides Function ToString() As String Implements ITextSerializable.ToString

        Dim items = Me

        Dim sb As New StringBuilder
        ' Output is the opening text, then the elements joined by a separator, then the closing
        ' text, all three read from embedded resources.
        sb.Append(EmbeddedResources.ReadLengthPrefixedString(9151))
        ' lf is true only before the first element, so separators go between elements and never
        ' before the first one; three items give two separators, and an empty array yields only
        ' the opening and closing text.
        Dim lf As Boolean = True
        For Each item As ITextSerializable In items
            If Not lf Then
                sb.Append(EmbeddedResources.ReadLengthPrefixedString(8170))
            Else
                lf = False
            End If
            ' Each element renders itself, so a nested JsonArray appears inline.
            sb.Append(item.ToString())
        Next
        sb.Append(EmbeddedResources.ReadLengthPrefixedString(9154))

        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Nothing becomes JsonNull whatever raw is; otherwise raw True stores the text unescaped
    ''' through JsonString, and the default escapes it through JsonStringWrapper.
    ''' </summary>
    Public Function AppendValue(ByVal value As String, Optional ByVal raw As Boolean = False) As JsonArray

        If IsNothing(value) Then
            Me.Add(New JsonNull)
        Else
            If raw Then
                Add(New JsonString(value))
            Else
                Add(New JsonStringWrapper(value))
            End If
        End If
        Return Me

    End Function

    ''' <summary>
    ''' The Long ends up in JsonNumber's Decimal storage, so a whole value prints without a
    ''' fractional part.
    ''' </summary>
    Public Function AppendValue(ByVal value As Long) As JsonArray

        Me.Add(New JsonNumber(value))
        Return Me

    End Function

    Public Function AppendValue(ByVal value As Decimal) As JsonArray

        Me.Add(New JsonNumber(value))
        Return Me

    End Function

    Public Function AppendValue(ByVal value As Boolean) As JsonArray

        Me.Add(New JsonBoolean(value))
        Return Me

    End Function

    ''' <summary>
    ''' Adds a prebuilt wrapper, such as a nested JsonArray, without any conversion.
    ''' </summary>
    Public Function AppendValue(ByVal value As ITextSerializable) As JsonArray

        Me.Add(value)
        Return Me

    End Function

End Class

#End Region

#End Region
End Namespace
