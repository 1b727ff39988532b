''' <summary>
''' How a read of one MIB value went. SnmpAgentClient.MapErrorToState turns an agent's error
''' status into one of these; Completed also marks an OID the agent doesn't hold.
''' </summary>
Public Class MibStatus

    Public Enum ValueState
        Unknown
        NotStarted
        Completed
        Failed
        Invalid
    End Enum

End Class
