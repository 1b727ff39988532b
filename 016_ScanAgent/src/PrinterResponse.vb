''' <summary>
''' One printer's reply in the older agents' format: a list of these, serialized as XML, holding
''' the agent's version, host and Windows ID and the printer's replies in request order.
''' </summary>
Public Class PrinterResponse
    Public AgentVersion As String
    Public HostSysInfo As String
    Public WinID As String
    Public PrinterKey As String
    Public PrinterHandle As String
    Public RequestObject As List(Of String)
End Class
