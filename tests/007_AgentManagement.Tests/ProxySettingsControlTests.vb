Imports System.Reflection
Imports AgentManagement

''' <summary>The proxy settings on the Communication tab and in the proxy window.</summary>
Public Class ProxySettingsControlTests

    ''' <summary>
    ''' A digit typed into the port box is judged by the port it makes: one replacing the whole
    ''' selected port, or typed at the start, passes while the port stays at most 65535.
    ''' </summary>
    <Fact>
    Public Sub PortBoxJudgesTheDigitWhereItGoes()
        Using proxy As New ProxySettingsControl()
            Dim port As TextBox = CType(proxy.Controls.Find("txtCommunicationPort", True)(0), TextBox)
            Dim typed = Function(text As String, start As Integer, length As Integer, digit As Char) As Boolean
                            port.Text = text
                            port.Select(start, length)
                            Dim e As New KeyPressEventArgs(digit)
                            GetType(TextBox).GetMethod("OnKeyPress", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(port, {e})
                            Return Not e.Handled
                        End Function
            Assert.True(typed("8080", 0, 4, "9"c))
            Assert.True(typed("8080", 0, 0, "1"c))
            Assert.True(typed("6553", 4, 0, "5"c))
            Assert.False(typed("6553", 4, 0, "6"c))
            Assert.False(typed("8080", 0, 0, "9"c))
        End Using
    End Sub

End Class
