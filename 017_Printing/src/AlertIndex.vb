' Reads one group of alert-related counters from a device through a ConfigSource and keeps two of
' them as FirstRecord and SecondRecord. The constructor first calls _GetP2000MonoLifeCounters,
' which walks three OID subtrees and pairs their results by position into a dictionary keyed by
' entry name. Each entry holds a parse state and a ConfigSource.AlertRecord. The constructor then
' looks up two names with OIDWalkLookUp and copies out the records stored under those names. The
' client must be stored before the helper runs, because the helper reads it from the field.
Imports System.Text
Imports DalmeBex.DCA.Helpers
Imports DalmeBex.DCA.ScanEngine.Common
Imports DalmeBex.Common

Public Class AlertIndex

    ''' <summary>
    ''' Set by the constructor and then read by _GetP2000MonoLifeCounters, so the assignment has to
    ''' come before that call.
    ''' </summary>
    Dim _queryClient As ConfigSource

    ''' <summary>
    ''' Maps each walked name, with a fixed substring removed, to a parse state plus an AlertRecord.
    ''' </summary>
    Public _entries As Dictionary(Of String, AttributeValue)
    ''' <summary>
    ''' Both records start as default-constructed records, and they stay that way when their name is
    ''' not found in _entries.
    ''' </summary>
    Public FirstRecord As ConfigSource.AlertRecord
    Public SecondRecord As ConfigSource.AlertRecord

    Public Sub New(ipAddress As String,
                   community As String,
                   port As Integer,
                   ByRef queryClient As ConfigSource,
                   manufacturer As String,
                   filterKeys As List(Of String),
                   model As String)

        _queryClient = queryClient

        _entries = New Dictionary(Of String, AttributeValue)
        FirstRecord = New ConfigSource.AlertRecord
        SecondRecord = New ConfigSource.AlertRecord

        _entries = _GetP2000MonoLifeCounters(ipAddress,
                                             community,
                                             port,
                                             manufacturer,
                                             filterKeys,
                                             model)

        ' The two walk lookups give the dictionary keys to pick out; the first passes
        ' IgnorePrivate True and the second passes False.
        Dim Oid As String = StringTable.GetString(120060)
        Dim asstotal As Boolean = False
        Dim IgnorePrivate As Boolean = True
        Dim Total_Name As String = _queryClient.OIDWalkLookUp(ipAddress,
                                                              Oid,
                                                              community,
                                                              port,
                                                              asstotal,
                                                              IgnorePrivate)

        Oid = StringTable.GetString(120109)
        asstotal = False
        IgnorePrivate = False
        Dim Black_name As String = _queryClient.OIDWalkLookUp(ipAddress,
                                                              Oid,
                                                              community,
                                                              port,
                                                              asstotal,
                                                              IgnorePrivate)


        ' If the looked-up name is not a key, FirstRecord keeps the empty record created above
        ' rather than becoming Nothing.
        If _entries.ContainsKey(Total_Name) Then
            FirstRecord = DirectCast(_entries(Total_Name).ObjectValue, ConfigSource.AlertRecord)
        End If

        If _entries.ContainsKey(Black_name) Then
            SecondRecord = DirectCast(_entries(Black_name).ObjectValue, ConfigSource.AlertRecord)

        End If

    End Sub

    ''' <summary>
    ''' Builds the name-to-record map from three parallel walks (values, types, binds) that are
    ''' aligned only by their order of return.
    ''' </summary>
    Private Function _GetP2000MonoLifeCounters(ipAddress As String,
                                               community As String,
                                               port As Integer,
                                               manufacturer As String,
                                               filterKeys As List(Of String),
                                               model As String) _
                                               As Dictionary(Of String, AttributeValue)

        Dim MonoLifeCounterList As New Dictionary(Of String, AttributeValue)

        Dim Oid As String = StringTable.GetString(119874)
        Dim listOfNames As New List(Of String)
        Dim listOfValues As New List(Of String)

        ' Names and values come from the same walk, so these two lists always have the same
        ' length.
        For Each pair As KeyValuePair(Of String, String) In _
            _queryClient.OidWalk(ipAddress, Oid, community, port, True, False)

            ' The key is stored with a fixed substring removed, so callers must look entries up by
            ' the stripped name.
            listOfNames.Add(pair.Key.Replace(StringTable.GetString(119919), ""))
            listOfValues.Add(pair.Value)
        Next

        Dim listOfTypes As New List(Of String)
        Oid = StringTable.GetString(119970)
        For Each pair As KeyValuePair(Of String, String) In _
         _queryClient.OidWalk(ipAddress, Oid, community, port, True, False)

            listOfTypes.Add(pair.Value)
        Next

        Dim listOfBinds As New List(Of String)
        For Each pair As KeyValuePair(Of String, String) In _
         _queryClient.OidWalk(ipAddress, StringTable.GetString(120015), community, port, True, False)

            listOfBinds.Add(pair.Value)
        Next

        ' Pairs by index. For example, with 5 values, 5 types and 4 binds, entries 0 to 3 are
        ' Good, while entry 4 has no bind and is marked Invalid.
        For ii As Integer = 0 To listOfValues.Count - 1

            Dim State As ParseOptions.Enum = ParseOptions.Enum.Good


            Dim name As String = listOfNames(ii)
            Dim value As String = listOfValues(ii)
            Dim typeName As String = ""
            If listOfTypes.Count - 1 >= ii Then
                typeName = listOfTypes(ii)
            Else
                State = ParseOptions.Enum.Invalid
            End If

            Dim Bind As String = ""
            If listOfBinds.Count - 1 >= ii Then
                Bind = listOfBinds(ii)
            Else
                State = ParseOptions.Enum.Invalid
            End If

            ' An Invalid entry still gets stored, holding this empty record instead of one built
            ' from the device data.
            Dim lifecounter As New ConfigSource.AlertRecord

            If State = ParseOptions.Enum.Good Then
                lifecounter = New ConfigSource.AlertRecord(value, typeName, Bind, manufacturer, filterKeys, model)
            End If

            ' If the same stripped name appears twice, the later entry overwrites the earlier one.
            If Not MonoLifeCounterList.ContainsKey(name) Then
                MonoLifeCounterList.Add(name, AttributeValue.Create(State, lifecounter))
            Else
                MonoLifeCounterList(name) = AttributeValue.Create(State, lifecounter)
            End If
        Next

        Return MonoLifeCounterList

    End Function


End Class
