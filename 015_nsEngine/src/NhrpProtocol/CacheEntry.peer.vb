Imports nsEngine

Namespace NhrpProtocol
    ''' <summary>
    ''' The cache entry as an NHRP peer (tunnel address, NBMA address, state) and as a route the
    ''' tunnel sends to, and the flags the cache display writes, read from the next hop's state.
    ''' </summary>
    Partial Public Class CacheEntry
        Implements Nhrp.IRouteInfo

        Private Function IsStatic() As Boolean
            Return Me.State = EntryKind.Static
        End Function

#Region " INhrpEntry "

        Private ReadOnly Property EntryAge As TimeSpan Implements INhrpEntry.Age
            Get
                Return Me.Age
            End Get
        End Property

        ''' <summary>
        ''' The hold time left; zero while incomplete, which the display shows as never expiring.
        ''' </summary>
        Private ReadOnly Property ExpiryTime As TimeSpan Implements INhrpEntry.ExpiryTime
            Get
                Return DirectCast(Me, INextHopInfo).GetRemainingTime()
            End Get
        End Property

        Private ReadOnly Property EntryInterfaceName As String Implements INhrpEntry.InterfaceName
            Get
                Return Me.InterfaceName
            End Get
        End Property

        Private ReadOnly Property Kind As EntryKind Implements INhrpEntry.Kind
            Get
                Return Me.GetState()
            End Get
        End Property

        Private ReadOnly Property IsRouterFlag As Boolean Implements INhrpEntry.IsRouter
            Get
                Return Me.GetIsRouted()
            End Get
        End Property

        Private ReadOnly Property IsImplicitFlag As Boolean Implements INhrpEntry.IsImplicit
            Get
                Return Me.GetIsImmediate()
            End Get
        End Property

        Private ReadOnly Property IsAuthoritativeFlag As Boolean Implements INhrpEntry.IsAuthoritative
            Get
                Return Me.GetIsAuthoritative()
            End Get
        End Property

        Private ReadOnly Property IsUniqueFlag As Boolean Implements INhrpEntry.IsUnique
            Get
                Return Me.GetIsUnique()
            End Get
        End Property

        Private ReadOnly Property IsLocalFlag As Boolean Implements INhrpEntry.IsLocal
            Get
                Return Me.GetIsLocalOnly()
            End Get
        End Property

        Private ReadOnly Property IsNatFlag As Boolean Implements INhrpEntry.IsNat
            Get
                Return Me.GetIsReserved()
            End Get
        End Property

        Private ReadOnly Property IsRegisteredFlag As Boolean Implements INhrpEntry.IsRegistered
            Get
                Return Me.GetHasMapping()
            End Get
        End Property

        ''' <summary>
        ''' An entry not yet resolved is a negative cache entry.
        ''' </summary>
        Private ReadOnly Property IsNegativeFlag As Boolean Implements INhrpEntry.IsNegative
            Get
                Return Me.GetState() = EntryKind.Incomplete
            End Get
        End Property

        Private ReadOnly Property IsTemporaryFlag As Boolean Implements INhrpEntry.IsTemporary
            Get
                Return Me.GetIsKeepAlivePending()
            End Get
        End Property

        Private ReadOnly Property IsNoSocketFlag As Boolean Implements INhrpEntry.IsNoSocket
            Get
                Return Me.GetIsSuppressed()
            End Get
        End Property

#End Region

#Region " Peer "

        Private ReadOnly Property EntryNbmaAddress As IPv4Address Implements Nhrp.IEntryState.NBMAAddress, Nhrp.IEntryTimer.NBMAAddress, Nhrp.IRouteInfo.NBMAAddress
            Get
                Return Me._NbmaAddress
            End Get
        End Property

        Private ReadOnly Property TunnelAddress As IPv4Address Implements Nhrp.IEntryTimer.TunnelAddress, Nhrp.IEntryState.TunnelAddress
            Get
                Return Me._NextHopAddress
            End Get
        End Property

        ''' <summary>
        ''' An unresolved entry is still in NHRP; a deactivated or held-down one is down; any other
        ''' is up.
        ''' </summary>
        Private ReadOnly Property PeerState As Nhrp.EntryState Implements Nhrp.IEntryState.State, Nhrp.IEntryTimer.State
            Get
                If Me.GetState() = EntryKind.Incomplete Then Return Nhrp.EntryState.NHRP
                Select Case Me.Activation
                    Case Nhrp.EntryState.Deactivated, Nhrp.EntryState.Holddown
                        Return Nhrp.EntryState.Down
                    Case Else
                        Return Nhrp.EntryState.Up
                End Select
            End Get
        End Property

        Private ReadOnly Property Attributes As IEnumerable(Of Nhrp.PeerFlag) Implements Nhrp.IEntryTimer.Attributes
            Get
                Dim flags As New List(Of Nhrp.PeerFlag)
                Select Case Me.GetState()
                    Case EntryKind.Incomplete
                        flags.Add(Nhrp.PeerFlag.Incomplete)
                    Case EntryKind.Static
                        flags.Add(Nhrp.PeerFlag.Static)
                    Case Else
                        flags.Add(Nhrp.PeerFlag.Dynamic)
                End Select
                If Me.GetIsLocalOnly() Then flags.Add(Nhrp.PeerFlag.Local)
                Return flags
            End Get
        End Property

        ''' <summary>
        ''' Time since the entry came up (its last refresh), or since it was created while it has
        ''' never been refreshed.
        ''' </summary>
        Private ReadOnly Property DownUpTime As TimeSpan Implements Nhrp.IEntryTimer.DownUpTime
            Get
                If Me.HasBeenRefreshed Then Return Me.Age
                Return DirectCast(Me, INextHopInfo).GetLifetime()
            End Get
        End Property

        Private Function IsUnicast() As Boolean Implements Nhrp.IEntryState.IsUnicast
            Return Not IPv4Address.IsMulticast(Me._NextHopAddress)
        End Function

        Private Function GetMulticastAddress() As IPv4Address Implements Nhrp.IRouteInfo.GetMulticastAddress
            Return Me._NbmaAddress
        End Function

        Private Function GetGroupAddress() As IPv4Address Implements Nhrp.IRouteInfo.GetGroupAddress
            Return Me._NextHopAddress
        End Function

#End Region

    End Class
End Namespace
