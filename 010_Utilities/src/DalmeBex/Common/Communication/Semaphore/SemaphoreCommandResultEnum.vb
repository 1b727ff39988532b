Namespace DalmeBex.Common.Communication.Semaphore
    ''' <summary>
    ''' Byte-backed; zero is the default, so an unset result reads NotDefined.
    ''' </summary>
    Public Enum SemaphoreCommandResultEnum As Byte
        NotDefined = 0

        Succeeded = 1
        'Other alternatives to succeeded are defined as statuses not as result
    End Enum
End Namespace
