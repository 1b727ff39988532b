' Byte-sized statuses for a command, grouped by stage: preparation, sending, receipt and checking,
' then execution; zero marks a status never set.
Namespace DalmeBex.Common.Communication.Semaphore
    Public Enum SemaphoreCommandStatusEnum As Byte
        NotDefined = 0

        [New] = 1
        ReadyForSending = 2
        Cancelled = 3

        Sent = 4
        FailedToBeSent = 5

        Received = 6
        NotSupportedCommandType = 7
        FormatError = 8

        Queued = 9
        ExecutionStarted = 10
        ExecutionFailed = 11
        ExecutionSucceeded = 12

    End Enum
End Namespace
