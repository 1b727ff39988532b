Imports DalmeBex.DCA.Common.ScanData

''' <summary>One meter reading; State is Used when the device reports a count for it.</summary>
Public Class MeterValue
    Public Value As Long
    Public State As ValueKinds.[Enum]

    Public Sub New(ByVal value As Long, ByVal state As ValueKinds.[Enum])
        Me.Value = value
        Me.State = state
    End Sub
End Class

''' <summary>
''' Reads a device's meters through the reads it is handed: the life count of each marker of the
''' Printer MIB under the marker's number in Readings, and their sum, the device's impressions, in
''' MainReadings. The dictionary itself holds the readings a model adds by meter key.
''' </summary>
Public Class ReportWriter
    Inherits Dictionary(Of MeterKey, MeterValue)

    Private Const LifeCountColumn As String = "1.3.6.1.2.1.43.10.2.1.4.1"
    Private ReadOnly _host As String
    Private ReadOnly _extended As Boolean
    Private ReadOnly _getValue As ReaderCallbacks.ValueGetter
    Private ReadOnly _getCount As ReaderCallbacks.CountGetter
    Private ReadOnly _community As String

    Public ReadOnly MainReadings As New Dictionary(Of MeterKey, MeterValue)
    Public ReadOnly Readings As New Dictionary(Of String, MeterValue)

    Public Sub New(ByVal host As String, ByVal extended As Boolean, ByVal getValue As ReaderCallbacks.ValueGetter, ByVal getCount As ReaderCallbacks.CountGetter, Optional ByVal community As String = "public")
        _host = host
        _extended = extended
        _getValue = getValue
        _getCount = getCount
        _community = community
    End Sub

    Public Sub Initialize()
        Clear()
        MainReadings.Clear()
        Readings.Clear()
    End Sub

    Public Sub ReadMeters()
        Dim total As Long = 0
        Dim used As Boolean = False
        For marker As Integer = 1 To _getCount(_host, LifeCountColumn, _community, 0, False, False)
            Dim state As ValueKinds.[Enum]
            Dim count As Long
            If Long.TryParse(_getValue(_host, LifeCountColumn & "." & marker, _community, 0, False, True, False, False, state), count) Then
                Readings(CStr(marker)) = New MeterValue(count, ValueKinds.[Enum].Used)
                total += count
                used = True
            End If
        Next
        If used Then MainReadings(MeterKey.Impressions) = New MeterValue(total, ValueKinds.[Enum].Used)
    End Sub
End Class

''' <summary>A meter read run whose text is its readings, NAME=VALUE; each.</summary>
Public Class SnmpSession
    Inherits ReportWriter

    Public Sub New(ByVal host As String, ByVal extended As Boolean, ByVal getValue As ReaderCallbacks.ValueGetter, ByVal getCount As ReaderCallbacks.CountGetter, Optional ByVal community As String = "public")
        MyBase.New(host, extended, getValue, getCount, community)
    End Sub

    Public Sub Run()
        Initialize()
        ReadMeters()
    End Sub

    Public Overrides Function ToString() As String
        Dim text As New System.Text.StringBuilder
        For Each reading As KeyValuePair(Of MeterKey, MeterValue) In MainReadings
            text.Append(KeyFormatter.Format(reading.Key)).Append("=").Append(reading.Value.Value).Append(";")
        Next
        For Each reading As KeyValuePair(Of String, MeterValue) In Readings
            text.Append(reading.Key).Append("=").Append(reading.Value.Value).Append(";")
        Next
        Return text.ToString()
    End Function
End Class

''' <summary>The name a meter key is reported under: the key's own name.</summary>
Public Class KeyFormatter
    Public Shared Function Format(ByVal key As MeterKey) As String
        Return key.ToString()
    End Function
End Class
