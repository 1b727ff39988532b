' Activates this agent against the remote activation web service and keeps the shared secret the
' service returns. Activate finds the service through its discovery document and sends the stored
' auth ID as the host code. It then reports whether the response succeeded, and SharedSecret
' exposes the secret from that reply.
Imports DalmeBex.Common
Imports DalmeBex.Common.Communication.Activation.WebService
Imports DalmeBex.Common.Net
Imports DalmeBex.DCA

Public Class ActivationClient

    Private _SharedSecret As String
    Private _Notes As String
    Private _AuthID As String
    Private _AlreadyActivated As Boolean
    Private _SharedSecretString As String

    Public ReadOnly Property Succeeded() As Boolean
        Get
            Return _AlreadyActivated
        End Get
    End Property

    Public ReadOnly Property SharedSecret() As String
        Get
            Return _SharedSecretString
        End Get
    End Property

    Public Function Activate(ByRef settings As DCASettings) As Boolean

        Dim activationSucceeded As Boolean = False

        Try
            Dim activationResponse As ActivationResponse = Nothing
            Dim currentSettings As DCASettings = settings
            ' ServiceLocator turns the configured URL, discovery timeout and proxy settings into a
            ' discovery document URL, which the proxy uses with the separate call timeout.
            Dim activationResponseWrapper As New ActivationWebServiceProxy(New DCAActivation.DCAActivation(), New ServiceLocator(currentSettings.WebServiceURL, currentSettings.WebServiceDiscoveryTimeout, currentSettings.ProxySettings()).DiscoveryDocumentUrl, currentSettings.WebServiceTimeout, currentSettings.ProxySettings())
            currentSettings = Nothing

            activationResponse = activationResponseWrapper.ActivateWithHostCode(_AuthID)
            ' The secret is stored before success is read, so it holds the reply's value even when
            ' that reply reports failure.
            _SharedSecretString = activationResponse.SharedSecret
            activationSucceeded = DirectCast(activationResponse, DalmeBex.Common.Communication.WebService.ResponseBase).Succeeded

        Catch
            'Something failed, activationSucceeded will still be false.
        End Try

        Return activationSucceeded
    End Function
End Class
