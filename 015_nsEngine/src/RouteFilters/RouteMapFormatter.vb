Namespace RouteFilters
''' <summary>
''' Each function builds the text for one entry. Every line is written as a line break followed by
''' the text, so the result starts with a line break and has none at the end.
''' </summary>
Friend Module RouteMapFormatter
    Public Function ToConfigText(ByVal Rs As IRouteOptions) As String
        Dim sb As New System.Text.StringBuilder

        ' Because this line break comes first, entries can be concatenated directly and each
        ' header still lands on its own line.
        sb.AppendLine.AppendFormat("route-map {0} {1} {2}", Rs.Name, Rs.Type, Rs.SequenceNumber.ToString())
        If Not String.IsNullOrEmpty(Rs.Description) Then
            sb.AppendLine().AppendFormat(" description {0}", Rs.Description)
        End If

        If Rs.IpAddressAclGroupName.Count > 0 Then
            sb.AppendLine.AppendFormat(" match ip address {0}", String.Join(" ", Rs.IpAddressAclGroupName.ToArray))
        End If

        If Rs.IpAddressPrefixListGroupName.Count > 0 Then
            sb.AppendLine.AppendFormat(" match ip address prefix-list {0}", String.Join(" ", Rs.IpAddressPrefixListGroupName.ToArray))
        End If

        If Rs.IpNextHopAclName.Count > 0 Then
            sb.AppendLine().AppendFormat(" match ip next-hop {0}", String.Join(" ", Rs.IpNextHopAclName.ToArray))
        End If

        If Rs.IpNextHopPrefixListName.Count > 0 Then
            sb.AppendLine().AppendFormat(" match ip next-hop prefix-list {0}", String.Join(" ", Rs.IpNextHopPrefixListName.ToArray))
        End If

        If Rs.IpRouteSourceAclName.Count > 0 Then
            sb.AppendLine().AppendFormat(" match ip route-source {0}", String.Join(" ", Rs.IpRouteSourceAclName.ToArray))
        End If

        If Rs.IpRouteSourcePrefixListName.Count > 0 Then
            sb.AppendLine().AppendFormat(" match ip route-source prefix-list {0}", String.Join(" ", Rs.IpRouteSourcePrefixListName.ToArray))
        End If

        If Rs.[Interface].Count > 0 Then
            sb.AppendLine().AppendFormat(" match interface {0}", String.Join(" ", Rs.[Interface].ToArray))
        End If

        ' All metrics share one line. For example, 100 with deviation 5 followed by 200 prints "
        ' match metric 100 +- 5 200".
        If Rs.Metric.Count > 0 Then
            If Rs.Metric.Count > 0 Then
                sb.AppendLine().Append(" match metric")
            End If
            For Each metric In Rs.Metric.ToArray
                sb.AppendFormat(" {0}", metric.MetricValue)

                If metric.Deviation IsNot Nothing Then
                    sb.AppendFormat(" +- {0}", metric.Deviation)
                End If
            Next
        End If

        If Rs.Tag.Count > 0 Then
            sb.AppendLine().AppendFormat(" match tag {0}", String.Join(" ", Rs.Tag.ToArray))
        End If

        If Rs.LocalPreference.Count > 0 Then
            sb.AppendLine().AppendFormat(" match local-preference {0}", String.Join(" ", Rs.LocalPreference))
        End If

        ' Unlike the other match lists, each route type gets its own "match route-type" line.
        If Rs.RouteTypes.Count > 0 Then
            For Each x In Rs.RouteTypes.ToArray
                sb.AppendLine().AppendFormat(" match route-type {0}", x.ToString())
            Next
        End If

        If Rs.ASPathAccessListGroupName.Count > 0 Then
            sb.AppendLine().AppendFormat(" match as-path {0}", String.Join(" ", Rs.ASPathAccessListGroupName))
        End If


        ' SetMetric and SetMetric5Tuple are checked independently, so when both are set two "set
        ' metric" lines are printed.
        If Rs.SetMetric IsNot Nothing Then
            sb.AppendLine().AppendFormat(" set metric {0}", Rs.SetMetric.Value.ToString())
        End If
        If Rs.SetMetric5Tuple IsNot Nothing Then
            sb.AppendLine().AppendFormat(" set metric {0} {1} {2} {3} {4}", Rs.SetMetric5Tuple.Bandwidth.ToString(), Rs.SetMetric5Tuple.Throughput.ToString(), Rs.SetMetric5Tuple.DelayMsec.ToString(), Rs.SetMetric5Tuple.Reliability.ToString(), Rs.SetMetric5Tuple.Load.ToString())
        End If
        ' Any other MetricKind value prints no metric-type line.
        If Rs.SetMetricType = MetricKind.Type1 Then
            sb.AppendLine().Append(" set metric-type type-1")
        ElseIf Rs.SetMetricType = MetricKind.Type2 Then
            sb.AppendLine().Append(" set metric-type type-2")
        End If
        If Rs.SetTag IsNot Nothing Then
            sb.AppendLine().AppendFormat(" set tag {0}", Rs.SetTag.Value.ToString())
        End If
        If Rs.SetLocalPreference IsNot Nothing Then
            sb.AppendLine().AppendFormat(" set local-preference {0}", Rs.SetLocalPreference)
        End If
        If Rs.SetWeight IsNot Nothing Then
            sb.AppendLine().AppendFormat(" set weight {0}", Rs.SetWeight)
        End If
        ' Any origin other than Igp is printed as incomplete.
        If Rs.SetLevel IsNot Nothing Then
            If Rs.SetLevel.Value = BgpAttributes.BgpOrigin.Igp Then
                sb.AppendLine().Append(" set origin igp")
            Else
                sb.AppendLine().Append(" set origin incomplete")
            End If
        End If
        If Rs.SetASPath IsNot Nothing Then
            sb.AppendLine().AppendFormat(" set as-path prepend {0}", Rs.SetASPath.Value.ToString())
        End If
        If Rs.SetIpNextHop IsNot Nothing Then
            If Rs.UseVerifyAvailability Then
                sb.AppendLine().AppendFormat(" set ip next-hop verify-availability {0} {1} track {2}", Rs.SetIpNextHop.ToString(), Rs.TrackNo, Rs.RouteMapName)
            Else
                sb.AppendLine().AppendFormat(" set ip next-hop {0}", Rs.SetIpNextHop.ToString())
            End If
        End If
        If Rs.SetIpNextHopDefault IsNot Nothing Then
            sb.AppendLine().AppendFormat(" set ip default next-hop {0}", Rs.SetIpNextHopDefault.ToString())
        End If
        ' An empty string counts as unset, the same as Nothing.
        If Not String.IsNullOrEmpty(Rs.SetInterface) Then
            sb.AppendLine().AppendFormat(" set interface {0}", Rs.SetInterface)
        End If
        If Not String.IsNullOrEmpty(Rs.SetDefaultInterface) Then
            sb.AppendLine().AppendFormat(" set default interface {0}", Rs.SetDefaultInterface)
        End If


        Return sb.ToString
    End Function

    ''' <summary>
    ''' This output prints only a subset of the clauses. Description, local-preference and as-path
    ''' matches are left out, as are the local-preference, weight, origin and as-path sets. Both
    ''' section headers are always printed, even when their section is empty.
    ''' </summary>
    Public Function ToShowText(ByVal Rs As IRouteOptions) As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine().AppendFormat("route-map {0}, {1}, sequence {2}", Rs.Name, Rs.Type, Rs.SequenceNumber.ToString())
        sb.AppendLine().Append("  Match clauses:")

        If Rs.IpAddressAclGroupName.Count > 0 Then
            sb.AppendLine().AppendFormat("    ip address (access-lists): {0}", String.Join(" ", Rs.IpAddressAclGroupName.ToArray))
        End If

        If Rs.IpAddressPrefixListGroupName.Count > 0 Then
            sb.AppendLine().AppendFormat("    ip address prefix-lists: {0}", String.Join(" ", Rs.IpAddressPrefixListGroupName.ToArray))
        End If

        If Rs.IpNextHopAclName.Count > 0 Then
            sb.AppendLine().AppendFormat("    ip next-hop (access-lists): {0}", String.Join(" ", Rs.IpNextHopAclName.ToArray))
        End If

        If Rs.IpNextHopPrefixListName.Count > 0 Then
            sb.AppendLine().AppendFormat("    ip next-hop prefix-lists: {0}", String.Join(" ", Rs.IpNextHopPrefixListName.ToArray))
        End If


        If Rs.IpRouteSourceAclName.Count > 0 Then
            sb.AppendLine().AppendFormat("    ip route-source (access-lists): {0}", String.Join(" ", Rs.IpRouteSourceAclName.ToArray))
        End If

        If Rs.IpRouteSourcePrefixListName.Count > 0 Then
            sb.AppendLine().AppendFormat("    ip route-source prefix-lists: {0}", String.Join(" ", Rs.IpRouteSourcePrefixListName.ToArray))
        End If


        If Rs.[Interface].Count > 0 Then
            sb.AppendLine().AppendFormat("    interface {0}", String.Join(" ", Rs.[Interface].ToArray))
        End If
        If Rs.Metric.Count > 0 Then
            If Rs.Metric.Count > 0 Then
                sb.AppendLine().Append("    metric")
            End If
            For Each metric In Rs.Metric.ToArray
                sb.AppendFormat(" {0}", metric.MetricValue)

                If metric.Deviation IsNot Nothing Then
                    sb.AppendFormat(" +- {0}", metric.Deviation)
                End If
            Next
        End If

        If Rs.Tag.Count > 0 Then
            sb.AppendLine().AppendFormat("    tag {0}", String.Join(" ", Rs.Tag.ToArray))
        End If


        If Rs.RouteTypes.Count > 0 Then
            For Each x In Rs.RouteTypes.ToArray
                sb.AppendLine().AppendFormat("    route-type {0}", x.ToString())
            Next
        End If

        sb.AppendLine().Append("  Set clauses:")

        If Rs.SetMetric IsNot Nothing Then
            sb.AppendLine().AppendFormat("    metric {0}", Rs.SetMetric.Value.ToString())
        End If
        If Rs.SetMetric5Tuple IsNot Nothing Then
            sb.AppendLine().AppendFormat("    metric {0} {1} {2} {3} {4}", Rs.SetMetric5Tuple.Bandwidth.ToString(), Rs.SetMetric5Tuple.Throughput.ToString(), Rs.SetMetric5Tuple.DelayMsec.ToString(), Rs.SetMetric5Tuple.Reliability.ToString(), Rs.SetMetric5Tuple.Load.ToString())
        End If
        If Rs.SetMetricType = MetricKind.Type1 Then
            sb.AppendLine().Append("    metric-type type-1")
        ElseIf Rs.SetMetricType = MetricKind.Type2 Then
            sb.AppendLine().Append("    metric-type type-2")
        End If
        If Rs.SetTag IsNot Nothing Then
            sb.AppendLine().AppendFormat("    tag {0}", Rs.SetTag.Value.ToString())
        End If
        If Rs.SetIpNextHop IsNot Nothing Then
            If Rs.UseVerifyAvailability = True Then
                ' Any tracked state other than Up is shown as [down].
                If Rs.SetVerifyAvailabilitySetTrackAvailability = Monitoring.InterfaceKind.Up Then
                    sb.AppendLine().AppendFormat("    ip next-hop verify-availability {0} {1} track {2} [up]", Rs.SetIpNextHop.ToString(), Rs.TrackNo.ToString(), Rs.RouteMapName)
                Else
                    sb.AppendLine().AppendFormat("    ip next-hop verify-availability {0} {1} track {2} [down]", Rs.SetIpNextHop.ToString(), Rs.TrackNo.ToString(), Rs.RouteMapName)
                End If
            Else
                sb.AppendLine().AppendFormat("    ip next-hop {0}", Rs.SetIpNextHop.ToString())
            End If
        End If
        If Rs.SetIpNextHopDefault IsNot Nothing Then
            sb.AppendLine().AppendFormat("    ip default next-hop {0}", Rs.SetIpNextHopDefault.ToString())
        End If
        If Not String.IsNullOrEmpty(Rs.SetInterface) Then
            sb.AppendLine().AppendFormat("    interface {0}", Rs.SetInterface)
        End If
        If Not String.IsNullOrEmpty(Rs.SetDefaultInterface) Then
            sb.AppendLine().AppendFormat("    default interface {0}", Rs.SetDefaultInterface)
        End If
        ' The packet and byte counters are always printed, even when this entry is only used for
        ' routing updates or BGP paths.
        sb.AppendLine.AppendFormat("  Policy routing matches: {0} packets, {1} bytes", Rs.MatchedPackets, Rs.MatchedBytes)

        Return sb.ToString
    End Function
End Module
End Namespace
