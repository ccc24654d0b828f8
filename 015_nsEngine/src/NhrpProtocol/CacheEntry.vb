' Represents one NHRP cache entry bound to an interface: a protected network, its next hop, the
' NBMA address that reaches it, and a list of pending requesters. The constructor checks and
' stores the addresses. Refresh and RefreshFromRequest later update the NBMA address from incoming
' requests. The INhrpEntry and Nhrp interface members are private explicit implementations, so
' callers reach the addresses and the activation and hold-timer flags only through those
' interfaces or through the public read-only properties.
Imports nsEngine
Imports System.Collections.Generic
Imports System.Linq

Namespace NhrpProtocol

    Partial Public Class CacheEntry : Inherits NextHop : Implements INhrpEntry
        Implements Nhrp.IEntryState            'Activation
        Implements Nhrp.IEntryTimer            'Timer

        ''' <summary>
        ''' All three addresses are required, and a null one throws ArgumentNullException naming
        ''' that parameter. A new entry starts active with an empty request list.
        ''' </summary>
        Public Sub New(ByVal interfaceName As String, ByVal networkAddress As IPv4Subnet, ByVal nextHopAddress As IPv4Address, ByVal nbmaAddress As IPv4Address)
            MyBase.New(interfaceName)
            If networkAddress Is Nothing Then
                Throw New ArgumentNullException("networkAddress")
            End If
            If nextHopAddress Is Nothing Then
                Throw New ArgumentNullException("nextHopAddress")
            End If
            If nbmaAddress Is Nothing Then
                Throw New ArgumentNullException("nbmaAddress")
            End If
            Me._NetworkAddress = networkAddress
            Me._NextHopAddress = nextHopAddress
            Me._NbmaAddress = nbmaAddress
            Me._Active = True
            Me._RequestID = New List(Of KeyValuePair(Of UInteger, IPv4Address))
            If nbmaAddress.ToString = "0.0.0.0" Then
                Me.State = EntryKind.Incomplete
            End If
        End Sub

        ''' <summary>
        ''' The hold timer is reset on every call. The NBMA address is taken from the request only
        ''' for entries that aren't static, so configured mappings keep their address.
        ''' </summary>
        Public Sub Refresh(ByVal request As IRequestInfo)
            Me.ResetHoldTimer()
            If Not Me.IsStatic() Then
                Me._NbmaAddress = request.SourceNbmaAddress   'source nbma address
            End If  'timer refresh is always done on acceptance
        End Sub

        ''' <summary>
        ''' Unlike Refresh, this overwrites the NBMA address whatever the entry kind. It does so
        ''' after ApplyRegistration has processed the request with the suffix flag.
        ''' </summary>
        Public Sub RefreshFromRequest(ByVal request As IRequestInfo, ByVal suffix As Boolean)
            Me.ApplyRegistration(request, suffix)
            Me._NbmaAddress = request.SourceNbmaAddress
        End Sub

        Public Sub SetEntryKind(ByVal value As EntryKind) 'configure variant
            Me.State = value
        End Sub

        ''' <summary>
        ''' Explicit interface implementations are private, so these accessors are reached only
        ''' through an INhrpEntry reference. Their setters write the same fields that the public
        ''' read-only properties return.
        ''' </summary>
        Private ReadOnly Property ClientNetworkAddress As IPv4Subnet Implements INhrpEntry.NetworkAddress
            Get
                Return Me._NetworkAddress
            End Get
        End Property

        Private Property ClientNextHopAddress As IPv4Address Implements INhrpEntry.NextHopAddress
            Get
                Return Me._NextHopAddress
            End Get
            Set(ByVal value As IPv4Address)
                Me._NextHopAddress = value
            End Set
        End Property

        Private Property ClientNbmaAddress As IPv4Address Implements INhrpEntry.NbmaAddress
            Get
                Return Me._NbmaAddress
            End Get
            Set(ByVal value As IPv4Address)
                Me._NbmaAddress = value
            End Set
        End Property

        Private ReadOnly Property ClientRequestID As IEnumerable(Of KeyValuePair(Of UInteger, IPv4Address)) Implements INhrpEntry.Requests
            Get
                Return Me._RequestID
            End Get
        End Property

        ''' <summary>
        ''' Every pending request is stored with the fixed key 1, so FormatDetailsWithRequests
        ''' prints Request ID: 1 for each one, with the address as the requester. Repeated addresses
        ''' are added again.
        ''' </summary>
        Public Sub AddPendingRequest(ByVal address As IPv4Address)
            Dim kvp As KeyValuePair(Of UInteger, IPv4Address) = _
                New KeyValuePair(Of UInteger, IPv4Address)(1UI, address)
            Me._RequestID.Add(kvp)
        End Sub

