' Carries an OSPF Link State Request packet: a header, source and destination addresses and a list
' of requested LSAs, with the IOspfPacket members mapping straight onto the public fields.
' Initialize must run after construction to create LsaList, which is otherwise Nothing.
Option Strict Off
Option Explicit On


Imports log4net
Namespace nsEngine
<System.Runtime.InteropServices.ProgIdAttribute("OspfLSRequest_NET.OspfLSRequest")> Public Class OspfLSRequest
    Implements IOspfPacket
    Public OspfHeader As OspfPacketHeader
    Public LsaList As UnorderedList

    Public SourceAddress As IIPAddress
    Public DestinationAddress As IIPAddress
    Private Sub Class_Initialize_Renamed()

    End Sub
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    Public Sub Initialize()
        LsaList = New UnorderedList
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
            ' Type 3 is the Link State Request code in OSPF packet numbering, which lets receivers
            ' tell this packet apart from Hello and Update objects.
            IOspfPacket_PacketType = 3
        End Get
    End Property

End Class
End Namespace
