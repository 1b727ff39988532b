''' <summary>
''' Signature for event handlers that receive the sender and a
''' SemaphoreCommandsListCompletedEventArgs.
''' </summary>
<System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.7.2556.0")>
Public Delegate Sub RemoveRequestedHandler(ByVal sender As Object, ByVal e As SemaphoreCommandsListCompletedEventArgs)
