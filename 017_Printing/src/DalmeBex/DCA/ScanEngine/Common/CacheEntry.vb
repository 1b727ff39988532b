Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>
    ''' One value read from a device, with the outcome of the read. The readers ask for the outcome
    ''' under several names (Kind, Status, ValueState, MethodUsed) and for the value under Value,
    ''' Data and Amount.
    ''' </summary>
    Public Class CacheEntry
        Private _kind As ValueKinds.[Enum]
        Private _value As Object

        Public Sub New(ByVal kind As ValueKinds.[Enum], ByVal value As Object)
            _kind = kind
            _value = value
        End Sub

        Public Shared Function Create(ByVal kind As ValueKinds.[Enum], ByVal value As Object) As CacheEntry
            Return New CacheEntry(kind, value)
        End Function

        Public Shared Function cdfaa81ddf495cf2107d542da566add2a(ByVal kind As ValueKinds.[Enum], ByVal value As Object) As CacheEntry
            Return New CacheEntry(kind, value)
        End Function

        ''' <summary>
        ''' A reply of Nothing is NoResponse and a blank one NotPresent. A whole number is Ok and kept
        ''' as an Integer; a negative one is Unknown unless allowNegative. Other text is Unknown.
        ''' </summary>
        Public Shared Function Parse(ByVal value As String, Optional ByVal allowNegative As Boolean = False) As CacheEntry
            If value Is Nothing Then Return New CacheEntry(ValueKinds.[Enum].NoResponse, value)
            If value.Trim = "" Then Return New CacheEntry(ValueKinds.[Enum].NotPresent, value)
            Dim number As Integer
            If Integer.TryParse(value, number) AndAlso (allowNegative OrElse number >= 0) Then
                Return New CacheEntry(ValueKinds.[Enum].Ok, number)
            End If
            Return New CacheEntry(ValueKinds.[Enum].Unknown, value)
        End Function

        Public Shared Function FromValue(ByVal value As String, Optional ByVal allowNegative As Boolean = False) As CacheEntry
            Return Parse(value, allowNegative)
        End Function

        ''' <summary>Like Parse, but any text that is not blank is Ok, kept as it is.</summary>
        Public Shared Function FromText(ByVal value As String) As CacheEntry
            If value Is Nothing Then Return New CacheEntry(ValueKinds.[Enum].NoResponse, value)
            If value.Trim = "" Then Return New CacheEntry(ValueKinds.[Enum].NotPresent, value)
            Return New CacheEntry(ValueKinds.[Enum].Ok, value)
        End Function

        ''' <summary>The value as text; "" for an entry or value of Nothing.</summary>
        Public Shared Function GetText(ByVal entry As CacheEntry) As String
            If entry Is Nothing OrElse entry._value Is Nothing Then Return ""
            Return CStr(entry._value)
        End Function

        Public Shared Function c3b3cdb8fd016ac65070da04a84a1047e(ByVal entry As CacheEntry) As String
            Return GetText(entry)
        End Function

        Public Shared Function Format(ByVal entry As CacheEntry) As String
            Return GetText(entry)
        End Function

        ''' <summary>The label followed by the value's text.</summary>
        Public Shared Function Format(ByVal label As String, ByVal entry As CacheEntry) As String
            Return label & GetText(entry)
        End Function

        Public Shared Function FormatEntry(ByVal label As String, ByVal entry As CacheEntry) As String
            Return Format(label, entry)
        End Function

        Public Shared Function XMLCaptureString(ByVal label As String, ByVal entry As CacheEntry) As String
            Return Format(label, entry)
        End Function

        Public ReadOnly Property Kind() As ValueKinds.[Enum]
            Get
                Return _kind
            End Get
        End Property

        Public ReadOnly Property Status() As ValueKinds.[Enum]
            Get
                Return _kind
            End Get
        End Property

        Public ReadOnly Property ValueState() As ValueKinds.[Enum]
            Get
                Return _kind
            End Get
        End Property

        Public ReadOnly Property MethodUsed() As ValueKinds.[Enum]
            Get
                Return _kind
            End Get
        End Property

        Public ReadOnly Property c740d741e61b92b892cd048a5af12015c() As ValueKinds.[Enum]
            Get
                Return _kind
            End Get
        End Property

        Public ReadOnly Property Value() As Object
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property Data() As Object
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property Amount() As Object
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property ObjectValue() As Object
            Get
                Return _value
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return GetText(Me)
        End Function

        Public Shared Widening Operator CType(ByVal entry As CacheEntry) As String
            Return GetText(entry)
        End Operator
    End Class
End Namespace
