' Wraps a System.Guid in a reference type that can be created fresh, parsed from text, compared
' for equality and order against PFGuid, Guid, nullable Guid and strings, and serialized as its
' string form. Every operation reads or writes the single wrapped Guid held in Value, so equality,
' ordering and hashing all follow the underlying Guid. Shared helpers and widening conversions
' move values between PFGuid, Guid and Guid?, mapping Nothing to a missing nullable value.
' PFGuidList, in the Utilities namespace, is a typed list of these wrappers with conversions to
' arrays.
Namespace DalmeBex.Common
<Serializable(), System.Diagnostics.DebuggerDisplay("Guid: {ToString()}")> _
Partial Public Class PFGuid
    Implements IEquatable(Of PFGuid), IEquatable(Of Guid), IEquatable(Of Guid?), IEquatable(Of String), Runtime.Serialization.ISerializable, _
                            IComparable, IComparable(Of PFGuid), IComparable(Of Guid), IComparable(Of Guid?)

#Region "Members"
    ''' <summary>
    ''' The auto-property's backing field _Value is read and written directly by the rest of the
    ''' class and is the only state an instance carries.
    ''' </summary>
    Property Value() As Guid

    ''' <summary>
    ''' Builds a new instance wrapping Guid.Empty on every access, typed as Object, so two reads are
    ''' distinct references that compare equal only through Equals.
    ''' </summary>
    Public Shared ReadOnly Property Empty() As Object
        Get
            Return New PFGuid(Guid.Empty)
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        ' Parameterless construction draws a fresh random Guid rather than Guid.Empty.
        _Value = Guid.NewGuid
    End Sub
    Public Sub New(ByVal guid As Guid)
        _Value = guid
    End Sub
    Public Sub New(ByVal s As String)
        ' Guid's string constructor throws for Nothing or a badly formatted string, and TryParse
        ' relies on that exception to report failure.
        _Value = New Guid(s)
    End Sub
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
        If info Is Nothing Then Throw New ArgumentNullException(Global.Utilities.EmbeddedResources.ReadLengthPrefixedString(12671))
        ' The key comes from the same resource id that GetObjectData writes under, so a serialized
        ' instance reads back its own string.
        Dim g As String = info.GetString(Global.Utilities.EmbeddedResources.ReadLengthPrefixedString(12680))
        ' Starts parsed at the wrapped value, which is still Guid.Empty here, so a failed parse
        ' leaves _Value empty just before the exception below is thrown.
        Dim parsed As PFGuid = FromGuid(_Value)
        Dim success As Boolean = TryParse(g, parsed)
        ' Assigns the PFGuid through its widening conversion to Guid.
        _Value = parsed
        If Not success Then Throw New ArgumentException(Global.Utilities.EmbeddedResources.ReadLengthPrefixedString(12744) & g & Global.Utilities.EmbeddedResources.ReadLengthPrefixedString(9878))
    End Sub
#End Region

#Region "Parsing and Validation"
    Public Shared Function TryParse(ByVal s As String, ByRef g As PFGuid) As Boolean
        Try
            ' Nothing, the empty string and a string equal to a resource text after trimming and
            ' lower-casing are rejected before any parse is attempted.
            If s Is Nothing OrElse s = "" OrElse s.Trim.ToLower = Global.Utilities.EmbeddedResources.ReadLengthPrefixedString(12652) Then
                Return False
            Else
                g = New PFGuid(s)
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Functions"
    Public Shared Function NewGuid() As PFGuid
        Return New PFGuid
    End Function
    Public Overrides Function ToString() As String
        Return _Value.ToString
    End Function
    Public Function Format(ByVal formatString As String) As String
        ' Takes Guid.ToString specifiers, for example "N" gives 32 hex digits without hyphens and
        ' "B" wraps the hyphenated form in braces.
        Return _Value.ToString(formatString)
    End Function
    Public Function Format(ByVal formatString As String, ByVal provider As IFormatProvider) As String
        Return _Value.ToString(formatString, provider)
    End Function
    Public Function ToGuid() As Guid
        Return _Value
    End Function
    Public Function ToBytes() As Byte()
        ' Guid.ToByteArray stores the first three groups little-endian, so the byte order differs
        ' from the printed digit order.
        Return _Value.ToByteArray
    End Function
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Dispatches on the runtime type; a boxed Guid? with a value arrives as a boxed Guid and
        ' takes the Guid branch, while any other type falls to reference equality.
        If TypeOf obj Is PFGuid Then
            Return MatchesPFGuid(DirectCast(obj, PFGuid))
        ElseIf TypeOf obj Is Guid Then
            Return Me.MatchesGuid(DirectCast(obj, Guid))
        ElseIf TypeOf obj Is String Then
            Return Me.MatchesString(CType(obj, String))
        Else
            Return MyBase.Equals(obj)
        End If
    End Function
