Imports System.Web.Services.Protocols

Namespace Global.DalmeBex.DCA.DCAActivation

    ''' <summary>
    ''' SOAP client of the activation service (DCAActivation.asmx): Process takes a serialized
    ''' request package and returns the response package. Callers set the URL.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="DCAActivationSoap", [Namespace]:="http://tempuri.org/")> _
    Public Class DCAActivation
        Inherits SoapHttpClientProtocol

        <SoapDocumentMethod("http://tempuri.org/Process", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/")> _
        Public Function Process(ByVal strRequest As String) As String
            Return CStr(Me.Invoke("Process", New Object() {strRequest})(0))
        End Function
    End Class

End Namespace
