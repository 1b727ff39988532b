' Client-side proxy helper for encrypted exchanges that reuses the base class's reflection-based
' call to the proxy but narrows which requests may go through. Requests typed as RequestBase reach
' the Process override, which lets only the void type pass. Requests typed as SecureRequest bind
' to the Process overload and are forwarded without that check. The base Void method calls Process
' with a RequestBase, so it lands on the override and is accepted.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports DalmeBex.Common.BaseObjects
Imports DalmeBex.Common.Communication
Imports DalmeBex.Common.Communication.Semaphore.WebService
Imports Utilities

Namespace DalmeBex.Common.Communication.WebService

    <Obsolete("Only used for DCA communication (because we're stuck with it). Please do not use this for anything new")>
    Public Class SecureWebServiceProxyHelper
        Inherits WebServiceProxiHelperBase


        '***************************************************************************************************
        '   Fields
        '***************************************************************************************************
        Protected _dbConnectionString As String = String.Empty


        '***************************************************************************************************
        '   Methods
        '***************************************************************************************************
        Protected Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal proxi As SoapHttpClientProtocol, ByVal url As String, ByVal timeoutIn As Integer, ByVal proxySettingsIn As ProxyHelper.ProxySettings)
            MyBase.New(proxi, url, timeoutIn, proxySettingsIn)
        End Sub
        Public Sub New(ByVal proxi As SoapHttpClientProtocol, ByVal url As String, ByVal strConnectionStringIn As String, ByVal timeoutIn As Integer, ByVal proxySettingsIn As ProxyHelper.ProxySettings)
            ' The base constructor configures the proxy first. A null or empty connection string
            ' then throws ArgumentNullException, even though the proxy has already been set up.
            MyBase.New(proxi, url, timeoutIn, proxySettingsIn)

            '   Only set value if provided.
            If Not String.IsNullOrEmpty(strConnectionStringIn) Then
                _dbConnectionString = strConnectionStringIn
            Else
                Throw New ArgumentNullException("strConnectionStringIn")
            End If
        End Sub

        Protected Overrides Function Process(ByVal request As RequestBase) As String
            Dim responseString As String = String.Empty

            ' Compares the constant with the string form of the request's type ID. Any other type
            ' is rejected here before anything is sent.
            If WebServiceHelperBase.requestTypeID_Void = request.RequestTypeID.ToString Then
                responseString = MyBase.Process(request)
            Else
                Throw New PackageException("Unsecured requests with Request Type other than Void are not supported by SecureWebServiceProxyHelper. ")
            End If

            Return responseString
        End Function
        Protected Overridable Overloads Function Process(ByVal request As SecureRequest) As String
            ' This overload is chosen at compile time when the argument is typed SecureRequest. It
            ' skips the void-only check and calls the base Process directly.
            Dim responseString As String = MyBase.Process(request)

            Return responseString
        End Function
    End Class
End Namespace
