Imports System.Net
Imports System.Text.RegularExpressions

Namespace Global.DalmeBex.DCA.Common.Enumerations.EngineTypes
    ''' <summary>Printer engine type codes; each name carries its code.</summary>
    Public Enum EngineType
        Type0 = 0
        Type1 = 1
        Type3 = 3
        Type5 = 5
        Type6 = 6
        Type7 = 7
        Type12 = 12
        Type13 = 13
        Type21 = 21
    End Enum
End Namespace

''' <summary>Checks on values read from a device.</summary>
Public Class ValueChecks
    Public Shared Function IsBlank(ByVal value As String) As Boolean
        Return String.IsNullOrWhiteSpace(value)
    End Function

    ''' <summary>A reading with no name is left out of a report.</summary>
    Public Shared Function IsExcluded(ByVal key As String) As Boolean
        Return IsBlank(key)
    End Function

    ''' <summary>A model name that came back blank is read again another way.</summary>
    Public Shared Function NeedsRetry(ByVal modelName As String) As Boolean
        Return IsBlank(modelName)
    End Function
End Class

''' <summary>
''' The model families that have their own readers. The model lists are part of the string table
''' that is absent from the source, so no model is in any family.
''' </summary>
Public Class FileChecks
    Public Shared Function IsPrimaryFormat(ByVal model As String) As Boolean
        Return False
    End Function

    Public Shared Function IsSecondaryFormat(ByVal model As String) As Boolean
        Return False
    End Function

    Public Shared Function IsExtendedModel(ByVal model As String) As Boolean
        Return False
    End Function

    Public Shared Function IsBasicModel(ByVal model As String) As Boolean
        Return False
    End Function

    Public Shared Function SupportsAlternateModel(ByVal model As String) As Boolean
        Return False
    End Function
End Class

''' <summary>Model lists, absent from the source like those of FileChecks: no model matches.</summary>
Public Class TextValidator
    Public Shared Function IsSupportedModel(ByVal model As String) As Boolean
        Return False
    End Function
End Class

''' <summary>Model lists, absent from the source like those of FileChecks: no model matches.</summary>
Public Class RetryTextMatcher
    Public Shared Function IsMatch(ByVal model As String) As Boolean
        Return False
    End Function

    Public Shared Function Matches(ByVal model As String) As Boolean
        Return False
    End Function
End Class

''' <summary>An alert severity as reported, without surrounding blanks.</summary>
Public Class Normalizer
    Public Shared Function Normalize(ByVal severity As String) As String
        Return If(severity, "").Trim()
    End Function
End Class

Public Class NetworkHelper
    ''' <summary>Names are looked up for IPv4 addresses only.</summary>
    Public Shared Function IsSupportedAddress(ByVal address As IPAddress) As Boolean
        Return address IsNot Nothing AndAlso address.AddressFamily = Sockets.AddressFamily.InterNetwork
    End Function
End Class

''' <summary>A device description with its control characters taken out and its ends trimmed.</summary>
Public Class TextFilter
    Public Shared Function Clean(ByVal text As String) As String
        If text Is Nothing Then Return Nothing
        Return Regex.Replace(text, "[\x00-\x1F\x7F]", "").Trim()
    End Function
End Class

Public Class StringHelper
    Public Shared Function ToUpperHex(ByVal text As String) As String
        Return If(text, "").ToUpperInvariant()
    End Function

    Public Class Hex
        ''' <summary>Keeps the hex digits of a text, so "00:1A:2b" gives "001A2b".</summary>
        Public Shared Function RemoveAllButHexChars(ByVal text As String) As String
            Return Regex.Replace(If(text, ""), "[^0-9A-Fa-f]", "")
        End Function
    End Class
End Class

''' <summary>One character of a dotted character-code value: "72" gives "H".</summary>
Public Class Codec
    Public Shared Function Decode(ByVal code As String) As String
        Return ChrW(CInt(code))
    End Function
End Class

Public Class ValueParser
    ''' <summary>
    ''' Reads a numeric value under an OID of a table: value is the number, under the OID's index
    ''' in the table. False when the OID is outside the table or the value is not a number.
    ''' </summary>
    Public Shared Function GetTextValue(ByVal tableOid As String, ByVal oid As String, ByVal text As String, ByRef value As KeyValuePair(Of String, Single)) As Boolean
        Dim number As Single
        If oid Is Nothing OrElse Not oid.StartsWith(tableOid) Then Return False
        If Not Single.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then Return False
        value = New KeyValuePair(Of String, Single)(oid.Substring(tableOid.Length).Trim("."c), number)
        Return True
    End Function
End Class

''' <summary>The names of a device's media counters; each value is its name.</summary>
Public Class AttributeKeys
    Public Const Start As String = "Start"
    Public Const Documents As String = "Documents"
    Public Const Copy As String = "Copy"
    Public Const Device As String = "Device"
    Public Const Fax As String = "Fax"
    Public Const Scan As String = "Scan"
    Public Const ResetDevice As String = "ResetDevice"
End Class

''' <summary>A length of time given in ticks, as text in the form [d.]hh:mm:ss.</summary>
Public Class Duration
    Private ReadOnly _ticks As Long

    Public Sub New(ByVal ticks As Long)
        _ticks = ticks
    End Sub

    Public ReadOnly Property FormattedText() As String
        Get
            Return New TimeSpan(_ticks - _ticks Mod TimeSpan.TicksPerSecond).ToString("c")
        End Get
    End Property
End Class
