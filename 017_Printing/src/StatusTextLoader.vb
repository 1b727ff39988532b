''' <summary>
''' Reads a map of status codes to values through the base parser and caches each value under a
''' readable name chosen from its code. Codes 1 through 24 get fixed names. Any other code is cached
''' under a fixed prefix followed by the code itself.
''' </summary>
Public Class StatusTextLoader : Inherits RecordParser

    Public Sub New(ByVal ipaddress As String, ByVal community As String, ByVal networkTimeout As Integer, ByRef scan As ValueResolver)
        MyBase.New(scan)

        For Each pair As KeyValuePair(Of String, String) In ReadMap(StringTable.GetString(20240), StringTable.GetString(20295), ipaddress, community, networkTimeout, False)
            ' Each value is cached unchanged; only its key is translated.
            Cache.Add(GetStatusName(pair.Key), pair.Value)
        Next

    End Sub

    Private Function GetStatusName(ByVal code As String) As String
        Dim result As String = ""

        ' The string code is compared with integer cases, which converts it to a number, so "7"
        ' and "07" both select case 7.
        Select Case code
            Case 1
                result = StringTable.GetString(19766)
            Case 2
                result = StringTable.GetString(19775)
            Case 3
                result = StringTable.GetString(19788)
            Case 4
                result = StringTable.GetString(19799)
            Case 5
                result = StringTable.GetString(19814)
            Case 6
                result = StringTable.GetString(19833)
            Case 7
                result = StringTable.GetString(19844)
            Case 8
                result = StringTable.GetString(19855)
            Case 9
                result = StringTable.GetString(19880)
            Case 10
                result = StringTable.GetString(19913)
            Case 11
                result = StringTable.GetString(19944)
            Case 12
                result = StringTable.GetString(19959)
            Case 13
                result = StringTable.GetString(19982)
            Case 14
                result = StringTable.GetString(20003)
            Case 15
                result = StringTable.GetString(20022)
            Case 16
                result = StringTable.GetString(20041)
            Case 17
                result = StringTable.GetString(20060)
            Case 18
                result = StringTable.GetString(20079)
            Case 19
                result = StringTable.GetString(20108)
            Case 20
                result = StringTable.GetString(20127)
            Case 21
                result = StringTable.GetString(20166)
            Case 22
                result = StringTable.GetString(20187)
            Case 23
                result = StringTable.GetString(20210)
            Case 24
                result = StringTable.GetString(20217)
            Case Else
                ' An unrecognized code keeps its original text after the prefix, so "25" yields
                ' the prefix followed by "25", and distinct unknown codes stay distinct keys.
                result = StringTable.GetString(444) & code
        End Select

        Return result
    End Function

End Class
