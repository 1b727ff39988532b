Imports System.Net
Imports DalmeBex.Common.DCAResponse
Imports FirmwareUpdate

''' <summary>
''' The scheduler's view of the transmission: sends the queued scan files and fetches the
''' remote configuration through TransferManager, and reports each as a TransferResultStatus.
''' </summary>
Public Class TransferClient

    Private ReadOnly _settings As DCASettings

    Public Sub New(ByVal settings As DCASettings)
        _settings = settings
    End Sub

    Public Class ProfileTransferResult
        Private ReadOnly _status As TransferResultStatus

        Public Sub New(ByVal status As TransferResultStatus)
            _status = status
        End Sub

        Public Function GetTransmissionResult() As TransferResultStatus
            Return _status
        End Function
    End Class

    ''' <summary>Sends the queued files; one result per file tried, in order.</summary>
    Public Function CheckForNewWork(ByVal deleteIfNotFound As Boolean) As Dictionary(Of String, ProfileTransferResult)
        Dim results As New Dictionary(Of String, ProfileTransferResult)
        For Each sent As KeyValuePair(Of String, TransferManager.TransferResult) In New TransferManager(_settings).UploadPendingFiles(deleteIfNotFound)
            If sent.Value Is Nothing Then Continue For
            Select Case sent.Value.Status
                Case TransferResultStatus.OK
                    results.Add(sent.Key, New ProfileTransferResult(TransferResultStatus.Success))
                Case TransferResultStatus.Denied
                    results.Add(sent.Key, New ProfileTransferResult(TransferResultStatus.CriticalFailure))
                Case Else
                    results.Add(sent.Key, New ProfileTransferResult(TransferResultStatus.Failure))
            End Select
        Next
        Return results
    End Function

    ''' <summary>Takes up the server's configuration for this agent.</summary>
    Public Function CheckForSettings() As ProfileTransferResult
        Return New ProfileTransferResult(If(TransferManager.SyncRemoteConfig(), TransferResultStatus.Success, TransferResultStatus.Failure))
    End Function

    ''' <summary>True when the web service's address answers.</summary>
    Public Shared Function CheckConnection() As Boolean
        Try
            Dim request As WebRequest = WebRequest.Create(DCASettings.GetInstance().WebServiceURL)
            request.Timeout = DCASettings.GetInstance().WebServiceTimeout
            request.GetResponse().Close()
            Return True
        Catch ex As WebException
            Return ex.Response IsNot Nothing
        Catch
            Return False
        End Try
    End Function

End Class
