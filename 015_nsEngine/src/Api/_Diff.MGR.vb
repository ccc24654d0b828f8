' Keeps a per-interface list of NHRP peers in step with an INextHopNotifier's add and remove
' events, and uses that list to choose where a packet for an IPv4 address should go. NhrpInterface
' stores the peers. PeerLookup searches them by NBMA address or keeps only the unicast ones.
' ResolveRoutes combines those helpers with the notifier's server lookup and route list.
' NhrpReport reads interfaces through IInterfaceInfo and builds a text table that groups peers
' sharing one NBMA address, while MulticastPeer presents a single multicast address as an
' IRouteInfo.
#Region " Imports "

Imports System.Text
Imports System.Linq
Imports System.Collections.Generic
Imports nsEngine

#End Region

Namespace Api
    Public Class NegatableFlag
#Region " Member "

        Private _Negated As Boolean

        Public Property Negated() As Boolean
            Get
                Return _Negated
            End Get
            Set(ByVal value As Boolean)
                _Negated = value
            End Set
        End Property

#End Region
    End Class
End Namespace


Namespace Nhrp

#Region " PeerEventArgs "

    ''' <summary>
    ''' Carries the peer named by a PeerAdded or PeerRemoved event; NhrpInterface adds or removes
    ''' exactly this reference.
    ''' </summary>
    Public Class PeerEventArgs : Inherits EventArgs

#Region " Declarations "

        Public Property Peer As IEntryState
#End Region

    End Class
#End Region

#Region " PeerLookup "

    Public Module PeerLookup

