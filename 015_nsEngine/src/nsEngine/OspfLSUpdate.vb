' Carries an OSPF Link State Update packet whose LSAs are kept in a VB Collection, unlike the
' request packet's UnorderedList, so indexing into LsaList is 1-based. The IOspfPacket members
' read and write the public fields directly, and Initialize must be called before LsaList is used.
Option Strict Off
Option Explicit On


Imports log4net
Namespace nsEngine
<System.Runtime.InteropServices.ProgIdAttribute("OspfLSUpdate_NET.OspfLSUpdate")> Public Class OspfLSUpdate
    Implements IOspfPacket

    Public OspfHeader As OspfPacketHeader
    Public LsaList As Collection
    Public SourceAddress As IIPAddress
    Public DestinationAddress As IIPAddress

    Private Sub Class_Initialize_Renamed()

    End Sub
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    Public Sub Initialize()
        LsaList = New Collection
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
            ' Type 4 is the Link State Update code in OSPF packet numbering; receivers use it to
            ' choose how to handle the packet.
            IOspfPacket_PacketType = 4
        End Get
    End Property


End Class
End Namespace
