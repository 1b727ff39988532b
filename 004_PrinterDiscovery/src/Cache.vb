''' <summary>
''' Texts kept for five minutes under a key, so repeated requests are answered from memory.
''' </summary>
Friend NotInheritable Class Cache

    Private Shared ReadOnly Lifetime As TimeSpan = TimeSpan.FromMinutes(5)
    Private Shared ReadOnly _entries As New Dictionary(Of String, KeyValuePair(Of DateTime, String))

    Public Shared Function IsExpired(ByVal key As String) As Boolean
        SyncLock _entries
            Dim entry As KeyValuePair(Of DateTime, String)
            Return Not _entries.TryGetValue(key, entry) OrElse DateTime.UtcNow - entry.Key > Lifetime
        End SyncLock
    End Function

    ''' <summary>
    ''' A key already held keeps its text unless replace is set.
    ''' </summary>
    Public Shared Sub Store(ByVal key As String, ByVal value As String, ByVal replace As Boolean)
        SyncLock _entries
            If replace OrElse Not _entries.ContainsKey(key) Then _entries(key) = New KeyValuePair(Of DateTime, String)(DateTime.UtcNow, value)
        End SyncLock
    End Sub

    Public Shared Function Retrieve(ByVal key As String) As String
        SyncLock _entries
            Dim entry As KeyValuePair(Of DateTime, String)
            Return If(_entries.TryGetValue(key, entry), entry.Value, String.Empty)
        End SyncLock
    End Function

End Class
