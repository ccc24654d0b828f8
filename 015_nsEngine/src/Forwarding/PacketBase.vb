' Base class for forwardable packets: each subclass supplies CreateBinder to build the handler
' that forwards it, and each packet carries IPv6 Source and Destination addresses.
Imports Api

Namespace Forwarding
    Public MustInherit Class PacketBase
        Inherits InterfaceBinderBase

        Friend MustOverride Overrides Function CreateBinder(ByVal router As nsEngine.[global].router_type, ByVal intf As nsEngine.[global].int_type) As IMessageHandler(Of InterfaceBinderBase)

        Public Property Source As nsEngine.IPv6Address

        Public Property Destination As nsEngine.IPv6Address
    End Class
End Namespace
