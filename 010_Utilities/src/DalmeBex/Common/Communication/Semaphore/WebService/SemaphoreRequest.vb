' Base request type for the semaphore web service calls, adding nothing to SecureRequest beyond
' constructors that forward to it.
Imports DalmeBex.Common.Communication.WebService
Imports System.Xml.Serialization

Namespace DalmeBex.Common.Communication.Semaphore.WebService
    ''' <summary>
    ''' XmlInclude registers both subclasses so XmlSerializer can handle them when they are declared
    ''' as SemaphoreRequest.
    ''' </summary>
    <Serializable()> _
    <XmlInclude(GetType(SemaphoreRequest_GetSemaphoreCommandsForExecution))> _
    <XmlInclude(GetType(SemaphoreRequest_ReportCommandStatus))> _
    Public Class SemaphoreRequest
        Inherits SecureRequest

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal authKey As String, ByVal authToken As String)
            MyBase.New(authKey, authToken)
        End Sub

        ''' <summary>
        ''' Forwards the source request and credentials unchanged to the SecureRequest constructor.
        ''' </summary>
        Public Sub New(ByVal source As SecureRequest, ByVal authKey As String, ByVal authToken As String)
            MyBase.New(source, authKey, authToken)
        End Sub
    End Class
End Namespace
