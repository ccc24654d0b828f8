Namespace Api
Partial Public MustInherit Class NotifierBase
    ''' <summary>
    ''' The name a tunnel's peer handlers use to hand an unwrapped packet to the tunnel's input.
    ''' </summary>
    Public Sub __n4e7522aeff82775b2e7dc3b0(ByVal reg As InterfaceBinderBase)
        Enqueue(reg)
    End Sub
End Class
End Namespace
