' Base response type for the semaphore web service calls, adding nothing to SecureResponse beyond
' constructors that forward to it.
Imports System.Xml.Serialization
Imports DalmeBex.Common.Communication.WebService

Namespace DalmeBex.Common.Communication.Semaphore.WebService
    ''' <summary>
    ''' XmlInclude registers both subclasses so XmlSerializer can handle them when they are declared
    ''' as SemaphoreResponse.
    ''' </summary>
    <Serializable()> _
    <XmlInclude(GetType(SemaphoreResponse_ReportCommandStatus))> _
    <XmlInclude(GetType(SemaphoreResponse_GetSemaphoreCommandsForExecution))> _
    Public Class SemaphoreResponse
        Inherits SecureResponse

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
