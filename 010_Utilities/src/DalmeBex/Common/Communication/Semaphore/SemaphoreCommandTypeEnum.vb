' Byte-sized kinds of command, numbered from one upward; zero stands for a command whose type was
' never set.
Namespace DalmeBex.Common.Communication.Semaphore
    Public Enum SemaphoreCommandTypeEnum As Byte
        NotDefined = 0

        Deactivate = 1
        Update = 2
        UpdateConfiguration = 3
        MIBWalk = 4
        Redirect = 5
        Guardian = 6
        MIBWrite = 7
        Uninstall = 8
        UpdateFirmware = 9
        UpdateSetting = 10
        UpdateToDCA4 = 11
    End Enum
End Namespace
