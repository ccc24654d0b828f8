' Handler signature for completion of the asynchronous cleanup-package call, receiving the sender
' and CleanupPackageCompletedEventArgs.
Option Explicit On
Option Strict On

Namespace ExSimFileAccessServices
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")> _
    Public Delegate Sub CleanupPackageCompletedEventHandler( _
	ByVal sender As Object, _
	ByVal e As CleanupPackageCompletedEventArgs)
End Namespace
