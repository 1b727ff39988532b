''' <summary>
''' The numbered string table RemoteService and TrapReceiver read. Its table is absent from the
''' code and is not rebuilt: every string is empty.
''' </summary>
Friend Class Resources
    Public Shared Function GetString(ByVal offset As Integer) As String
        Return String.Empty
    End Function
End Class
