' Declares, for the agent management form, the delegate signatures its handlers take, a record
' type for scan data and the status codes an agent moves through; agents are keyed by an IP string
' throughout.
Imports DalmeBex.Common.Net
Imports DalmeBex.DCA
Imports DalmeBex.DCA.Common
Imports DalmeBex.DCA.ScanEngine.Local
Imports DalmeBex.DCA.ScanEngine.Local.LocalTransmission

Public Partial Class AgentManagementForm
    Inherits Form

#Region "Variables"

    Private Delegate Sub MessageHandler(ByVal IP As String, ByVal message As Object)
    Private Delegate Sub ColumnMessageHandler(ByVal column As Integer, ByVal IP As String, ByVal message As Object)
    Private Delegate Sub TitleChangeHandler(ByVal NewFormText As String)
    Private Delegate Sub StatusTextHandler(ByVal newText As String)
    Private Delegate Sub AgentLogHandler(ByVal IP As String, ByVal logs As AgentLogInformation)
    Private Delegate Sub AgentConfigHandler(ByVal IP As String, ByVal configs As AgentConfiguration)
    Private Delegate Sub CompletionHandler(ByVal success As Boolean)
    Private Delegate Sub RefreshHandler()
    Private Delegate Sub LocateInvoker(ByVal locateStructures As AgentScanner.AgentInfo)
    Private Delegate Sub ShutdownHandler()

    ''' <summary>
    ''' Because this is a value type, copying a ScanRecord copies only the Lines reference, so the
    ''' copies share one list.
    ''' </summary>
    Private Structure ScanRecord
        Public Lines As List(Of String)
        Public Address As String
        Public Description As String
        Public Priority As Integer
    End Structure

    ''' <summary>
    ''' Pending starts at 1, so Running through Cancelled are 2 to 5, and a default value of 0
    ''' matches no member.
    ''' </summary>
    Private Enum AgentStatus
        Pending = 1
        Running
        Completed
        Failed
        Cancelled
    End Enum
#End Region

End Class
