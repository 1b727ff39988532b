<System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1")>
Public Delegate Sub ScanEventHandler(ByVal sender As Object, ByVal e As ProcessCompletedEventArgs)
