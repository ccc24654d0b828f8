' Packet type that carries an InterfaceProviderBase payload in Data; its CreateBinder returns
' Nothing, so it supplies no forwarding handler.
Imports Api

Namespace Forwarding
    Public Class DataPacket2
        Inherits PacketBase

        Public Property Data As InterfaceProviderBase

        Friend Overrides Function CreateBinder(ByVal router As nsEngine.[global].router_type, ByVal intf As nsEngine.[global].int_type) As IMessageHandler(Of InterfaceBinderBase)
            Return Nothing
        End Function
    End Class
End Namespace
