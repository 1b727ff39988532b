' Request for fetching commands to execute; it carries no fields beyond the inherited credentials,
' and its default setup only runs the base defaults.
Imports System.Xml.Serialization
Imports DalmeBex.Common.Communication.WebService

Namespace DalmeBex.Common.Communication.Semaphore.WebService
    <Serializable()> _
    Public Class SemaphoreRequest_GetSemaphoreCommandsForExecution
        Inherits SemaphoreRequest

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal authKey As String, ByVal authToken As String)
            MyBase.New(authKey, authToken)
        End Sub

        Public Sub New(ByVal source As SecureRequest, ByVal authKey As String, ByVal authToken As String)
            MyBase.New(source, authKey, authToken)
        End Sub

#Region " _setDefaultPropertyValuesPackaged "
        ''' <summary>
        ''' Only calls the base defaults; this is the place to initialise any fields the request
        ''' later gains.
        ''' </summary>
        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            MyBase._setDefaultPropertyValuesPackaged()
        End Sub
#End Region
    End Class
End Namespace
