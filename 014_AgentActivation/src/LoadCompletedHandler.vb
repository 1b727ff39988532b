''' <summary>
''' Signature for event handlers that receive the sender and a BooleanCompletedEventArgs result.
''' </summary>
<System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.7.2556.0")>
Public Delegate Sub LoadCompletedHandler(ByVal sender As Object, ByVal e As BooleanCompletedEventArgs)
