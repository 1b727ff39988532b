' Builds a text summary of meter readings for the device at the stored address. The constructor
' keeps the connection settings and a ValueResolver. BuildReport creates a ReportWriter wired to
' the resolver's GetValue and GetCount callbacks, initializes it, reads the meters, and then
' appends formatted entries from several reading collections. Only readings with a positive value
' and the Used state are included. Any exception is logged and turns the whole result into an
' empty string, so callers never receive a partial report.
Imports DalmeBex.DCA.Common.ScanData


Public Class MeterSummary
    Private Shared ReadOnly Log As New Logger(StringTable.GetString(121108), StringTable.GetString(147))

    Private ReadOnly _prefixMain As Boolean
    Private ReadOnly _resolver As ValueResolver
    Private ReadOnly _community As String
    Private ReadOnly _address As String
    Private ReadOnly _snmpOption As Boolean

    ''' <summary>
    ''' When no community is given, it defaults to "public"; every argument is stored unchanged for
    ''' later use by BuildReport.
    ''' </summary>
    Public Sub New(ByVal prefixMain As Boolean, ByVal address As String, ByVal snmpOption As Boolean, ByVal resolver As ValueResolver, Optional ByVal community As String = "public")
        _prefixMain = prefixMain
        _resolver = resolver
        _community = community
        _address = address
        _snmpOption = snmpOption
    End Sub    'New

    Public Function BuildReport() As String
        Dim result As String = ""

        Try

            'Use SNMP to get necessary information
            Dim writer = New ReportWriter(Me._address, Me._snmpOption, New ReaderCallbacks.ValueGetter(AddressOf _resolver.GetValue), New ReaderCallbacks.CountGetter(AddressOf _resolver.GetCount), Me._community)
            ' Initialize runs before ReadMeters, and both finish before any reading collection is
            ' read below.
            writer.Initialize()
            writer.ReadMeters()

            'Get the various meter reading values
            result &= FormatReadings(writer)

            'Get the Main meter reading value
            result &= FormatReadings(writer.MainReadings, IIf(Me._prefixMain, StringTable.GetString(121097), ""))

            ' Keys from Readings are written as they stand, with no KeyFormatter or prefix, and
            ' keys that ValueChecks.IsExcluded reports are skipped.
            For Each kvp In writer.Readings

                Dim reading = kvp.Value

                If Not ValueChecks.IsExcluded(kvp.Key) Then

                    Select Case True
                        ' Null readings are skipped rather than dereferenced.
                        Case reading Is Nothing
                            Continue For
                    End Select

                    'If that color is used
                    If reading.Value > 0 AndAlso reading.State = ValueKinds.[Enum].Used Then result &= kvp.Key & StringTable.GetString(35317) & reading.Value & StringTable.GetString(23677)

                End If

            Next

        Catch ex As Exception

            'Log exception
            Log.LogError(StringTable.GetString(119325), ex.Message)
            Log.LogDebug(ex.StackTrace)

            ' Throws away any text appended before the failure.
            result = ""

        End Try

        Return result

    End Function    'BuildReport

    ''' <summary>
    ''' Each entry is the prefix, the formatted key, a separator string, the value and a trailing
    ''' string; a value of 0 or a state other than Used adds nothing, and an empty dictionary
    ''' returns String.Empty.
    ''' </summary>
    Private Shared Function FormatReadings(ByVal readings As Dictionary(Of MeterKey, MeterValue), Optional ByVal prefix As String = "") As String
        Dim text As String = String.Empty

        'For each reading found
        For Each kvp In readings

            Dim reading = kvp.Value

            Select Case True
                Case reading Is Nothing
                    Continue For
            End Select

            'If that color is used
            If reading.Value > 0 AndAlso reading.State = ValueKinds.[Enum].Used Then text &= prefix & KeyFormatter.Format(kvp.Key) & StringTable.GetString(35317) & reading.Value & StringTable.GetString(23677)

        Next

        Return text

    End Function    'FormatReadings

End Class    'MeterSummary