#Region " Access Methods "

        ''' <summary>
        ''' Gets the NHRP peer with a specific IP Address
        ''' </summary>
        ''' <param name="peers"></param>
        ''' <param name="address"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FindPeer(ByVal peers As IEnumerable(Of IEntryState), ByVal address As IPv4Address) As IEntryState

            Dim peer As IEntryState

            ' This is a programmatic precondition
            If address Is Nothing Then
                ' A missing address matches nothing, so the caller gets Nothing, the same result
                ' as for an unknown address.
                Return Nothing
            End If

            ' Try to find the entry
            For Each peer In peers
                ' Addresses are compared by their string forms, so two distinct IPv4Address
                ' objects with the same text match. The first matching peer in enumeration order
                ' is returned.
                If peer.NBMAAddress.ToString = address.ToString Then
                    Return peer
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Gets all Unicast (i.e. Non-multicast) Peers
        ''' </summary>
        ''' <param name="peers"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FilterMulticast(ByVal peers As IEnumerable(Of IEntryState)) As IEnumerable(Of IRouteInfo)

            ' A new list is built on each call. ResolveRoutes relies on this concrete List to cast
            ' the result back and append routes without touching its own peer list.
            Dim unicast As New List(Of IRouteInfo)
            Dim peer As IEntryState

            ' Build a list of the unicast peers
            For Each peer In peers
                ' Despite the function name, it is the unicast peers that are kept. Each kept peer
                ' must also implement IRouteInfo, or DirectCast throws InvalidCastException.
                If peer.IsUnicast() Then
                    unicast.Add(DirectCast(peer, IRouteInfo))
                End If
            Next peer

            ' Return the unicast peers
            Return unicast

        End Function

#End Region

    End Module
#End Region

#Region " NhrpReport "

    Friend Module NhrpReport

#Region " Display Methods "

        ''' <summary>
        ''' Determines whether the interface is a Hub or a Spoke
        ''' </summary>
        ''' <param name="pLearningNode">NHRP Node in order to find out Spoke or Hub</param>
        ''' <returns>Spoke or Hub or UNKNOWN</returns>
        ''' <remarks></remarks>
        Public Function GetRole(ByVal pLearningNode As IInterfaceInfo) As String

            Dim IsHub As Boolean = False
            Dim IsSpoke As Boolean = False

            ' A dynamic entry settles Hub at once, while static entries only suggest Spoke. Peers
            ' flagged Static then Dynamic still give Hub, and peers with neither flag give
            ' UNKNOWN.
            For Each peer As IEntryTimer In pLearningNode.Peers

                ' A dynamic entry marks a hub
                If peer.Attributes.Contains(PeerFlag.Dynamic) Then
                    IsHub = True
                    Exit For
                End If

                ' A static entry marks a spoke
                If peer.Attributes.Contains(PeerFlag.Static) Then
                    IsSpoke = True
                End If
            Next
            If IsHub = True Then
                Return "Hub"
            ElseIf IsSpoke = True Then
                Return "Spoke"
            Else
                Return "UNKNOWN"
            End If
        End Function


        Public Function BuildReport(ByVal Nodes As IEnumerable(Of IInterfaceInfo)) As String

            Dim SB As New StringBuilder
            SB.AppendLine("Legend: Attrb --> S - Static, D - Dynamic, I - Incomplete")
            SB.AppendLine("        N - NATed, L - Local, X - No Socket")
            SB.AppendLine("        # Ent --> Number of NHRP entries with same NBMA peer")
            SB.AppendLine("        NHS Status: E --> Expecting Replies, R --> Responding, W --> Waiting")
            SB.AppendLine("        UpDn Time --> Up or Down Time for a Tunnel")
            SB.AppendLine("==========================================================================")
            SB.AppendLine()
            For Each iNode As IInterfaceInfo In Nodes
                Dim peersList As Dictionary(Of String, List(Of IEntryTimer))

                ' Interfaces without peers produce no section, so with no peers anywhere the
                ' report is only the legend.
                If iNode.Peers.Count > 0 Then

                    SB.AppendFormat("Interface: {0}, IPv4 NHRP Details", iNode.InterfaceName).AppendLine()
                    SB.AppendFormat("Type: {0}, NHRP Peers: {1}", GetRole(iNode), iNode.Peers.Count).AppendLine()
                    SB.AppendLine()
                    SB.AppendLine(" # Ent  Peer NBMA Addr Peer Tunnel Add State  UpDn Tm Attrb")
                    SB.AppendLine(" ----- --------------- --------------- ----- -------- -----")

                    'Groups the peers by NBMA address, so that each address is
                    'stored once with all its entries.
                    peersList = New Dictionary(Of String, List(Of IEntryTimer))
                    ' Each key is the NBMA address text, and each list keeps its peers in the
                    ' order the interface returned them.
                    For Each peer As IEntryTimer In iNode.Peers
                        If Not peersList.ContainsKey(peer.NBMAAddress.ToString_Renamed()) Then
                            peersList.Add(peer.NBMAAddress.ToString_Renamed(), New List(Of IEntryTimer))
                        End If
                        peersList(peer.NBMAAddress.ToString_Renamed()).Add(peer)
                    Next
                    Dim AppendStr As Boolean
                    For Each key As String In peersList.Keys
                        ' AppendStr is False only for the first entry of each NBMA group. Every
                        ' row also receives the group size, which matches the legend's # Ent
                        ' meaning.
                        AppendStr = False
                        For Each peer As IEntryTimer In peersList(key)
                            SB.Append(FormatRow(peer, peersList(key).Count, AppendStr))
                            AppendStr = True
                        Next
                    Next
                End If
            Next
            Return SB.ToString
        End Function
#End Region

    End Module
#End Region

#Region " NhrpInterface "

    Public Class NhrpInterface : Implements IEnumerable(Of IEntryState), IInterfaceInfo

#Region " Declarations "

        Private _Peers As List(Of IEntryState)
        Private _Protocol As INextHopNotifier

#End Region

#Region " Constructors "

        Public Sub New(ByVal protocol As INextHopNotifier)

            ' A notifier is required because every peer change and every server lookup goes
            ' through it.
            If protocol Is Nothing Then
                Throw New ArgumentNullException("protocol")
            End If

            Me._Peers = New List(Of IEntryState)
            Me._Protocol = protocol
            ' After construction, the peer list changes only through these two handlers, so its
            ' order is the order in which PeerAdded fired.
            AddHandler Me._Protocol.PeerAdded, AddressOf Protocol_PeerAdded
            AddHandler Me._Protocol.PeerRemoved, AddressOf Protocol_PeerRemoved

        End Sub


#End Region

#Region " Event Handling "

        Private Sub Protocol_PeerAdded(ByVal sender As Object, ByVal e As PeerEventArgs)
            ' There is no duplicate check: a peer announced twice is stored twice and appears
            ' twice in enumeration and in reports.
            Me._Peers.Add(e.Peer)
        End Sub

        Private Sub Protocol_PeerRemoved(ByVal sender As Object, ByVal e As PeerEventArgs)
            ' Unknown peers are ignored. List.Remove drops only the first matching reference, so
            ' one copy of a duplicated peer remains.
            If Me._Peers.Contains(e.Peer) Then
                Me._Peers.Remove(e.Peer)
            End If
        End Sub
#End Region

#Region " Methods "

        Public Function ResolveRoutes(ByVal gAddress As IPv4Address) As IEnumerable(Of IRouteInfo)

            Dim unicastPeers As List(Of IRouteInfo)
            Dim DesiredAddress As IPv4Address
            Dim desiredPeer As IEntryState

            ' A multicast destination goes to every unicast peer plus every notifier route; the
            ' unicast branch returns at most one entry.
            If IPv4Address.IsMulticast(gAddress) Then

                ' If this is a multicast address, add all the unicast peers and the routes
                unicastPeers = DirectCast(FilterMulticast(Me._Peers), List(Of IRouteInfo))

                ' The list came fresh from FilterMulticast, so appending routes leaves _Peers
                ' unchanged.
                unicastPeers.AddRange(Me._Protocol.Routes)

            Else

                ' Create the list to return
                unicastPeers = New List(Of IRouteInfo)

                ' Unicast packet, try to locate a specific peer with that address
                desiredPeer = FindPeer(Me._Peers, gAddress)

                ' If a peer with that address was not found
                If desiredPeer Is Nothing Then

                    ' Do address resolution
                    DesiredAddress = Me._Protocol.GetFirstServerAddress(gAddress)

                    ' Try again with the resolved address
                    desiredPeer = FindPeer(Me._Peers, DesiredAddress)

                    ' The original destination is registered whenever the direct lookup failed,
                    ' even if the retry with the resolved address found a peer.
                    Me._Protocol.AddServer(gAddress)
                End If

                ' If we have a peer for the Tunnel destination
                If desiredPeer IsNot Nothing _
                    AndAlso (desiredPeer.State = EntryState.IKE _
                    OrElse desiredPeer.State = EntryState.NHRP _
                    OrElse desiredPeer.State = EntryState.Up) Then

                    ' Add it to our list
                    unicastPeers.Add(CType(desiredPeer, IRouteInfo))
                End If
            End If

            ' An empty list means no peer was found, or the peer found was not in the IKE, NHRP or
            ' Up state.
            Return unicastPeers

        End Function
#End Region

#Region " IEnumerable(Of IEntryState) "
        ''' <summary>
        ''' This enumerates the live list. If a PeerAdded or PeerRemoved event fires during a For
        ''' Each, the List enumerator throws InvalidOperationException.
        ''' </summary>
        Private Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of IEntryState) Implements System.Collections.Generic.IEnumerable(Of IEntryState).GetEnumerator
            Return Me._Peers.GetEnumerator
        End Function

        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me._Peers.GetEnumerator
        End Function
#End Region

#Region " IInterfaceInfo Implemenation "

        Public ReadOnly Property InterfaceName() As String Implements IInterfaceInfo.InterfaceName
            Get
                Return _Protocol.InterfaceName
            End Get
        End Property

        Public ReadOnly Property Peers() As System.Collections.Generic.IEnumerable(Of IEntryTimer) Implements IInterfaceInfo.Peers
            Get
                ' A new snapshot is built on every read, with each peer cast to IEntryTimer. A
                ' peer lacking that interface makes CType throw, and later peer changes do not
                ' alter a list already returned.
                Dim result As New List(Of IEntryTimer)

                For Each peer As IEntryState In Me._Peers
                    result.Add(CType(peer, IEntryTimer))
                Next

                Return result
            End Get
        End Property

#End Region

    End Class
#End Region

#Region " MulticastPeer "

    ''' <summary>
    ''' Presents one multicast address as a route; the multicast, group and NBMA addresses it
    ''' reports are all that same object.
    ''' </summary>
    Public Class MulticastPeer : Implements IRouteInfo

#Region " Declarations "
        Private _MulticastAddress As IPv4Address

#End Region

#Region " Constructors "

        Public Sub New(ByVal multicastAddress As IPv4Address)

            If multicastAddress Is Nothing Then
                Throw New ArgumentNullException("multicastAddress")
            End If
            Me._MulticastAddress = multicastAddress
        End Sub
#End Region

#Region " IRouteInfo Members "
        Public Function GetMulticastAddress() As IPv4Address Implements IRouteInfo.GetMulticastAddress
            Return Me._MulticastAddress
        End Function

        Public Function GetGroupAddress() As IPv4Address Implements IRouteInfo.GetGroupAddress
            Return Me._MulticastAddress
        End Function

        Public ReadOnly Property NBMAAddress() As IPv4Address Implements IRouteInfo.NBMAAddress
            Get
                Return Me._MulticastAddress
            End Get
        End Property

#End Region

    End Class

#End Region

End Namespace
