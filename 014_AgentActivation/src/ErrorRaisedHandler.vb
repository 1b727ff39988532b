''' <summary>
''' Signature for event handlers that receive the sender and an ErrorEventArgs.
''' </summary>
<System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1")>
Public Delegate Sub ErrorRaisedHandler(ByVal sender As Object, ByVal e As ErrorEventArgs)
