Imports DalmeBex.DCA
Imports Utilities

''' <summary>
''' The server's Main.asmx client set up for one address, with its proxy and timeout. Discover
''' (from SoapHttpClientProtocol) reads the address as a discovery document, so it throws when
''' nothing answers there.
''' </summary>
Public Class UpdateService
    Inherits PFE_WS.PFE_WS

    Public Sub New(ByVal url As String, ByVal proxy As ProxyHelper.ProxySettings, Optional ByVal timeout As Integer = 100000)
        Me.Url = url
        Me.Timeout = timeout
        Me.Proxy = ProxyHelper.GetWebProxy(url, proxy)
    End Sub

    Public Sub New(ByVal settings As DCASettings)
        Me.New(settings.WebServiceURL, settings.ProxySettings(), settings.WebServiceTimeout)
    End Sub

End Class
