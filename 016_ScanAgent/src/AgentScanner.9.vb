#Region " Imports "

Imports System.Text.RegularExpressions
Imports System.Net.Sockets
Imports DalmeBex.DCA.SNMP
Imports DalmeBex.DCA.Helpers
Imports DalmeBex.DCA.ScanEngine.Local
Imports DalmeBex.DCA.ScanEngine.Local.LocalTransmission

#End Region

Partial Public Class AgentScanner
    Implements IDisposable


    Partial Private Class PatternMatcher
        ''' <summary>
        ''' Builds two case-insensitive patterns from string table entries on every call and returns
        ''' HasMatch's verdict for the pair against props. Nothing is cached, so the table is read
        ''' again on each call.
        ''' </summary>
        Public Shared Function MatchesLegacyPatterns(ByVal props As String) As Boolean
            Dim patterns As New List(Of Regex)
            With patterns
                .Add(New Regex(StringTable.GetString(13345), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(13555), RegexOptions.IgnoreCase))
            End With
            Return HasMatch(patterns, props, True)
        End Function

        ''' <summary>
        ''' Chooses a protocol by testing three patterns in a fixed order; the first that matches
        ''' decides. Because the BrotherBasedKonica pattern is tested before Konica, and Konica
        ''' before KonicaPjl, props matching more than one pattern gets the earliest protocol. When
        ''' none match, the result falls back to PJL rather than signalling failure.
        ''' </summary>
        Public Shared Function DetectProtocol(ByVal props As String) As LocalCommunicationProtocol
            Dim brotherRegex As New Regex(StringTable.GetString(13612), RegexOptions.IgnoreCase)
            Dim konicaRegex As New Regex(StringTable.GetString(13719), RegexOptions.IgnoreCase)
            Dim konicaPjlRegex As New Regex(StringTable.GetString(13806), RegexOptions.IgnoreCase)
            ' Reordering these branches changes the result for any props that more than one
            ' pattern accepts.
            If HasMatch(brotherRegex, props, True) Then
                Return LocalCommunicationProtocol.BrotherBasedKonica
            ElseIf HasMatch(konicaRegex, props, True) Then
                Return LocalCommunicationProtocol.Konica
            ElseIf HasMatch(konicaPjlRegex, props, True) Then
                Return LocalCommunicationProtocol.KonicaPjl
            Else
                Return LocalCommunicationProtocol.PJL
            End If
        End Function

        ''' <summary>
        ''' Wraps a single pattern in a list so that it goes through the same list-based HasMatch
        ''' overload as the other checks.
        ''' </summary>
        Public Shared Function MatchesModelPattern(ByVal props As String) As Boolean
            Dim patterns As New List(Of Regex)
            With patterns
                .Add(New Regex(StringTable.GetString(14004), RegexOptions.IgnoreCase))
            End With
            Return HasMatch(patterns, props, True)
        End Function

        ''' <summary>
        ''' Collects a long set of case-insensitive model patterns from consecutive string table
        ''' entries and passes the whole list to HasMatch in one call. To support another model, add
        ''' one more entry to this list; nothing else in this class has to change.
        ''' </summary>
        Public Shared Function MatchesKnownModels(ByVal props As String) As Boolean
            Dim patterns As New List(Of Regex)
            With patterns
                .Add(New Regex(StringTable.GetString(14067), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14084), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14105), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14124), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14145), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14166), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14185), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14206), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14227), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14248), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14269), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14290), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14311), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14332), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14355), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14378), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14397), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14412), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14429), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14446), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14463), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14478), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14493), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14522), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14539), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14562), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14581), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14600), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14619), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14638), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14657), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14676), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14695), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14716), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14741), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14762), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14781), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14804), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14827), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14846), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14863), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14880), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14903), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14922), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14945), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14968), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(14987), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15008), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15029), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15048), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15069), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15088), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15109), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15130), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15151), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15172), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15193), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15214), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15235), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15256), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15277), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15298), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15319), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15340), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15361), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15382), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15403), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15426), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15447), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15468), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15489), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15510), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15531), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15554), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15577), RegexOptions.IgnoreCase))
                .Add(New Regex(StringTable.GetString(15600), RegexOptions.IgnoreCase))
            End With
            Return HasMatch(patterns, props, True)
        End Function
    End Class


