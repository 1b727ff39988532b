' Wraps System.Net.IPAddress so an address can be serialized as its dotted text, built from
' strings or numbers, and compared with ordering operators. Every constructor starts from
' IPAddress.None and then overwrites Address, so bad or missing input usually leaves None instead
' of throwing. GetObjectData writes the text form, and the protected constructor parses it back.
' ToNumericValue turns the bytes into one number, which all the comparison operators compare, and
' FromNumericValue turns such a number back into four bytes.
Imports System.Runtime.Serialization

Namespace DalmeBex.Common
<Serializable()> _
Public Class PFIPAddress
    Inherits System.Net.IPAddress
    Implements System.Runtime.Serialization.ISerializable

#Region "Constants"
    Protected Const _cstrSerializationStringName As String = "IPAddressString"
#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New(System.Net.IPAddress.None.Address)
        Return
    End Sub

    ''' <summary>
    ''' This deserialization constructor pairs with GetObjectData: it reads the stored text back and
    ''' reparses it. A string that cannot be parsed throws ArgumentException rather than leaving the
    ''' None value.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.new(System.Net.IPAddress.None.Address)

        If info Is Nothing Then
            Throw New ArgumentNullException("info")
        End If

        Dim pTemp As System.Net.IPAddress = Nothing
        Dim strAddress As String = info.GetString(_cstrSerializationStringName)
        If System.Net.IPAddress.TryParse(strAddress, pTemp) Then
            Me.Address = pTemp.Address
        Else
            Throw New ArgumentException("Cannot serialize object of type PFIPAddress. (" & strAddress & " is an invalid address).")
        End If

    End Sub

    ''' <summary>
    ''' A Nothing argument leaves the instance at None rather than throwing, and only the Address
    ''' value is taken from the argument.
    ''' </summary>
    Public Sub New(ByVal address As System.Net.IPAddress)
        Me.New()

        If Not address Is Nothing Then
            Me.Address = address.Address
        End If
    End Sub

    ''' <summary>
    ''' This goes through the IPAddressString setter, so a string that cannot be parsed silently
    ''' yields None.
    ''' </summary>
    Public Sub New(ByVal ipAddress As String)
        Me.New()

        Me.IPAddressString = ipAddress
    End Sub
#End Region

#Region "Methods"
    Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        If info Is Nothing Then
            Throw New ArgumentNullException("info")
        End If

        ' Only the text form is stored, and the protected constructor parses it back.
        info.AddValue(_cstrSerializationStringName, ToString())
    End Sub

#Region "Shared Methods"
    ''' <summary>
    ''' This shadows the base None and returns a new PFIPAddress on every call.
    ''' </summary>
    Public Shared Shadows ReadOnly Property None() As PFIPAddress
        Get
            Return New PFIPAddress(System.Net.IPAddress.None)
        End Get
    End Property

    Public Shared Function ParseAddress(ByVal ipString As String) As PFIPAddress
        ' Unlike the string constructor, this lets IPAddress.Parse throw on bad input.
        Return New PFIPAddress(System.Net.IPAddress.Parse(ipString))
    End Function

    Public Shared Function TryParseAddress(ByVal ipString As String, ByRef address As PFIPAddress) As Boolean
        Dim bResult As Boolean = False

        Dim tmpIp As System.Net.IPAddress = System.Net.IPAddress.None
        bResult = System.Net.IPAddress.TryParse(ipString, tmpIp)

        ' On failure TryParse sets tmpIp to Nothing, so address becomes a None-valued instance and
        ' is never Nothing, and callers must check the result.
        address = New PFIPAddress(tmpIp)
        Return bResult
    End Function

#End Region

    Public Function ToNumericValue() As UInt64
        Dim bytes As Byte() = Me.GetAddressBytes
        Dim lngAddrFromIP As UInt64 = 0
        For i As Integer = 0 To bytes.Length - 1
            lngAddrFromIP += bytes(i) * (256 ^ (bytes.Length - i - 1))
        Next

        Return lngAddrFromIP
    End Function

    ''' <summary>
    ''' This is the inverse of ToNumericValue for four-byte addresses: it peels off base-256 digits
    ''' from the high byte down, so 3232235786 yields 192, 168, 1, 10.
    ''' </summary>
    Public Shared Function FromNumericValue(ByVal Address As UInt64) As PFIPAddress
        Try
            Dim temp(3) As Byte
            Dim part(3) As Long
            part(0) = Math.Floor(Address / (256 * 256 * 256))
            Address = Convert.ToUInt64(Address - part(0) * 256 * 256 * 256)
            part(1) = Math.Floor(Address / (256 * 256))
            Address = Convert.ToUInt64(Address - part(1) * 256 * 256)
            part(2) = Math.Floor(Address / 256)
            Address = Convert.ToUInt64(Address - part(2) * 256)
            part(3) = CType(Address, Long)
            For i As Long = 0 To 3
                temp(i) = CType(part(i), Byte)
            Next
            Return New PFIPAddress(New System.Net.IPAddress(temp))
        Catch
            Return Nothing
        End Try
    End Function

#Region "Hides"
    ''' <summary>
    ''' ScopeId is shadowed here: reads always give 0 and writes are discarded.
    ''' </summary>
    <Obsolete("This property is not implemented in PFIPAddress")> _
    Public Shadows Property ScopeId() As Long
        Get
            Return 0
        End Get
        Set(ByVal value As Long)
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return MyBase.ToString
    End Function
