Namespace DalmeBex.Common.Communication.WebService
    ''' <summary>
    ''' Byte codes 0 to 10 are taken, so the next free code is 11.
    ''' </summary>
    <System.Obsolete("Only used for DCA communication (because we're stuck with it). Please do not use this for anything new")> _
    Public Enum WebServiceResultCodeEnum As Byte
        NotDefined = 0

        Success = 1

        'Used if a programming error occurrs on the the server
        ProgrammaticError = 2

        'The client is made with an older version and the server does not support that version anymore
        NotSupportedRequestType = 10

        'Activation records
        AlreadyActivated = 3
        ''' <summary>
        ''' Values do not follow declaration order, since 10 is declared above 3, so choose new
        ''' codes by value.
        ''' </summary>
        UnDefinedPIN = 4
        ExpiredPIN = 5
        WrongPIN = 6
        NotYetActivated = 7
        ActivationClientRecordNotFound = 8

        EncryptionValidationFailed = 9 'Used to indicated that the communication is modified
    End Enum
End Namespace
