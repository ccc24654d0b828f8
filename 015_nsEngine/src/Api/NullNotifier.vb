' Notifier whose Enqueue discards binders and whose Flush leaves the target list untouched; it
' never raises Changed.
Namespace Api
Public Class NullNotifier
    Inherits NotifierBase
    Public Overrides Sub Flush(ByVal target As List(Of InterfaceBinderBase))
    End Sub
    Public Overrides Sub Enqueue(ByVal reg As InterfaceBinderBase)
    End Sub
End Class
End Namespace
