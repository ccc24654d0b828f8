' Models routable packets that carry an IPv4 source, destination and time-to-live. Each packet
' kind supplies, through CreateBinder, a message handler for a given router and interface. For
' router packets that handler is a PatchPanelForwarder, which stores the router and the
' interface's display name. Its Forward call hands the packet's payload to that router's form as
' arriving from the patch panel.
Option Explicit On
Option Strict On

Imports Api
Imports nsEngine

Namespace Forwarding
    Public MustInherit Class NetworkPacket
        Inherits InterfaceBinderBase

        'Specific for ip packets
        Property Source As IPv4Address
        Property Destination As IPv4Address
        Property TimeToLive As Integer

        ''' <summary>
        ''' Each concrete packet kind decides which handler receives it, and the caller supplies the
        ''' router and interface to bind to.
        ''' </summary>
        Friend MustOverride Overrides Function CreateBinder(ByVal router As [global].router_type, ByVal routerInterface As [global].int_type) As IMessageHandler(Of InterfaceBinderBase)

    End Class

    Public Class DataPacket
        Inherits NetworkPacket
        Property Data As InterfaceProviderBase
        Friend Overrides Function CreateBinder(ByVal router As [global].router_type, ByVal routerInterface As [global].int_type) As IMessageHandler(Of InterfaceBinderBase)
            Dim binder As IMessageHandler(Of InterfaceBinderBase)
            Return binder
        End Function

    End Class

    Friend Class PatchPanelForwarder
        Implements IMessageHandler(Of InterfaceBinderBase)

        Private _router As [global].router_type
        Private _routerInterface As String

        Public Sub New(ByVal router As [global].router_type, ByVal routerInterface As String)
            _router = router
            _routerInterface = routerInterface
        End Sub

        ''' <summary>
        ''' DirectCast throws InvalidCastException if the message is not a RouterPacket; the router
        ''' form is picked by the router's own number, and the stored interface name tells it where
        ''' the payload came in.
        ''' </summary>
        Public Sub Forward(ByVal message As InterfaceBinderBase) Implements IMessageHandler(Of InterfaceBinderBase).Forward
            Dim packet As RouterPacket = DirectCast(message, RouterPacket)
            [global].frmrouter(CInt(_router.my_router_number)).packet_from_patch_panel_to_router(packet.Payload, _routerInterface)
        End Sub

    End Class

    Friend Class RouterPacket
        Inherits NetworkPacket
        Property Payload As [global].packet_type
        Friend Overrides Function CreateBinder(ByVal router As [global].router_type, ByVal routerInterface As [global].int_type) As IMessageHandler(Of InterfaceBinderBase)
            Return New PatchPanelForwarder(router, routerInterface.interface_name_pretty)
        End Function

    End Class
End Namespace