#Region "Nested Types"

    ''' <summary>
    ''' Marked serializable so instances can be serialized through .NET serialization; every field
    ''' is a public String.
    ''' </summary>
    <Serializable()> _
    Public Structure PrinterInfo
        Implements IEquatable(Of PrinterInfo)

        ''' <summary>
        ''' Of these fields, Equals compares only Name, PrintDriver and Manufacturer, ToString
        ''' returns Name, and ContainsNameAndPort checks Name and Port. Port, DeviceHandle, ConType,
        ''' IPAddr, PrintProcessor and PrintDataType do not affect equality.
        ''' </summary>
        Public Name As String
        Public Port As String
        Public DeviceHandle As String
        Public ConType As String
        Public IPAddr As String
        Public PrintDriver As String
        Public PrintProcessor As String
        Public PrintDataType As String
        Public Manufacturer As String

        Public Overrides Function ToString() As String
            Return Name
        End Function

        ''' <summary>
        ''' Two printers are equal when Name, PrintDriver and Manufacturer all match under
        ''' String.Equals, which compares ordinally and is case-sensitive. Each null field is first
        ''' replaced by String.Empty, so Nothing and "" count as equal and Equals cannot throw on a
        ''' null field. The replacement writes into this instance's own fields, while other is a
        ''' ByVal copy.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As PrinterInfo) As Boolean Implements IEquatable(Of PrinterInfo).Equals
            If Name Is Nothing Then Name = String.Empty
            If PrintDriver Is Nothing Then PrintDriver = String.Empty
            If Manufacturer Is Nothing Then Manufacturer = String.Empty
            If other.Name Is Nothing Then other.Name = String.Empty
            If other.PrintDriver Is Nothing Then other.PrintDriver = String.Empty
            If other.Manufacturer Is Nothing Then other.Manufacturer = String.Empty

            Return Name.Equals(other.Name) AndAlso _
                   PrintDriver.Equals(other.PrintDriver) AndAlso _
                   Manufacturer.Equals(other.Manufacturer)
        End Function


        ''' <summary>
        ''' Scans the list linearly and returns True at the first entry whose Name and Port both
        ''' equal the given values; an empty list gives False. The test uses VB string "=", under
        ''' which Nothing equals "", and it ignores driver and manufacturer, unlike Equals. A list
        ''' of Nothing makes For Each throw.
        ''' </summary>
        Public Shared Function ContainsNameAndPort(ByVal list As List(Of PrinterInfo), _
                            ByVal PrinterNameQueue As String, ByVal PrinterPortQueue As String) As Boolean

            For Each info As PrinterInfo In list
                If info.Name = PrinterNameQueue AndAlso info.Port = PrinterPortQueue Then
                    Return True
                End If
            Next
            Return False
        End Function

    End Structure

    ''' <summary>
    ''' Holds paired info of local device's
    ''' </summary>
    ''' <remarks></remarks>
    Public Class DeviceProtocolEntry
        ''' <summary>
        ''' Both backing fields are set only in the constructor and exposed through read-only
        ''' properties, so an entry cannot change after it is created.
        ''' </summary>
        Private _address As String
        Private _protocol As LocalCommunicationProtocol
        ''' <summary>
        ''' The arguments come in the order protocol, then address, which is the reverse of the
        ''' order in which the properties are declared.
        ''' </summary>
        Public Sub New(ByVal protocol As LocalCommunicationProtocol, ByVal address As String)
            Me._address = address
            Me._protocol = protocol
        End Sub
        Public ReadOnly Property Address As String
            Get
                Return _address
            End Get
        End Property
        Public ReadOnly Property Protocol As LocalCommunicationProtocol
            Get
                Return _protocol
            End Get
        End Property
    End Class

    Partial Private Class LocalTransmissionParser
        ''' <summary>
        ''' Reads the text after the first colon as a version and, when the marker string is
        ''' present, also reads a device count from the '$'-separated text. Example: "abc: v1.2.3$2"
        ''' containing the marker gives versionText "v1.2.3", then "1.2.3" after the first character
        ''' is dropped, and parts(1) "2" yields two placeholder devices. Any exception yields a
        ''' default LocalTransmission.
        ''' </summary>
        Public Shared Function ParseLocalTransmission(ByVal transmission As String) As LocalTransmission
            Dim result As LocalTransmission
            Try
                ' Only the second colon-separated segment is used, so text after a second colon is
                ' dropped. A transmission with no colon throws IndexOutOfRange here, and the Catch
                ' turns that into the default result.
                Dim versionText As String = transmission.Split(":"c)(1).Trim()
                Dim parts As New List(Of String)
                ' Without the marker, parts stays empty, so no devices are created and versionText
                ' keeps everything after the first colon apart from its first character.
                If transmission.Contains(StringTable.GetString(15623)) Then
                    parts = New List(Of String)(transmission.Split("$"c))
                    versionText = versionText.Split("$"c)(0).Trim()
                End If
                ' Drops the first character of the version text. An empty string makes Remove
                ' throw, which ends in the default result.
                versionText = versionText.Remove(0, 1)
                Dim devices As New List(Of GeneralLocalInfo)
                Dim locate As AgentLocate
                ' parts(1) must parse as an Integer before it is used as a count. If the marker is
                ' present but the text has no '$', parts has a single element and parts(1) throws,
                ' which leads to the default result.
                If parts.Count > 0 AndAlso Integer.TryParse(parts(1), 0) Then
                    ' Adds one empty-field placeholder per counted device: a count of 0 or a
                    ' negative count adds none, and 3 adds entries for indexes 0 to 2.
                    For i As Integer = 0 To CInt(CDbl(parts(1)) - 1)
                        devices.Add(New GeneralLocalInfo(String.Empty, String.Empty, String.Empty, String.Empty))
                    Next
                End If
                ' The locate object is built even when devices is empty and is always flagged as
                ' located, so a caller can tell a parsed transmission from the default one only
                ' through this flag or the version.
                locate = New AgentLocate(devices)
                locate.isLocated = True
                ' New Version throws on text that is not in Version format, for example "1"
                ' without a minor part or "abc". The Catch then replaces the whole result, so a
                ' bad version also discards the devices.
                result = New LocalTransmission(String.Empty, New Version(versionText), locate)
            Catch ex As Exception
                ' Any failure in the steps above produces an empty LocalTransmission instead of
                ' propagating an exception, so callers never see a parse error.
                result = New LocalTransmission()
            End Try
            Return result
        End Function
    End Class

#End Region


End Class
