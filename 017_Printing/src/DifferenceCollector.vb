''' <summary>
''' Reads a key list and a value list from a host through the ValueResolver and stores them as
''' pairs, matched by position, in the inherited Cache. Nothing is stored unless both results exist,
''' the key list is non-empty and both have equal counts.
''' </summary>
Public Class DifferenceCollector
    Inherits RecordParser

    Public Sub New(hostName As String, communityName As String, snmpVersion As Integer, ByRef scanInfo As ValueResolver)
        MyBase.New(scanInfo)

        Dim keyMap As StringMap(Of String, String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(13006), communityName, snmpVersion, True, False))
        Dim valueMap As StringMap(Of String, String) = New StringMap(Of String, String)(scanInfo.GetData(hostName, StringTable.GetString(13073), communityName, snmpVersion, True, False))
        Dim keys, values As List(Of String)

        If keyMap IsNot Nothing Then
            If keyMap.Count > 0 AndAlso valueMap IsNot Nothing Then
                If valueMap.Count = keyMap.Count Then
                    keys = keyMap.VarbindCollection()
                    values = valueMap.VarbindCollection()
                    For Each key As String In keys
                        ' IndexOf returns a key's first position, so a repeated key reads the
                        ' first occurrence's value and then makes Add throw for the duplicate. A
                        ' value is skipped when its trimmed text equals entry 13140; otherwise it
                        ' is stored untrimmed.
                        Dim value As String = values(keys.IndexOf(key))
                        If Not String.IsNullOrEmpty(key) AndAlso value IsNot Nothing Then
                            If value.Trim() <> StringTable.GetString(13140) Then
                                Cache.Add(key, value)
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Sub
End Class
