' Queries a device for named values through Parser.GetValue, using the caller's community and
' port, and formats the results as text. Each key and query identifier comes from StringTable.
' CollectValues and BuildEntries both emit each kept entry as key, separator and value, followed
' by a terminator. Both skip empty results and a shared sentinel string, and both return an empty
' string if any step throws. BuildEntries also records each emitted key and its kind in Statuses,
' and IsValidIpAddress checks that a separated address string is numeric.
Partial Public Class ReportBuilder2
    Implements IDisposable


#Region "Retrieve Device MIB Data"
    ''' <summary>
    ''' Runs six queries with identical flags, storing each result under its own table key. Entries
    ''' that are Nothing, empty or equal to the sentinel are left out, so the result can be empty
    ''' even when no error occurs.
    ''' </summary>
    Public Function CollectValues(ByVal addr As String, ByVal snmpCommunity As String, ByVal snmpPort As Integer, ByVal snmpVersion As String, ByVal displayValues As Boolean) As String

        Dim retVal As String = ""
        Dim values As New PropertyBag(Of String)

        Try

            values.Setting(StringTable.GetString(33675)) = Parser.GetValue(addr, StringTable.GetString(30939), snmpCommunity, snmpPort, False, True, False, False, ValueKinds.[Enum].VT_NONE)
            values.Setting(StringTable.GetString(33586)) = Parser.GetValue(addr, StringTable.GetString(30823), snmpCommunity, snmpPort, False, True, False, False, ValueKinds.[Enum].VT_NONE)
            values.Setting(StringTable.GetString(109952)) = Parser.GetValue(addr, StringTable.GetString(110005), snmpCommunity, snmpPort, False, True, False, False, ValueKinds.[Enum].VT_NONE)
            values.Setting(StringTable.GetString(110082)) = Parser.GetValue(addr, StringTable.GetString(110159), snmpCommunity, snmpPort, False, True, False, False, ValueKinds.[Enum].VT_NONE)
            values.Setting(StringTable.GetString(110236)) = Parser.GetValue(addr, StringTable.GetString(110291), snmpCommunity, snmpPort, False, True, False, False, ValueKinds.[Enum].VT_NONE)
            values.Setting(StringTable.GetString(110368)) = Parser.GetValue(addr, StringTable.GetString(110447), snmpCommunity, snmpPort, False, True, False, False, ValueKinds.[Enum].VT_NONE)

            ' The cast needs PropertyBag to derive from Dictionary(Of String, String), and the
            ' output follows that dictionary's enumeration order.
            For Each item As KeyValuePair(Of String, String) In DirectCast(values, Dictionary(Of String, String))
                If Not IsNothing(item.Value) AndAlso item.Value <> "" AndAlso item.Value <> StringTable.GetString(4414) Then
                    retVal = retVal & item.Key & StringTable.GetString(35317) & item.Value & StringTable.GetString(23677)
                End If
            Next

        Catch
            ' A failure in any query or in the formatting discards the text already built rather
            ' than returning a partial list.
            retVal = ""
        End Try

        Return retVal

    End Function
#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Starts from the HeaderDefaults entries and adds a prefix to each key, falls back to a direct
    ''' query for one entry, then emits only string-kind entries.
    ''' </summary>
    Private Function BuildEntries(ByVal addr As String, ByVal snmpCommunity As String, ByVal snmpPort As Integer) As String

        Dim retVal As String = ""
        Dim entries As New Dictionary(Of String, CacheEntry)

        Try

            For Each entry As KeyValuePair(Of String, CacheEntry) In New HeaderDefaults(addr, snmpCommunity, snmpPort, Parser).Entries
                ' Add throws on a duplicate prefixed key, which ends in the Catch and returns "".
                entries.Add(StringTable.GetString(20550) & entry.Key, entry.Value)
            Next

            ' The fallback runs when the entry is absent, has no kind, or holds a value of zero or
            ' less.
            If Not entries.ContainsKey(StringTable.GetString(19600)) OrElse entries(StringTable.GetString(19600)).Kind = ValueKinds.[Enum].VT_NONE OrElse entries(StringTable.GetString(19600)).Value <= 0 Then
                entries(StringTable.GetString(19600)) = CacheEntry.Create(Parser.GetValue(addr, StringTable.GetString(17205), snmpCommunity, snmpPort, False, True, False, False, ValueKinds.[Enum].VT_NONE), False)
            End If

            For Each item As KeyValuePair(Of String, CacheEntry) In entries
                With item.Value
                    If .Kind = ValueKinds.[Enum].VT_STRING AndAlso .Value <> StringTable.GetString(4414) AndAlso Not String.IsNullOrEmpty(CStr(.Value)) Then
                        Statuses.Add(item.Key, .Kind)
                        retVal &= item.Key & StringTable.GetString(35317) & .Value & StringTable.GetString(23677)
                    End If
                End With
            Next

        Catch
            retVal = ""
        End Try

        Return retVal
    End Function
#End Region

#Region "Validate Input Functions"
    ''' <summary>
    ''' Returns True only when the trimmed text splits into at least six parts. Each part must
    ''' convert to a number no greater than 255, and at least one must be positive.
    ''' </summary>
    Private Function IsValidIpAddress(ByVal address As String) As Boolean
        On Error GoTo L0
        address = Trim(address)
        Dim parts() As String
        Dim i As Integer
        Dim value As Long
        Dim hasValue As Boolean = False
        If address = "" Then
            Return False
        End If
        parts = Split(address, StringTable.GetString(13140))
        If UBound(parts) >= 5 Then
            For i = 0 To UBound(parts)
                ' A part that cannot convert raises an error, and On Error sends it to L0, which
                ' returns False.
                value = CLng(StringTable.GetString(164) & parts(i))
                If value > 0 Then
                    hasValue = True
                    If value > 255 Then
                        Return False
                    End If
                End If
            Next
            ' Six parts that all convert to zero leave hasValue False, so the check fails.
            If hasValue Then
                Return True
            End If
            Return False
        End If
        Return False
L0:
        Return False
    End Function
#End Region

    Private Partial Class ExceptionLists
    End Class

End Class
