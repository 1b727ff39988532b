Imports DalmeBex.DCA.Configuration

''' <summary>
''' The program's connectivity check of the server (CheckWebServiceConnectivity), run once when
''' made, under the names the console reads.
''' </summary>
Public Class ConnectionTester
    Inherits CheckWebServiceConnectivity

    Private ReadOnly _connected As Boolean

    Public Sub New(ByVal webServiceUrl As String, ByVal timeout As Integer, ByVal proxySettings As Utilities.ProxyHelper.ProxySettings)
        MyBase.New(webServiceUrl, timeout, proxySettings)
        Me.WebServiceURL = If(webServiceUrl, "").Trim()
        _connected = CheckServer()
        message = If(_connected, Localizer.GetTranslator().Translate("Connected to {0}", DCAActivationProxy),
                                 Localizer.GetTranslator().Translate("Could not connect to {0}", DCAActivationProxy))
    End Sub

    Public ReadOnly Property WebServiceURL As String
    Public ReadOnly Property message As String

    Public ReadOnly Property canEstablishConnection As Boolean
        Get
            Return _connected
        End Get
    End Property

    Public ReadOnly Property bSuccess As Boolean
        Get
            Return _connected
        End Get
    End Property

    ''' <summary>The address of the activation service beside the web service.</summary>
    Public ReadOnly Property DCAActivationProxy As String
        Get
            Return ActivationServerList
        End Get
    End Property

    ''' <summary>The server's folder (the web service URL without its page), where updates are published.</summary>
    Public ReadOnly Property AcceptLanguage As String
        Get
            Return WebServiceURL.Substring(0, WebServiceURL.LastIndexOf("/"c) + 1)
        End Get
    End Property

End Class
