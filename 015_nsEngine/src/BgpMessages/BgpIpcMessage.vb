' Defines the BGP messages exchanged between routers and routes each one to the right handler on
' the receiving peer. Every message carries a SourceIdentifier, which BgpProcess.Process matches
' against peer identifiers. The matched peer is passed to ProcessMessage, and each subclass calls
' back the single visitor method for its own type, so a new message type also needs a new visitor
' method. CreateProvider delivers every message to the receiving router's BGP process, whatever
' interface it came through.
Imports nsEngine
Imports Api
Imports BgpAttributes

Namespace BgpMessages

#Region "Bgp IPC Message"

#Region "Bgp Message Types"

    Friend MustInherit Class BgpMessage
        Inherits InterfaceProviderBase
        Implements IMessage

        ''' <summary>
        ''' Protected, so only subclasses can be created. No constructor sets SourceIdentifier, so
        ''' it must be assigned before delivery for Process to find a peer.
        ''' </summary>
        Protected Sub New()

        End Sub

        Public Property SourceIdentifier As String

        ''' <summary>
        ''' The interface argument is not consulted. The target is the router's single BGP process,
        ''' which is Nothing when none is configured.
        ''' </summary>
        Friend Overrides Function CreateProvider(ByVal router As [global].router_type, ByVal int As [global].int_type) As IProtocolHost(Of InterfaceProviderBase)
            Return router.rtr.BgpProcess
        End Function

        Public MustOverride Sub ProcessMessage(ByVal peer As IMessageVisitor) Implements IMessage.ProcessMessage

    End Class

    Friend Class AckMessage
        Inherits BgpMessage

        ''' <summary>
        ''' Set once in the constructor from the caller's update ID and exposed read-only as
        ''' UpdateId.
        ''' </summary>
        Private ReadOnly m_UpdateIdentifier As Guid

        Public Sub New(updateID As Guid)
            m_UpdateIdentifier = updateID
        End Sub

        Public ReadOnly Property UpdateId() As Guid
            Get
                Return m_UpdateIdentifier
            End Get
        End Property

        Public Overrides Sub ProcessMessage(peer As IMessageVisitor)

            peer.ProcessAckMessage(Me)

        End Sub

    End Class

    Friend NotInheritable Class CloseMessage
        Inherits BgpMessage

        Public Sub New()
        End Sub

        Public Overrides Sub ProcessMessage(peer As IMessageVisitor)
            peer.ProcessCloseMessage(Me)
        End Sub

    End Class

    Friend NotInheritable Class KeepaliveMessage
        Inherits BgpMessage

        ''' <summary>
        ''' Unlike the other message fields, this count can still be changed through the property
        ''' after construction.
        ''' </summary>
        Private _KeepaliveNumber As Integer

        Public Sub New(keepaliveCount As Integer)
            _KeepaliveNumber = keepaliveCount

        End Sub

        Public Property KeepaliveNumber() As Integer
            Get
                Return _KeepaliveNumber
            End Get
            Set(value As Integer)
                _KeepaliveNumber = value
            End Set
        End Property

        Public Overrides Sub ProcessMessage(peer As IMessageVisitor)

            peer.ProcessKeepaliveMessage(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Has the same fields and constructor as OpenMessage, but it is not sealed and it dispatches
    ''' to ProcessOpenConfirmMessage, so the peer handles it apart from an open.
    ''' </summary>
    Friend Class OpenConfirmMessage
        Inherits BgpMessage

        Private ReadOnly _SourceAutonomousSystem As String
        Private ReadOnly _ProposedHoldTime As Integer
        Private ReadOnly _SourceRouterID As IPv4Address
        Private ReadOnly _UpdateSequence As Integer

        Public Sub New(sourceAutonomousSystem As String, proposedHoldTime As Integer, routerId As IPv4Address, sequence As Integer)
            _SourceAutonomousSystem = sourceAutonomousSystem
            _ProposedHoldTime = proposedHoldTime
            _SourceRouterID = routerId
            _UpdateSequence = sequence

        End Sub

        ''' <summary>
        ''' The password is not part of the constructor; it is assigned separately and stays Nothing
        ''' if never set.
        ''' </summary>
        Public Property Password() As String

        Public ReadOnly Property AutonomousSystem() As String
            Get
                Return _SourceAutonomousSystem
            End Get
        End Property

        Public ReadOnly Property HoldTime() As Integer
            Get
                Return _ProposedHoldTime
            End Get
        End Property

        Public ReadOnly Property SourceRouterId() As IPv4Address
            Get
                Return _SourceRouterID
            End Get
        End Property

        Public ReadOnly Property UpdateSequence() As Integer
            Get
                Return _UpdateSequence
            End Get
        End Property

        Public Overrides Sub ProcessMessage(peer As IMessageVisitor)

            peer.ProcessOpenConfirmMessage(Me)

        End Sub

    End Class

    Friend NotInheritable Class OpenMessage
        Inherits BgpMessage

        Private ReadOnly _SourceAutonomousSystem As String
        Private ReadOnly _ProposedHoldTime As Integer
        Private ReadOnly _SourceRouterID As IPv4Address
        Private ReadOnly _UpdateSequence As Integer

        Public Sub New(sourceAutonomousSystem As String, proposedHoldTime As Integer, routerId As IPv4Address, sequence As Integer)
            _SourceAutonomousSystem = sourceAutonomousSystem
            _ProposedHoldTime = proposedHoldTime
            _SourceRouterID = routerId
            _UpdateSequence = sequence

        End Sub

        Public Property Password() As String

        Public ReadOnly Property AutonomousSystem() As String
            Get
                Return _SourceAutonomousSystem
            End Get
        End Property

        Public ReadOnly Property HoldTime() As Integer
            Get
                Return _ProposedHoldTime
            End Get
        End Property

        Public ReadOnly Property SourceRouterId() As IPv4Address
            Get
                Return _SourceRouterID
            End Get
        End Property

        Public ReadOnly Property UpdateSequence() As Integer
            Get
                Return _UpdateSequence
            End Get
        End Property

        Public Overrides Sub ProcessMessage(peer As IMessageVisitor)

            peer.ProcessOpenMessage(Me)

        End Sub

    End Class

    ''' <summary>
    ''' Carries no data of its own; its type alone selects ProcessRefreshMessage.
    ''' </summary>
    Friend NotInheritable Class RefreshMessage
        Inherits BgpMessage

        Public Overrides Sub ProcessMessage(peer As IMessageVisitor)

            peer.ProcessRefreshMessage(Me)
        End Sub

    End Class

    Friend NotInheritable Class UpdateMessage
        Inherits BgpMessage

        Private ReadOnly _Identifier As Guid
        Private _AddedRoutes As IEnumerable(Of RouteItem)
        Private _WithdrawnRoutes As IEnumerable(Of RouteItem)

        Private _SequenceNumber As Integer

        ''' <summary>
        ''' Constructs a new instance.
        ''' </summary>
        Public Sub New(addedRoutes As IEnumerable(Of RouteItem), withdrawnRoutes As IEnumerable(Of RouteItem), sequenceNumber As Integer)
            MyBase.New()

            ' The route collections are stored by reference as given, so later changes to the
            ' caller's collections show through AddedRoutes and WithdrawnRoutes.
            _WithdrawnRoutes = withdrawnRoutes
            _AddedRoutes = addedRoutes
            ' A fresh Guid is made for each instance, so two updates with identical routes and
            ' sequence number still have different UpdateIds.
            _Identifier = Guid.NewGuid()

            _SequenceNumber = sequenceNumber

        End Sub

        Public ReadOnly Property SequenceNumber() As Integer
            Get
                Return _SequenceNumber
            End Get
        End Property

        Public ReadOnly Property AddedRoutes() As IEnumerable(Of RouteItem)
            Get
                Return _AddedRoutes
            End Get
        End Property

        Public ReadOnly Property WithdrawnRoutes() As IEnumerable(Of RouteItem)
            Get
                Return _WithdrawnRoutes
            End Get
        End Property

        Public ReadOnly Property UpdateId() As Guid
            Get
                Return _Identifier
            End Get
        End Property

        Public Overrides Sub ProcessMessage(peer As IMessageVisitor)

            peer.ProcessUpdateMessage(Me)

        End Sub

    End Class

#End Region

#End Region

End Namespace
