''' <summary>
''' Signature for event handlers that receive the sender and a ChangeEventArgs.
''' </summary>
<System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1")>
Public Delegate Sub ChangeNotifiedHandler(ByVal sender As Object, ByVal e As ChangeEventArgs)
