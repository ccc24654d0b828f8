' Wraps one interface record to expose its name, IPv4 address, mask and availability. It also
' turns data packets into IP packet records that it delivers through the PacketReceived event.
' NotifyPacket wraps the incoming DataPacket in a new packet_type and raises the event, and a
' packet is lost if no handler is attached. The address, mask and state properties read the stored
' record on every call.
Imports nsEngine
Imports nsEngine.[Global]
Imports Forwarding
Imports RouteHandling

Namespace Api
    Friend Class MultilinkEventSource
        Implements IInterfaceHandle, IInterfaceResult

        Private mInterface As int_type

        Public Event PacketReceived As PacketHandler

        Public Sub New(ByRef [interface] As int_type)
            mInterface = [interface]
        End Sub

        Public ReadOnly Property InterfaceName As String Implements IInterfaceHandle.InterfaceName
            Get
                Return mInterface.interface_name_pretty
            End Get
        End Property

        Public Sub NotifyPacket(ByVal packet As DataPacket) Implements IInterfaceHandle.NotifyPacket, InterfaceHandle(Of DataPacket).ForwardOutbound
            Dim ipPacket As packet_type
            ' Packets without a source are ignored, and no event is raised for them.
            If packet.Source IsNot Nothing Then
                ipPacket.Initialize()
                ipPacket.ttl = 15
                ipPacket.layer3_protocol = "IP"
                ' Layer4Operation packets are labelled SLA-ECHO-REQUEST, and every other packet
                ' type is labelled GRE.
                If TypeOf packet Is Layer4Operation Then
                    ipPacket.layer4_protocol = "SLA-ECHO-REQUEST"
                Else
                    ipPacket.layer4_protocol = "GRE"
                End If
                ipPacket.ip_dest_address = packet.Destination.ToString()
                ipPacket.ip_source_address = packet.Source.ToString()
                ipPacket.protocolPacket = packet
                RaiseEvent PacketReceived(ipPacket)
            End If
        End Sub

        Public ReadOnly Property InterfaceIPv4Address As IPv4Address Implements IInterfaceResult.InterfaceIPv4Address
            Get
                ' Returns Nothing instead of throwing when the stored address text fails
                ' validation, so callers must check for Nothing.
                If IPv4Address.IsValidAddress(mInterface.ip_Address) Then
                    Return New IPv4Address(mInterface.ip_Address)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property InterfaceIPv4Mask As IPv4Mask Implements IInterfaceResult.InterfaceIPv4Mask
            Get
                If IPv4Mask.IsValidMask(mInterface.ip_address_slash) Then
                    Return New IPv4Mask(mInterface.ip_address_slash)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property InterfaceState As AvailabilityState Implements IInterfaceResult.InterfaceState
            Get
                ' The state comparison ignores case ("UP" and "up" both match). An interface with
                ' no IP address counts as Unavailable even when its protocol is up.
                If LCase(mInterface.protocol_state) = "up" AndAlso Not String.IsNullOrEmpty(mInterface.ip_Address) Then
                    Return AvailabilityState.Available
                Else
                    Return AvailabilityState.Unavailable
                End If
            End Get
        End Property

        Public Delegate Sub PacketHandler(ByVal packet As packet_type)
    End Class
End Namespace
