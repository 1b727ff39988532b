' Parses hex-encoded strings of one-byte keys and length-prefixed values into integer counts,
' relabels those keys, and maps numeric status codes to text. PackedCounts does the parsing in its
' constructor. LocalizedStrings and LocalizedCounts run that constructor first through MyBase.New,
' then copy each parsed pair into a second dictionary under a translated key. The first stores
' values as strings and reads no type marker; the second keeps integers and skips one marker byte
' per pair. LookupRecord works on its own: it takes a decimal code string, records a status, and
' keeps the code's description for Details and Labels.
Imports DalmeBex.DCA.ScanEngine.Common

Public Class LocalizedStrings
    Inherits PackedCounts

    Public TranslatedTexts As Dictionary(Of String, String)

    Public Sub New(ByVal rawData As String)

        ' Passing False makes the parser read the length byte right after each key, so input for
        ' this class must carry no marker byte, or every length and value shifts by one byte.
        MyBase.New(rawData, False)

        TranslatedTexts = New Dictionary(Of String, String)

        ' Each Integer value is turned into text as it is added; Add throws if two keys translate
        ' to the same label.
        For Each kvp As KeyValuePair(Of String, Integer) In Counts '## SNMP Values
            TranslatedTexts.Add( _
                TranslateKey(kvp.Key), kvp.Value)
        Next

    End Sub

    ''' <summary>
    ''' Returns a fixed label for each listed key; any other key is read as hexadecimal and given in
    ''' decimal after "OID: ", so "1A" becomes "OID: 26", and a key that isn't valid hex makes CLng
    ''' throw.
    ''' </summary>
    Private Function TranslateKey(ByVal key As String) As String

        Dim result As String = ""

        Select Case key
            Case ".1.3.6.1.2.1.43.11.1.1.9.10.1"
                result = "1280"
            Case ".1.3.6.1.2.1.43.11.1.1.8.10.2"
                result = "1299"
            Case ".1.3.6.1.2.1.43.11.1.1.9.10.2"
                result = "1312"
            Case ".1.3.6.1.2.1.43.11.1.1.9.10.3"
                result = "1353"
            Case ".1.3.6.1.2.1.43.11.1.1.8.10.4"
                result = "2116"
            Case "2777"
                result = "2794"
            Case ".1.3.6.1.2.1.43.11.1.1.9.10.4"
                result = "1750"
            Case "2782"
                result = "2131"
            Case "2789"
                result = "2821"
            Case "493"
                result = "2842"
            Case "2065"
                result = "2861"
            Case "2070"
                result = "2886"

            Case Else
                result = "OID: " & CStr(CLng("&H" & key))

        End Select

        Return result

    End Function

End Class

Public Class PackedCounts

    ''' <summary>
    ''' Keyed by the two hex characters of each key byte, such as "0A", not by a decimal number.
    ''' </summary>
    Public Counts As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Walks rawData two hex characters at a time through ParseState: key, optional marker, length
    ''' byte, then that many value bytes, repeating until a key position holds "7E". With the
    ''' marker, "0A0201057E" gives key "0A", marker "02", length 1 and value "05", so Counts holds
    ''' "0A" -&gt; 5.
    ''' </summary>
    Public Sub New(ByVal rawData As String, Optional ByVal hasTypeMarker As Boolean = True)

        Counts = New Dictionary(Of String, Integer)

        '## Parse out multiple OID/Value Pairs
        If rawData.Trim <> "" Then
            ' Input not ending in "7E" is ignored and Counts stays empty; only the end is checked,
            ' so data cut short before it makes Substring throw.
            If rawData.EndsWith("7E") Then

                Dim state As ParseState = ParseState.ExpectKey

                Dim key As String = ""
                Dim length As Integer = 0
                Dim value As Integer = 0
                Dim position As Integer = 0

                Do Until state = ParseState.Done

                    Select Case state

                        Case ParseState.ExpectKey
                            ' A "7E" in key position ends parsing even if more text follows, so
                            ' "7E" can never become a key.
                            If rawData.Substring(position, 2) <> "7E" Then
                                key = rawData.Substring(position, 2)
                                position = position + 2
                                ' IIf returns Object, so the chosen state is converted back to
                                ' ParseState on assignment.
                                state = IIf(hasTypeMarker,  _
                                ParseState.SkipMarker,  _
                                ParseState.ReadLength)
                            Else
                                position = position + 2
                                state = ParseState.Done 'Finished can exit out of parsing...
                            End If

                        Case ParseState.SkipMarker
                            '## disabled some unused portions of the Smi Parse, because really only need the OID/Value
                            Dim marker As String = rawData.Substring(position, 2)
                            ' The marker is read only to step past it; its value is not kept.
                            position = position + 2
                            state = ParseState.ReadLength

                        Case ParseState.ReadLength
                            ' Length counts bytes, so "02" means the value spans four hex
                            ' characters.
                            length = CInt(CLng("&H" & rawData.Substring(position, 2)))
                            position = position + 2
                            state = ParseState.ReadValue

                        Case ParseState.ReadValue
                            ' The value is read as hexadecimal, so "0102" yields 258; a value
                            ' above Integer.MaxValue makes CInt throw.
                            value = CInt(CLng("&H" & rawData.Substring(position, length * 2)))
                            '## Value
                            position = position + length * 2

                            ' A key that appears twice makes Add throw, which aborts construction.
                            Counts.Add(key, value)

                            state = ParseState.ExpectKey

                            key = ""
                            length = 0
                            value = 0

                    End Select

                Loop

            End If
        End If

    End Sub

    Private Enum ParseState
        ExpectKey
        SkipMarker
        ReadLength
        ReadValue
        Done
    End Enum

