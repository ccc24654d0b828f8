' Represents a route redistributed into OSPF as an external entry built on Routing2.RouteEntry.
' The metric type chosen at construction fixes the route type as OE1 or OE2. Routes sort by
' network address, then by mask. Clone rebuilds a route through the constructor and then copies
' ExternalMetric.
Option Strict On
Option Explicit On

Namespace nsEngine
Friend Class OspfRedistributedRoute
    Inherits Routing2.RouteEntry
    Implements IComparable
    Implements ICloneable

    Public Enum RedistributedMetricType
        Type1 = 1
        Type2 = 2
    End Enum

    Public MetricType As RedistributedMetricType
    Public Overrides Property Protocol As Routing2.RouteCode
    Public Overrides Property Type As Routing2.RouteType2

    Public Property ExternalMetric As Integer

    ''' <summary>
    ''' pNetworkAddress must be an IPv4Subnet at run time, or the CType cast throws
    ''' InvalidCastException. Type1 yields OE1, and any other value, including the default Type2,
    ''' yields OE2.
    ''' </summary>
    Public Sub New(pNetworkAddress As IIPSubnet, pMetric As Integer, pProtocol As Routing2.RouteCode, Optional pMetricType As RedistributedMetricType = RedistributedMetricType.Type2)
        Metric = pMetric
        Me.NetworkAddress = CType(pNetworkAddress, IPv4Subnet)
        Me.MetricType = pMetricType
        If Me.MetricType = RedistributedMetricType.Type1 Then
            Me.Type = Routing2.RouteType2.OE1
        Else
            Me.Type = Routing2.RouteType2.OE2
        End If
        Me.Protocol = pProtocol
    End Sub


    ''' <summary>
    ''' Compares the ToDecimal values of the addresses first and looks at the masks only on a tie.
    ''' Two routes with equal addresses therefore sort by mask value, and 0 means both address and
    ''' mask match.
    ''' </summary>
    Public Function CompareTo(pObject As OspfRedistributedRoute) As Integer
        If NetworkAddress.Address.ToDecimal() < pObject.NetworkAddress.Address.ToDecimal() Then
            CompareTo = -1
        ElseIf NetworkAddress.Address.ToDecimal() > pObject.NetworkAddress.Address.ToDecimal() Then
            CompareTo = 1
        ElseIf NetworkAddress.Mask.ToDecimal() < pObject.NetworkAddress.Mask.ToDecimal() Then
            CompareTo = -1
        ElseIf NetworkAddress.Mask.ToDecimal() > pObject.NetworkAddress.Mask.ToDecimal() Then
            CompareTo = 1
        Else
            CompareTo = 0
        End If
    End Function

    'Implements IComparable.CompareTo
    Private Function IComparable_CompareTo(pObject As Object) As Integer Implements IComparable.CompareTo
        IComparable_CompareTo = Me.CompareTo(CType(pObject, OspfRedistributedRoute))
    End Function

    'Implements ICloneable.Clone
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        ICloneable_Clone = Me.Clone()
    End Function

    Friend Function Clone() As OspfRedistributedRoute
        Dim lClonedRoute As New OspfRedistributedRoute(Me.NetworkAddress, Me.Metric, Me.Protocol, Me.MetricType)
        lClonedRoute.ExternalMetric = Me.ExternalMetric
        Return lClonedRoute
    End Function

End Class
End Namespace
