''' <summary>
''' This agent as its peers see it: the version of the running agent.
''' </summary>
Public Class AgentIdentity
    Public ReadOnly Property Version As Version
        Get
            Return GetType(AgentIdentity).Assembly.GetName().Version
        End Get
    End Property
End Class

Public Enum QueryMode
    Standard
    Legacy
End Enum

''' <summary>
''' What polling a print queue came to. Failed is 0.
''' </summary>
Public Enum PollResult
    Failed = 0
    TimedOut = 1
    Completed = 2
End Enum

''' <summary>
''' Why a printer gave no reply.
''' </summary>
Public Class ProbeStatus
    Public ReadOnly Message As String

    Public Sub New(ByVal message As String)
        Me.Message = message
    End Sub
End Class

''' <summary>
''' The replies of one printer port: the port's address and the reply of each query.
''' </summary>
Public Class ScanResult
    Public Found As Boolean
    Public Address As String
    Public Replies As List(Of String)
End Class

''' <summary>
''' One request on an opened printer port: the bytes sent, the reply read so far (Offset bytes)
''' and, in Flags, how the reply is read.
''' </summary>
Public Class PrinterQuery
    Public Timeout As Integer
    Public Mode As QueryMode
    Public PrinterHandle As IntPtr
    Public PrinterName As String
    Public RequestBytes As Byte()
    Public ResponseBytes As Byte()
    Public Offset As Integer
    Public Flags As Integer
End Class
