' Helpers for the EIGRP module: testing whether an interface's summaries cover a route, finding
' routes more specific than a summary range, resizing route arrays, converting route objects to
' records, choosing a router ID, logging through the router form's logger, picking administrative
' distance and gathering per-interface traffic counters. It also holds small data classes for
' negatable authentication and key chain settings and for redistribution records keyed by route
' entry. Several helpers catch exceptions, log them through Common.NetSimLogError, and return
' False or Nothing so callers keep running.
Imports nsEngine
Imports Forwarding
Imports Api

Namespace EigrpRouting
  Partial Friend Module EigrpFunctions

    ''' <summary>
    ''' Returns True at the first summary configured on this interface for the AS that covers the
    ''' route; an invalid AS index, no summaries or an exception all give False.
    ''' </summary>
    Private Function IsInterfaceSummarizingRoute(ByRef router As router_type, ByVal interfaceIndex As Integer, ByVal asIndex As Integer, ByRef route As EigrpIPRoute) As Boolean
      Try
        If IsAsIndexValid(router, asIndex) Then
          For r As Integer = 0 To router.[interface](interfaceIndex).eigrp_summaries_count(asIndex) - 1
            If router.rtr.eigrp_AS(asIndex).SummaryCoversRoute(router.[interface](interfaceIndex).eigrp_summaries(asIndex)(r), route) Then
              Return True
            End If
          Next
        End If
      Catch ex As Exception
        Common.NetSimLogError("Eigrp::IsInterfaceSummarizingRoute()", ex.ToString())
      End Try
      Return False
    End Function

    Private Function GetRouteIndexesCoveredBy(ByRef routes As List(Of EigrpRoute), ByVal network As String, ByVal subnet As String, ByVal wildcard As String) As LongCollection
      Try
        Dim indexes As New LongCollection()
        If routes IsNot Nothing Then
          For r As Integer = 0 To routes.Count - 1
            If ip_routines.Return_Subnet_Slash(routes(r).subnet) > ip_routines.Return_Subnet_Slash(subnet) AndAlso Common.IsIPv4CoveredByWildcard(routes(r).network, network, wildcard) Then
              indexes.Add(r)
            End If
          Next
        End If
        Return indexes
      Catch ex As Exception
        Common.NetSimLogError("Eigrp::GetEigrpRouteIndexesCoveredBy()", ex.ToString())
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' Resizes the caller's array in place because it is passed ByRef; a size of zero sets it to
    ''' Nothing, otherwise ReDim Preserve keeps existing elements, so growing 3 elements to size 5
    ''' keeps indices 0 to 2 and adds 3 and 4, while shrinking drops the tail.
    ''' </summary>
    Private Sub VerifyRouteArraySize(ByVal size As Integer, ByRef routes As EigrpIPRoute())
      Try
        Dim currentSize As Integer
        If routes Is Nothing Then
          currentSize = 0
        Else
          ' Arrays here are zero-based, so the upper bound plus one is the element count.
          currentSize = UBound(routes, 1) + 1
        End If
        If size <> currentSize Then
          If size = 0 Then
            routes = Nothing
          Else
            ReDim Preserve routes(size - 1)
          End If
        End If
      Catch ex As Exception
        Common.NetSimLogError("Eigrp::VerifyRouteArraySize(...)", ex.ToString())
      End Try
    End Sub

    ''' <summary>
    ''' Copies the route's metrics and destination into a record; MTU, reliability and load are
    ''' always set to fixed values rather than taken from the route. A Nothing route is logged and
    ''' still returns an empty record, whereas an exception returns Nothing.
    ''' </summary>
    Private Function ConvertRouteToRouteUdt(ByRef route As EigrpRoute, Optional ByVal useDefaults As Boolean = True) As EigrpIPRoute
      Try
        Dim routeUdt As New EigrpIPRoute()
        If route IsNot Nothing Then
          With route
            routeUdt.mType = "Internal"
            routeUdt.mNextHop = route.NextHop
            routeUdt.mDelay = .Delay
            routeUdt.mBandwidth = .Bandwidth
            routeUdt.mMtu = -1
            routeUdt.mHopCount = .HopCount
            routeUdt.mReliability = MaxReliability
            routeUdt.mLoad = 1
            routeUdt.mDestination = .network
            routeUdt.mDestinationSubnet = .subnet
            routeUdt.mDestinationWildcard = .Wildcard
            routeUdt.mTag = .Tag
            routeUdt.mLocalViaInterfaces = .SuccessorsViaInterfaceNames
            routeUdt.mLocalIsManualSummary = .IsManualSummary
            ' External details are filled only for external routes, so internal records leave
            ' those fields unset.
            If route.IsExternal Then
              routeUdt.mType = "External"
              routeUdt.mExternalProtocol = .ExternalProtocol
              routeUdt.mExternalMetric = .ExternalMetric
              routeUdt.mOriginatingAS = .OriginatingAS
              routeUdt.mOriginatingRouter = .OriginatingRouter
            End If
          End With
        Else
          Common.NetSimLogError("Eigrp::ConvertRouteObjToRouteUdt(...)", "Object parameter is not instantiated.")
        End If
        Return routeUdt
      Catch ex As Exception
        Common.NetSimLogError("Eigrp::ConvertRouteObjToRouteUdt(...)", ex.ToString())
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' Picks the highest address among up loopbacks that have an address, scanning only created
    ''' interfaces, which start after the physical ones. If none qualify, it falls back to every
    ''' interface from index 1 that is neither loopback nor IPV6 and has an address, ignoring its
    ''' state; no candidates gives Nothing.
    ''' </summary>
    Private Function SelectRouterId(ByRef router As router_type) As IPv4Address
      Dim candidates As New List(Of IPv4Address)()
      Dim index As Integer
      For index = router.number_of_interfaces + 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
        ' LCase makes the state comparison case-insensitive.
        If router.[interface](index).interface_type = "LOOPBACK" AndAlso LCase(router.[interface](index).protocol_state) = "up" AndAlso Not String.IsNullOrEmpty(router.[interface](index).ip_Address) Then
          candidates.Add(New IPv4Address(router.[interface](index).ip_Address))
        End If
      Next
      If candidates.Count = 0 Then
        For index = 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
          If router.[interface](index).interface_type <> "LOOPBACK" AndAlso router.[interface](index).interface_type <> "IPV6" AndAlso Not String.IsNullOrEmpty(router.[interface](index).ip_Address) Then
            candidates.Add(New IPv4Address(router.[interface](index).ip_Address))
          End If
        Next
      End If
      If candidates.Count > 0 Then
        Return AddressHelper.MaxAddress(candidates)
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Each line is written as its own debugging entry on the router's form logger.
    ''' </summary>
    Private Sub LogMessages(ByRef router As router_type, ByVal messages As String())
      For Each line As String In messages
        frmrouter(router.my_router_number).Logger.LogDebugging(line)
      Next
    End Sub

    Private Sub LogRouterEvent(ByRef router As router_type, ByVal message As String)
      frmrouter(router.my_router_number).Logger.LogNotice(message)
    End Sub

    Private Sub LogRouterDebug(ByRef router As router_type, ByVal message As String)
      ' Passing the message as an argument to a "{0}" format keeps braces inside the message from
      ' being read as placeholders.
      frmrouter(router.my_router_number).Logger.LogInformationalFormat("{0}", message)
    End Sub

    Private Sub LogMessage(ByRef router As router_type, ByVal message As String)
      frmrouter(router.my_router_number).Logger.LogDebugging(message)
    End Sub

    ''' <summary>
    ''' Return the administrative distance
    ''' based on internal/external status.
    ''' </summary>
    Private Function GetAdministrativeDistance(ByRef router As router_type, ByVal asIndex As Integer, route As EigrpRoute) As Integer
      Dim administrative_distance As Integer
      ' Internal and external distances are kept per AS, so the same route type can have different
      ' distances in different autonomous systems.
      If route.IsExternal = True Then
        administrative_distance = router.rtr.eigrp_external_AD(asIndex)
      Else
        administrative_distance = router.rtr.eigrp_internal_AD(asIndex)
      End If
      Return administrative_distance
    End Function

    ''' <summary>
    ''' Produces one counter set per interface, physical and created alike, in index order starting
    ''' at 1.
    ''' </summary>
    Friend Function GetEigrpTraffic(ByVal router As router_type, ByVal asIndex As Integer) As IEnumerable(Of ITrafficCounters)
      Dim traffic As New List(Of ITrafficCounters)()
      For index As Integer = 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
        traffic.Add(CType(router.[interface](index).EigrpTraffic(asIndex), ITrafficCounters))
      Next
      Return traffic
    End Function

    ''' <summary>
    ''' Negatable authentication setting; the one-argument constructor chains with an empty hash
    ''' algorithm.
    ''' </summary>
    Public Class AuthenticationParams
      Inherits NegatableFlag

      Public Sub New(ByVal negated As Boolean)
        Me.New(negated, String.Empty)
      End Sub

      Public Sub New(ByVal negated As Boolean, ByVal hashAlgorithm As String)
        Me.Negated = negated
        Me.HashAlgorithm = hashAlgorithm
      End Sub

      Public Property HashAlgorithm As String
    End Class

    ''' <summary>
    ''' Negatable key chain setting; the one-argument constructor chains with an empty key chain
    ''' name.
    ''' </summary>
    Public Class KeyChainCondition
      Inherits NegatableFlag

      Public Sub New(ByVal negated As Boolean)
        Me.New(negated, String.Empty)
      End Sub

      Public Sub New(ByVal negated As Boolean, ByVal keyChainName As String)
        Me.Negated = negated
        Me.KeyChainName = keyChainName
      End Sub

      Public Property KeyChainName As String
    End Class

    ''' <summary>
    ''' Pairs a route entry with its legacy mail record and whether it has been redistributed.
    ''' </summary>
    Friend Class RedistributionRecord

      Public Sub New(ByVal route As RouteEntry, ByVal legacyRoute As routing_table_mail_type, ByVal redistributed As Boolean)
        Me.Route = route
        Me.LegacyRoute = legacyRoute
        Me.Redistributed = redistributed
      End Sub

      Public Property Route As RouteEntry

      Public Property LegacyRoute As routing_table_mail_type

      Public Property Redistributed As Boolean
    End Class

    Friend Class RedistributionBucket

      Public Property Routes As Dictionary(Of RouteEntry, RedistributionRecord)

      Public Sub New()
        ' Creating the dictionary here means Routes is usable immediately after construction
        ' without a null check.
        Routes = New Dictionary(Of RouteEntry, RedistributionRecord)()
      End Sub
    End Class

  End Module
End Namespace
