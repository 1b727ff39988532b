''' <summary>The values a walk returned, in the order the agent gave them.</summary>
Public Class MibResults
    Inherits List(Of MibResult)
End Class
