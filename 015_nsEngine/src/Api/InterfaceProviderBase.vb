' Abstract base whose subclasses create a protocol host for a router's interface.
Imports nsEngine.[Global]

Namespace Api
    Public MustInherit Class InterfaceProviderBase
        Friend MustOverride Function CreateProvider(ByVal router As router_type, ByVal [interface] As int_type) As IProtocolHost(Of InterfaceProviderBase)
    End Class
End Namespace
