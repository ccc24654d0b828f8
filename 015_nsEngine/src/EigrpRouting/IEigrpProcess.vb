Namespace EigrpRouting
    ''' <summary>
    ''' One EIGRP autonomous system of a router, as the configuration writer reads it.
    ''' </summary>
    Friend Interface IEigrpProcess
        ReadOnly Property AddressFamily() As nsEngine.Common.ChecksumMode
        ReadOnly Property AutonomousSystem() As Integer
        ReadOnly Property AutoSummary() As Boolean
        ReadOnly Property DefaultInterface() As IEigrpInterface
        ReadOnly Property ExternalAD() As Integer
        ReadOnly Property Interfaces() As IEnumerable(Of IEigrpInterface)
        ReadOnly Property InternalAD() As Integer
        ReadOnly Property MetricParameters() As nsEngine.[global].EigrpPacketParameters
        ReadOnly Property Networks() As IEnumerable(Of KeyValuePair(Of String, String))
        ReadOnly Property PassiveInterfaceDefault() As Api.PassiveDefault
        ReadOnly Property RouterId() As nsEngine.IPv4Address
        ReadOnly Property Variance() As Integer
    End Interface

    ''' <summary>
    ''' The EIGRP settings of one interface within one autonomous system.
    ''' </summary>
    Friend Interface IEigrpInterface
        ReadOnly Property AuthenticationMode() As String
        ReadOnly Property HelloInterval() As Integer
        ReadOnly Property InterfaceName() As String
        ReadOnly Property IsDefaultInterface() As Boolean
        ReadOnly Property IsEnabled() As Boolean
        ReadOnly Property IsPassive() As Boolean
        ReadOnly Property KeychainName() As String
        ReadOnly Property NextHopSelf() As Boolean
        ReadOnly Property SplitHorizon() As Boolean
        ReadOnly Property Summaries() As IEnumerable(Of String)
    End Interface

    ''' <summary>
    ''' EIGRP packet counts, per interface or summed over interfaces.
    ''' </summary>
    Public Interface ITrafficCounters
        ReadOnly Property Acks() As Integer
        ReadOnly Property Hellos() As Integer
        ReadOnly Property Queries() As Integer
        ReadOnly Property Replies() As Integer
        ReadOnly Property Requests() As Integer
        ReadOnly Property Resets() As Integer
        ReadOnly Property SiaQueries() As Integer
        ReadOnly Property SiaReplies() As Integer
        ReadOnly Property Timeouts() As Integer
        ReadOnly Property Updates() As Integer
    End Interface
End Namespace
