' Carries the data for interface protocol-state and address change events, and provides lookups
' that find a router's BGP process by AS number and a peer by identifier. The two EventArgs types
' only hold values: the sender fills InterfaceName plus an old and a new value, and handlers in
' BgpProcess test or null-check those values to choose an up/down or removed/added path.
Imports nsEngine

Namespace AccessLists

#Region "Class EventArgs"

    ''' <summary>
    ''' Both the old and new state are kept so a handler can see the transition, but BgpProcess
    ''' reads only NewState: Up counts as up and every other value counts as down.
    ''' </summary>
    Friend Class InterfaceProtocolStateEventArgs
        Inherits EventArgs

        Private _InterfaceName As String
        Private _OldState As InterfaceProtocolState
        Private _NewState As InterfaceProtocolState

        Public Property InterfaceName() As String
            Get
                Return _InterfaceName
            End Get
            Set(ByVal value As String)
                _InterfaceName = value
            End Set
        End Property
        Public Property OldState() As InterfaceProtocolState
            Get
                Return _OldState
            End Get
            Set(ByVal value As InterfaceProtocolState)
                _OldState = value
            End Set
        End Property
        Public Property NewState() As InterfaceProtocolState
            Get
                Return _NewState
            End Get
            Set(ByVal value As InterfaceProtocolState)
                _NewState = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Either address may be Nothing. BgpProcess treats a non-null OldAddress as a removal and a
    ''' non-null NewAddress as an addition, so an event with both set fires both, removal first.
    ''' </summary>
    Friend Class InterfaceAddressEventArgs
        Inherits EventArgs

        Private _InterfaceName As String
        Private _NewAddress As IPv4Address
        Private _OldAddress As IPv4Address

        Public Property InterfaceName() As String
            Get
                Return _InterfaceName
            End Get
            Set(ByVal value As String)
                _InterfaceName = value
            End Set
        End Property
        Public Property NewAddress() As IPv4Address
            Get
                Return _NewAddress
            End Get
            Set(ByVal value As IPv4Address)
                _NewAddress = value
            End Set
        End Property
        Public Property OldAddress() As IPv4Address
            Get
                Return _OldAddress
            End Get
            Set(ByVal value As IPv4Address)
                _OldAddress = value
            End Set
        End Property

    End Class

#End Region

#Region "BGP Helper"

    ''' <summary>
    ''' Contains lookup methods used by this BGP implementation.
    ''' </summary>
    Friend Module BgpLookup

        ''' <summary>
        ''' A router holds at most one BGP process here. The lookup succeeds only when that process
        ''' exists and its Identifier string equals the requested number exactly, so a router with
        ''' no process and a process with another number both yield Nothing.
        ''' </summary>
        Friend Function FindBgpProcess(ByVal currentRouter As [global].router_type, ByVal autonomousSystemNumber As String) As BgpProcess

            If Not currentRouter.rtr.BgpProcess Is Nothing Then

                If currentRouter.rtr.BgpProcess.Identifier = autonomousSystemNumber Then
                    Return currentRouter.rtr.BgpProcess
                Else
                    Return Nothing
                End If

            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Linear scan that returns the first peer whose Identifier matches, so a later duplicate
        ''' is never returned; an empty list or no match gives Nothing.
        ''' </summary>
        Friend Function FindPeerByIdentifier(ByVal peerList As IEnumerable(Of BgpPeer), ByVal peerIdentifier As String) As BgpPeer

            For Each peer In peerList
                If peer.Identifier = peerIdentifier Then Return peer
            Next

            Return Nothing
        End Function

    End Module

#End Region

End Namespace
