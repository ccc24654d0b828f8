' Handler signature for completion of the asynchronous logException2 call, receiving sender and
' typed arguments.
Option Explicit On
Option Strict On

Namespace LoggingServices
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0")> _
	Public Delegate Sub logException2CompletedEventHandler(ByVal sender As Object, ByVal e As logException2CompletedEventArgs)
End Namespace
