Namespace FirmwareUpdate

    ''' <summary>
    ''' The salt scan files are encrypted with beside the agent's key: the machine's hardware
    ''' fingerprint, which the server holds from the activation.
    ''' </summary>
    Public Class SerializationKeys
        Public ReadOnly Property EncryptionSalt As String = New Utilities.HardwareFingerprint().SerialHash
    End Class

End Namespace
