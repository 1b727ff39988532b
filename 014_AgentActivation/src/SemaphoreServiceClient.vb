Imports System.Web.Services.Protocols
Imports DalmeBex.Common.BaseObjects.Serialization
Imports DalmeBex.Common.Communication.Semaphore
Imports DalmeBex.Common.Communication.Semaphore.WebService
Imports DalmeBex.Common.Communication.WebService
Imports DalmeBex.DCA
Imports Utilities

''' <summary>
''' Client of the remote command service: reads the commands waiting for this agent and reports
''' each command's status. Requests and responses are secure packages, made with the agent's
''' encryption key and its hardware fingerprint.
''' </summary>
Public Class SemaphoreServiceClient
    Inherits SecureWebServiceProxyHelper

    ' Request type ids of the two calls; the code names none, so these are this program's own.
    Public Const requestTypeID_GetSemaphoreCommandsForExecution As String = "3F0B7A52-6C1D-4E8A-9B2F-1D5C8E4A7B60"
    Public Const requestTypeID_ReportCommandStatus As String = "A4E2C9D1-5B7F-4A3E-8C6D-2F1B9E0A5D73"

    Private ReadOnly _sharedKey As String = DCASettings.GetInstance().EncryptionKey
    Private ReadOnly _fingerPrint As String = New HardwareFingerprint().SerialHash

    Public Sub New(ByVal proxi As SoapHttpClientProtocol, ByVal url As String, ByVal timeout As Integer, ByVal proxySettings As ProxyHelper.ProxySettings)
        MyBase.New(proxi, url, timeout, proxySettings)
    End Sub

    Public Function ReadSemaphoreCommands() As SemaphoreResponse_GetSemaphoreCommandsForExecution
        Dim request As New SemaphoreRequest_GetSemaphoreCommandsForExecution(_sharedKey, _fingerPrint)
        request.RequestTypeID = New Guid(requestTypeID_GetSemaphoreCommandsForExecution)
        Return New SemaphoreResponse_GetSemaphoreCommandsForExecution(Send(request), _sharedKey, _fingerPrint)
    End Function

    Public Function ReportSemaphoreCommandStatus(ByVal command As SemaphoreCommandData, ByVal message As String) As SemaphoreResponse_ReportCommandStatus
        Dim request As New SemaphoreRequest_ReportCommandStatus(_sharedKey, _fingerPrint)
        With request
            .RequestTypeID = New Guid(requestTypeID_ReportCommandStatus)
            .CommandID = command.Id
            .CommandStatusID = command.StatusID
            .Message = message
        End With
        Return New SemaphoreResponse_ReportCommandStatus(Send(request), _sharedKey, _fingerPrint)
    End Function

    ''' <summary>Sends the request and reads the response package the service returns.</summary>
    Private Function Send(ByVal request As SecureRequest) As SecureResponse
        Dim response As String = Process(request)
        Dim received As Package = Nothing
        If Not Package.TryDeserializeFromXml(response, received) OrElse Not TypeOf received Is SecureResponse Then
            Throw New PackageException("Unable to parse response string '" & response & "'. ")
        End If
        Return CType(received, SecureResponse)
    End Function

End Class
