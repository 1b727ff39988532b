Imports SnmpSharpNet

Partial Public Class SnmpAgentClient

    ''' <summary>
    ''' Sends one request through the session's target (made by CreateAgentParameters) and returns
    ''' the agent's response. state is the response's error status as MapErrorToState reads it, and
    ''' requestFlag is set when the agent answered with an error. With no response the target
    ''' throws, and the caller's handler takes it.
    ''' </summary>
    Private Function SendRequest(ByVal requestPdu As Pdu, ByVal parameters As IAgentParameters, ByRef requestFlag As Boolean, ByRef state As MibStatus.ValueState) As SnmpPacket
        Dim response As SnmpPacket = Me.target.Request(requestPdu, parameters)
        state = MapErrorToState(response.Pdu.ErrorStatus)
        requestFlag = response.Pdu.ErrorStatus <> 0
        Return response
    End Function

End Class
