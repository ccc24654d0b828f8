Imports nsEngine

Namespace EigrpRouting

''' <summary>
''' Represents an instance of EIGRP for IPv4.
''' </summary>
Friend Class Ipv4Family
    Implements IRouterConfigurator

    Private mNumber As Integer
    Private mEnabled As Boolean
    Private mActivation As ConfigResult

#Region "Construction"

    ''' <summary>
    ''' A new instance is enabled and stays Manual until ApplyConfig records another activation.
    ''' </summary>
    Public Sub New(pNumber As Integer)
        mNumber = pNumber
        mEnabled = True
        mActivation = ConfigResult.Manual
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets a number that identifies this instance among others of the same routing protocol on a router.
    ''' </summary>
    ''' <returns>The instance number.</returns>
    Public ReadOnly Property Number() As Integer Implements IRouterConfigurator.Number, IRouterConfigurator.ASNumber, IRouterConfigurator.AS_Number, IRouterConfigurator.as_num
        Get
            Return mNumber
        End Get
    End Property

    ''' <summary>
    ''' Gets the network layer protocol that this instance carries.
    ''' </summary>
    ''' <returns>The network layer protocol.</returns>
    Public ReadOnly Property Version() As Common.ChecksumMode Implements IRouterConfigurator.Version, IRouterConfigurator.ip_version, IRouterConfigurator.IpVersion, IRouterConfigurator.Type, IRouterConfigurator.mode, IRouterConfigurator.AddressFamily, IRouterConfigurator.AddressFamilyType
        Get
            Return Common.ChecksumMode.IPv4
        End Get
    End Property

    ''' <summary>
    ''' Gets a description of the instance in the format it is displayed in the _GUI.
    ''' </summary>
    ''' <returns>Instance description.</returns>
    Public ReadOnly Property ProtocolName() As String Implements IRouterConfigurator.ProtocolName
        Get
            Return "IPv4"
        End Get
    End Property

    Public ReadOnly Property ProtocolKeyword() As String
        Get
            Return "ip"
        End Get
    End Property

    ''' <summary>
    ''' Gets the destination multicast address that the instance uses when sending packets over an interface.
    ''' </summary>
    ''' <returns>The multicast address.</returns>
    Public ReadOnly Property MulticastAddress() As String Implements IRouterConfigurator.MulticastAddress, IRouterConfigurator.multicast_address, IRouterConfigurator.DestinationAddress
        Get
            ' The IPv4 multicast group reserved for EIGRP routers.
            Return "224.0.0.10"
        End Get
    End Property

    Public ReadOnly Property Activation() As ConfigResult Implements IRouterConfigurator.Activation
        Get
            Return mActivation
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns the zero-based positions of this instance's configured networks in the order the
    ''' sort leaves them. An instance with no networks gives an empty list.
    ''' </summary>
    Private Function GetSortedNetworkIndexes(ByRef InstanceMembers As router_type, _
                        ByVal InstanceNumber As Integer) As Generic.List(Of Integer)

        Dim index As Integer
        Dim i As Integer
        Dim ReturnCollection As New Generic.List(Of Integer)

        'first make a direction array a sorting array
        If InstanceMembers.rtr.eigrp_number_of_routes(InstanceNumber) > 0 Then
            ' VB sizes arrays by upper bound, so each array has count + 1 slots. Slot 0 stays
            ' Nothing and the networks occupy slots 1 to count.
            Dim sorted_array(InstanceMembers.rtr.eigrp_number_of_routes(InstanceNumber)) As String
            Dim direction_array(InstanceMembers.rtr.eigrp_number_of_routes(InstanceNumber)) As String

            For index = 0 To InstanceMembers.rtr.eigrp_number_of_routes(InstanceNumber) - 1
                sorted_array(index + 1) = InstanceMembers.rtr.eigrp_networks(InstanceNumber, index)
                direction_array(index + 1) = InstanceMembers.rtr.eigrp_networks(InstanceNumber, index)
            Next index

            'sort the direction arrays
            IP_Functions.Sort_Protocol_Networks(sorted_array, CShort(InstanceMembers.rtr.eigrp_number_of_routes(InstanceNumber)), False)

            ' start loop count at 1 instead of 0, I can't figure why the array is starting
            ' creating a temp empty item in here
            For i = 1 To InstanceMembers.rtr.eigrp_number_of_routes(InstanceNumber)
                ' IndexOf maps each sorted value back to its slot in the unsorted copy, and
                ' subtracting 1 makes it zero-based. For example, networks B, A sorted to A, B
                ' give [1, 0]. Duplicate networks all map to their first occurrence.
                ReturnCollection.Add(Array.IndexOf(direction_array, sorted_array(i)) - 1)
            Next i

        End If
        Return ReturnCollection

    End Function

    ''' <summary>
    ''' The running configuration of this instance, stored at index of the router's eigrp_AS:
    ''' "router eigrp N" with the lines that differ from the defaults, the networks in address
    ''' order, and "!"; nothing while the instance is not enabled. value is not used.
    ''' </summary>
    Public Function GetConfigLine(ByRef InstanceMembers As router_type, ByVal index As Integer, Optional ByVal value As String = "") As String Implements IRouterConfigurator.GetConfigLine
        If Not mEnabled Then Return ""
        Dim view As IEigrpProcess = New EigrpProcessView(InstanceMembers, index)
        Dim sb As New System.Text.StringBuilder
        sb.Append("router eigrp " & mNumber & vbCrLf)
        If view.Variance <> 1 Then sb.Append(" variance " & view.Variance & vbCrLf)
        With view.MetricParameters
            If .mK1 <> 1 Or .mK2 <> 0 Or .mK3 <> 1 Or .mK4 <> 0 Or .mK5 <> 0 Then sb.Append(String.Format(" metric weights 0 {0} {1} {2} {3} {4}", .mK1, .mK2, .mK3, .mK4, .mK5) & vbCrLf)
        End With
        If RouteRedistribution.IsRoutingProtocolRedistributing(InstanceMembers, "D") Then sb.Append(cmds_show.Show_REdistribution_Commands(InstanceMembers, "D"))
        sb.Append(ConfigWriter.FormatPassiveLines(view))
        For Each n As Integer In GetSortedNetworkIndexes(InstanceMembers, index)
            sb.Append(" network " & ConfigWriter.FormatNetworkEntry(InstanceMembers.rtr.eigrp_networks(index, n), InstanceMembers.rtr.eigrp_network_wcards(index, n)) & vbCrLf)
        Next
        If view.InternalAD <> 90 OrElse view.ExternalAD <> 170 Then sb.Append(" distance eigrp " & view.InternalAD & " " & view.ExternalAD & vbCrLf)
        If view.RouterId IsNot Nothing Then sb.Append(" eigrp router-id " & view.RouterId.ToString() & vbCrLf)
        If view.AutoSummary Then sb.Append(" auto-summary" & vbCrLf)
        sb.Append("!" & vbCrLf)
        Return sb.ToString()
    End Function


#Region "Enabled"

    ''' <summary>
    ''' Gets or sets a Boolean that is set to True if the instance is enabled.
    ''' </summary>
    ''' <returns>The status of the instance.</returns>
    Public Property Enabled() As Boolean Implements IRouterConfigurator.Enabled, IRouterConfigurator.IsEnabled
        Get
            Return mEnabled
        End Get
        Set(ByVal value As Boolean)
            mEnabled = value
        End Set
    End Property

#End Region

#Region "Summaries"

    Public ReadOnly Property SummaryComparer() As Generic.IComparer(Of EigrpInterfaceSummaryType) Implements IRouterConfigurator.SummaryComparer, IRouterConfigurator.AddedSummarySort
        Get
            Return New SummaryComparer()
        End Get
    End Property

    Public ReadOnly Property SummaryFormat() As String Implements IRouterConfigurator.SummaryFormat
        Get
            ' Unlike the IPv6 form, the last two values here are separated by a space rather than
            ' a slash.
            Return " {3} summary-address eigrp {0} {1} {2}"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Only records the activation; unlike the IPv6 family, this does not enable interfaces.
    ''' </summary>
    Public Sub ApplyConfig(ByVal InstanceMembers As router_type, ByVal pActivation As ConfigResult) Implements IRouterConfigurator.ApplyConfig
        mActivation = pActivation
    End Sub

    Public Function ShouldSummarize(ByVal pSummary As EigrpInterfaceSummaryType, ByVal pRoute As EigrpIPRoute) As Boolean Implements IRouterConfigurator.ShouldSummarize, IRouterConfigurator.SummaryCoversRoute
        Try
            ' A summary covers a route only when the summary prefix is no longer than the route's
            ' and the route destination falls inside the summary network and wildcard. A /16
            ' summary can cover a /24 route inside it but never a /8. If anything throws, the
            ' error is logged and the default False is returned.
            If ip_routines.Return_Subnet_Slash(pSummary.mSubnet) <= ip_routines.Return_Subnet_Slash(pRoute.mDestinationSubnet) AndAlso Common.IsIPv4CoveredByWildcard(pRoute.mDestination, pSummary.mNetwork, pSummary.mWildcard) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            LogError(ex.ToString(), "IPv4ASIdentity")
        End Try
    End Function

    ''' <summary>
    ''' A network (of a summary) is checked as an IPv4 address.
    ''' </summary>
    Public Function IsValidNetwork(ByVal network As String) As Boolean Implements IRouterConfigurator.IsValidNetwork
        Return IsValidHost(network)
    End Function

    Public Function IsValidHost(ByVal address As String) As Boolean Implements IRouterConfigurator.IsValidHost
        Return IPv4Address.IsValidAddress(address)
    End Function

    ''' <summary>
    ''' The argument is checked as an IPv4 subnet mask, not as a host address.
    ''' </summary>
    Public Function IsValidAddress(ByVal subnet As String) As Boolean Implements IRouterConfigurator.IsValidAddress
        Return IPv4Mask.IsValidMask(subnet)
    End Function

    Public Function MatchesWildcard(ByVal pIp As String, ByVal pNetwork As String, ByVal pWildcard As String) As Boolean Implements IRouterConfigurator.MatchesWildcard
        Return Common.IsIPv4CoveredByWildcard(pIp, pNetwork, pWildcard)
    End Function

    Public Function CountMatches(ByVal pMask As String) As Integer Implements IRouterConfigurator.CountMatches
        Return ip_routines.Return_Subnet_Slash(pMask)
    End Function

    Public Function Normalize(ByVal pMask As String) As String Implements IRouterConfigurator.Normalize
        Return Common.ConvertSubnetMaskToWildcardMask(pMask)
    End Function

    Public Function TryAssignAddress(ByRef pIntf As int_type, ByVal net As String, ByVal subnet As String) As Boolean Implements IRouterConfigurator.TryAssignAddress, IRouterConfigurator.IsRouteAllowedOnInterface
        ' Returns False only when the interface already has both this network portion and this
        ' mask. A difference in either one returns True.
        If Not (pIntf.ip_address_network_portion = net) Or (pIntf.ip_address_network_portion = net And Not (pIntf.subnet_mask = subnet)) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class

End Namespace