#Region " Private members "

        Dim _NetworkAddress As IPv4Subnet
        Dim _NextHopAddress As IPv4Address
        Dim _NbmaAddress As IPv4Address
        Dim _Active As Boolean
        ''' <summary>
        ''' Holds whether the hold-down timer is running; StartHoldingTimer sets it and
        ''' StopHoldingTimer clears it.
        ''' </summary>
        Dim _Timer As Boolean                           'Private
        ''' <summary>
        ''' Pairs of request ID and requester address, exposed read-only as INhrpEntry.Requests.
        ''' </summary>
        Dim _RequestID As List(Of KeyValuePair(Of UInteger, IPv4Address))

#End Region

#Region " Relocated from Interface Module "

        Public ReadOnly Property NextHopAddress() As IPv4Address
            Get
                Return Me._NextHopAddress
            End Get
        End Property

        Public ReadOnly Property NbmaAddress() As IPv4Address 'used in NHRP
            Get
                Return Me._NbmaAddress
            End Get
        End Property

        Private ReadOnly Property PeerNbmaAddress() As IPv4Address
            Get
                Return Me._NbmaAddress
            End Get
        End Property

        Private ReadOnly Property PeerNextHopAddress() As IPv4Address
            Get
                Return Me._NextHopAddress
            End Get
        End Property

#End Region

#Region " Interface Activation Pub "

        ''' <summary>
        ''' Checks run in priority order. A deactivated entry reports Deactivated even while its
        ''' timer runs. Next, a running hold timer reports Holddown. Only after that does
        ''' HasBeenRefreshed decide between Activated and Activating.
        ''' </summary>
        Private ReadOnly Property Activation As Nhrp.EntryState
            Get
                If Not Me._Active Then Return Nhrp.EntryState.Deactivated
                If Me._Timer Then Return Nhrp.EntryState.Holddown
                If Me.HasBeenRefreshed Then Return Nhrp.EntryState.Activated
                Return Nhrp.EntryState.Activating
            End Get
        End Property

        Private ReadOnly Property EntryName As String Implements Nhrp.IEntryState.Name
            Get
                Return Me.InterfaceName
            End Get
        End Property

        ''' <summary>
        ''' Deactivate and Activate only flip _Active; they leave the timer flag and the stored
        ''' addresses alone.
        ''' </summary>
        Private Sub Deactivate() Implements Nhrp.IEntryState.Deactivate
            Me._Active = False

        End Sub

        Private Sub Activate() Implements Nhrp.IEntryState.Activate
            Me._Active = True
        End Sub

        Private Sub StartHoldingTimer() Implements Nhrp.IEntryState.StartHoldingTimer
            Me._Timer = True
        End Sub

        Private Sub StopHoldingTimer() Implements Nhrp.IEntryState.StopHoldingTimer
            Me._Timer = False
        End Sub

        Private Function IsEntryDeleted() As Boolean Implements Nhrp.IEntryState.IsDeleted
            Return Me.IsDeleted
        End Function

        ''' <summary>
        ''' Reports the entry's age as elapsed hold time once it has been refreshed, and zero before
        ''' the first refresh.
        ''' </summary>
        Private ReadOnly Property HoldTime As TimeSpan Implements Nhrp.IEntryTimer.ElapsedTime
            Get
                If Me.HasBeenRefreshed Then Return Me.Age
                Return TimeSpan.Zero
            End Get
        End Property

#End Region

    End Class

End Namespace
