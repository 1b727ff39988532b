''' <summary>
''' Declares the event-handler delegates for the update service's asynchronous operations, each
''' taking the sender and a typed event-args object with that operation's outcome.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
Public Delegate Sub DiscoverCompletedEventHandler(ByVal sender As Object, ByVal e As StringResultCompletedEventArgs)

''' <summary>
''' A progress handler takes a different args type from the completed handler of the same operation,
''' so one can't be attached where the other is expected.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
Public Delegate Sub DiscoverProgressEventHandler(ByVal sender As Object, ByVal e As BooleanWebResultCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
Public Delegate Sub ResolveCompletedEventHandler(ByVal sender As Object, ByVal e As SemaphoreCommandsCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
Public Delegate Sub ResolveProgressEventHandler(ByVal sender As Object, ByVal e As StringValueCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
Public Delegate Sub ProbeCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateInformationCollectionCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
Public Delegate Sub ProbeProgressEventHandler(ByVal sender As Object, ByVal e As Dca4ToPulseWebResultCompletedEventArgs)

''' <summary>
''' Lookup is the only operation with three handlers: completed, progress and failed.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
Public Delegate Sub LookupCompletedEventHandler(ByVal sender As Object, ByVal e As TestResultCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
Public Delegate Sub LookupProgressEventHandler(ByVal sender As Object, ByVal e As BooleanValueCompletedEventArgs)

''' <summary>
''' The failed handler receives a StringCompletedEventArgs rather than either of the other Lookup
''' args types.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0")> _
Public Delegate Sub LookupFailedEventHandler(ByVal sender As Object, ByVal e As StringCompletedEventArgs)
