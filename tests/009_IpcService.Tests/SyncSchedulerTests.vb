Imports System.Reflection
Imports System.Runtime.Serialization
Imports DalmeBex.Common.DCAResponse

Public Class SyncSchedulerTests

    ''' <summary>
    ''' The wait before the next web service check: each failure adds 30 s (give or take 4 s) up
    ''' to 5 minutes; a success brings it back to 5 s.
    ''' </summary>
    <Fact>
    Public Sub RetryWaitBacksOffAndResets()
        Dim scheduler As Object = FormatterServices.GetUninitializedObject(GetType(SyncScheduler))
        Dim retryWait = Function(result As TransferResultStatus) CInt(GetType(SyncScheduler).GetMethod("DetermineAppropriateRetryTime", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(scheduler, New Object() {result}))
        Assert.InRange(retryWait(TransferResultStatus.Failure), 31000, 39000)
        For i As Integer = 1 To 12
            retryWait(TransferResultStatus.Failure)
        Next
        Assert.Equal(300000, retryWait(TransferResultStatus.Failure))
        Assert.Equal(5000, retryWait(TransferResultStatus.Success))
    End Sub

End Class
