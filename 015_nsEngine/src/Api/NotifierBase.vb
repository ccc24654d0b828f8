' Declares the Enqueue and Flush contract; subclasses call RaiseChanged to fire Changed with
' themselves as sender and plain EventArgs.
Namespace Api
Partial Public MustInherit Class NotifierBase
    Public Event Changed As EventHandler(Of EventArgs)
    Protected Sub RaiseChanged()
        RaiseEvent Changed(Me, New EventArgs())
    End Sub
    Public MustOverride Sub Enqueue(ByVal reg As InterfaceBinderBase)
    Public MustOverride Sub Flush(ByVal target As List(Of InterfaceBinderBase))
End Class
End Namespace
