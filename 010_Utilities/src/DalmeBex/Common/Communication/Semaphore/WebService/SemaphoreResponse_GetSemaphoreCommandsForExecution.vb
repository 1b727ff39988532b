' Response that carries a list of SemaphoreCommandData, stored through the inherited serialization
' helper under the key SemaphoreCommands.
Imports System.Xml.Serialization
Imports DalmeBex.Common.Communication.WebService

Namespace DalmeBex.Common.Communication.Semaphore.WebService
    <Serializable()> _
    Public Class SemaphoreResponse_GetSemaphoreCommandsForExecution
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

#Region " _setDefaultPropertyValuesPackaged "
        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            MyBase._setDefaultPropertyValuesPackaged()
            ' Starts with an empty list, so after default setup a reader gets an empty list rather
            ' than Nothing.
            SemaphoreCommands = New List(Of SemaphoreCommandData)
        End Sub
#End Region

#Region " SemaphoreCommands "
        <XmlIgnore()> _
        Public Property [SemaphoreCommands]() As List(Of SemaphoreCommandData)
            Get
                ' TryCast returns Nothing instead of throwing when the stored value is not a List
                ' of SemaphoreCommandData.
                Return TryCast(_serializationHelper.GenericProperty("SemaphoreCommands", GetType(List(Of SemaphoreCommandData))), List(Of SemaphoreCommandData))
            End Get
            Set(ByVal value As List(Of SemaphoreCommandData))
                ' Stores the given list as is; assigning Nothing leaves later reads returning
                ' Nothing.
                _serializationHelper.GenericProperty("SemaphoreCommands", GetType(List(Of SemaphoreCommandData))) = value
            End Set
        End Property
#End Region

    End Class
End Namespace
