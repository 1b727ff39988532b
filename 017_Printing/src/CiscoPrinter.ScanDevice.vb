''' <summary>
''' Reads seventeen lists of per-interface values from a host through the ValueResolver passed in,
''' and copies them into the Cache inherited from RecordParser under keys built from string-table
''' entries. The first list holds interface numbers, and the other sixteen are read position by
''' position against it. When that first list has exactly one item equal to one particular entry,
''' each single-item list is stored under a fixed key. Otherwise every interface's values are stored
''' under keys built around a name from GetInterfaceType. All writes go through
''' UpdateDictionaryEntry, so the first value stored for a key is the one kept.
''' </summary>
Public Class ReportRowLoader
    Inherits RecordParser

    Public Sub New(hostName As String, communityName As String, snmpVersion As Integer, ByRef scanInfo As ValueResolver)
        MyBase.New(scanInfo)

        ' Every query passes the same host, community, SNMP version and Boolean flags, and only
        ' the string-table entry differs. VarbindCollection flattens each result into a list whose
        ' positions the loop below pairs with positions in the interface list.
        Dim interfaces As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(11176), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values1 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(11247), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values2 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(11318), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values3 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(11389), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values4 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(11460), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values5 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(11531), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values6 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(11602), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values7 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(11675), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values8 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(11748), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values9 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(11821), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values10 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(11894), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values11 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(11967), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values12 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(12040), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values13 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(12113), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values14 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(12186), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values15 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(12259), communityName, snmpVersion, True, False)).VarbindCollection()
        Dim values16 As List(Of String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(12332), communityName, snmpVersion, True, False)).VarbindCollection()

        ' Single-interface case. A list is used only if it has exactly one item, so a list that
        ' came back empty or with several items leaves its key unset. The key for values1 is entry
        ' 10086, which is also the name GetInterfaceType returns for interface number 4.
        If interfaces.Count = 1 AndAlso interfaces(0) = StringTable.GetString(9002) Then
            ' Always 0 here, because each list read in this branch has exactly one item.
            Dim index As Integer = 0
            If values1.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(10086), values1(index), Cache)
            End If
            If values2.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12405), values2(index), Cache)
            End If
            If values3.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12426), values3(index), Cache)
            End If
            If values4.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12447), values4(index), Cache)
            End If
            If values5.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12480), values5(index), Cache)
            End If
            If values6.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12499), values6(index), Cache)
            End If
            If values7.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12524), values7(index), Cache)
            End If
            If values8.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12555), values8(index), Cache)
            End If
            If values9.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12584), values9(index), Cache)
            End If
            If values10.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12627), values10(index), Cache)
            End If
            If values11.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12668), values11(index), Cache)
            End If
            If values12.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12687), values12(index), Cache)
            End If
            If values13.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12714), values13(index), Cache)
            End If
            If values14.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12733), values14(index), Cache)
            End If
            If values15.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12760), values15(index), Cache)
            End If
            If values16.Count = 1 Then
                UpdateDictionaryEntry(StringTable.GetString(12779), values16(index), Cache)
            End If
        Else
            ' Multi-interface case. A values list shorter than the interface list yields "" for
            ' the missing positions, and UpdateDictionaryEntry then skips them. Example: with
            ' interfaces {"0","7"} and one item in values3, only interface 0 gets a value3 entry,
            ' under the name for 0 joined with entry 9128. Interface 7's value3 is "" and nothing
            ' is stored for it.
            For index As Integer = 0 To interfaces.Count - 1
                Dim interfaceId As String = If(interfaces.Count - 1 >= index, interfaces(index), "")
                ' CInt needs interfaceId to be numeric text. A non-numeric id throws
                ' InvalidCastException, which ends the constructor with only the keys already
                ' written in Cache.
                Dim interfaceType As String = GetInterfaceType(CInt(interfaceId))

                ' The interface whose id equals entry 12806 stores its first two values under the
                ' same fixed keys as the single-interface branch. Every other interface gets entry
                ' 12809 followed by its type name, and for values2 also followed by entry 12820.
                If interfaceId = StringTable.GetString(12806) Then
                    UpdateDictionaryEntry(StringTable.GetString(10086), If(values1.Count - 1 >= index, values1(index), ""), Cache)
                Else
                    UpdateDictionaryEntry(StringTable.GetString(12809) & interfaceType, If(values1.Count - 1 >= index, values1(index), ""), Cache)
                End If
                If interfaceId = StringTable.GetString(12806) Then
                    UpdateDictionaryEntry(StringTable.GetString(12405), If(values2.Count - 1 >= index, values2(index), ""), Cache)
                Else
                    UpdateDictionaryEntry(StringTable.GetString(12809) & interfaceType & StringTable.GetString(12820), If(values2.Count - 1 >= index, values2(index), ""), Cache)
                End If
                ' Values 3 to 16 are keyed the same way for every interface, including the one
                ' handled specially above: the type name followed by a suffix entry that is fixed
                ' for each list.
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(9128), If(values3.Count - 1 >= index, values3(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(12820), If(values4.Count - 1 >= index, values4(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(12833), If(values5.Count - 1 >= index, values5(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(12844), If(values6.Count - 1 >= index, values6(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(12861), If(values7.Count - 1 >= index, values7(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(10521), If(values8.Count - 1 >= index, values8(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(12872), If(values9.Count - 1 >= index, values9(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(12895), If(values10.Count - 1 >= index, values10(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(12916), If(values11.Count - 1 >= index, values11(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(12927), If(values12.Count - 1 >= index, values12(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(12946), If(values13.Count - 1 >= index, values13(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(12957), If(values14.Count - 1 >= index, values14(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(12976), If(values15.Count - 1 >= index, values15(index), ""), Cache)
                UpdateDictionaryEntry(interfaceType & StringTable.GetString(12987), If(values16.Count - 1 >= index, values16(index), ""), Cache)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps interface numbers 0, 1, 4 and 5 to their own string-table entries. Any other number n,
    ''' negative ones included, becomes entry 444 followed by n's text; for example, 7 becomes entry
    ''' 444 &amp; "7". Two interfaces with the same number therefore produce identical keys.
    ''' </summary>
    Private Function GetInterfaceType(description As Integer) As String
        Dim varName As String = ""

        Select Case description
            Case 0
                varName = StringTable.GetString(11146)
            Case 1
                varName = StringTable.GetString(11157)
            Case 4
                varName = StringTable.GetString(10086)
            Case 5
                varName = StringTable.GetString(10095)
            Case Else
                varName = StringTable.GetString(444) & CStr(description)
        End Select
        Return varName
    End Function

    ''' <summary>
    ''' Skips values that are null, empty or equal to entry 10057, and never overwrites an existing
    ''' key. Within one constructor run the earliest write for a key wins. For example, if two
    ''' interfaces share a number, only the first interface's values are kept under the keys they
    ''' share.
    ''' </summary>
    Private Sub UpdateDictionaryEntry(varbindroot As String, value As String, ByRef Store As Dictionary(Of String, String))
        If Not String.IsNullOrEmpty(value) AndAlso value <> StringTable.GetString(10057) Then
            If Not Store.ContainsKey(varbindroot) Then
                Store.Add(varbindroot, value)
            End If
        End If
    End Sub
End Class
