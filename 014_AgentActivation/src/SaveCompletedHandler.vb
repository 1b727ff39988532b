''' <summary>
''' Signature for event handlers that receive the sender and a BooleanFlagCompletedEventArgs result.
''' </summary>
<System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.7.2556.0")>
Public Delegate Sub SaveCompletedHandler(ByVal sender As Object, ByVal e As BooleanFlagCompletedEventArgs)