#End Region

#Region "IEquatable"
    Protected Function MatchesPFGuid(ByVal other As PFGuid) As Boolean Implements IEquatable(Of PFGuid).Equals
        Return other._Value = _Value
    End Function
    Protected Function MatchesGuid(ByVal other As Guid) As Boolean Implements IEquatable(Of Guid).Equals
        Return other = _Value
    End Function
    Protected Overridable Function MatchesNullableGuid(ByVal other As Guid?) As Boolean Implements IEquatable(Of Guid?).Equals
        If other.HasValue Then
            Return Me.MatchesGuid(other.Value)
        Else
            Return False
        End If
    End Function
    Protected Function MatchesString(ByVal other As String) As Boolean Implements IEquatable(Of String).Equals
        ' Compares against the default lowercase hyphenated form, so the same value written in
        ' uppercase or inside braces compares False.
        Return other = Me.ToString
    End Function

    ''' <summary>
    ''' These shared helpers call an instance method on one PFGuid argument, so that argument must
    ''' not be Nothing or a NullReferenceException follows.
    ''' </summary>
    Public Shared Function IsEqual(ByVal g1 As PFGuid, ByVal g2 As PFGuid) As Boolean
        Return g1.MatchesPFGuid(g2)
    End Function
    Public Shared Function IsNotEqual(ByVal g1 As PFGuid, ByVal g2 As PFGuid) As Boolean
        Return Not g1.MatchesPFGuid(g2)
    End Function

    Public Shared Function IsEqual(ByVal g1 As Guid, ByVal g2 As PFGuid) As Boolean
        Return g2.MatchesGuid(g1)
    End Function
    Public Shared Function IsNotEqual(ByVal g1 As Guid, ByVal g2 As PFGuid) As Boolean
        Return Not g2.MatchesGuid(g1)
    End Function

    Public Shared Function IsEqual(ByVal g1 As PFGuid, ByVal g2 As Guid) As Boolean
        Return g1.MatchesGuid(g2)
    End Function
    Public Shared Function IsNotEqual(ByVal g1 As PFGuid, ByVal g2 As Guid) As Boolean
        Return Not g1.MatchesGuid(g2)
    End Function

    ''' <summary>
    ''' An empty g1 counts as equal only when g2 is Nothing; with a value, the wrapped Guids are
    ''' compared.
    ''' </summary>
    Public Shared Function IsEqual(ByVal g1 As Guid?, ByVal g2 As PFGuid) As Boolean
        If g1.HasValue Then Return g2.MatchesGuid(g1.Value)
        Return IsNothing(g2)
    End Function
    Public Shared Function IsNotEqual(ByVal g1 As Guid?, ByVal g2 As PFGuid) As Boolean
        Return Not IsEqual(g1, g2)
    End Function

    Public Shared Function IsEqual(ByVal g1 As PFGuid, ByVal g2 As Guid?) As Boolean
        If g2.HasValue Then Return g1.MatchesGuid(g2.Value)
        Return IsNothing(g1)
    End Function
    Public Shared Function IsNotEqual(ByVal g1 As PFGuid, ByVal g2 As Guid?) As Boolean
        Return Not IsEqual(g1, g2)
    End Function

    Public Shared Function IsEqual(ByVal g1 As Object, ByVal g2 As PFGuid) As Boolean
        Return g2.Equals(g1)
    End Function
    Public Shared Function IsNotEqual(ByVal g1 As Object, ByVal g2 As PFGuid) As Boolean
        Return Not g2.Equals(g1)
    End Function

    Public Shared Function IsEqual(ByVal g1 As PFGuid, ByVal g2 As Object) As Boolean
        Return g1.Equals(g2)
    End Function
    Public Shared Function IsNotEqual(ByVal g1 As PFGuid, ByVal g2 As Object) As Boolean
        Return Not g1.Equals(g2)
    End Function

    Public Shared Function Concat(ByVal g1 As String, ByVal g2 As PFGuid) As String
        Return g1 & g2.ToString
    End Function
    Public Shared Function Concat(ByVal g1 As PFGuid, ByVal g2 As String) As String
        Return g1.ToString & g2
    End Function
#End Region

