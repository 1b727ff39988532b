' Stand-in for the server's SOAP web services (activation, PFE_WS, semaphore): a small HTTP listener on 127.0.0.1, for the tests and for the stand-in program (Start.vb).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Stands in for the server's SOAP services on 127.0.0.1. A POST is answered with the result
''' Answer gives for the page and the operation element of the request (the inner XML of its
''' Result element), a GET with a short page. Requests keeps each request's text; Report, when
''' set, is told each request.
''' </summary>
Public Class SoapStandIn
    Implements IDisposable

    Public ReadOnly Url As String
    Public ReadOnly Requests As New List(Of String)
    Public Report As Action(Of String)
    Private ReadOnly _listener As New HttpListener()
    Private ReadOnly _answer As Func(Of String, XElement, String)

    ''' <summary>On a free port; answer is given the operation element.</summary>
    Public Sub New(ByVal answer As Func(Of XElement, String))
        Me.New(FreePort(), Function(page, operation) answer(operation))
    End Sub

    ''' <summary>On the given port; answer is given the page (Main.asmx, ...) and the operation element.</summary>
    Public Sub New(ByVal port As Integer, ByVal answer As Func(Of String, XElement, String))
        Url = "http://127.0.0.1:" & port & "/PFE_WS/"
        _answer = answer
        _listener.Prefixes.Add(Url)
        _listener.Start()
        Dim worker As New Thread(AddressOf Serve) With {.IsBackground = True}
        worker.Start()
    End Sub

    Private Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    ''' <summary>Text made safe to stand as an element's content.</summary>
    Public Shared Function Text(ByVal value As String) As String
        Return Global.System.Security.SecurityElement.Escape(value)
    End Function

    Private Sub Serve()
        While _listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch
                Return
            End Try
            Dim page As String = context.Request.Url.Segments.Last()
            Dim reply As String = "<html>PFE_WS</html>"
            Try
                If context.Request.HttpMethod = "POST" Then
                    Dim body As String = New StreamReader(context.Request.InputStream).ReadToEnd()
                    SyncLock Requests
                        Requests.Add(body)
                    End SyncLock
                    Dim operation As XElement = XDocument.Parse(body).Root.Elements().Last().Elements().First()
                    Dim name As String = operation.Name.LocalName
                    If Report IsNot Nothing Then Report("POST " & page & " " & name)
                    reply = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                            "<" & name & "Response xmlns=""" & operation.Name.NamespaceName & """><" & name & "Result>" & _answer(page, operation) &
                            "</" & name & "Result></" & name & "Response></soap:Body></soap:Envelope>"
                    context.Response.ContentType = "text/xml; charset=utf-8"
                ElseIf Report IsNot Nothing Then
                    Report(context.Request.HttpMethod & " " & page)
                End If
            Catch ex As Exception
                ' A request that can't be read or answered gets a server error, and the next one is served.
                If Report IsNot Nothing Then Report(context.Request.HttpMethod & " " & page & " not answered: " & ex.Message)
                context.Response.StatusCode = 500
                reply = ""
            End Try
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(reply)
            Try
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                context.Response.Close()
            Catch
            End Try
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub

End Class
