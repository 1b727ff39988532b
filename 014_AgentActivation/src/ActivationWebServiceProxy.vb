Option Strict On
Option Explicit On

Imports DalmeBex.Common.BaseObjects.Serialization
Imports DalmeBex.Common.Communication.Activation.WebService

Public Class ActivationWebServiceProxy
    Inherits ActivationWebServiceProxyHelper

#Region "Constructors"

    Protected Sub New()
    End Sub

    Public Sub New(ByVal proxi As System.Web.Services.Protocols.SoapHttpClientProtocol, _
                   ByVal serviceUrl As String, _
                   ByVal timeout As Integer, _
                   ByVal proxySettings As ProxyFactory.ProxySettings)
        MyBase.New(proxi, serviceUrl, timeout, proxySettings)
        ' Runs after the base constructor has taken the proxy, so calls from this proxy send the
        ' same user agent as FileDownloader.
        _proxi.UserAgent = FileDownloader.GetUserAgent()

    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The status is saved whatever result the base call returns, including failures.
    ''' </summary>
    Public Overrides Function Activate(ByVal pinIn As String, Optional ByVal dcaVersion As String = "") As ActivationResponse
        Dim tempCS As ActivationResponse = MyBase.Activate(pinIn, dcaVersion)
        SaveActivationStatus(tempCS)
        Return tempCS
    End Function

    ''' <summary>
    ''' Processes the web service call to validate the host authorization code.  If the returned package is
    ''' validated and decrypted, the communication credentials are set and the service proxy is configured.
    ''' </summary>
    ''' <param name="hostAuthCodeIn">Host authorization code to be validated by the remote web service.</param>
    ''' <returns>A populated ActivationResponse object if the host authorization code was validated.</returns>
    Public Overridable Function ActivateWithHostCode(ByVal hostAuthCodeIn As String) As ActivationResponse
        ' Created before the Try so the Catch block always has a response to mark as Failed, even
        ' if the failure happens before the service replies.
        Dim tempResponse As New ActivationResponse
        Dim operationIsValidated As Package = Nothing

        Try
            ' A new key pair is made for each call. The public half goes in the request, the
            ' private half derives the shared secret, and then the pair is cleared.
            Dim tempCrypto As New System.Security.Cryptography.RSACryptoServiceProvider
            ' The cast holds only because _getActivationRequestInstance is overridden below to
            ' return DCAActivationRequest.
            Dim tempRequest As DCAActivationRequest = CType(_getActivationRequestInstance(), DCAActivationRequest)
            With tempRequest
                .RequestTypeID = New Guid(DalmeBex.Common.Communication.WebService.RequestTypeEnum.ActivateHost)
                ' Host activation identifies itself by the host code alone, so the PIN and object
                ' ID are sent empty.
                .PIN = String.Empty
                .HostAuthorizationCode = hostAuthCodeIn
                .EncryptionParameters = tempCrypto.ExportParameters(False) ' Always send the public key
                .ActivatedObjectId = Guid.Empty
            End With

            ' Issue the host activation Web Service call
            Dim tempResult As String = Me.Process(tempRequest)

            ' Validate and decrypt response
            If Not (Package.TryDeserializeFromXml(tempResult, operationIsValidated)) Then
                ' The raw service result is kept in the message to help diagnose corrupted
                ' responses.
                Throw New SemaphoreProcessingException("The host authorization code could not be validated. Response Package validation failed. This could be caused by a corrupted response. Web Service Result=" & tempResult)
            End If

            ' Reload the response package for the templated class
            tempResponse = New ActivationResponse(CType(operationIsValidated, ActivationResponse))

            ' Create a temporary shared secret in memory based on the response from the web service
            tempResponse.SharedSecret = tempResponse.SharedSecret(tempCrypto.ExportParameters(True))
            ' Do not revert!! We want to store the key for use in this instance

            ' Only clear the DCA's key Container
            tempCrypto.Clear()

            SaveActivationStatus(tempResponse)

        Catch ex As Exception
            ' Any failure in host activation comes back as a Failed response rather than an
            ' exception. SaveActivationStatus is skipped on this path, so the stored status is
            ' left as it was.
            tempResponse.Result = DalmeBex.Common.Communication.WebService.WebServiceResultCodeEnum.ProgrammaticError
            tempResponse.ResultComment = String.Join(vbCrLf, Logger.GetExceptionChainArray("Error in Host Activation", ex).ToArray())
            Logger.Write2("Error in Host Activation" & ex.ToString, True, 0)
        End Try

        Return tempResponse
    End Function


    Public Overrides Function CheckForActivationConfirmation() As ActivationResponse
        Dim tempCS As ActivationResponse = MyBase.CheckForActivationConfirmation()
        SaveActivationStatus(tempCS)
        Return tempCS
    End Function

    Public Overrides Function DeActivate() As ActivationResponse
        Dim tempCS As ActivationResponse = MyBase.DeActivate
        SaveActivationStatus(tempCS)
        Return tempCS
    End Function

    ''' <summary>
    ''' Store failures are caught so they never turn a completed call into an error. The caller
    ''' instead gets a note appended to ResultComment, and the failure is logged.
    ''' </summary>
    Protected Sub SaveActivationStatus(ByRef ActivationResult As ActivationResponse)
        Try
            Dim tempCs As New DalmeBex.Common.Communication.Semaphore.SemaphoreDataStorage
            Dim Result As Boolean = tempCs.Load()
            tempCs.ActivationStatus = ActivationResult.ActivationClientStatus
            Dim Result2 As Boolean = tempCs.Save()
        Catch ex As Exception
            ActivationResult.ResultComment = ActivationResult.ResultComment & " The Client Status File could not be updated. (Not Fatal)"
            Logger.Write2("The Client Status File could not be updated. (Not Fatal)" & ex.ToString, True, 0)
        End Try
    End Sub

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Makes the base class build and send DCA-specific requests.
    ''' </summary>
    Protected Overrides Function _getActivationRequestInstance() As ActivationRequest
        Return New DCAActivationRequest()
    End Function

    Protected Overrides Function _getActivationRequestInstance(ByVal packageIn As ActivationRequest) As ActivationRequest
        Return New DCAActivationRequest(packageIn)
    End Function

#End Region

End Class
