' Stand-in for the server's SOAP web services (activation, PFE_WS, semaphore): a small HTTP listener on 127.0.0.1 for the tests.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Stands in for the server's SOAP services on 127.0.0.1. A POST is answered with the result
''' Answer gives for the operation element of the request (the inner XML of its Result element),
''' a GET with a short page. Requests keeps each request's text.
''' </summary>
Public Class SoapStandIn
    Implements IDisposable

    Public ReadOnly Url As String
    Public ReadOnly Requests As New List(Of String)
    Private ReadOnly _listener As New HttpListener()
    Private ReadOnly _answer As Func(Of XElement, String)

    Public Sub New(ByVal answer As Func(Of XElement, String))
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Url = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/PFE_WS/"
        probe.Stop()
        _answer = answer
        _listener.Prefixes.Add(Url)
        _listener.Start()
        Dim worker As New Thread(AddressOf Serve) With {.IsBackground = True}
        worker.Start()
    End Sub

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
            Dim reply As String = "<html>PFE_WS</html>"
            If context.Request.HttpMethod = "POST" Then
                Dim body As String = New StreamReader(context.Request.InputStream).ReadToEnd()
                SyncLock Requests
                    Requests.Add(body)
                End SyncLock
                Dim operation As XElement = XDocument.Parse(body).Root.Elements().Last().Elements().First()
                Dim name As String = operation.Name.LocalName
                reply = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                        "<" & name & "Response xmlns=""" & operation.Name.NamespaceName & """><" & name & "Result>" & _answer(operation) &
                        "</" & name & "Result></" & name & "Response></soap:Body></soap:Envelope>"
                context.Response.ContentType = "text/xml; charset=utf-8"
            End If
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(reply)
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub

End Class
