Namespace Api
Partial Public MustInherit Class NotifierBase
    ''' <summary>
    ''' Hands a packet that a tunnel's peer handler has unwrapped to the tunnel's input.
    ''' </summary>
    Public Sub EnqueueUnwrapped(ByVal reg As InterfaceBinderBase)
        Enqueue(reg)
    End Sub
End Class
End Namespace
