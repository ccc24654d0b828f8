' Holds one OSPF route: destination subnet, next hop, outgoing interface, metric and route type,
' plus area, process, tag, ASBR and removal state. A route is created with New and then filled by
' Initialize, which also sets administrative distance 110. The IRoute members are read-only views
' of the same private fields. Routes sort by network address only, and Clone rebuilds a route
' through Initialize before copying the extra state.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace nsEngine
<ProgId("OspfRoute_NET.OspfRoute")>
Public Class OspfRoute
    Implements IComparable
    Implements IRoute
    Implements ICloneable

    Public Enum eOspfRouteType
        O = 1
        OIA = 2
        ON1 = 3
        ON2 = 4
        OE1 = 5
        OE2 = 6
    End Enum

    Private mMetric As Integer
    Private mNetworkAddress As IIPSubnet
    Private mNextHopAddress As IIPAddress
    Private mOutgoingInterface As String
    Private mProcessID As Integer

    Private mIsMarkedForRemoval As Boolean
    Private mAreaID As Integer

    Private mType As eOspfRouteType
    Private mIsAsbr As Boolean
    Private mTag As Integer

    Private Sub Class_Initialize_Renamed()

    End Sub
    ''' <summary>
    ''' New leaves every field at its default, so Initialize must run before CompareTo or the
    ''' address properties are used. Until then mNetworkAddress is Nothing and mType is 0.
    ''' </summary>
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Initialize can be called again to overwrite the route's core fields. Each call resets
    ''' AdministrativeDistance to 110, which discards any value set before it.
    ''' </summary>
    Public Sub Initialize(pNetworkAddress As IIPSubnet,
                          pNextHopAddress As IIPAddress,
                          pOutgoingInterface As String,
                          pMetric As Integer,
                          Optional pRouteType As eOspfRouteType = eOspfRouteType.O)
        mMetric = pMetric
        mOutgoingInterface = pOutgoingInterface
        mType = pRouteType
        mNextHopAddress = pNextHopAddress
        mNetworkAddress = pNetworkAddress
        Me.AdministrativeDistance = 110
    End Sub

    Public Property AdministrativeDistance As Integer

    ' Implements IRoute.IsMarkedForRemoval
    Private ReadOnly Property IRoute_IsMarkedForRemoval() As Boolean Implements IRoute.IsMarkedForRemoval
        Get
            Return mIsMarkedForRemoval
        End Get
    End Property

    ' Implements IRoute.Metric
    Private ReadOnly Property IRoute_Metric() As Integer Implements IRoute.Metric
        Get
            IRoute_Metric = mMetric
        End Get
    End Property

    ' Implements IRoute.NetworkAddress
    Private ReadOnly Property IRoute_NetworkAddress() As IIPSubnet Implements IRoute.NetworkAddress
        Get
            IRoute_NetworkAddress = mNetworkAddress
        End Get
    End Property

    ' Implements IRoute.NextHopAddress
    Private ReadOnly Property IRoute_NextHopAddress() As IIPAddress Implements IRoute.NextHopAddress
        Get
            IRoute_NextHopAddress = mNextHopAddress
        End Get
    End Property

    ' Implements IRoute.OutgoingInterface
    Private ReadOnly Property IRoute_OutgoingInterface() As String Implements IRoute.OutgoingInterface
        Get
            IRoute_OutgoingInterface = mOutgoingInterface
        End Get
    End Property

    ' Implements IRoute.RouteType
    Private ReadOnly Property IRoute_RouteType() As String Implements IRoute.RouteType
        Get
            ' The IRoute route type is the display text from RouteType, not the enum value.
            IRoute_RouteType = RouteType
        End Get
    End Property

    ''' <summary>
    ''' Tag is stored in mTag. The same value is returned through IRoute.Tag and copied by Clone.
    ''' </summary>
    Public Property Tag As Integer
        Get
            Tag = mTag
        End Get
        Set(value As Integer)
            mTag = value
        End Set
    End Property

    ' Implements IRoute.Tag
    Private ReadOnly Property IRoute_Tag() As Integer Implements IRoute.Tag
        Get
            IRoute_Tag = mTag
        End Get
    End Property

    Public ReadOnly Property NetworkAddress() As IIPSubnet
        Get
            NetworkAddress = mNetworkAddress
        End Get
    End Property

    Public Property ProcessID() As Integer
        Get
            ProcessID = mProcessID
        End Get
        Set(value As Integer)
            mProcessID = value
        End Set
    End Property

    Public ReadOnly Property Metric() As Integer
        Get
            Metric = mMetric
        End Get
    End Property

    Public Property AreaID() As Integer
        Get
            AreaID = mAreaID
        End Get
        Set(value As Integer)
            mAreaID = value
        End Set
    End Property

    Public ReadOnly Property NextHopAddress() As IIPAddress
        Get
            NextHopAddress = mNextHopAddress
        End Get
    End Property

    Public ReadOnly Property OutInterfaceName() As String
        Get
            OutInterfaceName = mOutgoingInterface
        End Get
    End Property

    ''' <summary>
    ''' Once MarkForRemoval sets this flag, no member of this class clears it. Clone carries it over
    ''' to the copy.
    ''' </summary>
    Public ReadOnly Property IsMarkedForRemoval() As Boolean
        Get
            Return mIsMarkedForRemoval
        End Get
    End Property

    Public Property ExternalMetric() As Integer


    Public Property IsAsbr() As Boolean
        Get
            Return mIsAsbr
        End Get
        Set
            mIsAsbr = value
        End Set
    End Property

    ''' <summary>
    ''' Maps mType to its display code. Any value not matched above, including 0 when Initialize was
    ''' never called, falls through to O N2.
    ''' </summary>
    Public ReadOnly Property RouteType() As String
        Get
            If mType = eOspfRouteType.O Then
                Return "O"
            ElseIf mType = eOspfRouteType.OE1 Then
                Return "O E1"
            ElseIf mType = eOspfRouteType.OE2 Then
                Return "O E2"
            ElseIf mType = eOspfRouteType.OIA Then
                Return "O IA"
            ElseIf mType = eOspfRouteType.ON1 Then
                Return "O N1"
            Else
                Return "O N2"
            End If
        End Get
    End Property

    Friend ReadOnly Property OspfRouteType() As eOspfRouteType
        Get
            OspfRouteType = mType
        End Get
    End Property

    ''' <summary>
    ''' Ordering depends only on the network addresses, so two routes to the same subnet with
    ''' different next hops or metrics compare as 0.
    ''' </summary>
    Public Function CompareTo(pObject As OspfRoute) As Integer
        CompareTo = mNetworkAddress.CompareTo(pObject.NetworkAddress)
    End Function

    ''' <summary>
    ''' The argument must be an OspfRoute, or the cast throws InvalidCastException.
    ''' </summary>
    Private Function IComparable_CompareTo(pObject As Object) As Integer Implements IComparable.CompareTo
        IComparable_CompareTo = Me.CompareTo(CType(pObject, OspfRoute))
    End Function

    Public Sub MarkForRemoval()
        mIsMarkedForRemoval = True
    End Sub


    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        ICloneable_Clone = Me.Clone()
    End Function

    ''' <summary>
    ''' Re-creates the route through Initialize, which sets AdministrativeDistance to 110, so the
    ''' source's distance is copied afterwards to override it. ProcessID, AreaID and ExternalMetric
    ''' are not copied and stay 0 on the clone.
    ''' </summary>
    Friend Function Clone() As OspfRoute
        Dim lClonedRoute As OspfRoute

        lClonedRoute = New OspfRoute
        lClonedRoute.Initialize(mNetworkAddress, mNextHopAddress, mOutgoingInterface, mMetric, mType)
        If mIsMarkedForRemoval Then
            lClonedRoute.MarkForRemoval()
        End If
        lClonedRoute.AdministrativeDistance = Me.AdministrativeDistance
        lClonedRoute.IsAsbr = Me.IsAsbr
        lClonedRoute.Tag = mTag
        Clone = lClonedRoute
    End Function

    ''' <summary>
    ''' Returns ProcessID converted to text, so a route whose ProcessID is 10 reports 10.
    ''' </summary>
    Public ReadOnly Property SourceAS As String
        Get
            Return CStr(mProcessID)
        End Get
    End Property

End Class
End Namespace
