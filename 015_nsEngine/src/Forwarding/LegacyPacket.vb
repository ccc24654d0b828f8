' Wraps a router engine packet_type so it can travel as a PacketBase. CreateBinder pairs the
' router with the interface's pretty name in a PatchPanelForwarder2, whose Forward later unwraps
' Packet.
Imports Api

Namespace Forwarding
    Friend Class LegacyPacket
        Inherits PacketBase

        Private _Legacy As nsEngine.[global].packet_type

        Public Property Packet() As nsEngine.[global].packet_type
            Get
                Return _Legacy
            End Get
            Set(ByVal value As nsEngine.[global].packet_type)
                _Legacy = value
            End Set
        End Property

        Friend Overrides Function CreateBinder(ByVal router As nsEngine.[global].router_type, ByVal intf As nsEngine.[global].int_type) As IMessageHandler(Of InterfaceBinderBase)
            Return New PatchPanelForwarder2(router, intf.interface_name_pretty)
        End Function
    End Class
End Namespace
