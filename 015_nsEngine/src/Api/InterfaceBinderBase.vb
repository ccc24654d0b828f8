' Abstract base whose subclasses build a message handler for one router interface.
Imports nsEngine.[Global]

Namespace Api
    Public MustInherit Class InterfaceBinderBase
        Friend MustOverride Function CreateBinder(ByVal router As router_type, ByVal [interface] As int_type) As IMessageHandler(Of InterfaceBinderBase)
    End Class
End Namespace
