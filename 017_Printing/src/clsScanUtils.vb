' Polls one device through a ValueResolver, passing the same address, community name and version
' to every request, and keeps the results. LookupResult makes one query in its constructor and
' marks the outcome VALID, or NOSUPPORT when the resolver returns Nothing. EntryCatalog reads two
' tables, pairs their rows by position, and then resolves each pair through two chained lookups to
' fill a dictionary. ConfigReader returns a single value from a shared function. StringMap2 stores
' two query results under fixed keys.
#Region " Counter "
Public Class LookupResult

    Public Property Value As String
    Public Property ValueState As ValueKinds.ValueState

    ''' <summary>
    ''' The query runs once, here, so the state never changes afterwards. A Nothing result leaves
    ''' Value as Nothing and sets the state to NOSUPPORT rather than VALID.
    ''' </summary>
    Sub New(ByVal ipAddress As String, ByVal communityName As String, ByVal version As Integer, ByRef QueryClient As ValueResolver)

        Dim val As String = QueryClient.snmpGetAsString(ipAddress, StringTable.GetString(30693), communityName, version, False, True, False, False, ValueKinds.ValueState.UNKNOWN)

        If Not val Is Nothing Then
            Value = val
            ValueState = ValueKinds.ValueState.VALID
        Else
            Value = Nothing
            ValueState = ValueKinds.ValueState.NOSUPPORT
        End If

    End Sub

End Class
#End Region

#Region " Tables "
''' <summary>
''' Table of resolved values
''' </summary>
Public Class EntryCatalog

    Public Entries As Dictionary(Of String, CacheEntry)
    Private storedValue As Integer

    ''' <summary>
    ''' Retrieve and store table of values
    ''' </summary>
    ''' <param name="ipAddress">IP Address of the device to poll</param>
    ''' <param name="communityName">Community name of the device</param>
    ''' <param name="version">Protocol version for the poll</param>
    Sub New(ByVal ipAddress As String, ByVal communityName As String, ByVal version As Integer, ByRef QueryClient As ValueResolver)

        ' Keys compare case-insensitively under the current culture, so two resolved ids that
        ' differ only in case count as duplicates for the Add below.
        Entries = New Dictionary(Of String, CacheEntry)(StringComparer.CurrentCultureIgnoreCase)
        storedValue = 124300800

        Dim consumableDescriptions As New List(Of String)
        ' Only the row values are kept, in enumeration order, and the row keys are dropped.
        ' Pairing with the units below therefore relies on both tables enumerating rows in
        ' matching order.
        For Each tempValue As KeyValuePair(Of String, String) In QueryClient.snmpGetTable(ipAddress, StringTable.GetString(30530), communityName, version, True, False)
            consumableDescriptions.Add(tempValue.Value)
        Next

        Dim consumableUnits As New List(Of String)
        For Each tempValue As KeyValuePair(Of String, String) In QueryClient.snmpGetTable(ipAddress, StringTable.GetString(30585), communityName, version, True, False)
            consumableUnits.Add(tempValue.Value)
        Next

        ' The unit list drives the loop. Example: with 3 units and 2 descriptions, index 2 gets no
        ' description and is skipped. Any extra descriptions are ignored.
        For i As Integer = 0 To (consumableUnits.Count - 1)

            Dim unit As String = consumableUnits(i)
            Dim description As String = Nothing

            If ((consumableDescriptions.Count - 1) >= i) Then

                description = consumableDescriptions(i)

            End If

            If Not description Is Nothing Then

                ' The description is appended to one base string to give descId, and descId is
                ' appended to another base string to give the dictionary key.
                Dim descId As String = QueryClient.snmpGetAsString(ipAddress, StringTable.GetString(30640) & description, communityName, version, False, True, False, False, ValueKinds.ValueState.UNKNOWN)
                Dim uniId As String = Nothing
                If Not descId Is Nothing Then uniId = QueryClient.snmpGetAsString(ipAddress, StringTable.GetString(30109) & descId, communityName, version, False, True, False, False, ValueKinds.ValueState.UNKNOWN)

                ' Add throws if two units resolve to the same key, which aborts the whole
                ' constructor. A unit whose lookups return Nothing is skipped.
                If Not uniId Is Nothing Then Entries.Add(uniId, CacheEntry.Create(ValueKinds.ValueState.VALID, unit))

            End If

        Next

    End Sub

End Class
#End Region

Public Class ConfigReader

    Public Shared Function ReadValue(ByVal ipAddress As String, ByVal communityName As String, ByVal version As Integer, ByRef QueryClient As ValueResolver) As Object

        ' The result is returned as is, typed as Object.
        Return QueryClient.snmpGetAsString(ipAddress, StringTable.GetString(30744), communityName, version, False, True, False, False, ValueKinds.ValueState.UNKNOWN)

    End Function

End Class

Public Class StringMap2

    Public Strings As Dictionary(Of String, String)

    Sub New(ByVal ipAddress As String, ByVal communityName As String, ByVal version As Integer, ByRef QueryClient As ValueResolver)

        ' This dictionary uses the default comparer, so its keys are case-sensitive. The stored
        ' values are not checked and may be Nothing.
        Strings = New Dictionary(Of String, String)
        Strings.Add(StringTable.GetString(19664), QueryClient.snmpGetAsString(ipAddress, StringTable.GetString(30823), communityName, version, False, True, False, False, ValueKinds.ValueState.UNKNOWN))
        Strings.Add(StringTable.GetString(30900), QueryClient.snmpGetAsString(ipAddress, StringTable.GetString(30939), communityName, version, False, True, False, False, ValueKinds.ValueState.UNKNOWN))

    End Sub

End Class
