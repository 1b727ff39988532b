Public Class OptionTable
    Public Entries As Dictionary(Of String, String)
    ''' <summary>
    ''' Runs five value queries in turn, one per entry. An exception from any query leaves the
    ''' constructor, and no table is returned.
    ''' </summary>
    Public Sub New(ByVal host As String, ByVal community As String, ByVal timeout As Integer, ByRef queryClient As ValueResolver)
        MyBase.New()

        Entries = New Dictionary(Of String, String)

        ' Add throws on a repeated key, so the five key strings must stay distinct.
        Entries.Add(StringTable.GetString(37209), queryClient.QueryValue(host, StringTable.GetString(37232), community, timeout, False, True, False, False, ValueKinds.[Enum].NONE))
        Entries.Add(StringTable.GetString(37309), queryClient.QueryValue(host, StringTable.GetString(37334), community, timeout, False, True, False, False, ValueKinds.[Enum].NONE))
        Entries.Add(StringTable.GetString(37411), queryClient.QueryValue(host, StringTable.GetString(37434), community, timeout, False, True, False, False, ValueKinds.[Enum].NONE))
        Entries.Add(StringTable.GetString(37511), queryClient.QueryValue(host, StringTable.GetString(37534), community, timeout, False, True, False, False, ValueKinds.[Enum].NONE))
        Entries.Add(StringTable.GetString(37611), queryClient.QueryValue(host, StringTable.GetString(37634), community, timeout, False, True, False, False, ValueKinds.[Enum].NONE))
    End Sub
End Class
