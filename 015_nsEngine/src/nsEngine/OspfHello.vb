' Holds the fields of an OSPF Hello packet as public members that callers fill in directly.
' Through the IOspfPacket interface it exposes the header, the source and destination addresses
' and a fixed packet type, so generic packet handling can dispatch it. The constructor leaves
' every member unset, so Initialize must be called before Neighbors is used.
Option Strict Off
Option Explicit On

Imports log4net

Namespace nsEngine
<System.Runtime.InteropServices.ProgIdAttribute("OspfHello_NET.OspfHello")> Public Class OspfHello
    Implements IOspfPacket
    Public OspfHeader As OspfPacketHeader
    Public BackDesignatedRouter As IPv4Address
    Public DesignatedRouter As IPv4Address
    Public DeadInterval As Integer
    Public HelloInterval As Integer
    Public NetworkMask As IPv4Mask
    Public Neighbors As UnorderedList
    Public Priority As Integer
    Public SourceAddress As IIPAddress
    Public DestinationAddress As IIPAddress
    Public InterfaceID As Integer
    Public LinkLocal As String

    Private Sub Class_Initialize_Renamed()

    End Sub
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Creates the empty neighbor list; until this runs Neighbors is Nothing.
    ''' </summary>
    Public Sub Initialize()
        Neighbors = New UnorderedList
    End Sub

    Private ReadOnly Property IOspfPacket_IPDestinationAddress() As IIPAddress Implements IOspfPacket.IPDestinationAddress
        Get
            IOspfPacket_IPDestinationAddress = DestinationAddress
        End Get
    End Property

    Private ReadOnly Property IOspfPacket_IPSourceAddress() As IIPAddress Implements IOspfPacket.IPSourceAddress
        Get
            IOspfPacket_IPSourceAddress = SourceAddress
        End Get
    End Property

    Private Property IOspfPacket_OspfHeader() As OspfPacketHeader Implements IOspfPacket.OspfHeader
        Get
            IOspfPacket_OspfHeader = OspfHeader
        End Get
        Set(ByVal value As OspfPacketHeader)
            OspfHeader = value
        End Set
    End Property

    Private ReadOnly Property IOspfPacket_PacketType() As Integer Implements IOspfPacket.PacketType
        Get
            ' Type 1 is the Hello code in the OSPF packet header numbering.
            IOspfPacket_PacketType = 1
        End Get
    End Property

End Class
End Namespace
