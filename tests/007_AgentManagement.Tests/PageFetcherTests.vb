Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports AgentManagement

''' <summary>The page fetch that tells a server failure apart from no internet access.</summary>
Public Class PageFetcherTests

    ''' <summary>
    ''' A page whose blank line ends the reading before its end: each fetch gives its connection
    ''' back, so more fetches than the per-host limit allows at once all succeed.
    ''' </summary>
    <Fact>
    Public Sub RepeatedFetchesOfAHostAllSucceed()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim url As String = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        Dim listener As New HttpListener()
        listener.Prefixes.Add(url)
        listener.Start()
        Dim server As New Thread(Sub()
                                     Try
                                         While listener.IsListening
                                             Dim context As HttpListenerContext = listener.GetContext()
                                             Dim page As Byte() = Encoding.ASCII.GetBytes("<html>" & vbCrLf & vbCrLf & New String("x"c, 100000) & "</html>")
                                             context.Response.OutputStream.Write(page, 0, page.Length)
                                             context.Response.Close()
                                         End While
                                     Catch
                                     End Try
                                 End Sub) With {.IsBackground = True}
        server.Start()
        Try
            Dim codes As New List(Of Short)
            Dim fetches As New Thread(Sub()
                                          For attempt As Integer = 1 To 4
                                              codes.Add(PageFetcher.FetchPage(url, Nothing).Code)
                                          Next
                                      End Sub) With {.IsBackground = True}
            fetches.Start()
            Assert.True(fetches.Join(TimeSpan.FromSeconds(30)), "a fetch stalled")
            Assert.Equal({0S, 0S, 0S, 0S}, codes)
        Finally
            listener.Close()
        End Try
    End Sub

End Class