End Class

Public Class LocalizedCounts
    Inherits PackedCounts

    Public TranslatedCounts As Dictionary(Of String, Integer)

    Public Sub New(ByVal rawData As String)

        ' Keeps the default hasTypeMarker of True, so each pair must carry one marker byte after
        ' its key.
        MyBase.New(rawData)

        TranslatedCounts = New Dictionary(Of String, Integer)

        For Each kvp As KeyValuePair(Of String, Integer) In Counts '## SNMP Values
            TranslatedCounts.Add( _
                TranslateKey(kvp.Key), kvp.Value)
        Next

    End Sub

    ''' <summary>
    ''' Uses the same fallback as LocalizedStrings.TranslateKey but with its own label table, so the
    ''' same key can get a different label in each class.
    ''' </summary>
    Private Function TranslateKey(ByVal key As String) As String

        Dim result As String = ""

        Select Case key
            Case ".1.3.6.1.2.1.43.11.1.1.8.10.1"
                result = "969"
            Case ".1.3.6.1.2.1.43.11.1.1.9.10.1"
                result = "1280"
            Case ".1.3.6.1.2.1.43.11.1.1.8.10.2"
                result = "1299"
            Case ".1.3.6.1.2.1.43.11.1.1.9.10.2"
                result = "1312"
            Case ".1.3.6.1.2.1.43.11.1.1.8.10.3"
                result = "2095"
            Case ".1.3.6.1.2.1.43.11.1.1.9.10.3"
                result = "1353"
            Case ".1.3.6.1.2.1.43.11.1.1.8.10.4"
                result = "2116"
            Case ".1.3.6.1.2.1.43.11.1.1.9.10.4"
                result = "1750"
            Case ".1.3.6.1.2.1.43.11.1.1.8.10.5"
                result = "2131"

            Case Else
                result = "OID: " & CStr(CLng("&H" & key))

        End Select

        Return result

    End Function

End Class

Public Class LookupRecord
    Inherits StatusBase

    Public Labels As Dictionary(Of Integer, String)

    Private _code As String = Nothing
    Private _description As String = Nothing

    ''' <summary>
    ''' Set only in the constructor: Failed_Unknown_Error when code is Nothing, Success otherwise.
    ''' </summary>
    Public ReadOnly _status As ValueKinds.Enum = Nothing

    ''' <summary>
    ''' Builds a new dictionary on each read; it is empty when the code was Nothing or blank,
    ''' otherwise "Integer" holds the code and "Hex" holds its description text.
    ''' </summary>
    Public ReadOnly Property Details() As Dictionary(Of String, String)
        Get
            Dim result As New Dictionary(Of String, String)
            If Not String.IsNullOrEmpty(_code) Then
                result.Add("Integer", _code)
                result.Add("Hex", _description)
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' For "40021" this stores the description "Paper Jam" and adds 40021 -&gt; "Paper Jam" to
    ''' Labels; a code that isn't a whole number fails its conversion to Integer and throws.
    ''' </summary>
    Public Sub New(ByVal code As String)
        Labels = New Dictionary(Of Integer, String)
        If code Is Nothing Then
            _status = ValueKinds.Enum.Failed_Unknown_Error
        Else
            ' A blank code counts as success but leaves the description empty and Labels without
            ' an entry.
            If code.Trim = "" Then
                _status = ValueKinds.Enum.Success
                _code = ""
                _description = ""
            Else
                _status = ValueKinds.Enum.Success
                _code = code
                _description = Describe(code)
                Me.Labels.Add(CInt(code), _description)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Codes without a case fall back to the number itself, so 12345 gives "Unknown Error #12345".
    ''' </summary>
    Private Function Describe(ByVal errorCode As Integer) As String
        Dim result As String = ""
        Select Case errorCode
            Case 10006
                result = "Off-line status"
            Case 40000
                result = "Not Ready"
            Case 40010
                result = "Load Paper"
            Case 40021
                result = "Paper Jam"
            Case 40022
                result = "Out of paper"
            Case 40026
                result = "Output tray is full"
            Case 40038
                result = "Cartridge replacement"
            Case 40048
                result = "Start self printing"
            Case 40049
                result = "Printing self test page"
            Case 40057
                result = "Power saving"
            Case 40062
                result = "Load toner cartridge. " & _
                "Printer is intentionally stopping until toner cartridge is replaced"
            Case 40900
                result = "Paper Jam-Bad insertion"
            Case 41000
                result = "PS emulation error"
            Case 62003
                result = "Developer unit error"
            Case 64004
                result = "PCL emulation cartridge CRUM error"
            Case 65001
                result = "Left cover open"
            Case 65002
                result = "Right cover open"
            Case 65004
                result = "Output bin open"
            Case 65008
                result = "Printer jam at horizontal " & "transport section"
            Case 65016
                result = "Fixing unit open"
            Case 65032
                result = "Duplex unit open"
            Case 65064
                result = "Paper output unit open"
            Case 70004
                result = "Refeeder open"
            Case Else
                result = "Unknown Error #" & errorCode
        End Select
        Return result
    End Function

End Class
