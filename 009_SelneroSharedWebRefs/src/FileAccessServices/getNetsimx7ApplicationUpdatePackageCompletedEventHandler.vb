' Handler signature for completion of the asynchronous getNetsimx7ApplicationUpdatePackage
' request, receiving the sender and its typed arguments.
Option Strict On
Option Explicit On

Namespace FileAccessServices
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub getNetsimx7ApplicationUpdatePackageCompletedEventHandler(
    sender As Object,
    e As getNetsimx7ApplicationUpdatePackageCompletedEventArgs)
End Namespace
