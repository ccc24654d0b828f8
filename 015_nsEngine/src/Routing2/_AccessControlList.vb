' Defines the abstract route records that route-map entries match and change. RouteBase holds
' protocol, route type, administrative distance, metric, outgoing interface and an optional tag,
' and RouteEntry adds destination subnet, next hop and the address the route was learned from.
' RouteMapEntry.Matches reads these fields and Handle writes Tag and Metric.
Imports nsEngine

Namespace Routing2
Friend MustInherit Class RouteBase

    Public MustOverride Property Protocol As RouteCode
    Public MustOverride Property Type As RouteType2

#Region "Properties"

    Private _AdministrativeDistance As Integer
    Private _Metric As Integer
    Private _OutInterfaceName As String
    ''' <summary>
    ''' Nothing means untagged, and a route-map entry with match tags never matches such a route.
    ''' </summary>
    Private _Tag As Nullable(Of Integer)

#End Region

#Region "Property accessors"

    Public Property AdministrativeDistance As Integer
        Get
            Return Me._AdministrativeDistance

        End Get
        Set(ByVal value As Integer)
            Me._AdministrativeDistance = value

        End Set
    End Property

    Public Property Metric As Integer
        Get
            Return Me._Metric

        End Get
        Set(ByVal value As Integer)
            Me._Metric = value

        End Set
    End Property


    Public Property OutInterfaceName As String
        Get
            Return Me._OutInterfaceName

        End Get
        Set(ByVal value As String)
            Me._OutInterfaceName = value

        End Set
    End Property


    Public Property Tag As Integer?
        Get
            Return Me._Tag

        End Get
        Set(ByVal value As Integer?)
            Me._Tag = value

        End Set
    End Property


#End Region

End Class


Friend MustInherit Class RouteEntry
    Inherits RouteBase

#Region "Properties"

    Private _NetworkAddress As IPv4Subnet
    ''' <summary>
    ''' Next-hop ACL and prefix-list checks test this address as a /32 host subnet.
    ''' </summary>
    Private _NextHopAddress As IPv4Address
    ''' <summary>
    ''' Source ACL and prefix-list checks test this address as a /32.
    ''' </summary>
    Private _LearnedFromAddress As IPv4Address

#End Region

#Region "Property accessors"

    Public Property NetworkAddress As IPv4Subnet
        Get
            Return Me._NetworkAddress

        End Get
        Set(ByVal value As IPv4Subnet)
            Me._NetworkAddress = value

        End Set
    End Property

    Public Property NextHopAddress As IPv4Address
        Get
            Return Me._NextHopAddress

        End Get
        Set(ByVal value As IPv4Address)
            Me._NextHopAddress = value

        End Set
    End Property


    Public Property LearnedFromAddress As IPv4Address
        Get
            Return Me._LearnedFromAddress

        End Get
        Set(ByVal value As IPv4Address)
            Me._LearnedFromAddress = value

        End Set
    End Property


#End Region

End Class
End Namespace
