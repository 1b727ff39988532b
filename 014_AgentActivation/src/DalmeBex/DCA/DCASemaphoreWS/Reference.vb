Imports System.Web.Services.Protocols

Namespace Global.DalmeBex.DCA.DCASemaphoreWS

    ''' <summary>
    ''' SOAP client of the remote command service (DCASemaphore.asmx): Process takes a serialized
    ''' request package and returns the response package. Callers set the URL.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="DCASemaphoreSoap", [Namespace]:="http://tempuri.org/")> _
    Public Class DCASemaphore
        Inherits SoapHttpClientProtocol

        <SoapDocumentMethod("http://tempuri.org/Process", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/")> _
        Public Function Process(ByVal strRequest As String) As String
            Return CStr(Me.Invoke("Process", New Object() {strRequest})(0))
        End Function
    End Class

End Namespace
