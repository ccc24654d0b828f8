' Defines a simulated traffic packet that carries addresses, size, packet count, class-of-service
' fields and an arrival time, with a Clone that copies it. Construction stamps PacketID with a
' millisecond Unix timestamp and clears the leave flag and header compression. The setters guard
' Size, Packets and both addresses, and Clone passes every value back through those setters.
Namespace nsEngine
    Friend Class SimPacket

#Region "Private Fields"
        Dim m_PacketID As Double
        Dim m_MatchTrafficType As String
        Dim m_TrafficType As String
        Dim m_Size As Double
        Dim m_Packets As Double
        Dim m_Destination As String
        Dim m_Source As String
        Dim m_KrangArrivalTime As Integer
        Dim m_PacketCanLeave As Boolean
        Dim m_PacketHeaderCompression As [global].eHeaderCompression

        'COS Changes
        Dim m_ProtocolField As String
        Dim m_DscpField As String
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Called only from New. It sets the defaults every packet starts with, including a
        ''' PacketID that depends on the moment of construction.
        ''' </summary>
        Private Sub Class_Initialize_Renamed()
            PacketID = UnixTimeStampMilliSecond()
            PacketCanLeave = False
            HeaderCompression = [global].eHeaderCompression.None
        End Sub
        Sub New()
            Class_Initialize_Renamed()
        End Sub
#End Region

#Region "IPacket Interface"
        Property PacketID() As Double
            Get
                PacketID = m_PacketID
            End Get
            Set(ByVal Value As Double)
                m_PacketID = Value
            End Set
        End Property
        Property MatchTrafficType() As String
            Get
                MatchTrafficType = m_MatchTrafficType
            End Get
            Set(ByVal value As String)
                m_MatchTrafficType = value
            End Set
        End Property
        Property TrafficType() As String
            Get
                TrafficType = m_TrafficType
            End Get
            Set(ByVal value As String)
                m_TrafficType = value
            End Set
        End Property
        Property Size() As Double
            Get
                Size = m_Size
            End Get
            Set(ByVal Value As Double)
                ' Negative sizes are ignored and the previous value is kept, so setting -5 after
                ' 100 leaves 100. A new packet starts at 0, and Packets follows the same rule.
                If (Value >= 0) Then
                    m_Size = Value
                End If
            End Set
        End Property
        Property Packets() As Double
            Get
                Packets = m_Packets
            End Get
            Set(ByVal Value As Double)
                If (Value >= 0) Then
                    m_Packets = Value
                End If
            End Set
        End Property
        Property Destination() As String
            Get
                Destination = m_Destination
            End Get
            Set(ByVal Value As String)
                ' An address that fails Is_Ip_Valid is stored as an empty string rather than
                ' rejected, so the previous address is overwritten either way. The source setter
                ' behaves the same way.
                If Is_Ip_Valid(Value) = True Then
                    m_Destination = Value
                Else
                    m_Destination = ""
                End If
            End Set
        End Property
        Property source() As String
            Get
                source = m_Source
            End Get
            Set(ByVal Value As String)
                If Is_Ip_Valid(Value) = True Then
                    m_Source = Value
                Else
                    m_Source = ""
                End If
            End Set
        End Property
        Property KrangArrivalTime() As Integer
            Get
                KrangArrivalTime = m_KrangArrivalTime
            End Get
            Set(ByVal Value As Integer)
                m_KrangArrivalTime = Value
            End Set
        End Property
        Property PacketCanLeave() As Boolean
            Get
                PacketCanLeave = m_PacketCanLeave
            End Get
            Set(ByVal Value As Boolean)
                m_PacketCanLeave = Value
            End Set
        End Property
        Property HeaderCompression() As [global].eHeaderCompression
            Get
                HeaderCompression = m_PacketHeaderCompression
            End Get
            Set(ByVal Value As [global].eHeaderCompression)
                m_PacketHeaderCompression = Value
            End Set
        End Property
        Property ProtocolField() As String
            Get
                ProtocolField = m_ProtocolField
            End Get
            Set(ByVal Value As String)
                m_ProtocolField = Value
            End Set
        End Property
        Property DscpField() As String
            Get
                DscpField = m_DscpField
            End Get
            Set(ByVal Value As String)
                m_DscpField = Value
            End Set
        End Property

#End Region

#Region "Clone"
        Function Clone() As SimPacket
            Dim cNewPacket As New SimPacket
            ' PacketID replaces the timestamp the new packet's constructor assigned, so a clone
            ' keeps the original's ID. Every other value passes through the same setters and their
            ' checks.
            cNewPacket.PacketID = Me.PacketID
            cNewPacket.Size = Me.Size
            cNewPacket.Packets = Me.Packets
            cNewPacket.Destination = Me.Destination
            cNewPacket.source = Me.source
            cNewPacket.MatchTrafficType = Me.MatchTrafficType
            cNewPacket.TrafficType = Me.TrafficType
            cNewPacket.KrangArrivalTime = Me.KrangArrivalTime
            cNewPacket.PacketCanLeave = Me.PacketCanLeave
            cNewPacket.HeaderCompression = Me.HeaderCompression
            'COS Changes
            cNewPacket.ProtocolField = Me.ProtocolField
            cNewPacket.DscpField = Me.DscpField
            Return cNewPacket
        End Function
#End Region

    End Class
End Namespace
