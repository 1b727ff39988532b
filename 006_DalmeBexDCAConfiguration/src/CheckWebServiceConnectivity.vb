Imports System.Net
Imports Utilities

''' <summary>
''' Checks that the activation service beside the configured web service (DCAActivation.asmx in
''' the folder of WebServiceURL) answers over HTTP, through the configured proxy.
''' </summary>
Public Class CheckWebServiceConnectivity

    Private ReadOnly _timeout As Integer
    Private ReadOnly _proxySettings As ProxyHelper.ProxySettings

    Public ReadOnly Property ActivationServerList As String

    Public Sub New(ByVal webServiceUrl As String, ByVal timeout As Integer, ByVal proxySettings As ProxyHelper.ProxySettings)
        _timeout = timeout
        _proxySettings = proxySettings
        Dim url As String = If(webServiceUrl, "").Trim
        ActivationServerList = url.Substring(0, url.LastIndexOf("/"c) + 1) & "DCAActivation.asmx"
    End Sub

    ''' <summary>True when the activation service answers at all (any HTTP status).</summary>
    Public Function CheckServer() As Boolean
        Try
            Dim request As WebRequest = WebRequest.Create(ActivationServerList)
            request.Timeout = _timeout
            request.Proxy = ProxyHelper.GetWebProxy(ActivationServerList, _proxySettings)
            request.GetResponse().Close()
            Return True
        Catch ex As WebException
            Return ex.Response IsNot Nothing
        Catch
            Return False
        End Try
    End Function

End Class
