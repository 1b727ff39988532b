' Client proxy for a remote SOAP "Process" operation that sends one request string and gets one
' string back, either by blocking or asynchronously. The constructor reads the endpoint from
' application settings. For a local endpoint it turns on default credentials and remembers that
' this was automatic. The shadowed Url and UseDefaultCredentials properties use that memory so the
' automatic setting is dropped when the proxy moves to a non-local endpoint. The asynchronous path
' goes ProcessAsync, then InvokeAsync, then OnProcessOperationCompleted, which wraps the outcome
' in ProcessCompletedEventArgs and raises ProcessCompleted.
Option Strict On
Option Explicit On


Imports AgentManagement
Namespace Global.DalmeBex.DCA.GUI.DCAActivation_WS
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DCAActivationSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class DCAActivation
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' The completion callback is created on the first asynchronous call and reused by every
        ''' later one.
        ''' </summary>
        Private ProcessOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials are the ones the constructor turned on for a local
        ''' endpoint. Any assignment through UseDefaultCredentials makes it true.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            Me.Url = Global.AgentManagement.My.MySettings.Default.DalmeBex_DCA_GUI_DCAActivation_WS_DCAActivation
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' This undoes only the automatic credentials. It applies when the current URL is
                ' local, nobody set credentials explicitly, and the new URL is not local. Moving
                ' from localhost:8080 to a remote host therefore turns default credentials off.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Marks the setting as explicit, so later Url changes leave it alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event ProcessCompleted As AgentManagement.ScanEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Process", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Process(ByVal strRequest As String) As String
            ' Invoke returns the response parts in order, and the operation's string return value
            ' is the first element.
            Dim results() As Object = Me.Invoke("Process", New Object() {strRequest})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ProcessAsync(ByVal strRequest As String)
            Me.ProcessAsync(strRequest, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ProcessAsync(ByVal strRequest As String, ByVal userState As Object)
            If (Me.ProcessOperationCompleted Is Nothing) Then
                Me.ProcessOperationCompleted = AddressOf Me.OnProcessOperationCompleted
            End If
            Me.InvokeAsync("Process", New Object() {strRequest}, Me.ProcessOperationCompleted, userState)
        End Sub
        
        Private Sub OnProcessOperationCompleted(ByVal arg As Object)
            ' The arguments object is built only when a handler is attached. With no subscribers,
            ' the completion is silently dropped.
            If (Not (Me.ProcessCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ProcessCompleted(Me, New AgentManagement.ProcessCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws on a relative or malformed string, so Url must be an
            ' absolute address.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
End Namespace


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class ProcessCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    ''' <summary>
    ''' Error, cancellation and user state go to the base class, which Result relies on.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As String
        Get
            ' Rethrows the call's error, or signals cancellation, before any result is read. A
            ' failed call therefore cannot yield a value.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class
