' Delivers a packet from the patch panel into a router. The constructor fixes the router and
' interface name, and Forward passes the packet to that router's form.
Imports Api

Namespace Forwarding
    Friend Class PatchPanelForwarder2
        Implements IMessageHandler(Of InterfaceBinderBase)

        Private mRouter As nsEngine.[global].router_type
        Private mRouterInterface As String

        Public Sub New(ByVal router As nsEngine.[global].router_type, ByVal routerInterface As String)
            mRouter = router
            mRouterInterface = routerInterface
        End Sub

        Public Sub Forward(ByVal message As InterfaceBinderBase) Implements IMessageHandler(Of InterfaceBinderBase).Forward
            ' CType throws InvalidCastException for any InterfaceBinderBase subclass other than
            ' LegacyPacket.
            Dim legacy As LegacyPacket = CType(message, LegacyPacket)
            nsEngine.[global].frmrouter(mRouter.my_router_number).packet_from_patch_panel_to_router(legacy.Packet, mRouterInterface)
        End Sub
    End Class
End Namespace
