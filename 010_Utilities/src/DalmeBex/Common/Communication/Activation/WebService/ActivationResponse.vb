Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports DalmeBex.Common.Communication
Imports DalmeBex.Common.Communication.WebService
Imports Utilities

Namespace DalmeBex.Common.Communication.Activation.WebService

    ''' <summary>
    ''' Response package returned by the activation service. As in ActivationRequest, every property
    ''' is stored in the serialization helper under a key read from embedded resources rather than
    ''' in a field.
    ''' </summary>
    <Serializable()> _
    <Obsolete("Please do not use this for anything new")> _
    Public Class ActivationResponse
        Inherits ResponseBase

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal package As ActivationResponse)
            MyBase.New(package)
        End Sub

        ''' <summary>
        ''' Base defaults run first. ExpiryDate then starts at SqlDateTime.MinValue rather than
        ''' DateTime.MinValue.
        ''' </summary>
        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            MyBase._setDefaultPropertyValuesPackaged()

            Me.SharedSecret = String.Empty
            Me.ActivationClientID = Guid.Empty
            Me.ActivationClientStatus = ActivationStatusEnum.NotDefined
            Me.ActivationClientName = String.Empty
            Me.ExpiryDate = SqlTypes.SqlDateTime.MinValue.Value()
            Me.ActivatedObjectId = Guid.Empty
        End Sub

        <XmlIgnore()> _
        Public Overridable Property SharedSecret() As String
            Get
                Return _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(1212))
            End Get
            Set(ByVal value As String)
                _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(1212)) = value
            End Set
        End Property

        ''' <summary>
        ''' Encrypted view of the same stored key that the plain SharedSecret uses, read as bytes.
        ''' The getter decrypts with RSA PKCS#1 v1.5 padding (False means no OAEP), so it needs
        ''' parameters that include the private key. The setter encrypts with the imported public
        ''' key. Text is converted with Encoding.Default, the system ANSI code page, so both ends
        ''' must use the same code page for non-ASCII text.
        ''' </summary>
        <XmlIgnore()> _
        Public Overridable Property SharedSecret(ByVal excryptionParameters As System.Security.Cryptography.RSAParameters) As String
            Get
                Dim result As String = String.Empty
                Dim cryptoSvc As New System.Security.Cryptography.RSACryptoServiceProvider()
                cryptoSvc.ImportParameters(excryptionParameters)

                Dim val() As Byte = _serializationHelper.ByteArrayProperty(EmbeddedResources.ReadLengthPrefixedString(1212))
                Dim dbg() As Byte = cryptoSvc.Decrypt(val, False)
                ' Clear releases the provider's key as soon as the value is decrypted.
                cryptoSvc.Clear()

                result = System.Text.Encoding.Default.GetString(dbg)
                Return result
            End Get
            Set(ByVal value As String)
                Dim cryptoSvc As New System.Security.Cryptography.RSACryptoServiceProvider()
                cryptoSvc.ImportParameters(excryptionParameters)

                Dim input() As Byte = System.Text.Encoding.Default.GetBytes(value)
                ' PKCS#1 v1.5 limits the input to the key size in bytes minus 11. With a 1024-bit
                ' key that is 128 - 11 = 117 bytes, and a longer encoded secret makes Encrypt
                ' throw.
                Dim val() As Byte = cryptoSvc.Encrypt(input, False)
                cryptoSvc.Clear()

                _serializationHelper.ByteArrayProperty(EmbeddedResources.ReadLengthPrefixedString(1212)) = val
            End Set
        End Property

        <XmlIgnore()> _
        Public Overridable Property ActivationClientID() As Guid
            Get
                Return _serializationHelper.GuidProperty(EmbeddedResources.ReadLengthPrefixedString(1237))
            End Get
            Set(ByVal value As Guid)
                _serializationHelper.GuidProperty(EmbeddedResources.ReadLengthPrefixedString(1237)) = value
            End Set
        End Property

        <XmlIgnore()> _
        Public Overridable Property ActivationClientStatus() As ActivationStatusEnum
            Get
                ' The status is stored as one byte and cast back to ActivationStatusEnum when
                ' read.
                Return CType(_serializationHelper.ByteProperty(EmbeddedResources.ReadLengthPrefixedString(1274)), ActivationStatusEnum)
            End Get
            Set(ByVal value As ActivationStatusEnum)
                _serializationHelper.ByteProperty(EmbeddedResources.ReadLengthPrefixedString(1274)) = CByte(value)
            End Set
        End Property

        <XmlIgnore()> _
        Public Overridable Property ActivationClientName() As String
            Get
                Return _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(1319))
            End Get
            Set(ByVal value As String)
                _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(1319)) = value
            End Set
        End Property

        <XmlIgnore()> _
        Public Overridable Property ExpiryDate() As DateTime
            Get
                Return _serializationHelper.DateTimeProperty(EmbeddedResources.ReadLengthPrefixedString(1360))
            End Get
            Set(ByVal value As DateTime)
                _serializationHelper.DateTimeProperty(EmbeddedResources.ReadLengthPrefixedString(1360)) = value
            End Set
        End Property

        <XmlIgnore()> _
        Public Overridable Property ActivatedObjectId() As Guid
            Get
                ' Uses the same resource key index as ActivationRequest.ActivatedObjectId.
                Return _serializationHelper.GuidProperty(EmbeddedResources.ReadLengthPrefixedString(1177))
            End Get
            Set(ByVal value As Guid)
                _serializationHelper.GuidProperty(EmbeddedResources.ReadLengthPrefixedString(1177)) = value
            End Set
        End Property

    End Class

End Namespace
