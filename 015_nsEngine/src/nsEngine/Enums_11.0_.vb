' InterfaceTraffic keeps one TrafficStats entry per traffic type name in a list, found by a linear
' name search. Batches of received or dropped packets are added to the entry whose name matches
' each packet's TrafficType. Packets whose type has no entry are folded into a "class-default"
' entry, which is created when first needed. The query methods sum one counter over a list of
' names. TrafficStats holds non-negative counters plus header compression figures, compares equal
' only when every value matches, and orders by bytes. InterfaceAddress pairs an address with a
' mask.
Namespace nsEngine
Friend Class InterfaceTraffic

    ''' <summary>
    ''' Holds one entry per traffic type name. Every method here adds an entry only after a name
    ''' search fails, so names stay unique unless a caller adds through StatsCollection directly.
    ''' </summary>
    Private mStatsCollection As List(Of TrafficStats)
    ''' <summary>
    ''' Maps a DSCP value string to a Double count, written only through UpdateDscpMarkings and read
    ''' through GetDscpMarkingsCount.
    ''' </summary>
    Private mDscpMarkings As Hashtable
    Private mInterleavedPackets As Double

    ''' <summary>
    ''' Only UpdateTotalTrafficReceived takes this lock.
    ''' </summary>
    Private mLockObj As New Object

    ''' <summary>
    ''' Called from New to create empty collections; ClearStats later empties these same objects
    ''' rather than replacing them.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mStatsCollection = New List(Of TrafficStats)()
        mDscpMarkings = New Hashtable()
    End Sub
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Returns the live list rather than a copy, so callers that add or remove entries change what
    ''' the search and total methods see.
    ''' </summary>
    Public ReadOnly Property StatsCollection() As List(Of TrafficStats)
        Get
            Return mStatsCollection
        End Get
    End Property

    ''' <summary>
    ''' Recomputed on every read by summing bytes over all entries, class-default included; an empty
    ''' list gives 0.
    ''' </summary>
    Public ReadOnly Property TotalTrafficBytes() As Double
        Get
            Dim x As Integer
            Dim buff As Double = 0

            For x = 0 To StatsCollection.Count - 1
                buff += StatsCollection(x).bytes
            Next

            TotalTrafficBytes = buff
        End Get
    End Property

    ''' <summary>
    ''' Same summing pattern as TotalTrafficBytes, over BytesDropped.
    ''' </summary>
    Public ReadOnly Property TotalDroppedTrafficBytes() As Double
        Get
            Dim x As Integer
            Dim buff As Double = 0

            For x = 0 To StatsCollection.Count - 1
                buff += StatsCollection(x).BytesDropped
            Next

            TotalDroppedTrafficBytes = buff
        End Get
    End Property

    ''' <summary>
    ''' Same summing pattern, over PacketsDropped.
    ''' </summary>
    Public ReadOnly Property TotalDroppedTrafficPackets() As Double
        Get
            Dim x As Integer
            Dim buff As Double = 0

            For x = 0 To StatsCollection.Count - 1
                buff += StatsCollection(x).PacketsDropped
            Next

            TotalDroppedTrafficPackets = buff
        End Get
    End Property
    ''' <summary>
    ''' A plain stored value that nothing here updates except ClearStats, which resets it to 0.
    ''' </summary>
    Public Property TotalInterleavedPackets() As Double
        Get
            TotalInterleavedPackets = mInterleavedPackets
        End Get
        Set(ByVal value As Double)
            mInterleavedPackets = value
        End Set
    End Property

    ''' <summary>
    ''' For each SimPacket, adds Size * Packets to bytes and Packets to the packet count of the
    ''' entry named by its TrafficType. For example, Size 100 and Packets 3 add 300 bytes and 3
    ''' packets. The ByRef argument is only read.
    ''' </summary>
    Public Sub UpdateTotalTrafficReceived(ByRef fromPacket As PacketTraffic)

        SyncLock mLockObj

            If fromPacket.SimPackets.Count > 0 Then
                For x As Integer = 0 To fromPacket.SimPackets.Count - 1
                    Dim thisSimPacket As SimPacket = fromPacket.SimPackets(x)

                    Dim statIndex As Integer = SearchTrafficStatTypeByName(thisSimPacket.TrafficType)
                    If statIndex >= 0 Then
                        StatsCollection(statIndex).bytes += thisSimPacket.Size * thisSimPacket.Packets
                        StatsCollection(statIndex).Packets += thisSimPacket.Packets
                    Else
                        ' An unknown traffic type is counted under class-default instead of
                        ' getting an entry of its own.
                        statIndex = SearchTrafficStatTypeByName("class-default")
                        If statIndex < 0 Then
                            ' The new entry starts at this packet's figures, so nothing has to be
                            ' added to it afterwards.
                            Dim newStat As New nsEngine.TrafficStats
                            newStat.TrafficType = "class-default"
                            newStat.bytes = thisSimPacket.Size * thisSimPacket.Packets
                            newStat.Packets = thisSimPacket.Packets
                            StatsCollection.Add(newStat)
                        Else
                            StatsCollection(statIndex).bytes += thisSimPacket.Size * thisSimPacket.Packets
                            StatsCollection(statIndex).Packets += thisSimPacket.Packets
                        End If
                    End If
                Next
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Mirrors UpdateTotalTrafficReceived but fills BytesDropped and PacketsDropped, with the same
    ''' fallback to class-default. An empty list does nothing.
    ''' </summary>
    Public Sub UpdateDroppedTraffic(ByRef PacketsDropped As List(Of SimPacket))


        If PacketsDropped.Count > 0 Then
            For x As Integer = 0 To PacketsDropped.Count - 1
                Dim thisSimPacket As SimPacket = PacketsDropped(x)
                Dim StatIndex As Integer

                StatIndex = SearchTrafficStatTypeByName(thisSimPacket.TrafficType)

                If StatIndex >= 0 Then
                    StatsCollection(StatIndex).BytesDropped += thisSimPacket.Size * thisSimPacket.Packets
                    StatsCollection(StatIndex).PacketsDropped += thisSimPacket.Packets
                Else
                    StatIndex = SearchTrafficStatTypeByName("class-default")
                    If StatIndex < 0 Then
                        Dim newStat As New nsEngine.TrafficStats
                        newStat.TrafficType = "class-default"
                        newStat.BytesDropped = thisSimPacket.Size * thisSimPacket.Packets
                        newStat.PacketsDropped = thisSimPacket.Packets
                        StatsCollection.Add(newStat)
                    Else
                        StatsCollection(StatIndex).BytesDropped += thisSimPacket.Size * thisSimPacket.Packets
                        StatsCollection(StatIndex).PacketsDropped += thisSimPacket.Packets
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Replaces rather than accumulates: Update("46", 5) followed by Update("46", 7) leaves 7.
    ''' </summary>
    Public Sub UpdateDscpMarkings(ByVal pDscpValue As String, ByVal Value As Double)
        If mDscpMarkings.Contains(pDscpValue) Then
            mDscpMarkings(pDscpValue) = Value
        Else
            mDscpMarkings.Add(pDscpValue, Value)
        End If
    End Sub

    ''' <summary>
    ''' A key that was never set reads as 0 instead of raising an error.
    ''' </summary>
    Public Function GetDscpMarkingsCount(ByVal pDscpValue As String) As Double
        If mDscpMarkings.Contains(pDscpValue) Then
            GetDscpMarkingsCount = mDscpMarkings.Item(pDscpValue)
        Else
            GetDscpMarkingsCount = 0
        End If
    End Function

    ''' <summary>
    ''' Ensures class-default exists first, so on an empty list it lands at index 0 ahead of the
    ''' named types. Names that already have an entry are skipped, and existing counters are left
    ''' untouched.
    ''' </summary>
    Public Sub SetTrafficTypesToTrack(ByRef trafficTypesToTrack As IList(Of String))

        'Every interface is going to track the default class
        If SearchTrafficStatTypeByName("class-default") < 0 Then
            Dim newStat As New TrafficStats
            newStat.TrafficType = "class-default"
            StatsCollection.Add(newStat)
        End If


        If trafficTypesToTrack.Count > 0 Then
            For x As Integer = 0 To trafficTypesToTrack.Count - 1
                If SearchTrafficStatTypeByName(trafficTypesToTrack(x)) < 0 Then
                    Dim newStat As New TrafficStats
                    newStat.TrafficType = trafficTypesToTrack(x)
                    StatsCollection.Add(newStat)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Linear scan that returns the index of the first entry whose TrafficType equals the name, or
    ''' -1 when none matches. The Update and Get methods treat a negative result as "not tracked".
    ''' </summary>
    Public Function SearchTrafficStatTypeByName(ByVal typeNameToSearch As String) As Integer

        Dim x As Integer
        SearchTrafficStatTypeByName = -1
        For x = 0 To StatsCollection.Count - 1
            If StatsCollection(x).TrafficType = typeNameToSearch Then
                SearchTrafficStatTypeByName = x
                Return SearchTrafficStatTypeByName
            End If
        Next x

    End Function

    ''' <summary>
    ''' Wraps the single name in a one-item list and reuses the list version.
    ''' </summary>
    Public Function GetTrafficBytesByName(ByVal trafficToRetrieve As String) As Double

        Dim traffic As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
        traffic.Add(trafficToRetrieve)
        GetTrafficBytesByName = GetTrafficBytesByNames(traffic)

    End Function

    ''' <summary>
    ''' Sums bytes for each name in the list. Unknown names add nothing, and a repeated name is
    ''' counted each time: ["voice", "voice"] with voice at 500 bytes gives 1000.
    ''' </summary>
    Public Function GetTrafficBytesByNames(ByRef trafficToSearch As IList(Of String)) As Double

        GetTrafficBytesByNames = 0
        If trafficToSearch.Count > 0 Then   'do not calculate if the list has no traffic types
            For x As Integer = 0 To trafficToSearch.Count - 1
                Dim TypeIdx As Integer = SearchTrafficStatTypeByName(trafficToSearch(x))
                If TypeIdx >= 0 Then GetTrafficBytesByNames += StatsCollection(TypeIdx).bytes
            Next
        End If
    End Function

    ''' <summary>
    ''' Single-name wrapper over GetTrafficPacketsByNames.
    ''' </summary>
    Public Function GetTrafficPacketsByName(ByVal trafficToRetrieve As String) As Double

        Dim traffic As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
        traffic.Add(trafficToRetrieve)
        GetTrafficPacketsByName = GetTrafficPacketsByNames(traffic)

    End Function
    ''' <summary>
    ''' Same summing rule as GetTrafficBytesByNames, over Packets.
    ''' </summary>
    Public Function GetTrafficPacketsByNames(ByRef trafficToSearch As IList(Of String)) As Double

        GetTrafficPacketsByNames = 0
        If trafficToSearch.Count > 0 Then   'do not calculate if the list has no traffic types
            For x As Integer = 0 To trafficToSearch.Count - 1
                Dim TypeIdx As Integer = SearchTrafficStatTypeByName(trafficToSearch(x))
                If TypeIdx >= 0 Then GetTrafficPacketsByNames += StatsCollection(TypeIdx).Packets
            Next
        End If
    End Function

    ''' <summary>
    ''' Same summing rule, over PacketsDropped.
    ''' </summary>
    Public Function GetTrafficPacketsDroppedByNames(ByRef trafficToSearch As IList(Of String)) As Double

        GetTrafficPacketsDroppedByNames = 0
        If trafficToSearch.Count > 0 Then   'do not calculate if the list has no traffic types
            For x As Integer = 0 To trafficToSearch.Count - 1
                Dim TypeIdx As Integer = SearchTrafficStatTypeByName(trafficToSearch(x))
                If TypeIdx >= 0 Then GetTrafficPacketsDroppedByNames += StatsCollection(TypeIdx).PacketsDropped
            Next
        End If
    End Function

    ''' <summary>
    ''' Removes entries from last to first while keeping the same list object. The tracked names,
    ''' class-default included, are gone afterwards, so SetTrafficTypesToTrack must run again to
    ''' restore them.
    ''' </summary>
    Public Sub ClearStats()

        For x As Integer = StatsCollection.Count - 1 To 0 Step -1
            StatsCollection.RemoveAt(x)
        Next

        mDscpMarkings.Clear()

        mInterleavedPackets = 0

    End Sub

