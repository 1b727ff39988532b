Namespace DCAActivation

    ''' <summary>SOAP client of the activation service (DCAActivation.asmx); its URL is set by the caller.</summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="DCAActivationSoap", [Namespace]:="http://tempuri.org/")> _
    Public Class DCAActivation
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Process", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Process(ByVal strRequest As String) As String
            Return CStr(Me.Invoke("Process", New Object() {strRequest})(0))
        End Function
    End Class

End Namespace
