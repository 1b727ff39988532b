''' <summary>
''' Walks tables on a remote host through a ValueResolver's readOID, passing the host, community and
''' port on every call. ReadMap, ReadGroups and ReadList loop from a base OID while the current OID
''' stays non-empty and starts with that base. They split each response on tabs, taking the row
''' index from the second field and the row's key or value from the fourth. ReadMap and ReadGroups
''' then read column values by appending a separator string and the index to other OIDs. TryLookup
''' classifies a single read, and the shared ConvertValues overloads resolve stored OIDs into
''' CacheEntry objects tagged Text or NoValue.
''' </summary>
Public Class RecordParser
    Protected Logger As Logger
    Protected Friend Cache As Dictionary(Of String, String)
    Protected Friend Reader As ValueResolver

    Public Sub New(ByRef resolver As ValueResolver)
        Me.Logger = New Logger(StringTable.GetString(102), StringTable.GetString(147))
        Me.Cache = New Dictionary(Of String, String)
        Me.Reader = resolver
    End Sub

    ''' <summary>
    ''' Builds a map from each row's fourth tab field, with one string replaced, to the value read
    ''' at valueOid plus the separator and the row index. Any exception, such as a repeated key in
    ''' List.Add or a response with fewer than four tab fields, discards all rows collected so far.
    ''' </summary>
    Friend Function ReadMap(ByVal baseOid As String, ByVal valueOid As String, ByVal host As String, ByVal community As String, ByVal port As Integer, Optional ByVal extended As Boolean = False) As Dictionary(Of String, String)
        Dim List As New Dictionary(Of String, String)
        Dim StartOID As String = ""
        Dim response As String = ""
        Try
            StartOID = baseOid
            ' Nothing in this method assigns StartOID after the first line. The walk therefore
            ' ends only through an exception, a prefix mismatch, or readOID changing the OID
            ' passed to it.
            While StartOID <> ""
                response = Me.Reader.readOID(host, StartOID, community, port, False, extended, True, False, ValueKinds.[Enum].None)
                ' Left returns the whole string when it is shorter than the base, so a shorter OID
                ' also fails the match and stops the walk.
                If Left(StartOID, baseOid.Length) <> baseOid Then Exit While
                If StartOID <> "" Then
                    ' The index is what remains of the second field once the base OID with its
                    ' separator, and one further string, are removed.
                    Dim index As String = response.Split(ControlChars.Tab)(1).Replace(baseOid & StringTable.GetString(88), "").Replace(StringTable.GetString(91), "")
                    List.Add(response.Split(ControlChars.Tab)(3).Replace(StringTable.GetString(96), StringTable.GetString(99)), _
                             Me.Reader.readOID(host, valueOid & StringTable.GetString(88) & index, _
                                               community, port, False, extended, False, False, ValueKinds.[Enum].None))
                End If
            End While
        Catch
            List = New Dictionary(Of String, String)
        End Try
        Return List
    End Function

    ''' <summary>
    ''' Collects one row per table entry, with the values of columnOids in the order given, keyed by
    ''' the raw fourth tab field. Nothing is caught here, so a repeated key or a failed read
    ''' propagates to the caller.
    ''' </summary>
    Friend Function ReadGroups(ByVal host As String, ByVal community As String, ByVal port As Integer, ByVal baseOid As String, ByVal ParamArray columnOids() As String) As GroupResult
        Dim result As New GroupResult
        Dim currentOid As String = ""
        Dim response As String = ""
        currentOid = baseOid
        While currentOid <> ""
            response = Me.Reader.readOID(host, currentOid, community, port, False, True, True, False, ValueKinds.[Enum].None)
            If currentOid <> "" AndAlso Left(currentOid, baseOid.Length) <> baseOid Then Exit While
            If currentOid <> "" Then
                Dim index As String = response.Split(ControlChars.Tab)(1).Replace(baseOid & StringTable.GetString(88), "").Replace(StringTable.GetString(91), "")
                Dim row As New List(Of String)
                For Each columnOid As String In columnOids
                    Dim value As String
                    value = Me.Reader.readOID(host, columnOid & StringTable.GetString(88) & index, community, port, False, True, False, False, ValueKinds.[Enum].None)
                    ' A Nothing value is still added, keeping each row's positions aligned with
                    ' columnOids, but the whole result is flagged incomplete.
                    If value Is Nothing Then
                        result.Complete = False
                    End If
                    row.Add(value)
                Next
                result.Values.Add(response.Split(ControlChars.Tab)(3), row)
            Else
                result.Complete = False
            End If
        End While
        Return result
    End Function

    ''' <summary>
    ''' Gathers the fourth tab field of each entry in walk order, with no per-row reads.
    ''' Completeness follows the same rule as ReadGroups.
    ''' </summary>
    Friend Function ReadList(ByVal host As String, ByVal community As String, ByVal port As Integer, ByVal baseOid As String) As ListResult
        Dim result As New ListResult
        Dim currentOid As String = ""
        Dim response As String = ""
        currentOid = baseOid
        While currentOid <> ""
            response = Me.Reader.readOID(host, currentOid, community, port, False, True, True, False, ValueKinds.[Enum].None)
            If currentOid <> "" AndAlso Left(currentOid, baseOid.Length) <> baseOid Then Exit While
            If currentOid <> "" Then
                result.Values.Add(response.Split(ControlChars.Tab)(3))
            Else
                result.Complete = False
            End If
        End While
        Return result
    End Function

    ''' <summary>
    ''' Returns Failed for a Nothing response or any exception. It returns NotFound for an empty
    ''' response, or an OID that is empty or outside the requested prefix after the read, and Found
    ''' otherwise.
    ''' </summary>
    Friend Function TryLookup(ByVal oid As String, ByVal host As String, ByVal community As String, ByVal port As Integer) As LookupStatus
        Dim currentOid As String = ""
        Dim response As String = ""
        Try
            currentOid = oid
            response = Me.Reader.readOID(host, currentOid, community, port, False, True, True, False, ValueKinds.[Enum].None)
            If response Is Nothing Then
                Return LookupStatus.Failed
            End If
            If response = "" OrElse (currentOid = "" OrElse Left(currentOid, oid.Length) <> oid) Then
                Return LookupStatus.NotFound
            End If
            Return LookupStatus.Found
        Catch
            Return LookupStatus.Failed
        End Try
    End Function

    Public Class GroupResult
        ''' <summary>
        ''' This flag starts True and is only ever cleared, so a single missing value or an emptied
        ''' OID marks the whole result.
        ''' </summary>
        Public Property Complete As Boolean = True
        Public Property Values As New Dictionary(Of String, List(Of String))
    End Class

    Public Class ListResult
        Public Property Complete As Boolean = True
        Public Property Values As New List(Of String)
    End Class

    Friend Enum LookupStatus
        NotFound = 0
        Found = 1
        Failed = 2
    End Enum

    ''' <summary>
    ''' Treats each dictionary value as an OID and reads it, keeping the original keys. A Nothing
    ''' read becomes a NoValue entry that still carries Nothing, and anything else becomes Text.
    ''' </summary>
    Public Shared Function ConvertValues(ByVal values As Dictionary(Of String, String), ByVal host As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver) As Dictionary(Of String, CacheEntry)
        Dim converted As New Dictionary(Of String, CacheEntry)
        For Each kvp As KeyValuePair(Of String, String) In values
            Dim value As String = resolver.readOID(host, kvp.Value, community, port, False, True, False, False, ValueKinds.[Enum].None)
            If value Is Nothing Then
                converted.Add(kvp.Key, New CacheEntry(ValueKinds.[Enum].NoValue, value))
            Else
                converted.Add(kvp.Key, New CacheEntry(ValueKinds.[Enum].Text, value))
            End If
        Next
        Return converted
    End Function

    Public Shared Function ConvertValues(ByVal values As Dictionary(Of String, List(Of String)), ByVal host As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver) As Dictionary(Of String, List(Of CacheEntry))
        Dim converted As New Dictionary(Of String, List(Of CacheEntry))
        For Each kvp As KeyValuePair(Of String, List(Of String)) In values
            For Each oid As String In kvp.Value
                Dim value As String = resolver.readOID(host, oid, community, port, False, True, False, False, ValueKinds.[Enum].None)
                Dim entry As CacheEntry
                If value Is Nothing Then
                    entry = New CacheEntry(ValueKinds.[Enum].NoValue, value)
                Else
                    entry = New CacheEntry(ValueKinds.[Enum].Text, value)
                End If
                ' The first OID under a key creates its list, and later ones append, so entries
                ' keep the order of the source list.
                If Not converted.ContainsKey(kvp.Key) Then
                    Dim entries As New List(Of CacheEntry)
                    entries.Add(entry)
                    converted.Add(kvp.Key, entries)
                Else
                    converted.Item(kvp.Key).Add(entry)
                End If
            Next
        Next

        Return converted
    End Function

    ''' <summary>
    ''' Copies each array into a List and delegates to the list overload, so both produce identical
    ''' entries.
    ''' </summary>
    Public Shared Function ConvertValues(ByVal values As Dictionary(Of String, String()), ByVal host As String, ByVal community As String, ByVal port As Integer, ByRef resolver As ValueResolver) As Dictionary(Of String, List(Of CacheEntry))
        Dim lists As New Dictionary(Of String, List(Of String))
        For Each kvp As KeyValuePair(Of String, String()) In values
            lists.Add(kvp.Key, New List(Of String)(kvp.Value))
        Next
        Return ConvertValues(lists, host, community, port, resolver)
    End Function

End Class
