''' <summary>
''' Maps the reply to one status query onto a CacheEntry that pairs a result kind with a
''' ResolveKind.
''' </summary>
Public Class StatusResolver

    ''' <summary>
    ''' 60000 ms, which is 60 seconds.
    ''' </summary>
    Public Const DefaultTimeoutMs As Integer = 60000

#Region "Status"

    Public Enum ResolveKind
        Invalid = -2
        Missing = -1
        Empty = 0
        Valid = 1
        [Partial] = 2
    End Enum

    Public Shared Function ResolveStatus(ByVal ipaddress As String, ByVal community As String, ByVal networkTimeout As Integer, ByRef scan As ValueResolver) As CacheEntry

        Dim sStatus As String
        Dim result As CacheEntry

        Dim oid As String = StringTable.GetString(19705)
        Dim cancel As Boolean = False
        Dim connectTo As Boolean = True
        Dim status1 As Boolean = False
        Dim status2 As Boolean = False
        Dim state As ValueKinds.[Enum] = ValueKinds.[Enum].Success
        sStatus = scan.IsInService(ipaddress, oid, community, networkTimeout, cancel, connectTo, status1, status2, state)

        ' Forced to True after the call, so each test below reduces to the plain comparison, and
        ' any value the call may have left in status2 has no effect.
        status2 = True

        ' Order matters here: the Nothing check must come first, because the later tests call Trim
        ' and compare text. A blank reply maps to Missing, and the three recognized strings map to
        ' Empty, Valid and Partial under Failed. Any other text maps to Success with Invalid.
        If status2 = (sStatus Is Nothing) Then
            result = New CacheEntry(ValueKinds.[Enum].Fault, ResolveKind.Invalid)
        ElseIf status2 = (sStatus.Trim = "") Then
            result = New CacheEntry(ValueKinds.[Enum].Failed, ResolveKind.Missing)
        ElseIf status2 = (sStatus = StringTable.GetString(4414)) Then
            result = New CacheEntry(ValueKinds.[Enum].Failed, ResolveKind.Empty)
        ElseIf status2 = (sStatus = StringTable.GetString(9002)) Then
            result = New CacheEntry(ValueKinds.[Enum].Failed, ResolveKind.Valid)
        ElseIf status2 = (sStatus = StringTable.GetString(9005)) Then
            result = New CacheEntry(ValueKinds.[Enum].Failed, ResolveKind.[Partial])
        Else
            result = New CacheEntry(ValueKinds.[Enum].Success, ResolveKind.Invalid)
        End If

        Return result

    End Function

#End Region

End Class
