' Models an NHRP resolution request as a network packet carrying its type, holding time, request
' ID and source and client addresses. Its IRequestInfo view supplies the source NBMA address that
' CacheEntry.Refresh copies into an entry. Its HoldInfo view reports the holding time and request
' ID and marks itself as a request rather than a reply. CreateBinder routes the packet to the
' address-resolution handler of the tunnel interface.
Imports nsEngine

Namespace NhrpProtocol

    Public Class ResolutionRequest : Inherits Forwarding.NetworkPacket : Implements IRequestInfo, HoldInfo

        Public Property RequestType() As NhrpPacketType
            Get
                Return Me._Type
            End Get
            Set(ByVal value As NhrpPacketType)
                Me._Type = value
            End Set
        End Property
        ''' <summary>
        ''' Holding time is an unsigned 16-bit value, so it ranges from 0 to 65535.
        ''' </summary>
        Public Property HoldingTime() As UInt16
            Get
                Return Me._HoldingTime
            End Get
            Set(ByVal value As UInt16)
                Me._HoldingTime = value
            End Set
        End Property
        ''' <summary>
        ''' The request ID is a 32-bit unsigned value, the same type as the UInteger keys in
        ''' CacheEntry's request list.
        ''' </summary>
        Public Property RequestId() As UInt32
            Get
                Return Me._RequestID
            End Get
            Set(ByVal value As UInt32)
                Me._RequestID = value
            End Set
        End Property
        Public Property SourceNbmaAddress() As IPv4Address
            Get
                Return Me._SourceNbmaAddress
            End Get
            Set(ByVal value As IPv4Address)
                Me._SourceNbmaAddress = value
            End Set
        End Property
        Public Property ClientNbmaAddress() As IPv4Address
            Get
                Return Me._ClientNbmaAddress
            End Get
            Set(ByVal value As IPv4Address)
                Me._ClientNbmaAddress = value
            End Set
        End Property
        Public Property ClientProtocolAddress() As IPv4Address
            Get
                Return Me._ClientProtocolAddress
            End Get
            Set(ByVal value As IPv4Address)
                Me._ClientProtocolAddress = value
            End Set
        End Property


        Private ReadOnly Property RequestSourceNbmaAddress() As IPv4Address Implements IRequestInfo.SourceNbmaAddress
            Get
                Return Me.SourceNbmaAddress
            End Get
        End Property
        ''' <summary>
        ''' The interface reports the packet's Source from the base class, not the
        ''' ClientProtocolAddress property, so setting that property doesn't change what
        ''' IRequestInfo callers see.
        ''' </summary>
        Private ReadOnly Property RequestClientProtocolAddress() As IPv4Address Implements IRequestInfo.ClientProtocolAddress
            Get
                Return Me.Source
            End Get
        End Property
        Private ReadOnly Property HoldInfoHoldingTime() As UInt16 Implements HoldInfo.HoldingTime
            Get
                Return Me.HoldingTime
            End Get
        End Property
        ''' <summary>
        ''' These answers are fixed: a resolution request is never a reply and is always a request.
        ''' </summary>
        Private ReadOnly Property HoldInfoIsReply() As Boolean Implements HoldInfo.IsReply
            Get
                Return False
            End Get
        End Property
        Private ReadOnly Property HoldInfoRequestId() As UInt32 Implements HoldInfo.RequestId
            Get
                Return Me.RequestId
            End Get
        End Property
        Private ReadOnly Property HoldInfoIsRequest() As Boolean Implements HoldInfo.IsRequest
            Get
                Return True
            End Get
        End Property

#Region " Protocol over IP"

        ''' <summary>
        ''' The router type argument isn't consulted; the handler depends only on the interface
        ''' type's tunnel.
        ''' </summary>
        Friend Overrides Function CreateBinder(ByVal type As nsEngine.[global].router_type, ByVal interfaceType As nsEngine.[global].int_type) As Api.IMessageHandler(Of Api.InterfaceBinderBase)
            Return interfaceType.Tunnel.AddressResolution
        End Function

#End Region

#Region " Private members "

        Dim _Type As NhrpPacketType
        Dim _HoldingTime As UInt16
        Dim _RequestID As UInt32
        Dim _SourceNbmaAddress As IPv4Address
        Dim _ClientNbmaAddress As IPv4Address
        Dim _ClientProtocolAddress As IPv4Address

#End Region

    End Class

End Namespace
