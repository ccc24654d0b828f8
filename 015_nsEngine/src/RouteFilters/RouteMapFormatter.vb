Namespace RouteFilters
''' <summary>
''' Each function builds the text for one entry. Every line is written as a line break followed by
''' the text, so the result starts with a line break and has none at the end.
''' </summary>
Friend Module RouteMapFormatter
    ''' <summary>
    ''' Builds the configuration text for one entry: a header, then the match lines in a fixed
    ''' order, then the set lines. A list match with a Count of zero, or a set value that is
    ''' Nothing, adds no line, so an entry with no options is only the header. For example,
    ''' RouteName A, ActionText B, SequenceNumber 10 and one address ACL "10" give a line break,
    ''' "route-map A B 10", a line break, then " match ip address 10".
    ''' </summary>
    Public Function ToConfigText(ByVal Rs As IRouteOptions) As String
        ' One builder collects every line, and nothing is trimmed before returning, so the leading
        ' line break stays in the result.
        Dim sb As New System.Text.StringBuilder

        ' Because this line break comes first, entries can be concatenated directly and each
        ' header still lands on its own line.
        sb.AppendLine.AppendFormat("route-map {0} {1} {2}", Rs.RouteName, Rs.ActionText, Rs.SequenceNumber.ToString())
        ' IsNullOrEmpty treats Nothing and an empty string the same way, so a blank description
        ' prints no line.
        If Not String.IsNullOrEmpty(Rs.Description) Then
            sb.AppendLine().AppendFormat(" description {0}", Rs.Description)
        End If

        If Rs.AddressAclNames.Count > 0 Then
            ' The names are joined by single spaces onto one line, so ACLs 10 and 20 give " match
            ' ip address 10 20". Each list is read through Count before ToArray, so none of these
            ' list properties can be Nothing here.
            sb.AppendLine.AppendFormat(" match ip address {0}", String.Join(" ", Rs.AddressAclNames.ToArray))
        End If

        If Rs.AddressPrefixListNames.Count > 0 Then
            ' The prefix-list line is separate from the ACL line above it, so one entry can print
            ' both address matches.
            sb.AppendLine.AppendFormat(" match ip address prefix-list {0}", String.Join(" ", Rs.AddressPrefixListNames.ToArray))
        End If

        If Rs.NextHopAclNames.Count > 0 Then
            ' Next-hop matches follow the same pattern as the address matches, with an ACL line
            ' and then a prefix-list line.
            sb.AppendLine().AppendFormat(" match ip next-hop {0}", String.Join(" ", Rs.NextHopAclNames.ToArray))
        End If

        If Rs.NextHopPrefixListNames.Count > 0 Then
            sb.AppendLine().AppendFormat(" match ip next-hop prefix-list {0}", String.Join(" ", Rs.NextHopPrefixListNames.ToArray))
        End If

        If Rs.SourceAclNames.Count > 0 Then
            sb.AppendLine().AppendFormat(" match ip route-source {0}", String.Join(" ", Rs.SourceAclNames.ToArray))
        End If

        If Rs.SourcePrefixListNames.Count > 0 Then
            sb.AppendLine().AppendFormat(" match ip route-source prefix-list {0}", String.Join(" ", Rs.SourcePrefixListNames.ToArray))
        End If

        If Rs.InterfaceNames.Count > 0 Then
            sb.AppendLine().AppendFormat(" match interface {0}", String.Join(" ", Rs.InterfaceNames.ToArray))
        End If

        ' All metrics share one line. For example, 100 with deviation 5 followed by 200 prints "
        ' match metric 100 +- 5 200".
        If Rs.Metrics.Count > 0 Then
            If Rs.Metrics.Count > 0 Then
                ' The header line opened here receives every metric value. The loop below adds no
                ' line break, so values are appended to this line.
                sb.AppendLine().Append(" match metric")
            End If
            For Each metric In Rs.Metrics.ToArray
                sb.AppendFormat(" {0}", metric.MetricValue)

                ' Only Nothing suppresses the deviation. Any value that is set is printed after
                ' "+-" next to its metric.
                If metric.Deviation IsNot Nothing Then
                    sb.AppendFormat(" +- {0}", metric.Deviation)
                End If
            Next
        End If

        If Rs.Tags.Count > 0 Then
            sb.AppendLine().AppendFormat(" match tag {0}", String.Join(" ", Rs.Tags.ToArray))
        End If

        If Rs.LocalPreferences.Count > 0 Then
            ' LocalPreferences is passed to String.Join without ToArray, and the result is the
            ' same space-separated form as the other lists.
            sb.AppendLine().AppendFormat(" match local-preference {0}", String.Join(" ", Rs.LocalPreferences))
        End If

        ' Unlike the other match lists, each route type gets its own "match route-type" line.
        If Rs.RouteTypes.Count > 0 Then
            For Each x In Rs.RouteTypes.ToArray
                ' For example, two route types in the list produce two consecutive " match
                ' route-type" lines.
                sb.AppendLine().AppendFormat(" match route-type {0}", x.ToString())
            Next
        End If

        If Rs.AsPathListNumbers.Count > 0 Then
            ' AS-path list numbers are joined onto one line in the order of the collection.
            sb.AppendLine().AppendFormat(" match as-path {0}", String.Join(" ", Rs.AsPathListNumbers))
        End If


        ' SetMetric and SetMetric5Tuple are checked independently, so when both are set two "set
        ' metric" lines are printed.
        If Rs.Metric IsNot Nothing Then
            ' Value is read only after the Nothing check, so an unset metric never reaches it.
            sb.AppendLine().AppendFormat(" set metric {0}", Rs.Metric.Value.ToString())
        End If
        If Rs.InterfaceMetrics IsNot Nothing Then
            ' The five values always appear in this order: bandwidth, delay, reliability, load,
            ' MTU. When both metrics are set, this line comes after the single-value line.
            sb.AppendLine().AppendFormat(" set metric {0} {1} {2} {3} {4}", Rs.InterfaceMetrics.Bandwidth.ToString(), Rs.InterfaceMetrics.Delay.ToString(), Rs.InterfaceMetrics.Reliability.ToString(), Rs.InterfaceMetrics.Load.ToString(), Rs.InterfaceMetrics.Mtu.ToString())
        End If
        ' Any other MetricKind value prints no metric-type line.
        If Rs.MetricType = MetricKind.Type1 Then
            sb.AppendLine().Append(" set metric-type type-1")
        ElseIf Rs.MetricType = MetricKind.Type2 Then
            sb.AppendLine().Append(" set metric-type type-2")
        End If
        If Rs.Tag IsNot Nothing Then
            sb.AppendLine().AppendFormat(" set tag {0}", Rs.Tag.Value.ToString())
        End If
        If Rs.LocalPreference IsNot Nothing Then
            ' LocalPreference and Weight are formatted directly instead of through Value.
            ' AppendFormat writes the set value into the placeholder.
            sb.AppendLine().AppendFormat(" set local-preference {0}", Rs.LocalPreference)
        End If
        If Rs.Weight IsNot Nothing Then
            sb.AppendLine().AppendFormat(" set weight {0}", Rs.Weight)
        End If
        ' Any origin other than Igp is printed as incomplete.
        If Rs.SetLevel IsNot Nothing Then
            If Rs.SetLevel.Value = BgpAttributes.BgpOrigin.Igp Then
                sb.AppendLine().Append(" set origin igp")
            Else
                sb.AppendLine().Append(" set origin incomplete")
            End If
        End If
        If Rs.AsPathPrepend IsNot Nothing Then
            ' The prepend value is written as a single token after "set as-path prepend".
            sb.AppendLine().AppendFormat(" set as-path prepend {0}", Rs.AsPathPrepend.Value.ToString())
        End If
        If Rs.NextHopAddress IsNot Nothing Then
            ' VerifyAvailability is checked only when a next-hop address is set. Without an
            ' address, the flag has no effect on the output.
            If Rs.VerifyAvailability Then
                ' The verify form adds the tracker sequence number, then RouteMapName after
                ' "track", all on one line.
                sb.AppendLine().AppendFormat(" set ip next-hop verify-availability {0} {1} track {2}", Rs.NextHopAddress.ToString(), Rs.TrackerSequenceNumber, Rs.RouteMapName)
            Else
                sb.AppendLine().AppendFormat(" set ip next-hop {0}", Rs.NextHopAddress.ToString())
            End If
        End If
        If Rs.ConfiguredAddress IsNot Nothing Then
            ' The default next-hop is checked separately from the next-hop above, so both lines
            ' can appear.
            sb.AppendLine().AppendFormat(" set ip default next-hop {0}", Rs.ConfiguredAddress.ToString())
        End If
        ' An empty string counts as unset, the same as Nothing.
        If Not String.IsNullOrEmpty(Rs.InterfaceName) Then
            sb.AppendLine().AppendFormat(" set interface {0}", Rs.InterfaceName)
        End If
        If Not String.IsNullOrEmpty(Rs.DefaultInterfaceName) Then
            sb.AppendLine().AppendFormat(" set default interface {0}", Rs.DefaultInterfaceName)
        End If


        Return sb.ToString
    End Function

    ''' <summary>
    ''' This output prints only a subset of the clauses. Description, local-preference and as-path
    ''' matches are left out, as are the local-preference, weight, origin and as-path sets. Both
    ''' section headers are always printed, even when their section is empty.
    ''' </summary>
    Public Function ToShowText(ByVal Rs As IRouteOptions) As String
        ' Builds a status view of the same entry. The clauses are indented four spaces under
        ' two-space section headers, so this text cannot be used as configuration input.
        Dim sb As New System.Text.StringBuilder
        ' The header uses commas and the word "sequence", so SequenceNumber 10 with RouteName A
        ' and ActionText B gives "route-map A, B, sequence 10".
        sb.AppendLine().AppendFormat("route-map {0}, {1}, sequence {2}", Rs.RouteName, Rs.ActionText, Rs.SequenceNumber.ToString())
        ' The match header is written before any check. An entry with no matches therefore shows "
        ' Match clauses:" followed directly by "  Set clauses:".
        sb.AppendLine().Append("  Match clauses:")

        If Rs.AddressAclNames.Count > 0 Then
            sb.AppendLine().AppendFormat("    ip address (access-lists): {0}", String.Join(" ", Rs.AddressAclNames.ToArray))
        End If

        If Rs.AddressPrefixListNames.Count > 0 Then
            sb.AppendLine().AppendFormat("    ip address prefix-lists: {0}", String.Join(" ", Rs.AddressPrefixListNames.ToArray))
        End If

        If Rs.NextHopAclNames.Count > 0 Then
            sb.AppendLine().AppendFormat("    ip next-hop (access-lists): {0}", String.Join(" ", Rs.NextHopAclNames.ToArray))
        End If

        If Rs.NextHopPrefixListNames.Count > 0 Then
            sb.AppendLine().AppendFormat("    ip next-hop prefix-lists: {0}", String.Join(" ", Rs.NextHopPrefixListNames.ToArray))
        End If


        If Rs.SourceAclNames.Count > 0 Then
            sb.AppendLine().AppendFormat("    ip route-source (access-lists): {0}", String.Join(" ", Rs.SourceAclNames.ToArray))
        End If

        If Rs.SourcePrefixListNames.Count > 0 Then
            sb.AppendLine().AppendFormat("    ip route-source prefix-lists: {0}", String.Join(" ", Rs.SourcePrefixListNames.ToArray))
        End If


        If Rs.InterfaceNames.Count > 0 Then
            ' Both the interface match and the set interface line at the end print "    interface
            ' ...". Only the section they fall under tells them apart.
            sb.AppendLine().AppendFormat("    interface {0}", String.Join(" ", Rs.InterfaceNames.ToArray))
        End If
        If Rs.Metrics.Count > 0 Then
            If Rs.Metrics.Count > 0 Then
                ' The metric values are joined on this line just as in the configuration text, but
                ' without the "match" keyword.
                sb.AppendLine().Append("    metric")
            End If
            For Each metric In Rs.Metrics.ToArray
                sb.AppendFormat(" {0}", metric.MetricValue)

                If metric.Deviation IsNot Nothing Then
                    sb.AppendFormat(" +- {0}", metric.Deviation)
                End If
            Next
        End If

        If Rs.Tags.Count > 0 Then
            sb.AppendLine().AppendFormat("    tag {0}", String.Join(" ", Rs.Tags.ToArray))
        End If


        If Rs.RouteTypes.Count > 0 Then
            For Each x In Rs.RouteTypes.ToArray
                ' As in the configuration text, each route type gets its own indented line.
                sb.AppendLine().AppendFormat("    route-type {0}", x.ToString())
            Next
        End If

        sb.AppendLine().Append("  Set clauses:")

        If Rs.Metric IsNot Nothing Then
            ' Both metric forms print under the same "metric" label. If both are set, they appear
            ' as two consecutive lines.
            sb.AppendLine().AppendFormat("    metric {0}", Rs.Metric.Value.ToString())
        End If
        If Rs.InterfaceMetrics IsNot Nothing Then
            sb.AppendLine().AppendFormat("    metric {0} {1} {2} {3} {4}", Rs.InterfaceMetrics.Bandwidth.ToString(), Rs.InterfaceMetrics.Delay.ToString(), Rs.InterfaceMetrics.Reliability.ToString(), Rs.InterfaceMetrics.Load.ToString(), Rs.InterfaceMetrics.Mtu.ToString())
        End If
        If Rs.MetricType = MetricKind.Type1 Then
            sb.AppendLine().Append("    metric-type type-1")
        ElseIf Rs.MetricType = MetricKind.Type2 Then
            sb.AppendLine().Append("    metric-type type-2")
        End If
        If Rs.Tag IsNot Nothing Then
            sb.AppendLine().AppendFormat("    tag {0}", Rs.Tag.Value.ToString())
        End If
        If Rs.NextHopAddress IsNot Nothing Then
            ' The check against True behaves the same as the bare flag test in ToConfigText.
            If Rs.VerifyAvailability = True Then
                ' Any tracked state other than Up is shown as [down].
                If Rs.TrackerKind = Monitoring.InterfaceKind.Up Then
                    sb.AppendLine().AppendFormat("    ip next-hop verify-availability {0} {1} track {2} [up]", Rs.NextHopAddress.ToString(), Rs.TrackerSequenceNumber.ToString(), Rs.RouteMapName)
                Else
                    sb.AppendLine().AppendFormat("    ip next-hop verify-availability {0} {1} track {2} [down]", Rs.NextHopAddress.ToString(), Rs.TrackerSequenceNumber.ToString(), Rs.RouteMapName)
                End If
            Else
                sb.AppendLine().AppendFormat("    ip next-hop {0}", Rs.NextHopAddress.ToString())
            End If
        End If
        If Rs.ConfiguredAddress IsNot Nothing Then
            ' The default next-hop line is printed whether or not a regular next-hop is set.
            sb.AppendLine().AppendFormat("    ip default next-hop {0}", Rs.ConfiguredAddress.ToString())
        End If
        If Not String.IsNullOrEmpty(Rs.InterfaceName) Then
            sb.AppendLine().AppendFormat("    interface {0}", Rs.InterfaceName)
        End If
        If Not String.IsNullOrEmpty(Rs.DefaultInterfaceName) Then
            sb.AppendLine().AppendFormat("    default interface {0}", Rs.DefaultInterfaceName)
        End If
        ' The packet and byte counters are always printed, even when this entry is only used for
        ' routing updates or BGP paths.
        sb.AppendLine.AppendFormat("  Policy routing matches: {0} packets, {1} bytes", Rs.MatchCount, Rs.MatchScore)

        ' As in ToConfigText, the result starts with a line break and has none at the end. The
        ' counters line is always the last line.
        Return sb.ToString
    End Function
End Module
End Namespace
