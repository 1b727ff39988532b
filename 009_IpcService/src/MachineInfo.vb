''' <summary>This computer's name.</summary>
Public Class MachineInfo
    Public ReadOnly Property Name As String = Environment.MachineName
End Class

''' <summary>The account the program runs as.</summary>
Public Class UserInfo
    Public ReadOnly Property Name As String = Environment.UserName
End Class