#End Region

#End Region

#Region "Properties"
    Public Property IPAddressString() As String
        Get
            Return MyBase.ToString
        End Get
        Set(ByVal Value As String)
            Dim pTemp As System.Net.IPAddress = Nothing
            ' Any value TryParse rejects, including Nothing, resets the address to None instead of
            ' throwing.
            If System.Net.IPAddress.TryParse(Value, pTemp) Then
                Me.Address = pTemp.Address
            Else
                Me.Address = System.Net.IPAddress.None.Address
            End If
        End Set
    End Property
#End Region

#Region "Operator Overloads"
    ''' <summary>
    ''' This never returns True: it either throws ArgumentNullException or returns False, so the
    ''' operators below fail on a Nothing operand rather than compare it.
    ''' </summary>
    Private Shared Function IsArgumentNull(ByVal aLowerValue As PFIPAddress, ByVal aHigherValue As PFIPAddress) As Boolean
        If aLowerValue Is Nothing Then
            Throw New ArgumentNullException("aLowerValue")
        End If
        If aHigherValue Is Nothing Then
            Throw New ArgumentNullException("aHigherValue")
        End If

        Return False
    End Function


    ''' <summary>
    ''' All six operators compare ToNumericValue results, so two separate instances with the same
    ''' bytes compare as equal.
    ''' </summary>
    Public Overloads Shared Operator <(ByVal aLowerValue As PFIPAddress, ByVal aHigherValue As PFIPAddress) As Boolean
        Dim bFail As Boolean = IsArgumentNull(aLowerValue, aHigherValue)

        Return aLowerValue.ToNumericValue < aHigherValue.ToNumericValue
    End Operator

    Public Overloads Shared Operator >(ByVal aLowerValue As PFIPAddress, ByVal aHigherValue As PFIPAddress) As Boolean
        Dim bFail As Boolean = IsArgumentNull(aLowerValue, aHigherValue)

        Return aLowerValue.ToNumericValue > aHigherValue.ToNumericValue
    End Operator

    Public Overloads Shared Operator =(ByVal aLowerValue As PFIPAddress, ByVal aHigherValue As PFIPAddress) As Boolean
        Dim bFail As Boolean = IsArgumentNull(aLowerValue, aHigherValue)

        Return aLowerValue.ToNumericValue = aHigherValue.ToNumericValue
    End Operator

    Public Overloads Shared Operator <>(ByVal aLowerValue As PFIPAddress, ByVal aHigherValue As PFIPAddress) As Boolean
        Dim bFail As Boolean = IsArgumentNull(aLowerValue, aHigherValue)

        Return aLowerValue.ToNumericValue <> aHigherValue.ToNumericValue
    End Operator

    Public Overloads Shared Operator <=(ByVal aLowerValue As PFIPAddress, ByVal aHigherValue As PFIPAddress) As Boolean
        Dim bFail As Boolean = IsArgumentNull(aLowerValue, aHigherValue)

        Return aLowerValue.ToNumericValue <= aHigherValue.ToNumericValue
    End Operator

    Public Overloads Shared Operator >=(ByVal aLowerValue As PFIPAddress, ByVal aHigherValue As PFIPAddress) As Boolean
        Dim bFail As Boolean = IsArgumentNull(aLowerValue, aHigherValue)

        Return aLowerValue.ToNumericValue >= aHigherValue.ToNumericValue
    End Operator


#End Region

End Class
End Namespace
