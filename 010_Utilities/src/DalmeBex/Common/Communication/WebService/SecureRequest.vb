' Defines a request whose packaged properties are read and written through a
' SymmetricEncryptedSerializationHelper built from a shared key and fingerprint. The key-taking
' constructors store the key and fingerprint before writing defaults. The two
' _getSerializationHelper overrides supply a helper either for a fresh request or over the
' serialized data of a received Package. A new request stores a random GUID string under
' EncryptionTest. EncryptionValidated later reads that value back and treats a readable, non-empty
' value as proof that the helper could decode the payload.
Imports System.Xml.Serialization
Imports DalmeBex.Common.BaseObjects.Serialization
Imports DalmeBex.Common.Communication.Semaphore.WebService
Imports DalmeBex.Common.Security
Imports Utilities


Namespace DalmeBex.Common.Communication.WebService

    <Serializable()>
    <XmlInclude(GetType(SemaphoreRequest))>
    <Obsolete("Only used for DCA communication (because we're stuck with it). Please do not use this for anything new")>
    Public Class SecureRequest
        Inherits RequestBase

        '***************************************************************************************************
        '   Fields
        '***************************************************************************************************
        Protected Shadows _strSharedKey As String
        ''' <summary>
        ''' Fingerprint passed, together with the shared key, to each helper this class creates. The
        ''' shared key field above is declared Shadows, so inside this class it hides any base
        ''' member of that name.
        ''' </summary>
        Protected _fingerPrint As String

        '***************************************************************************************************
        '   Constant Strings
        '***************************************************************************************************
        Public Const requestTypeID_TestEncryption As String = "90F39580-7167-4E44-8F6C-743668A6206F"


        '***************************************************************************************************
        '   Protected Methods
        '***************************************************************************************************
        Protected Sub New()
        End Sub


        '***************************************************************************************************
        '   Exposed Methods
        '***************************************************************************************************
        Public Sub New(ByVal strSharedKeyIn As String, ByVal strFingerPrintIn As String)
            ' The key and fingerprint must be in place before the defaults are written, because
            ' writing EncryptionTest goes through the serialization helper that
            ' _getSerializationHelper builds from these two fields.
            _strSharedKey = strSharedKeyIn
            _fingerPrint = strFingerPrintIn

            '   Set default property values.
            _setDefaultPropertyValuesPackaged()
        End Sub
        Public Sub New(ByVal requestIn As SecureRequest, ByVal strSharedKeyIn As String, ByVal strFingerPrintIn As String)
            ' Builds from requestIn via the base constructor and replaces only the key and
            ' fingerprint. It does not call _setDefaultPropertyValuesPackaged, so no new
            ' EncryptionTest value is generated here.
            MyBase.New(requestIn)
            _strSharedKey = strSharedKeyIn
            _fingerPrint = strFingerPrintIn
        End Sub

        Public Shared ReadOnly Property SupportedRequestTypes() As List(Of Guid)
            Get
                ' WebServiceHelperBase.SupportedRequestTypes builds a new list on every call, so
                ' appending here leaves later base results unchanged. The result holds two IDs:
                ' the void type followed by requestTypeID_TestEncryption.
                Dim requestTypes As List(Of Guid)

                '   Start with all of the request types returned by the base class.
                requestTypes = WebServiceHelperBase.SupportedRequestTypes

                '   Add request types supported here.
                requestTypes.Add(New Guid(requestTypeID_TestEncryption))

                Return requestTypes
            End Get
        End Property
        Protected Overrides Sub InitializeCore()
            '   Call Base Method.
            MyBase.InitializeCore()

            ' After the base initialization runs, the key and fingerprint are reset to empty
            ' strings rather than left as Nothing.
            _strSharedKey = String.Empty
            _fingerPrint = String.Empty
        End Sub
        Protected Overrides Function _getSerializationHelper() As SerializationHelperBase
            Dim serializationHelper As SerializationHelperBase = Nothing

            Try
                ' Helper for a new, empty payload, keyed with the current key and fingerprint. Any
                ' failure while constructing it is rethrown as a PackageException that keeps the
                ' original error as its inner exception.
                serializationHelper = New SymmetricEncryptedSerializationHelper(_strSharedKey, _fingerPrint)

                Return serializationHelper
            Catch ex As Exception
                Throw New PackageException("Unable to create SymmetricEncryptedSerializationHelper. ", ex)
            End Try
        End Function
        Protected Overrides Function _getSerializationHelper(ByVal packageIn As Package) As SerializationHelperBase
            Dim serializationHelper As SerializationHelperBase = Nothing

            Try
                ' Helper over the serialized data of a received package, using this instance's key
                ' and fingerprint. Any failure while constructing it comes back as a
                ' PackageException wrapping the cause.
                serializationHelper = New SymmetricEncryptedSerializationHelper(packageIn.SerializedData, _strSharedKey, _fingerPrint)

                Return serializationHelper
            Catch ex As Exception
                Throw New PackageException("Unable to create SymmetricEncryptedSerializationHelper. ", ex)
            End Try
        End Function
        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            '   Call base method.
            MyBase._setDefaultPropertyValuesPackaged()

            ' A fresh random GUID string each time, so every request built with the key
            ' constructor carries a non-empty test value for EncryptionValidated to check.
            Me.EncryptionTest = Guid.NewGuid.ToString
        End Sub

        '   Fingerprint
        '-----------------------------------------------------------------------------------------------
        Public Property FingerPrint() As String
            Get
                Return _fingerPrint
            End Get
            Set(ByVal value As String)
                _fingerPrint = value
            End Set
        End Property

        '   EncryptionValidated
        '-----------------------------------------------------------------------------------------------
        <XmlIgnore()>
        Public Overridable ReadOnly Property EncryptionValidated()
            Get
                ' Returns True only when reading EncryptionTest succeeds and yields a non-empty
                ' string. An exception from the helper, Nothing, or an empty value all give False.
                ' A request made with the key constructor holds a GUID string here, so it reads
                ' True while its helper works.
                Dim boolReturn As Boolean = False

                '   Test Encryption -> If we can deserialize and read this property, then Encryption must be Validated.
                Try
                    Dim strTest As String = EncryptionTest
                    If Not String.IsNullOrEmpty(strTest) Then boolReturn = True
                Catch ex As Exception
                    boolReturn = False
                End Try

                Return boolReturn
            End Get
        End Property

        '   EncryptionTest
        '-----------------------------------------------------------------------------------------------
        Public Property EncryptionTest() As String
            Get
                ' Stored inside the serialization helper under the name EncryptionTest rather than
                ' in a field, so the value travels with the helper's payload.
                Return _serializationHelper.StringProperty("EncryptionTest")
            End Get
            Set(ByVal value As String)
                _serializationHelper.StringProperty("EncryptionTest") = value
            End Set
        End Property

    End Class
End Namespace
