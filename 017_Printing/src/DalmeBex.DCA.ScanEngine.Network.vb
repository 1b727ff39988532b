' Queries network devices over SNMP and HTTP for the report builder, and screens and cleans the
' text involved. ExtractFields makes one bulk request through Parser and sorts the returned keys
' into eight output fields. IsValidEntry reads a single OID and, for the values 0 or 1, falls back
' to HasValidContent, which probes two further OIDs. IsSafeInput screens an address and community
' string, StripInvalidChars removes disallowed characters from field text, and FindFirstMatch
' passes the first non-empty page of two candidate URLs to PageFetcher.BuildSummary. The methods
' share no state beyond Parser, _logger and _port.
Imports System.Text.RegularExpressions

Partial Public Class ReportBuilder2
    Implements IDisposable

    ''' <summary>
    ''' Every output starts at the same sentinel table string, and once a field differs from it,
    ''' later matches leave it alone, so the first matching key in the dictionary's enumeration
    ''' order wins. What is stored is the key, after the substring removal, not the reply value. If
    ''' anything throws, the error is logged and the outputs keep whatever they held at that point.
    ''' </summary>
    Private Sub ExtractFields(ByVal IP As String, _
                         ByRef vSysDescr As String, _
                         ByRef vSysName As String, _
                         ByRef vSysLocation As String, _
                         ByRef vSysSerialNum As String, _
                         ByRef vSysModel As String, _
                         ByRef vSysMfg As String, _
                         ByRef vSysDomain As String, _
                         ByRef vSysProtocol As String, _
                         Optional ByVal vCommunityRead As String = "public", _
                         Optional ByVal vSnmpTimeout As Integer = 50)

        Try
            'Initialize passed variables
            vSysDescr = StringTable.GetString(80876)
            vSysName = StringTable.GetString(80876)
            vSysLocation = StringTable.GetString(80876)
            vSysSerialNum = StringTable.GetString(80876)
            vSysModel = StringTable.GetString(80876)
            vSysMfg = StringTable.GetString(80876)
            vSysDomain = StringTable.GetString(80876)
            vSysProtocol = StringTable.GetString(80876)

            'Initialise variable
            Dim Results As Dictionary(Of String, String)
            Dim ResultKey As String
            Dim ResultValue As String

            ' One bulk request gathers every key examined below, with the caller's community
            ' string and timeout passed through unchanged.
            Results = Parser.GetBulk(IP, StringTable.GetString(80887), vCommunityRead, vSnmpTimeout, True, False)

            'Compile regex for performance
            Dim regResults As New Regex(StringTable.GetString(80946))

            ' A key that does not match the regex after the substring removal is skipped entirely,
            ' whatever its value.
            For Each kvp As KeyValuePair(Of String, String) In Results

                'Set ResultKey for this record
                ResultKey = kvp.Key.Replace(StringTable.GetString(80983), "")

                'Compare to regex
                If regResults.IsMatch(ResultKey) Then

                    'Set current result variable to upper case trimmed result value for comparison
                    ResultValue = UCase(Trim(kvp.Value))

                    ' The value is trimmed and upper-cased first, so a reply of " abc " compares
                    ' as "ABC". Only the first Case whose list holds that exact text runs, so a
                    ' value listed under two cases would feed only the earlier field.
                    Select Case ResultValue
                        Case StringTable.GetString(81044), StringTable.GetString(81079), StringTable.GetString(81110)
                            If vSysDescr = StringTable.GetString(80876) Then vSysDescr = ResultKey

                        Case StringTable.GetString(81163), StringTable.GetString(81198)
                            If vSysName = StringTable.GetString(80876) Then vSysName = ResultKey

                        Case StringTable.GetString(81261), StringTable.GetString(81296)
                            If vSysLocation = StringTable.GetString(80876) Then vSysLocation = ResultKey

                        Case StringTable.GetString(81343), StringTable.GetString(81394), StringTable.GetString(81461), StringTable.GetString(81502)
                            If vSysSerialNum = StringTable.GetString(80876) Then vSysSerialNum = ResultKey

                        Case StringTable.GetString(81563), StringTable.GetString(81614)
                            If vSysModel = StringTable.GetString(80876) Then vSysModel = ResultKey

                        Case StringTable.GetString(81665), StringTable.GetString(81714), StringTable.GetString(81779)
                            If vSysMfg = StringTable.GetString(80876) Then vSysMfg = ResultKey

                        Case StringTable.GetString(81838), StringTable.GetString(81887)
                            If vSysDomain = StringTable.GetString(80876) Then vSysDomain = ResultKey

                        Case StringTable.GetString(81936), StringTable.GetString(81995), StringTable.GetString(82044), StringTable.GetString(82091), StringTable.GetString(82128)
                            If vSysProtocol = StringTable.GetString(80876) Then vSysProtocol = ResultKey

                    End Select
                End If
            Next

        Catch ex As Exception
            ' The message is logged first and the stack trace after it as a separate entry.
            _logger.WriteFormat(StringTable.GetString(82167), New Object() {ex.Message})
            _logger.Write(ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' The flag starts True, and every check below runs with no early exit; any match sets it False
    ''' and nothing sets it back. On an error, On Error jumps to the end and the current flag is
    ''' returned, so an error raised before any failing check yields True.
    ''' </summary>
    Public Function IsSafeInput(ByVal IP As String, ByVal CommunityString As String) As Boolean
        On Error GoTo L0

        IsSafeInput = True

        If InStr(CommunityString, StringTable.GetString(82248)) > 0 Then IsSafeInput = False
        If InStr(CommunityString, StringTable.GetString(82261)) > 0 Then IsSafeInput = False
        If InStr(CommunityString, StringTable.GetString(82276)) > 0 Then IsSafeInput = False
        If InStr(CommunityString, StringTable.GetString(82289)) > 0 Then IsSafeInput = False
        If InStr(CommunityString, StringTable.GetString(82306)) > 0 Then IsSafeInput = False
        If InStr(CommunityString, StringTable.GetString(82319)) > 0 Then IsSafeInput = False
        If InStr(CommunityString, StringTable.GetString(82330)) > 0 Then IsSafeInput = False

        ' GetToken splits the address on the table delimiter, and the token at position 4 is
        ' compared with a fixed table string; an equal token rejects the input.
        Dim Position As Short = 4
        Dim Delimiter As String = StringTable.GetString(88)
        If GetToken(IP, Position, Delimiter) = StringTable.GetString(82341) Then IsSafeInput = False

        ' Upper-casing makes this containment test case-insensitive: a community string holding
        ' the first table string is rejected unless it also holds the second.
        If (InStr(UCase(CommunityString), StringTable.GetString(73132)) > 0) Then
            If (InStr(UCase(CommunityString), StringTable.GetString(82348)) <= 0) Then
                IsSafeInput = False
            End If
        End If
L0:
    End Function

    ''' <summary>
    ''' Checks a specified device for SNMP communications.
    ''' </summary>
    ''' <param name="IP">Device IP to check</param>
    ''' <param name="CommunityString">Community string to use for testing</param>
    ''' <param name="Timeout">SNMP timeout to allow for this test</param>
    Public Function IsValidEntry(ByVal IP As String, _
                                    Optional ByVal CommunityString As String = "public", _
                                    Optional ByVal Timeout As Integer = 50) As Boolean

        ' The flag is set before On Error, so an error in the SNMP call or in Val returns False.
        IsValidEntry = False
        On Error GoTo L0

        ' Val returns 0 for blank or non-numeric text, so an empty or textual reply takes the same
        ' path as a literal 0.
        Dim Value As Double = Val(Trim(Parser.GetSingleOid(IP, StringTable.GetString(82357), CommunityString, Timeout, False, False, False, False, ValueKinds.[Enum].None)))

        If Value = 0 Then
            Return HasValidContent(IP, CommunityString, Timeout)
        End If
        If Value = 1 Then
            Return HasValidContent(IP, CommunityString, Timeout)
        End If
        ' Worked cases: "7" gives 7 and True, "2" gives False, and "abc" gives 0, so
        ' HasValidContent decides. Negative numbers and fractions below 4, other than 0 and 1,
        ' also return False.
        If Value < 4 Then
            Return False
        End If
        If Value >= 4 Then
            IsValidEntry = True
        End If
L0:
    End Function

    ''' <summary>
    ''' Checks a specified device for SNMP communications.
    ''' </summary>
    ''' <param name="IP">Device IP to check</param>
    ''' <param name="CommunityString">Community string to use for testing</param>
    ''' <param name="Timeout">SNMP timeout to allow for this test</param>
    Public Function HasValidContent(ByRef IP As String, _
                                    Optional ByVal CommunityString As String = "public", _
                                    Optional ByVal Timeout As Integer = 50) As Boolean

        ' As in IsValidEntry, an error jumps to the end with the flag still False.
        HasValidContent = False
        On Error GoTo L0

        Dim Response As String
        Response = Parser.GetSingleOid(IP, StringTable.GetString(82412), CommunityString, Timeout, False, False, False, False, ValueKinds.[Enum].None)
        ' The first probe succeeds on any non-blank reply except one specific table string; only a
        ' failed first probe reaches the second OID.
        If Trim(Response) <> "" And Trim(Response) <> StringTable.GetString(4414) Then
            Return True
        End If

        Response = Parser.GetSingleOid(IP, StringTable.GetString(82467), CommunityString, Timeout, False, False, False, False, ValueKinds.[Enum].None)
        If Trim(Response) <> "" Then
            ' The second reply has a table substring removed and is lower-cased before the tests;
            ' any one of the three substrings makes the result True.
            Response = LCase(Replace(Response, StringTable.GetString(96), ""))
            If InStr(Response, StringTable.GetString(82522)) > 0 Or InStr(Response, StringTable.GetString(82531)) > 0 Or InStr(Response, StringTable.GetString(82540)) > 0 Then
                HasValidContent = True
            End If
        End If
L0:
    End Function

    ''' <summary>
    ''' The default filter lists every printable ASCII character from space to tilde, and
    ''' allowNewLines appends one more table string to it.
    ''' </summary>
    Public Function StripInvalidChars(ByVal fieldinfo As String, Optional ByVal RegFilter As String = " !""#$%&'()*+-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~", Optional ByVal allowNewLines As Boolean = False) As String
        If allowNewLines Then
            RegFilter = RegFilter & StringTable.GetString(72915)
        End If
        Try
            Dim val As String = fieldinfo
            If Not IsNothing(val) Then
                If Trim(val) <> "" Then
                    ' For non-blank input, each character code from 0 to 255 that is absent from
                    ' the filter is removed. For example, "A" & vbTab & "B" becomes "AB" with the
                    ' default filter. Characters above 255 are never examined, so they pass
                    ' through.
                    For i As Integer = 0 To 255
                        If InStr(RegFilter, Chr(i)) <= 0 Then
                            val = Replace(val, Chr(i), "")
                        End If
                    Next
                Else
                    ' Blank input skips the loop and is only trimmed, and only when the filter
                    ' lacks this table string.
                    If InStr(RegFilter, StringTable.GetString(96)) <= 0 Then
                        val = Trim(val)
                    End If
                End If
            Else
                val = ""
            End If
            Return val
        Catch
            ' Any exception, like a Nothing input, yields an empty string instead of propagating.
            Return ""
        End Try
    End Function

    Private Function FindFirstMatch(ByVal IP As String, _
                                  ByVal vCommunityRead As String, _
                                  Optional ByRef p_bAllowRFCSearch As String = Nothing) As String
        Dim Result As String = ""
        Dim Suffixes As New List(Of String)
        Suffixes.Add(StringTable.GetString(82549))
        Suffixes.Add(StringTable.GetString(82610))
        Dim Page As String
        Dim Fetcher As New PageFetcher(_port)

        ' The suffixes are tried in order, and Exit For stops at the first non-blank page, so the
        ' second URL is fetched only when the first comes back blank.
        For Each Suffix As String In Suffixes
            Page = Fetcher.DownloadText(StringTable.GetString(8596) & IP & Suffix)
            If Trim(Page) <> "" Then
                Dim sGroup As String = StringTable.GetString(82663)
                ' Result is passed to BuildSummary and returned afterwards; when both pages are
                ' blank it stays "". This method has no handler, so exceptions from the download
                ' or the summary reach the caller.
                Fetcher.BuildSummary(Page, sGroup, 1, Result, p_bAllowRFCSearch)
                Exit For
            End If
        Next

        Return Result
    End Function

End Class
