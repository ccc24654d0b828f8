' Presents one EIGRP process of a router, and its interfaces, as read-only views over the router's
' per-process arrays, plus comparison and traffic-count helpers. EigrpProcessView and
' EigrpInterfaceView hold the router (and interface) with a process index and read the stored
' values on every property access. Nothing is cached, and Interfaces, Networks and Summaries build
' new lists on each read. The views implement IEigrpProcess and IEigrpInterface, the shapes
' ConfigWriter formats. SummaryComparer orders summary entries, TrafficCounters tallies packet
' counts one at a time, and TrafficCounterAggregate sums several counters on demand.
Namespace EigrpRouting
''' <summary>
''' EIGRP Interface Config class
''' </summary>
Class EigrpInterfaceView : Implements IEigrpInterface

    Dim mRouter As nsEngine.[global].router_type
    Dim mInterface As nsEngine.[global].int_type
    ''' <summary>
    ''' Index into the router's per-process arrays, not the AS number itself; the AS number is read
    ''' through eigrp_AS(mAsID).
    ''' </summary>
    Dim mAsID As Integer

    Public Sub New(ByVal router As nsEngine.[global].router_type, ByVal [interface] As nsEngine.[global].int_type, ByVal asIndex As Integer)
        mRouter = router
        mInterface = [interface]
        mAsID = asIndex
    End Sub

    Public ReadOnly Property KeychainName As String Implements IEigrpInterface.KeychainName
        Get
            ' Finds this interface's authentication entry for the process by AS number and address
            ' family; -1 means none, and the empty string then makes ConfigWriter omit the
            ' key-chain line.
            Dim mAuthenticationIndex = nsEngine.EigrpAuthentication.GetIndexOfEigrpAuthenticationByAS(mInterface.eigrp_authentication, mRouter.rtr.eigrp_AS(mAsID).ASNumber, mRouter.rtr.eigrp_AS(mAsID).AddressFamily)

            If mAuthenticationIndex <> -1 Then
                Return mInterface.eigrp_authentication(mAuthenticationIndex).keychainName
            End If

            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property AuthenticationMode As String Implements IEigrpInterface.AuthenticationMode
        Get
            ' Same lookup as KeychainName; the entry's hashAlgorithm is reported as the
            ' authentication mode.
            Dim mAuthenticationIndex = nsEngine.EigrpAuthentication.GetIndexOfEigrpAuthenticationByAS(mInterface.eigrp_authentication, mRouter.rtr.eigrp_AS(mAsID).ASNumber, mRouter.rtr.eigrp_AS(mAsID).AddressFamily)

            If mAuthenticationIndex <> -1 Then
                Return mInterface.eigrp_authentication(mAuthenticationIndex).hashAlgorithm
            End If
            Return String.Empty
        End Get

    End Property

    ''' <summary>
    ''' Backs IsDefaultInterface and always returns False, so ConfigWriter always writes these views
    ''' under their own interface name.
    ''' </summary>
    Public ReadOnly Property IsShutdown As Boolean Implements IEigrpInterface.IsDefaultInterface
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property InterfaceName As String Implements IEigrpInterface.InterfaceName
        Get
            Return mInterface.interface_name_pretty
        End Get
    End Property

    Public ReadOnly Property HelloInterval As Integer Implements IEigrpInterface.HelloInterval
        Get
            ' Stored per process index on the interface; ConfigWriter omits it when it is 5.
            Return mInterface.eigrp_ip_hello_interval(mAsID)
        End Get
    End Property

    Public ReadOnly Property NextHopSelf As Boolean Implements IEigrpInterface.NextHopSelf
        Get
            ' Next-hop-self and split horizon are also kept per process index, and ConfigWriter
            ' writes a "no" line only when they are False.
            Return mInterface.eigrp_next_hop_self(mAsID)
        End Get

    End Property

    Public ReadOnly Property IsPassive As Boolean Implements IEigrpInterface.IsPassive
        Get
            ' eigrp_Passive_interfaces lists, comma-separated, the interfaces that are exceptions
            ' to the passive default, and a listed interface gets the opposite of the default.
            ' Example: default Enabled and list "e1,e2" make e1 not passive and e3 passive. Names
            ' must equal interface_name_pretty exactly; nothing is trimmed.
            If mRouter.rtr.eigrp_Passive_interfaces(mAsID) IsNot Nothing Then
                For Each passiveInterface In mRouter.rtr.eigrp_Passive_interfaces(mAsID).Split(","c)
                    If passiveInterface = mInterface.interface_name_pretty Then Return mRouter.rtr.eigrp_passive_interface_default(mAsID) = Api.PassiveDefault.Disabled
                Next
            End If

            ' Not listed: passive exactly when the default is Enabled.
            Return mRouter.rtr.eigrp_passive_interface_default(mAsID) = Api.PassiveDefault.Enabled
        End Get
    End Property

    Public ReadOnly Property SplitHorizon As Boolean Implements IEigrpInterface.SplitHorizon
        Get
            Return mInterface.eigrp_split_horizons(mAsID)
        End Get
    End Property

    Public ReadOnly Property IsEnabled As Boolean Implements IEigrpInterface.IsEnabled
        Get
            ' ConfigWriter reads this only for IPv6 processes and writes shutdown when it is
            ' False.
            Return mInterface.eigrp_enabled(mAsID)
        End Get
    End Property

    Public ReadOnly Property Summaries As IEnumerable(Of String) Implements IEigrpInterface.Summaries
        Get
            Dim mSummaries As New List(Of String)

            ' IPv4 summaries render as "network mask" and IPv6 ones as "network/mSubnet" from the
            ' same two fields; the loop is bounded by eigrp_summaries_count, so a zero count gives
            ' an empty list.
            If mRouter.rtr.eigrp_AS(mAsID).AddressFamily = nsEngine.Common.ChecksumMode.IPv4 Then
                For intCount = 0 To mInterface.eigrp_summaries_count(mAsID) - 1
                    mSummaries.Add(String.Format("{0} {1}", mInterface.eigrp_summaries(mAsID)(intCount).mNetwork, mInterface.eigrp_summaries(mAsID)(intCount).mSubnet))
                Next
            Else
                For intCount = 0 To mInterface.eigrp_summaries_count(mAsID) - 1
                    mSummaries.Add(String.Format("{0}/{1}", mInterface.eigrp_summaries(mAsID)(intCount).mNetwork, mInterface.eigrp_summaries(mAsID)(intCount).mSubnet))
                Next
            End If

            Return mSummaries
        End Get
    End Property

End Class

''' <summary>
''' EIGRP Router Config class
''' </summary>
Class EigrpProcessView : Implements IEigrpProcess

    Dim _Router As nsEngine.[global].router_type
    ''' <summary>
    ''' An index into the per-process arrays, as in EigrpInterfaceView, not the AS number.
    ''' </summary>
    Dim _AsId As Integer

    Public Sub New(ByVal router As nsEngine.[global].router_type, ByVal asIndex As Integer)
        _Router = router
        _AsId = asIndex
    End Sub

    Public ReadOnly Property AddressFamily As nsEngine.Common.ChecksumMode Implements IEigrpProcess.AddressFamily
        Get
            Return _Router.rtr.eigrp_AS(_AsId).AddressFamily
        End Get
    End Property

    Public ReadOnly Property AutonomousSystem As Integer Implements IEigrpProcess.AutonomousSystem
        Get
            Return _Router.rtr.eigrp_AS(_AsId).ASNumber
        End Get
    End Property

    Public ReadOnly Property AutoSummary As Boolean Implements IEigrpProcess.AutoSummary
        Get
            Return _Router.rtr.eigrp_auto_summary(_AsId)
        End Get
    End Property

    Public ReadOnly Property DefaultInterface As IEigrpInterface Implements IEigrpProcess.DefaultInterface
        Get
            ' No default-interface view is provided; this always returns Nothing.
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Interfaces As IEnumerable(Of IEigrpInterface) Implements IEigrpProcess.Interfaces

        Get
            Dim mInterfaces As New List(Of IEigrpInterface)

            ' Router interfaces are 1-based and cover both built-in and created interfaces; each
            ' gets a new view bound to the same process index.
            For intCount As Integer = 1 To _Router.number_of_interfaces + _Router.number_of_Created_Interfaces
                mInterfaces.Add(New EigrpInterfaceView(_Router, _Router.[interface](intCount), _AsId))
            Next intCount

            Return mInterfaces
        End Get
    End Property

    Public ReadOnly Property Networks As IEnumerable(Of KeyValuePair(Of String, String)) Implements IEigrpProcess.Networks
        Get
            Dim mNetworks As New List(Of KeyValuePair(Of String, String))

            ' Each network is paired with the wildcard at the same position; ConfigWriter prints
            ' the wildcard only when it is not empty.
            For intCount = 0 To _Router.rtr.eigrp_number_of_routes(_AsId) - 1
                mNetworks.Add(New KeyValuePair(Of String, String)(_Router.rtr.eigrp_networks(_AsId, intCount), _Router.rtr.eigrp_network_wcards(_AsId, intCount)))
            Next

            Return mNetworks
        End Get
    End Property

    Public ReadOnly Property RouterId As nsEngine.IPv4Address Implements IEigrpProcess.RouterId
        Get
            ' Can be Nothing when no router ID is configured; ConfigWriter checks for that before
            ' writing the line.
            Return _Router.rtr.eigrp_configured_router_id(_AsId)
        End Get
    End Property

    Public ReadOnly Property ExternalAD As Integer Implements IEigrpProcess.ExternalAD
        Get
            ' Both distances pass through unchanged; ConfigWriter writes them only when either
            ' differs from 90 or 170.
            Return _Router.rtr.eigrp_external_AD(_AsId)
        End Get
    End Property

    Public ReadOnly Property InternalAD As Integer Implements IEigrpProcess.InternalAD
        Get
            Return _Router.rtr.eigrp_internal_AD(_AsId)
        End Get
    End Property

    Public ReadOnly Property MetricParameters As nsEngine.[global].EigrpPacketParameters Implements IEigrpProcess.MetricParameters
        Get
            Return _Router.rtr.eigrp_metric_parameters(_AsId)
        End Get
    End Property

    Public ReadOnly Property Variance As Integer Implements IEigrpProcess.Variance
        Get
            Return _Router.rtr.eigrp_variance(_AsId)
        End Get
    End Property

    Public ReadOnly Property PassiveInterfaceDefault As Api.PassiveDefault Implements IEigrpProcess.PassiveInterfaceDefault
        Get
            ' The same eigrp_passive_interface_default entry also drives IsPassive in each
            ' interface view, so both sides read one value.
            Return _Router.rtr.eigrp_passive_interface_default(_AsId)
        End Get
    End Property

End Class

Class SummaryComparer : Implements IComparer(Of nsEngine.[global].EigrpInterfaceSummaryType)
    Public Function Compare(ByVal x As nsEngine.[global].EigrpInterfaceSummaryType, ByVal y As nsEngine.[global].EigrpInterfaceSummaryType) As Integer Implements IComparer(Of nsEngine.[global].EigrpInterfaceSummaryType).Compare
        ' Entries are ordered by network through IPv4Address.CompareTo, so mNetwork must hold IPv4
        ' address text; ties fall back to a culture-sensitive String.Compare of the subnet text.
        Dim networkCompare As Integer = New nsEngine.IPv4Address(x.mNetwork).CompareTo(New nsEngine.IPv4Address(y.mNetwork))

        If networkCompare = 0 Then
            Return String.Compare(x.mSubnet, y.mSubnet)
        End If

        Return networkCompare

    End Function
End Class

''' <summary>
''' Holds ten independent packet counts, each starting at 0 and raised only through its own
''' Increment method; no member resets them.
''' </summary>
Public Class TrafficCounters : Implements ITrafficCounters
    Private mHellos As Integer
    Private mUpdates As Integer
    Private mQueries As Integer
    Private mReplies As Integer
    Private mAcks As Integer
    Private mRequests As Integer
    Private mSiaQueries As Integer
    Private mSiaReplies As Integer
    Private mTimeouts As Integer
    Private mResets As Integer

    Public Sub IncrementHellos()
        mHellos += 1
    End Sub

    Public Sub IncrementUpdates()
        mUpdates += 1
    End Sub

    Public Sub IncrementQueries()
        mQueries += 1
    End Sub

    Public Sub IncrementReplies()
        mReplies += 1
    End Sub

    Public Sub IncrementAcks()
        mAcks += 1
    End Sub

    Public Sub IncrementRequests()
        mRequests += 1
    End Sub

    Public Sub IncrementSiaQueries()
        mSiaQueries += 1
    End Sub

    Public Sub IncrementSiaReplies()
        mSiaReplies += 1
    End Sub

    Public Sub IncrementTimeouts()
        mTimeouts += 1
    End Sub

    Public Sub IncrementResets()
        mResets += 1
    End Sub

    Public ReadOnly Property Hellos As Integer Implements ITrafficCounters.Hellos
        Get
            Return mHellos
        End Get
    End Property

    Public ReadOnly Property Updates As Integer Implements ITrafficCounters.Updates
        Get
            Return mUpdates
        End Get
    End Property

    Public ReadOnly Property Acks As Integer Implements ITrafficCounters.Acks
        Get
            Return mAcks
        End Get
    End Property

    Public ReadOnly Property Requests As Integer Implements ITrafficCounters.Requests
        Get
            Return mRequests
        End Get
    End Property

    Public ReadOnly Property SiaQueries As Integer Implements ITrafficCounters.SiaQueries
        Get
            Return mSiaQueries
        End Get
    End Property

    Public ReadOnly Property SiaReplies As Integer Implements ITrafficCounters.SiaReplies
        Get
            Return mSiaReplies
        End Get
    End Property

    Public ReadOnly Property Queries As Integer Implements ITrafficCounters.Queries
        Get
            Return mQueries
        End Get
    End Property

    Public ReadOnly Property Replies As Integer Implements ITrafficCounters.Replies
        Get
            Return mReplies
        End Get
    End Property

    Public ReadOnly Property Timeouts As Integer Implements ITrafficCounters.Timeouts
        Get
            Return mTimeouts
        End Get
    End Property

    Public ReadOnly Property Resets As Integer Implements ITrafficCounters.Resets
        Get
            Return mResets
        End Get
    End Property

End Class

''' <summary>
''' Properties never cache: each read walks mInterfaces again and sums one field, so later
''' increments on the member counters show up, and an empty sequence gives 0.
''' </summary>
Public Class TrafficCounterAggregate : Implements ITrafficCounters
    ''' <summary>
    ''' Stores the sequence reference passed in, so a collection that changes later changes the
    ''' totals too.
    ''' </summary>
    Private mInterfaces As IEnumerable(Of ITrafficCounters)

    Friend Sub New(ByVal interfaces As IEnumerable(Of ITrafficCounters))
        mInterfaces = interfaces
    End Sub

    Public ReadOnly Property Hellos As Integer Implements ITrafficCounters.Hellos
        Get
            ' Enumerable.Sum over Integer is checked and throws OverflowException if a total
            ' exceeds Integer.MaxValue.
            Return mInterfaces.Sum(Function(Traffic) Traffic.Hellos)
        End Get
    End Property

    Public ReadOnly Property Updates As Integer Implements ITrafficCounters.Updates
        Get
            Return mInterfaces.Sum(Function(Traffic) Traffic.Updates)
        End Get
    End Property

    Public ReadOnly Property Acks As Integer Implements ITrafficCounters.Acks
        Get
            Return mInterfaces.Sum(Function(Traffic) Traffic.Acks)
        End Get
    End Property

    Public ReadOnly Property Requests As Integer Implements ITrafficCounters.Requests
        Get
            Return mInterfaces.Sum(Function(Traffic) Traffic.Requests)
        End Get
    End Property

    Public ReadOnly Property SiaQueries As Integer Implements ITrafficCounters.SiaQueries
        Get
            Return mInterfaces.Sum(Function(Traffic) Traffic.SiaQueries)
        End Get
    End Property

    Public ReadOnly Property SiaReplies As Integer Implements ITrafficCounters.SiaReplies
        Get
            Return mInterfaces.Sum(Function(Traffic) Traffic.SiaReplies)
        End Get
    End Property

    Public ReadOnly Property Queries As Integer Implements ITrafficCounters.Queries
        Get
            Return mInterfaces.Sum(Function(Traffic) Traffic.Queries)
        End Get
    End Property

    Public ReadOnly Property Replies As Integer Implements ITrafficCounters.Replies
        Get
            Return mInterfaces.Sum(Function(Traffic) Traffic.Replies)
        End Get
    End Property

    Public ReadOnly Property Timeouts As Integer Implements ITrafficCounters.Timeouts
        Get
            Return mInterfaces.Sum(Function(Traffic) Traffic.Timeouts)
        End Get
    End Property

    Public ReadOnly Property Resets As Integer Implements ITrafficCounters.Resets
        Get
            Return mInterfaces.Sum(Function(Traffic) Traffic.Resets)
        End Get
    End Property
End Class
End Namespace
