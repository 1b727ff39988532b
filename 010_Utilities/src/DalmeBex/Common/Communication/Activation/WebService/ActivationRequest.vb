Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports DalmeBex.Common.Communication
Imports DalmeBex.Common.Communication.WebService
Imports System.Security.Cryptography
Imports Utilities

Namespace DalmeBex.Common.Communication.Activation.WebService

    ''' <summary>
    ''' Request package with no backing fields of its own. Each property reads and writes the base
    ''' class's serialization helper under a key name read from embedded resources.
    ''' ActivationWebServiceProxyHelper fills in an instance and sends it.
    ''' </summary>
    <Serializable()> _
    <Obsolete("Please do not use this for anything new")> _
    Public Class ActivationRequest
        Inherits RequestBase

        ''' <summary>
        ''' Request type identifiers. The proxy helper parses one of these into RequestTypeID to
        ''' choose between activate, confirmation check and deactivate.
        ''' </summary>
        Public Const requestTypeID_Activate As String = "8c470e02-daa5-4d13-a552-5af28769fabe"
        Public Const requestTypeID_CheckForActivationConfirmation As String = "2C99B088-4262-43BA-B3F8-6A53057EFB9D"
        Public Const requestTypeID_DeActivate As String = "458C3209-1DF1-4C1E-A11D-5BA0F65E56A8"


        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal package As ActivationRequest)
            MyBase.New(package)
        End Sub

        ''' <summary>
        ''' Calls the base defaults first and then sets this class's fields. DCAActivationRequest
        ''' does the same and overrides FingerPrint afterwards, so this order decides which
        ''' fingerprint is kept. Setting EncryptionParameters to Nothing stores String.Empty through
        ''' the setter below.
        ''' </summary>
        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            MyBase._setDefaultPropertyValuesPackaged()

            ' The default request type is parsed from an embedded resource string, so that string
            ' must be a valid GUID or this line throws.
            Me.RequestTypeID = New Guid(EmbeddedResources.ReadLengthPrefixedString(735))
            Me.PIN = String.Empty
            Me.FingerPrint = New HardwareFingerprint().SerialHash
            Me.EncryptionParameters = Nothing
            Me.ActivatedObjectId = Guid.Empty
        End Sub

        <XmlIgnore()> _
        Public Overridable Property PIN() As String
            Get
                ' Like every property in this class, PIN goes through the serialization helper
                ' under a key read from embedded resources instead of a field.
                Return _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(808))
            End Get
            Set(ByVal value As String)
                _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(808)) = value
            End Set
        End Property

        <XmlIgnore()> _
        Public Overridable Property DCAVersion() As String
            Get
                Return _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(815))
            End Get
            Set(ByVal value As String)
                _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(815)) = value
            End Set
        End Property

        <XmlIgnore()> _
        Public Overridable Property FingerPrint() As String
            Get
                Return _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(848))
            End Get
            Set(ByVal value As String)
                _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(848)) = value
            End Set
        End Property

        ''' <summary>
        ''' RSAParameters are stored as XmlSerializer output in a string property. An empty string
        ''' stands for the default value, in which every field is Nothing.
        ''' </summary>
        <XmlIgnore()> _
        Public Overridable Property EncryptionParameters() As RSAParameters
            Get
                Dim result As New RSAParameters

                Dim serialized As String = _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(871))

                ' Empty or missing text returns the default RSAParameters without calling the
                ' serializer.
                If Not String.IsNullOrEmpty(serialized) Then
                    Dim serializer As Xml.Serialization.XmlSerializer
                    Dim xmlRdr As Xml.XmlReader

                    Try
                        serializer = New Xml.Serialization.XmlSerializer(GetType(RSAParameters))
                        Dim strmStreamOut As New System.IO.StringReader(serialized)
                        Dim settings As New Xml.XmlReaderSettings
                        ' Setting CheckCharacters to False turns off the reader's check for
                        ' characters outside the XML character range.
                        settings.CheckCharacters = False

                        xmlRdr = Xml.XmlReader.Create(strmStreamOut, settings)
                        Dim obj As Object = serializer.Deserialize(xmlRdr)

                        ' Return Nothing on this Structure returns its default value, which is the
                        ' same result as an empty string.
                        If obj Is Nothing Then Return Nothing Else result = CType(obj, RSAParameters)
                    Catch ex As Exception
                        ' Any parse or cast failure is rethrown as a PackageException, with the
                        ' original exception as the inner exception.
                        Throw New PackageException(EmbeddedResources.ReadLengthPrefixedString(912), ex)
                    End Try
                End If

                Return result
            End Get
            Set(ByVal value As RSAParameters)
                Try
                    ' Compares with a default RSAParameters, so a value whose fields are all
                    ' Nothing is stored as String.Empty and reads back as the default. Any other
                    ' value is serialized to XML, such as a public-only export that holds just
                    ' Modulus and Exponent.
                    If Not value.Equals(New RSAParameters) Then
                        Dim serializer As Xml.Serialization.XmlSerializer = Nothing
                        serializer = New Xml.Serialization.XmlSerializer(GetType(RSAParameters))
                        Dim serialized As String = Nothing
                        Dim writer As System.IO.TextWriter = New System.IO.StringWriter()


                        serializer.Serialize(writer, value)

                        serialized = writer.ToString

                        _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(871)) = serialized
                    Else
                        _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(871)) = String.Empty
                    End If
                Catch ex As Exception

                    Throw New PackageException(EmbeddedResources.ReadLengthPrefixedString(1025), ex)
                End Try
            End Set
        End Property

        <XmlIgnore()> _
        Public Overridable Property ActivatedObjectId() As Guid
            Get
                ' Uses the same resource key index as ActivationResponse.ActivatedObjectId.
                Return _serializationHelper.GuidProperty(EmbeddedResources.ReadLengthPrefixedString(1177))
            End Get
            Set(ByVal value As Guid)
                _serializationHelper.GuidProperty(EmbeddedResources.ReadLengthPrefixedString(1177)) = value
            End Set
        End Property
    End Class

End Namespace
