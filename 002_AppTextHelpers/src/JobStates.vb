''' <summary>
''' The state of a job's results. Merging keeps the more telling state: any known state replaces
''' Unknown, and Failed outranks Succeeded.
''' </summary>
Public NotInheritable Class JobStates

    Public Enum [Enum]
        Unknown = 0
        Succeeded = 1
        Failed = 2
    End Enum

    Public Shared Function MergeState(ByVal current As [Enum], ByVal state As [Enum]) As [Enum]
        Return If(state > current, state, current)
    End Function

End Class
