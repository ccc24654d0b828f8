Namespace nsEngine
    ''' <summary>
    ''' An OSPF packet (hello, database description, request, update) with its IP addresses.
    ''' </summary>
    Public Interface IOspfPacket
        ReadOnly Property IPDestinationAddress() As IIPAddress
        ReadOnly Property IPSourceAddress() As IIPAddress
        Property OspfHeader() As OspfPacketHeader
        ReadOnly Property PacketType() As Integer
    End Interface
End Namespace
