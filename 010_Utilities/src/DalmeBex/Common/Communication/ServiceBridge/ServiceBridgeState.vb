' Byte-sized states of a service bridge, where zero means none set.
Namespace DalmeBex.Common.Communication.ServiceBridge
    Public Enum ServiceBridgeState As Byte
        NotDefined = 0

        Inactive = 1
        Pending = 2
        Accepted = 3
        Failed = 4
        Retired = 5

    End Enum
End Namespace
