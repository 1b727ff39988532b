' Defines the response counterpart of SecureRequest, whose packaged properties go through a
' SymmetricEncryptedSerializationHelper created from a shared key and fingerprint. The key-taking
' constructors store both values before writing defaults. The two _getSerializationHelper
' overrides build a helper either for a new response or over the serialized data of a received
' Package. Unlike the request, the response's EncryptionTest starts empty, and it has no
' validation property.
Imports System.Xml.Serialization
Imports DalmeBex.Common.BaseObjects.Serialization
Imports DalmeBex.Common.Communication.Semaphore.WebService
Imports Utilities


Namespace DalmeBex.Common.Communication.WebService

    <Serializable()>
    <XmlInclude(GetType(SemaphoreResponse))>
    <Obsolete("Only used for DCA communication (because we're stuck with it). Please do not use this for anything new")>
    Public Class SecureResponse
        Inherits ResponseBase

        '***************************************************************************************************
        '   Fields
        '***************************************************************************************************
        Protected Shadows _strSharedKey As String
        ''' <summary>
        ''' Fingerprint passed with the shared key to every helper this class creates.
        ''' </summary>
        Protected _strFingerPrint As String


        '***************************************************************************************************
        '   Methods
        '***************************************************************************************************
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The key and fingerprint are set first because the default written next goes through the
        ''' helper built from them.
        ''' </summary>
        Public Sub New(ByVal strSharedKeyIn As String, ByVal strFingerPrintIn As String)
            _strSharedKey = strSharedKeyIn
            _strFingerPrint = strFingerPrintIn

            '   Set default property values.
            _setDefaultPropertyValuesPackaged()
        End Sub
        Public Sub New(ByVal responseIn As SecureResponse, ByVal strSharedKeyIn As String, ByVal strFingerPrintIn As String)
            ' Builds from responseIn via the base constructor and skips the defaults, so
            ' EncryptionTest is not cleared here.
            MyBase.New(responseIn)
            _strSharedKey = strSharedKeyIn
            _strFingerPrint = strFingerPrintIn
        End Sub

        Protected Overrides Sub InitializeCore()
            '   Call Base Method.
            MyBase.InitializeCore()

            ' Both are reset to empty strings once the base initialization has run.
            _strSharedKey = String.Empty
            _strFingerPrint = String.Empty
        End Sub
        Protected Overrides Function _getSerializationHelper() As SerializationHelperBase
            Dim serializationHelper As SerializationHelperBase = Nothing

            Try
                serializationHelper = New SymmetricEncryptedSerializationHelper(_strSharedKey, _strFingerPrint)

                Return serializationHelper
            Catch ex As Exception
                Throw New PackageException("Unable to create SymmetricEncryptedSerializationHelper. ", ex)
            End Try
        End Function
        Protected Overrides Function _getSerializationHelper(ByVal packageIn As Package) As SerializationHelperBase
            Dim serializationHelper As SerializationHelperBase = Nothing

            Try
                ' Any failure creating the helper over the received data is rethrown as a
                ' PackageException that keeps the cause.
                serializationHelper = New SymmetricEncryptedSerializationHelper(packageIn.SerializedData, _strSharedKey, _strFingerPrint)

                Return serializationHelper
            Catch ex As Exception
                Throw New PackageException("Unable to create SymmetricEncryptedSerializationHelper. ", ex)
            End Try
        End Function
        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            '   Call base method.
            MyBase._setDefaultPropertyValuesPackaged()

            ' Starts empty, whereas a new SecureRequest gets a random GUID here.
            Me.EncryptionTest = String.Empty
        End Sub

        '   EncryptionTest
        '-----------------------------------------------------------------------------------------------
        Public Property EncryptionTest() As String
            Get
                ' Read from the serialization helper by name, so the value lives in the payload
                ' and not in a field.
                Return _serializationHelper.StringProperty("EncryptionTest")
            End Get
            Set(ByVal value As String)
                _serializationHelper.StringProperty("EncryptionTest") = value
            End Set
        End Property

    End Class

End Namespace
