' Response to a command status report; it adds no data of its own and only forwards its
' constructors to SemaphoreResponse.
Imports DalmeBex.Common.Communication.WebService

Namespace DalmeBex.Common.Communication.Semaphore.WebService
    <Serializable()> _
    Public Class SemaphoreResponse_ReportCommandStatus
        Inherits SemaphoreResponse

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal authKey As String, ByVal authToken As String)
            MyBase.New(authKey, authToken)
        End Sub

        Public Sub New(ByVal source As SecureResponse, ByVal authKey As String, ByVal authToken As String)
            MyBase.New(source, authKey, authToken)
        End Sub
    End Class
End Namespace
