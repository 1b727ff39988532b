' Lists the activation states stored in one byte, with zero meaning no state has been set.
Namespace DalmeBex.Common.Communication.Activation
    <System.CLSCompliant(True)> _
    <System.Obsolete("Please do not use this for anything new")> _
    Public Enum ActivationStatusEnum As Byte
        NotDefined = 0

        WaitingForActivation = 1
        WaitingForActivationApproval = 2
        Active = 3
        Inactive = 4

    End Enum
End Namespace
