' Builds report text about a network device from values queried through the shared Parser, using
' address, community and port as the query target. Each Collect function and BuildParameterText
' concatenates one source's entries into text, records a status per key in the shared Statuses
' collection, and returns an empty string if anything in it throws. Status entries added before
' such a failure stay recorded even though the text is discarded. SetParameters must run before
' BuildParameterText, because only SetParameters creates the alert snapshot that it reads. Connect
' and Open set up the other connection objects, and Dispose releases Parser.
Imports System.Net
Imports DalmeBex.DCA
Imports DalmeBex.DCA.ScanEngine.Common
Imports DalmeBex.DCA.Common
Imports DalmeBex.DCA.Vendors

Partial Public Class ReportBuilder2 : Implements IDisposable

    Public Sub SetParameters(ByVal address As String, ByVal community As String, ByVal port As Integer)
        ' Replaces any earlier snapshot, so BuildParameterText always reads the values from the
        ' most recent call.
        _alertSnapshot = New AlertSnapshot(address, community, port, Parser)
    End Sub

    ''' <summary>
    ''' Emits prefix, key, separator, value and suffix for each alert description. If SetParameters
    ''' was never called, reading the snapshot throws inside the Try and the result is an empty
    ''' string.
    ''' </summary>
    Private Function BuildParameterText(ByVal address As String, ByVal community As String, ByVal port As Integer) As String
        Dim result As String = ""
        Try

            For Each pair As KeyValuePair(Of String, String) In _alertSnapshot.AlertDescriptions
                result &= StringTable.GetString(91255) & pair.Key & StringTable.GetString(35317) & pair.Value & StringTable.GetString(23677)

                ' Inserts or overwrites, so repeated calls never fail on an existing key. Every
                ' key gets the snapshot's single shared State, not a state of its own.
                If Not Statuses.ContainsKey(pair.Key) Then
                    Statuses.Add(pair.Key, _alertSnapshot.State)
                Else
                    Statuses(pair.Key) = _alertSnapshot.State
                End If
            Next
        Catch
            result = ""
        End Try
        Return result
    End Function

    Public Sub Connect(ByVal address As IPAddress, ByVal timeout As Integer)
        Dim client As New PrinterClient(PrinterClient.Mode.[Default], address.ToString, Me._port)
        Me._pjlValues = New PacketSender
        Me._pjlValues.Load(client.Result)
    End Sub

    ''' <summary>
    ''' Returns the first entry that is not empty. A Nothing entry is skipped too, since VB string
    ''' comparison treats Nothing as equal to String.Empty. An empty list or an all-empty list gives
    ''' "".
    ''' </summary>
    Private Function FirstNonEmpty(ByVal values As List(Of String)) As String
        Dim result As String = ""
        For Each value As String In values
            If value <> String.Empty Then
                Return value
            End If
        Next
        Return result.TrimEnd(","c)
    End Function

    Private Function ResolveValue(ByVal address As String, ByVal valueType As String, ByVal community As String, ByVal port As Integer) As String
        Dim value As String = ""
        Try
            ' Matching ignores case and surrounding spaces, but the untrimmed valueType goes into
            ' the output tag. For example, " snmp_oid " with value "v" gives "<oid= snmp_oid
            ' >v</oid>".
            Select Case valueType.Trim.ToUpper()
                Case "SNMP_OID"
                    Dim parsed As New ParsedValue(address, community, port, Me.Parser)
                    If (parsed.ValueState = ValueKinds.[Enum].Found) Then
                        value = parsed.Value
                        ' Add throws if this key is already present in Statuses. The Catch then
                        ' clears value, so the function returns "".
                        Statuses.Add("SNMP_OID", ValueKinds.[Enum].Found)
                    End If
                Case "SNMP_OID_MULTI"

                    Dim resolver As ValueResolver = Parser
                    Dim oid As String = address
                    Dim valueName As String = "SNMP_OID_MULTI"
                    Dim firstFlag As Boolean = False
                    Dim secondFlag As Boolean = True
                    Dim thirdFlag As Boolean = False
                    Dim fourthFlag As Boolean = False
                    Dim state As ValueKinds.[Enum] = ValueKinds.[Enum].Unknown
                    ' The flags and state are passed in exactly as set above. Only a non-empty
                    ' result counts as found.
                    Dim multiValue As String = resolver.GetValue(oid, valueName, community, port, firstFlag, secondFlag, thirdFlag, fourthFlag, state)
                    If Not String.IsNullOrEmpty(multiValue) Then
                        value = multiValue
                        Statuses.Add("SNMP_OID_MULTI", ValueKinds.[Enum].Found)
                    End If
            End Select
        Catch
            value = ""
        End Try
        ' A value that is Nothing or only whitespace produces "", so callers can concatenate the
        ' result without checking it.
        If Not value Is Nothing Then
            If Not value.Trim = "" Then
                Return "<oid=" & valueType & ">" & value & "</oid>"
            End If
        End If
        Return ""
    End Function

    Private Function CollectFields(ByVal address As String, ByVal community As String, ByVal port As Integer, ByVal extra As String) As String
        Dim result As String = ""
        Dim entries As New Dictionary(Of String, CacheEntry)

        Try
            ' Both sources get the same key prefix. If a key appears in both, entries.Add throws
            ' and the whole function returns "".
            For Each pair As KeyValuePair(Of String, CacheEntry) In New RecordLoader(address, community, port, Me.Parser).Entries
                entries.Add(StringTable.GetString(20550) & pair.Key, pair.Value)
            Next

            For Each pair As KeyValuePair(Of String, CacheEntry) In New MediaAttributeTable(address, community, port, Me.Parser).Entries
                entries.Add(StringTable.GetString(20550) & pair.Key, pair.Value)
            Next

            For Each item As KeyValuePair(Of String, CacheEntry) In entries
                Dim entry As CacheEntry = item.Value
                ' Keeps an entry only if its status is Found, its value differs from the sentinel
                ' string, and its value is not empty.
                If entry.Status = ValueKinds.[Enum].Found Then
                    If entry.Value <> StringTable.GetString(4414) Then
                        If Not String.IsNullOrEmpty(entry.Value) Then
                            Statuses.Add(item.Key, entry.Status)
                            result &= item.Key & StringTable.GetString(35317) & entry.Value & StringTable.GetString(23677)
                        End If
                    End If
                End If
                entry = Nothing
            Next
        Catch
            result = ""
        End Try
        Return result
    End Function

    Private Function CollectCookies(ByVal address As String, ByVal community As String, ByVal port As Integer) As String
        Dim result As String = ""
        Dim entries As New Dictionary(Of String, CacheEntry)
        Try

            For Each pair As KeyValuePair(Of String, CacheEntry) In New EntryCatalog(address, community, port, Me.Parser).Entries

                ' Unlike the other collectors, this appends every entry whatever its status or
                ' value, and it records the status as given.
                result &= StringTable.GetString(109852) & pair.Key & StringTable.GetString(35317) _
                  & pair.Value.Value _
                  & StringTable.GetString(23677)

                Statuses.Add(StringTable.GetString(109852) & pair.Key, pair.Value.Status)

            Next
        Catch
            result = ""
        End Try
        Return result
    End Function

    Private Function CollectSettings(ByVal address As String, ByVal community As String, ByVal port As Integer, ByVal extra As String) As String
        Dim result As String = ""
        Dim entries As New Dictionary(Of String, CacheEntry)
        Try
            ' Keeps only the pair whose key matches one fixed name and stores it under another
            ' fixed name. A second match would make Add throw, which returns "".
            For Each pair As KeyValuePair(Of String, String) In Parser.GetWebValues(address, StringTable.GetString(68089), community, port, True, False)
                If pair.Key = StringTable.GetString(109901) Then
                    entries.Add(StringTable.GetString(19600), CacheEntry.Parse(pair.Value, False))
                End If
            Next

            For Each pair As KeyValuePair(Of String, CacheEntry) In entries
                Dim entry As CacheEntry = pair.Value
                If entry.Status = ValueKinds.[Enum].Found Then
                    If Not entry.Value = StringTable.GetString(4414) Then
                        If Not String.IsNullOrEmpty(entry.Value) Then
                            Statuses.Add(pair.Key, entry.Status)

                            result &= pair.Key & StringTable.GetString(35317) _
                            & entry.Value _
                            & StringTable.GetString(23677)

                        End If
                    End If
                End If
                entry = Nothing

            Next
        Catch
            result = ""
        End Try
        Return result
    End Function

    Private Function CollectHeaders(ByVal address As String, ByVal community As String, ByVal port As Integer) As String
        Dim result As String = ""
        Dim entries As New Dictionary(Of String, CacheEntry)
        Try

            For Each pair As KeyValuePair(Of String, CacheEntry) In New CountSummary(address, community, port, Me.Parser).Entries.ToList
                ' Prefixing "snmp" turns the source key SNMP_Status into "snmpSNMP_Status", which
                ' is the key checked below.
                entries.Add("snmp" & pair.Key, pair.Value)
            Next

            ' If the status entry is missing, not Found, or not positive, it is fetched again from
            ' the standard MIB-II system description OID.
            If entries.ContainsKey("snmpSNMP_Status") Then
                If entries("snmpSNMP_Status").Status <> ValueKinds.[Enum].Found OrElse entries("snmpSNMP_Status").Value <= 0 Then
                    entries("snmpSNMP_Status") = CacheEntry.Parse(Parser.GetValue(address, "1.3.6.1.2.1.1.1.0", community, port, False, False, False, False, ValueKinds.[Enum].Unknown), False)
                End If
            Else
                entries.Add("snmpSNMP_Status", CacheEntry.Parse(Parser.GetValue(address, "1.3.6.1.2.1.1.1.0", community, port, False, False, False, False, ValueKinds.[Enum].Unknown), False))
            End If

            For Each pair As KeyValuePair(Of String, CacheEntry) In entries
                Dim entry As CacheEntry = pair.Value
                If entry.Status = ValueKinds.[Enum].Found Then
                    If entry.Value <> "#missing" Then

                        If Not String.IsNullOrEmpty(entry.Value) Then

                            Statuses.Add(pair.Key, entry.Status)

                            ' Writes each kept entry as an element, for example key snmpX with
                            ' value 5 gives "<snmpX>5</snmpX>".
                            result &= "<" & pair.Key & ">" _
                           & entry.Value _
                           & "</" & pair.Key & ">"


                        End If
                    End If
                End If
                entry = Nothing
            Next

        Catch
            result = ""
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Both bounds on Current are inclusive, and Total must strictly exceed 100. Current 50 with
    ''' Total 101 gives True, while Total 100 gives False.
    ''' </summary>
    Private Function IsValidRange(ByVal tracker As ProgressTracker) As Boolean
        If tracker.Current >= 0 AndAlso tracker.Current <= 100 _
        AndAlso tracker.Total > 100 Then
            Return True
        End If
        Return False
    End Function

    Public Sub Open(ByVal address As IPAddress, ByVal community As String, ByVal timeout As Integer)
        ' Channel is rebuilt from the given address and timeout, and it shares the same Parser.
        Me.Channel = New PathResolver(address, community, timeout, Me.Parser)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Setting Parser to Nothing after disposing it makes a second Dispose call do nothing.
        If Not Me.Parser Is Nothing Then
            Me.Parser.Dispose()
            Me.Parser = Nothing
        End If
    End Sub

End Class