#Region "Type Mapping"
    Public Shared Function FromGuid(ByVal g As Guid) As PFGuid
        Return New PFGuid(g)
    End Function
    ''' <summary>
    ''' When g is Nothing no Return runs, so the conversion yields Guid's default value, Guid.Empty.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal g As PFGuid) As Guid
        If Not IsNothing(g) Then Return g.ToGuid
    End Operator
    ''' <summary>
    ''' Returns Nothing for a Nothing argument, otherwise the default string form.
    ''' </summary>
    Public Shared Function ToStringOrNull(ByVal g As PFGuid) As String
        If Not IsNothing(g) Then Return g.ToString
    End Function

    Public Shared Function FromNullableGuid(ByVal g As Guid?) As PFGuid
        If g.HasValue Then
            Return New PFGuid(g.Value)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Unlike the conversion to Guid, Nothing maps to an empty Guid?, mirroring FromNullableGuid.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal g As PFGuid) As Guid?
        If IsNothing(g) Then
            Return Nothing
        Else
            Return g.ToGuid
        End If
    End Operator

    ''' <summary>
    ''' Replaces each PFGuid element of the passed array in place with its raw Guid and returns that
    ''' same array; other elements, a Nothing array and an empty array pass through unchanged.
    ''' </summary>
    Public Shared Function UnwrapGuids(ByVal objects() As Object) As Object()
        If objects IsNot Nothing AndAlso objects.Length > 0 Then
            For i As Integer = 0 To objects.Length - 1
                If TypeOf objects(i) Is PFGuid Then _
                    objects(i) = DirectCast(objects(i), PFGuid).ToGuid
            Next
        End If
        Return objects
    End Function
#End Region

#Region "IComparable"
    ''' <summary>
    ''' Guid.CompareTo(Object) accepts only a Guid or Nothing, so a PFGuid is unwrapped first;
    ''' Nothing sorts first and gives 1.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf obj Is PFGuid Then obj = DirectCast(obj, PFGuid).ToGuid
        Return _Value.CompareTo(obj)
    End Function
    Public Function CompareToPFGuid(ByVal other As PFGuid) As Integer Implements IComparable(Of PFGuid).CompareTo
        Return _Value.CompareTo(other)
    End Function
    Public Function CompareToGuid(ByVal other As Guid) As Integer Implements IComparable(Of Guid).CompareTo
        Return _Value.CompareTo(other)
    End Function
    ''' <summary>
    ''' A missing nullable value sorts first, so any instance compares greater and gets 1, matching
    ''' how the Object overload treats Nothing.
    ''' </summary>
    Public Function CompareToNullableGuid(ByVal other As Guid?) As Integer Implements IComparable(Of Guid?).CompareTo
        If other.HasValue Then
            Return _Value.CompareTo(other.Value)
        Else
            Return 1
        End If
    End Function
#End Region

#Region "Serialization"
    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext) Implements Runtime.Serialization.ISerializable.GetObjectData
        If info Is Nothing Then Throw New ArgumentNullException(Global.Utilities.EmbeddedResources.ReadLengthPrefixedString(12671))
        ' Stores only the string form; the serialization constructor parses it back through
        ' TryParse.
        info.AddValue(Global.Utilities.EmbeddedResources.ReadLengthPrefixedString(12680), Me.ToString)
    End Sub
#End Region

#Region "Overrides"
    Public Overrides Function GetHashCode() As Integer
        ' Hashes the wrapped Guid, so instances equal under MatchesPFGuid or MatchesGuid share a
        ' hash code, as dictionary keys require.
        Return _Value.GetHashCode
    End Function
#End Region
End Class
End Namespace

Namespace Utilities
''' <summary>
''' Typed list of PFGuid that can be built from PFGuid or raw Guid sequences and converted to PFGuid
''' or string arrays.
''' </summary>
Public Class PFGuidList
    Inherits System.Collections.Generic.List(Of DalmeBex.Common.PFGuid)
    Public Sub New()
        MyBase.new()
    End Sub
    Public Sub New(ByVal collection As System.Collections.Generic.IEnumerable(Of DalmeBex.Common.PFGuid))
        MyBase.new(collection)
    End Sub
    Public Sub New(ByVal collection As System.Collections.Generic.IEnumerable(Of System.Guid))
        ' Select wraps each Guid while the base constructor enumerates the sequence, giving one
        ' new PFGuid per element.
        MyBase.new(collection.Select(Function(g) New DalmeBex.Common.PFGuid(g)))
    End Sub

    Default Public Shadows Property Item(ByVal index As Integer) As DalmeBex.Common.PFGuid
        Get
            Return MyBase.Item(index)
        End Get
        Set(ByVal value As DalmeBex.Common.PFGuid)
            MyBase.Item(index) = value
        End Set
    End Property

    Public Shared Narrowing Operator CType(ByVal items As PFGuidList) As DalmeBex.Common.PFGuid()
        Return items.ToArray
    End Operator
    Public Shared Narrowing Operator CType(ByVal items As PFGuidList) As String()
        ' For an empty list Count - 1 is -1, which declares a zero-length array, so the loop is
        ' skipped and an empty array returns; a Nothing item would throw at ToString.
        Dim result(items.Count - 1) As String
        For i As Integer = 0 To items.Count - 1
            result(i) = items(i).ToString
        Next
        Return result
    End Operator
End Class
End Namespace
