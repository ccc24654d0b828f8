' Holds one database-description packet: its OSPF header, source and destination addresses, a list
' of link-state descriptions, the interface MTU, the Init, More and Master/Slave bits and a
' sequence number. The IOspfPacket members give the header and addresses to code that handles
' packets generically. The two formatting functions supply the flag and sequence text for the DBD
' debug lines.
Option Strict Off
Option Explicit On
Namespace nsEngine
<System.Runtime.InteropServices.ProgId("OspfDBDescriptor_NET.OspfDBDescriptor")> Public Class OspfDBDescriptor
    Implements IOspfPacket

    Public OspfHeader As OspfPacketHeader
    Public SourceAddress As IIPAddress
    Public DestinationAddress As IIPAddress
    Public LinkStateDescriptions As UnorderedList
    Public InterfaceMtu As Integer
    Public InitBit As Boolean
    Public MoreBit As Boolean
    Public MSBit As Boolean
    Public SequenceNumber As Integer

    Private Sub Class_Initialize_Renamed()
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' The constructor leaves LinkStateDescriptions as Nothing, so Initialize must run before any
    ''' description is added to the list.
    ''' </summary>
    Public Sub Initialize()
        LinkStateDescriptions = New UnorderedList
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
        Set(ByVal Value As OspfPacketHeader)
            OspfHeader = Value
        End Set
    End Property

    Private ReadOnly Property IOspfPacket_PacketType() As Integer Implements IOspfPacket.PacketType
        Get
            ' Every instance reports packet type 2, whatever its fields hold.
            IOspfPacket_PacketType = 2
        End Get
    End Property

    ''' <summary>
    ''' Packs the bits as Init=4, More=2, MS=1 and returns the sum in decimal. For example, Init and
    ''' MS set gives "5", all three gives "7" and none gives "0".
    ''' </summary>
    Public Function FlagsToString() As String
        Dim SumOfBits As Integer
        If InitBit = True Then SumOfBits = 4
        If MoreBit = True Then SumOfBits = SumOfBits + 2
        If MSBit = True Then SumOfBits = SumOfBits + 1
        FlagsToString = CStr(SumOfBits)
    End Function

    Public Function SequenceNumberToString() As String
        ' Hex gives uppercase digits with no prefix, so callers add the "0x" themselves.
        SequenceNumberToString = Hex(SequenceNumber)
    End Function

End Class
End Namespace