End Class

''' <summary>
''' Counters for one traffic type. Every public setter ignores negative values, Equals compares
''' every field, and CompareTo orders by bytes with the type name as a tiebreaker.
''' </summary>
Friend Class TrafficStats

    Implements IEquatable(Of TrafficStats)
    Implements IComparable(Of TrafficStats)
    Implements IComparable

    ''' <summary>
    ''' A value-type field, so assignments through m_PacketCompression change this instance's own
    ''' copy in place.
    ''' </summary>
    Private Structure tCompressionStats
        Public mRtpPacketsCompressed As Double
        Public mRtpBytesSaved As Double

        Public mTcpPacketsCompressed As Double
        Public mTcpBytesSaved As Double
    End Structure

    Private m_TrafficType As String
    Private m_Packets As Double
    Private m_Bytes As Double
    Private m_PacketsMatched As Double
    Private m_BytesMatched As Double
    Private m_PacketsDropped As Double
    Private m_BytesDropped As Double
    Private m_PacketCompression As tCompressionStats

    Public Property TrafficType() As String
        Get
            TrafficType = m_TrafficType
        End Get
        Set(ByVal value As String)
            m_TrafficType = value
        End Set
    End Property

    ''' <summary>
    ''' A negative value is silently ignored and the old count is kept; the same rule holds for
    ''' every counter setter below.
    ''' </summary>
    Public Property Packets() As Double
        Get
            Packets = m_Packets
        End Get
        Set(ByVal value As Double)
            If value >= 0 Then m_Packets = value
        End Set
    End Property

    Public Property bytes() As Double
        Get
            bytes = m_Bytes
        End Get
        Set(ByVal value As Double)
            If value >= 0 Then m_Bytes = value
        End Set
    End Property

    Public Property PacketsMatched() As Double
        Get
            PacketsMatched = m_PacketsMatched
        End Get
        Set(ByVal value As Double)
            If value >= 0 Then m_PacketsMatched = value
        End Set
    End Property

    Public Property BytesMatched() As Double
        Get
            BytesMatched = m_BytesMatched
        End Get
        Set(ByVal value As Double)
            If value >= 0 Then m_BytesMatched = value
        End Set
    End Property

    Public Property PacketsDropped() As Double
        Get
            PacketsDropped = m_PacketsDropped
        End Get
        Set(ByVal value As Double)
            If value >= 0 Then m_PacketsDropped = value
        End Set
    End Property

    Public Property BytesDropped() As Double
        Get
            BytesDropped = m_BytesDropped
        End Get
        Set(ByVal value As Double)
            If value >= 0 Then m_BytesDropped = value
        End Set
    End Property


    Public ReadOnly Property RtpPacketsCompressed() As Double
        Get
            RtpPacketsCompressed = m_PacketCompression.mRtpPacketsCompressed
        End Get
    End Property

    Public ReadOnly Property RtpBytesSaved() As Double
        Get
            RtpBytesSaved = m_PacketCompression.mRtpBytesSaved
        End Get
    End Property

    Public ReadOnly Property TcpPacketsCompressed() As Double
        Get
            TcpPacketsCompressed = m_PacketCompression.mTcpPacketsCompressed
        End Get
    End Property

    Public ReadOnly Property TcpBytesSaved() As Double
        Get
            TcpBytesSaved = m_PacketCompression.mTcpBytesSaved
        End Get
    End Property
    ''' <summary>
    ''' Returns bytes unchanged. CompareTo orders entries by this value.
    ''' </summary>
    Public ReadOnly Property AverageOfInboundOutbound() As Double
        Get
            AverageOfInboundOutbound = bytes
        End Get
    End Property

    ''' <summary>
    ''' Any compression type other than RTP or TCP reads as 0.
    ''' </summary>
    Public Function GetPacketsCompressed(ByVal ofType As eHeaderCompression) As Double


        If ofType = eHeaderCompression.RTPHeaderCompression Then
            GetPacketsCompressed = RtpPacketsCompressed
        ElseIf ofType = eHeaderCompression.TCPHeaderCompression Then
            GetPacketsCompressed = TcpPacketsCompressed
        Else
            GetPacketsCompressed = 0
        End If

    End Function

    ''' <summary>
    ''' Negative values and other compression types are ignored, leaving the stored count unchanged.
    ''' </summary>
    Public Sub SetPacketsCompressed(ByVal ofType As eHeaderCompression, ByVal Value As Double)

        If Value >= 0 Then

            If ofType = eHeaderCompression.RTPHeaderCompression Then
                m_PacketCompression.mRtpPacketsCompressed = Value
            ElseIf ofType = eHeaderCompression.TCPHeaderCompression Then
                m_PacketCompression.mTcpPacketsCompressed = Value
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only positive amounts change anything: a current count of 4 plus 3 becomes 7, while adding 0
    ''' or less is a no-op.
    ''' </summary>
    Public Sub AddPacketsCompressed(ByVal ofType As eHeaderCompression, ByVal Value As Double)
        If Value > 0 Then SetPacketsCompressed(ofType, GetPacketsCompressed(ofType) + Value)
    End Sub

    Public Function GetCompressionBytesSaved(ByVal ofType As eHeaderCompression) As Double


        If ofType = eHeaderCompression.RTPHeaderCompression Then
            GetCompressionBytesSaved = RtpBytesSaved
        ElseIf ofType = eHeaderCompression.TCPHeaderCompression Then
            GetCompressionBytesSaved = TcpBytesSaved
        Else
            GetCompressionBytesSaved = 0
        End If

    End Function

    ''' <summary>
    ''' A Value of 0, including the omitted default, is replaced by 20 for RTP or 40 for TCP, so
    ''' bytes saved can't be set to 0 here. Negative values are stored as given. Other compression
    ''' types are ignored.
    ''' </summary>
    Public Sub SetCompressionBytesSaved(ByVal ofType As eHeaderCompression, Optional ByVal Value As Double = 0)

        If ofType = eHeaderCompression.RTPHeaderCompression Or ofType = eHeaderCompression.TCPHeaderCompression Then
            If Value = 0 Then
                If ofType = eHeaderCompression.RTPHeaderCompression Then
                    Value = 20
                ElseIf ofType = eHeaderCompression.TCPHeaderCompression Then
                    Value = 40
                End If
            End If

            If ofType = eHeaderCompression.RTPHeaderCompression Then
                m_PacketCompression.mRtpBytesSaved = Value
            ElseIf ofType = eHeaderCompression.TCPHeaderCompression Then
                m_PacketCompression.mTcpBytesSaved = Value
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds to the current figure only when Value is positive: 20 plus 20 stores 40. Because the
    ''' sum is never 0, the default substitution in SetCompressionBytesSaved never fires from here.
    ''' </summary>
    Public Sub AddCompressionBytesSaved(ByVal ofType As eHeaderCompression, Optional ByVal Value As Double = 0)
        If Value > 0 Then SetCompressionBytesSaved(ofType, (GetCompressionBytesSaved(ofType) + Value))
    End Sub

    ''' <summary>
    ''' Nothing or an object of another type gives False before the typed overload runs.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        If obj Is Nothing Then Return False

        Dim rhs As TrafficStats = TryCast(obj, TrafficStats)
        If rhs Is Nothing Then Return False

        Return Equals(rhs)

    End Function


    ''' <summary>
    ''' Equal only when all eleven values match, including TrafficType and the four compression
    ''' figures.
    ''' </summary>
    Public Overloads Function Equals(ByVal rhs As TrafficStats) As Boolean Implements IEquatable(Of TrafficStats).Equals

        If rhs.bytes <> bytes Then Return False
        If rhs.BytesMatched <> BytesMatched Then Return False
        If rhs.PacketsDropped <> PacketsDropped Then Return False
        If rhs.BytesDropped <> BytesDropped Then Return False
        If rhs.Packets <> Packets Then Return False
        If rhs.PacketsMatched <> PacketsMatched Then Return False
        If rhs.TrafficType <> TrafficType Then Return False
        If rhs.RtpBytesSaved <> RtpBytesSaved Then Return False
        If rhs.RtpPacketsCompressed <> RtpPacketsCompressed Then Return False
        If rhs.TcpBytesSaved <> TcpBytesSaved Then Return False
        If rhs.TcpPacketsCompressed <> TcpPacketsCompressed Then Return False
        Return True

    End Function

    ''' <summary>
    ''' Builds the copy through the setters and Add methods. Since the Add methods skip zero, a
    ''' compression figure of 0 stays at the new instance's default of 0 rather than triggering the
    ''' 20/40 substitution.
    ''' </summary>
    Public Function Clone() As TrafficStats

        Dim t As New TrafficStats()
        t.bytes = bytes
        t.BytesMatched = BytesMatched
        t.PacketsDropped = PacketsDropped
        t.BytesDropped = BytesDropped
        t.Packets = Packets
        t.PacketsMatched = PacketsMatched
        t.TrafficType = TrafficType
        t.AddCompressionBytesSaved(eHeaderCompression.RTPHeaderCompression, GetCompressionBytesSaved(eHeaderCompression.RTPHeaderCompression))
        t.AddCompressionBytesSaved(eHeaderCompression.TCPHeaderCompression, GetCompressionBytesSaved(eHeaderCompression.TCPHeaderCompression))
        t.AddPacketsCompressed(eHeaderCompression.RTPHeaderCompression, GetPacketsCompressed(eHeaderCompression.RTPHeaderCompression))
        t.AddPacketsCompressed(eHeaderCompression.TCPHeaderCompression, GetPacketsCompressed(eHeaderCompression.TCPHeaderCompression))
        Return t

    End Function


    ''' <summary>
    ''' Smaller bytes sorts first: 100 against 200 gives -1. Equal bytes fall back to
    ''' String.CompareTo on TrafficType.
    ''' </summary>
    Public Function CompareTo(ByVal other As TrafficStats) As Integer Implements IComparable(Of TrafficStats).CompareTo

        Dim res As Integer

        If AverageOfInboundOutbound < other.AverageOfInboundOutbound Then

            res = -1

        ElseIf AverageOfInboundOutbound > other.AverageOfInboundOutbound Then

            res = 1

        Else

            res = TrafficType.CompareTo(other.TrafficType)

        End If

        Return res

    End Function

    ''' <summary>
    ''' Nothing or a non-TrafficStats argument throws ArgumentException instead of returning an
    ''' ordering.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If obj Is Nothing OrElse Not TypeOf obj Is TrafficStats Then
            Throw New ArgumentException("Object must be of type TrafficStats")
        End If

        Return CompareTo(DirectCast(obj, TrafficStats))
    End Function

End Class

End Namespace

Namespace Forwarding
''' <summary>
''' Holds an IPv4 address together with its mask, on top of the inherited NegatableFlag.
''' </summary>
Public Class InterfaceAddress
    Inherits Api.NegatableFlag

    Dim _Address As nsEngine.IPv4Address

    Dim _Mask As nsEngine.IPv4Mask

    Public Property Address() As nsEngine.IPv4Address
        Get
            Return Me._Address
        End Get
        Set(ByVal value As nsEngine.IPv4Address)
            Me._Address = value
        End Set
    End Property

    Public Property Mask() As nsEngine.IPv4Mask
        Get
            Return Me._Mask
        End Get
        Set(ByVal value As nsEngine.IPv4Mask)
            Me._Mask = value
        End Set
    End Property

End Class

End Namespace
