Option Explicit On
Option Strict On

Imports System.Web.Services.Protocols
Imports DalmeBex.Common.BaseObjects.Serialization
Imports DalmeBex.Common.Communication
Imports DalmeBex.Common.Communication.WebService
Imports Utilities

Namespace DalmeBex.Common.Communication.Activation.WebService

    ''' <summary>
    ''' Client side of the activation web service. Each public call builds a request through
    ''' _getActivationRequestInstance, sends it with the base class's Process and parses the reply
    ''' with Package.TryDeserializeFromXml. The parsed reply is copied into a new
    ''' ActivationResponse. Any exception inside those steps is caught and reported in the returned
    ''' response as ProgrammaticError, so callers check Result instead of catching exceptions.
    ''' </summary>
    <Obsolete("Please do not use this for anything new")> _
    Public Class ActivationWebServiceProxyHelper
        Inherits WebServiceProxiHelperBase

        ''' <summary>
        ''' Stays String.Empty unless the connection-string constructor is used.
        ''' </summary>
        Protected _dbConnectionString As String = String.Empty

        Protected Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal proxi As SoapHttpClientProtocol, ByVal url As String, ByVal timeoutIn As Integer, ByVal proxySettingsIn As ProxyHelper.ProxySettings)
            MyBase.New(proxi, url, timeoutIn, proxySettingsIn)
        End Sub

        Public Sub New(ByVal proxi As SoapHttpClientProtocol, ByVal url As String, ByVal strConnectionStringIn As String, ByVal timeoutIn As Integer, ByVal proxySettingsIn As ProxyHelper.ProxySettings)
            MyBase.New(proxi, url, timeoutIn, proxySettingsIn)

            ' Both Nothing and an empty string are rejected with ArgumentNullException.
            If Not String.IsNullOrEmpty(strConnectionStringIn) Then
                _dbConnectionString = strConnectionStringIn
            Else
                Throw New ArgumentNullException("strConnectionStringIn")
            End If
        End Sub

        ''' <summary>
        ''' Activate is the only call that carries key material. A new RSACryptoServiceProvider
        ''' creates a fresh key pair, and only its public half goes out in EncryptionParameters. The
        ''' same instance supplies the private half to decrypt the returned SharedSecret, so it has
        ''' to stay alive until that decryption and is cleared only afterwards.
        ''' </summary>
        Public Overridable Function Activate(ByVal pinIn As String, Optional ByVal dcaVersion As String = "") As ActivationResponse
            Dim result As New ActivationResponse
            Dim packageOut As Package = Nothing

            Try
                Dim rsaSvc As New System.Security.Cryptography.RSACryptoServiceProvider()
                Dim requestPackage As ActivationRequest = _getActivationRequestInstance()

                With requestPackage
                    .DCAVersion = dcaVersion
                    .RequestTypeID = New Guid(ActivationRequest.requestTypeID_Activate)
                    .PIN = pinIn
                    ' ExportParameters(False) holds only Modulus and Exponent. The private half is
                    ' exported only later, inside this method, to decrypt the secret.
                    .EncryptionParameters = rsaSvc.ExportParameters(False)
                    .ActivatedObjectId = Guid.Empty
                End With

                Dim prdResponses As String = Process(requestPackage)
                If Not Package.TryDeserializeFromXml(prdResponses, packageOut) Then
                    Throw New PackageException("Unable to parse response string '" & prdResponses & "'. ")
                Else
                    ' CType throws InvalidCastException if the reply deserializes to a different
                    ' Package type. The Catch below turns that into a ProgrammaticError result.
                    result = New ActivationResponse(CType(packageOut, ActivationResponse))

                    If result.Succeeded _
                    AndAlso Not String.IsNullOrEmpty(result.SharedSecret) Then
                        ' Replaces the encrypted secret with its decrypted text, stored back under
                        ' the same key, so callers read plain text from SharedSecret. This step is
                        ' skipped when the call did not succeed or no secret came back.
                        result.SharedSecret = result.SharedSecret(rsaSvc.ExportParameters(True))
                    End If
                End If

                rsaSvc.Clear()

            Catch ex As Exception
                ' Depending on where the failure happened, the result here is either the initial
                ' empty response or the one built from the reply. The exception lines go into
                ' ResultComment, and the full exception text goes to the log.
                result.Result = WebServiceResultCodeEnum.ProgrammaticError
                result.ResultComment = String.Join(ControlChars.NewLine, _
                    Log.BuildExceptionLines("Unable to activate the Client. ", ex).ToArray)
                Log.LogMessage("ActivationWebServiceProxyHelper.Activate: " & ex.ToString, True, 0)
            End Try

            Return result
        End Function
        ''' <summary>
        ''' Sends only the request type. The other request fields keep whatever values a new
        ''' instance starts with, and no key pair is created.
        ''' </summary>
        Public Overridable Function CheckForActivationConfirmation() As ActivationResponse
            Dim result As New ActivationResponse
            Dim packageOut As Package = Nothing

            Try
                Dim requestPackage As ActivationRequest = _getActivationRequestInstance()

                With requestPackage
                    .RequestTypeID = New Guid(ActivationRequest.requestTypeID_CheckForActivationConfirmation)
                End With

                Dim prdResponses As String = Process(requestPackage)
                If Not Package.TryDeserializeFromXml(prdResponses, packageOut) Then
                    Throw New PackageException("Unable to parse response string '" & prdResponses & "'. ")
                Else
                    result = New ActivationResponse(CType(packageOut, ActivationResponse))
                End If

            Catch ex As Exception
                result.Result = WebServiceResultCodeEnum.ProgrammaticError
                result.ResultComment = String.Join(ControlChars.NewLine, _
                    Log.BuildExceptionLines("Unable to check Activation Confirmation Status of the Client. ", ex).ToArray)
                Log.LogMessage("ActivationWebServiceProxyHelper.CheckForActivationConfirmation: " & ex.ToString, True, 0)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Follows the same flow as CheckForActivationConfirmation, with the deactivation request
        ''' type. No secret is decrypted on this path.
        ''' </summary>
        Public Overridable Function DeActivate() As ActivationResponse
            Dim result As New ActivationResponse
            Dim packageOut As Package = Nothing

            Try
                Dim requestPackage As ActivationRequest = _getActivationRequestInstance()

                With requestPackage
                    .RequestTypeID = New Guid(ActivationRequest.requestTypeID_DeActivate)
                End With

                Dim prdResponses As String = Process(requestPackage)
                If Not Package.TryDeserializeFromXml(prdResponses, packageOut) Then
                    Throw New PackageException("Unable to parse response string '" & prdResponses & "'. ")
                Else
                    result = New ActivationResponse(CType(packageOut, ActivationResponse))
                End If

            Catch ex As Exception
                result.Result = WebServiceResultCodeEnum.ProgrammaticError
                result.ResultComment = String.Join(ControlChars.NewLine, _
                    Log.BuildExceptionLines("Unable to de-activate the Client. ", ex).ToArray)
                Log.LogMessage("ActivationWebServiceProxyHelper.DeActivate: " & ex.ToString, True, 0)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Overridable factory used by all three calls. An override that returns a subclass, such
        ''' as DCAActivationRequest, changes what is sent without changing the calls.
        ''' </summary>
        Protected Overridable Function _getActivationRequestInstance() As ActivationRequest
            Dim result As New ActivationRequest
            Return result
        End Function
        Protected Overridable Function _getActivationRequestInstance(ByVal packageIn As ActivationRequest) As ActivationRequest
            Dim result As New ActivationRequest(packageIn)
            Return result
        End Function

    End Class

End Namespace
