Imports System.Configuration

''' <summary>
''' Where the local print agents listen: the port the scanner sends to and the agent service
''' answers on, read from the LocalAgentPort application setting (5656 when it is not set).
''' </summary>
Public Class AgentConfig

    Public Shared Property Port As Integer = CInt(If(ConfigurationManager.AppSettings("LocalAgentPort"), "5656"))

End Class
