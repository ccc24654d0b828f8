' Prints a detailed text report for each BGP session in a sequence, one report after another. The
' report covers the peer's identity and link type, its state and timers, a message counter table
' filled from MessageCounters, filter-list policy, prefix counts, and connection details. Only
' some lines come from session data; the rest are fixed text. The constructor only stores the
' sequence, so it is enumerated when WriteRoutes runs.
Namespace Bgp
Friend Class NeighborDetailsWriter
    Implements Api.CommandBase

    ''' <summary>
    ''' This sequence is enumerated once per WriteRoutes call, and each session it yields produces
    ''' one full report.
    ''' </summary>
    Private _Neighbors As IEnumerable(Of IBgpSession)

    Public Sub New(ByVal neighbors As IEnumerable(Of IBgpSession))
        Me._Neighbors = neighbors
    End Sub

    Public Sub WriteRoutes(ByVal e As Api.CommandOutput) Implements Api.CommandBase.WriteRoutes

        For Each n In Me._Neighbors

            Dim link_type As String
            ' Every link type other than Internal is reported as an external link.
            If n.LinkType = LinkType.Internal Then
                link_type = "internal link"
            Else
                link_type = "external link"
            End If

            e.AppendLine().AppendFormat("BGP neighbor is {0}, remote AS {1}, {2}", n.Neighbor, n.RemoteAS, link_type)
            e.AppendLine().AppendFormat("  BGP version 4, remote router ID {0}", n.RemoteRouterID)

            Dim state_name As String

            ' Idle and Connect are both shown as "Idle", with no uptime, last read/write or timer
            ' line. The state_name set here is reused later for the connection state line.
            If n.State = AccessLists.PeerState.Idle OrElse n.State = AccessLists.PeerState.Connect Then
                state_name = "Idle"
                e.AppendLine().AppendFormat("  BGP state = Idle")
            Else
                ' A state that is none of Idle, Connect, Established or Active is labelled
                ' "Updating".
                If n.State = AccessLists.PeerState.Established Then
                    state_name = "Established"
                ElseIf n.State = AccessLists.PeerState.Active Then
                    state_name = "Active"
                Else
                    state_name = "Updating"
                End If
                ' The backslashes make the colons literal in the custom format string, so each
                ' time value prints as hours:minutes:seconds.
                e.AppendLine().AppendFormat("  BGP state = {0}, up for {1}", state_name, n.Uptime.ToString("hh\:mm\:ss"))
                e.AppendLine().AppendFormat("  Last read {0}, last write {1}, hold time is {2}, keepalive interval is {3} seconds", n.LastRead.ToString("hh\:mm\:ss"), n.LastWrite.ToString("hh\:mm\:ss"), n.Holdtime, n.Keepalive)
            End If

            ' This line needs both values. If only the hold time or only the keepalive is
            ' configured, no configured-timer line is written.
            If n.ConfiguredHoldtime IsNot Nothing AndAlso n.ConfiguredKeepalive IsNot Nothing Then
                e.AppendLine().AppendFormat("  Configured hold time is {0}, keepalive interval is {1} seconds", n.ConfiguredHoldtime.Value, n.ConfiguredKeepalive.Value)
            End If
            e.AppendLine().Append("  Neighbor capabilities")
            e.AppendLine().Append("    Route refresh: advertised and received (old & new)")
            e.AppendLine().Append("    Address family IPv4 Unicast: advertised and received")
            e.AppendLine().Append("  Message statistics")
            e.AppendLine().Append("    InQ depth is 0")
            e.AppendLine().Append("    OutQ depth is 0")
            ' Each row puts its label left-aligned in 14 characters, then the sent and received
            ' values right-aligned in 11 characters each. The header row uses an empty label so
            ' that "Sent" and "Rcvd" sit above the number columns.
            e.AppendLine().AppendFormat("    {0,-14}{1,11}{2,11}", "", "Sent", "Rcvd")
            e.AppendLine().AppendFormat("    {0,-14}{1,11}{2,11}", "Opens:", n.MessageStatistics.OpensSent, n.MessageStatistics.OpensReceived)
            e.AppendLine().AppendFormat("    {0,-14}{1,11}{2,11}", "Notifications:", n.MessageStatistics.NotificationsSent, n.MessageStatistics.NotificationsReceived)
            e.AppendLine().AppendFormat("    {0,-14}{1,11}{2,11}", "Updates:", n.MessageStatistics.UpdatesSent, n.MessageStatistics.UpdatesReceived)
            e.AppendLine().AppendFormat("    {0,-14}{1,11}{2,11}", "Keepalives:", n.MessageStatistics.KeepalivesSent, n.MessageStatistics.KeepalivesReceived)
            e.AppendLine().AppendFormat("    {0,-14}{1,11}{2,11}", "Route Refresh:", n.MessageStatistics.RefreshesSent, n.MessageStatistics.RefreshesReceived)
            ' Both totals are computed by MessageCounters from the same fields as the five rows
            ' above, so they always equal the sums of those rows.
            e.AppendLine().AppendFormat("    {0,-14}{1,11}{2,11}", "Total:", n.MessageStatistics.TotalSent, n.MessageStatistics.TotalReceived)

            e.AppendLine().Append("  Default minimum time between advertisement runs is 30 seconds")
            e.AppendLine()

            e.AppendLine().Append(" For address family: IPv4 Unicast")
            e.AppendLine().Append("  BGP table version 1, neighbor version 1/0")
            e.AppendLine().Append("  Output queue size: 0")
            e.AppendLine().Append("  Index 1, Offset 0, Mask 0x2")
            e.AppendLine().Append("  1 update-group member")

            ' Null and empty names both mean no filter. The policy lines here and the filter-list
            ' lines below use the same tests, so a policy line appears exactly when its list name
            ' is printed.
            If Not String.IsNullOrEmpty(n.InboundFilterList) Then
                e.AppendLine().Append("  Inbound path policy configured")
            End If
            If Not String.IsNullOrEmpty(n.OutboundFilterList) Then
                e.AppendLine().Append("  Outbound path policy configured")
            End If

            If Not String.IsNullOrEmpty(n.InboundFilterList) Then
                e.AppendLine().AppendFormat("  Incoming update AS path filter list is {0}", n.InboundFilterList)
            End If
            If Not String.IsNullOrEmpty(n.OutboundFilterList) Then
                e.AppendLine().AppendFormat("  Outgoing update AS path filter list is {0}", n.OutboundFilterList)
            End If

            e.AppendLine().AppendFormat("  {0,35}{1,11}", "Sent", "Rcvd")
            e.AppendLine().AppendFormat("  {0,-20}{1,15}{2,11}", "Prefix activity:", "----", "----")
            ' The Current and Total rows print the same two session values.
            e.AppendLine().AppendFormat("    {0,-18}{1,15}{2,11}", "Prefixes Current:", n.PrefixesSent, n.PrefixesReceived)
            e.AppendLine().AppendFormat("    {0,-18}{1,15}{2,11}", "Prefixes Total:", n.PrefixesSent, n.PrefixesReceived)
            e.AppendLine().AppendFormat("    {0,-18}{1,15}{2,11}", "Implicit Withdraw:", "0", "0")
            e.AppendLine().AppendFormat("    {0,-18}{1,15}{2,11}", "Explicit Withdraw:", "0", "0")
            ' The best-path count in the received column comes from the session's
            ' GetTotalPrefixesUsed; the sent column is fixed at "n/a".
            e.AppendLine().AppendFormat("    {0,-18}{1,15}{2,11}", "Used as bestpath:", "n/a", n.GetTotalPrefixesUsed())
            e.AppendLine().AppendFormat("    {0,-18}{1,15}{2,11}", "Used as multipath:", "n/a", "0")
            e.AppendLine()

            e.AppendLine().AppendFormat("  {0,41}{1,11}", "Outbound", "Inbound")
            e.AppendLine().AppendFormat("  {0,-29}{1,12}{2,11}", "Local Policy Denied Prefixes:", "--------", "-------")
            e.AppendLine().AppendFormat("    {0,-27}{1,12}{2,11}", "Total:", "0", "0")

            e.AppendLine().AppendFormat("  Number of NLRIs in the udpate sent: max 0, min 0")

            e.AppendLine()
            ' This is the negation of the Idle-or-Connect test used earlier, so the connections
            ' line appears only for sessions that printed uptime and timers.
            If n.State <> AccessLists.PeerState.Idle AndAlso n.State <> AccessLists.PeerState.Connect Then
                e.AppendLine().AppendFormat("  Connections established 1; dropped 0")
            End If
            e.AppendLine().AppendFormat("  Last reset never")

            e.AppendLine().AppendFormat("  Transport(tcp) path-mtu-discovery is enabled")
            If n.State = AccessLists.PeerState.Idle OrElse n.State = AccessLists.PeerState.Connect Then
                e.AppendLine().AppendFormat("  No Active TCP connection")
            End If

            ' The connection state is the first five characters of state_name in upper case. For
            ' example, "Established" becomes "ESTAB" and "Active" becomes "ACTIV". Math.Min keeps
            ' the shorter "Idle" whole as "IDLE", where Substring(0, 5) would throw.
            e.AppendLine().AppendFormat("Connection state is {0}, I/O status: 1, unread input bytes: 0", UCase(state_name.Substring(0, Math.Min(5, state_name.Length))))
            e.AppendLine().AppendFormat("Connection is ECN Disabled, Minimum incoming TTL 0, Outgoing TTL {0}", n.OutgoingTtl)
            e.AppendLine().AppendFormat("Local host: {0}, Local port: {1}", n.LocalHost, n.LocalPort)
            ' The foreign port is always printed as 179, while the local port comes from the
            ' session.
            e.AppendLine().AppendFormat("Foreign host: {0}, Foreign port: 179", n.Neighbor)
            e.AppendLine().AppendFormat("Connection tableid (VRF): 0")
            e.AppendLine()
            e.AppendLine().AppendFormat("Enqueued packets for retransmit: 0, input: 0, miss-ordered: 0 (0 bytes)")
            e.AppendLine()

            ' From here to the end of the loop body, every line is fixed text that uses no session
            ' data.
            e.AppendLine().AppendFormat("Event Timers (current time is 0x1DC24C):")
            e.AppendLine().AppendFormat("{0,-15}{1,6}{2,11}{3,16}", "Timer", "Starts", "Wakeups", "Next")
            e.AppendLine().AppendFormat("{0,-15}{1,6}{2,11}{3,16}", "Retrans", "5", "0", "0x0")
            e.AppendLine().AppendFormat("{0,-15}{1,6}{2,11}{3,16}", "TimeWait", "0", "0", "0x0")
            e.AppendLine().AppendFormat("{0,-15}{1,6}{2,11}{3,16}", "AckHold", "4", "3", "0x0")
            e.AppendLine().AppendFormat("{0,-15}{1,6}{2,11}{3,16}", "SendWnd", "0", "0", "0x0")
            e.AppendLine().AppendFormat("{0,-15}{1,6}{2,11}{3,16}", "KeepAlive", "0", "0", "0x0")
            e.AppendLine().AppendFormat("{0,-15}{1,6}{2,11}{3,16}", "GiveUp", "0", "0", "0x0")
            e.AppendLine().AppendFormat("{0,-15}{1,6}{2,11}{3,16}", "PmtuAger", "1", "0", "0x8BE8E8")
            e.AppendLine().AppendFormat("{0,-15}{1,6}{2,11}{3,16}", "DeadWait", "0", "0", "0x0")
            e.AppendLine().AppendFormat("{0,-15}{1,6}{2,11}{3,16}", "Linger", "0", "0", "0x0")
            e.AppendLine().AppendFormat("{0,-15}{1,6}{2,11}{3,16}", "ProcessQ", "0", "0", "0x0")
            e.AppendLine()

            e.AppendLine().AppendFormat("iss: 2720323820  snduna: 2720324341  sndnxt: 2720324341     sndwnd:   15864")
            e.AppendLine().AppendFormat("irs: 2720323820  rcvnxt: 2720324341  rcvwnd: 2720324341  delrcvwnd:   15864")
            e.AppendLine()

            e.AppendLine().AppendFormat("SRTT: 291 ms, RTTO: 368 ms, RTV: 77 ms, KRTT: 0 ms")
            e.AppendLine().AppendFormat("minRTT: 48 ms, maxRTT: 300 ms, ACK hold: 200 ms")
            e.AppendLine().AppendFormat("Status Flags: active open")
            e.AppendLine().AppendFormat("Option Flags: nagle")
            e.AppendLine().AppendFormat("IP Precedence value: 6")
            e.AppendLine()
            e.AppendLine().AppendFormat("Datagrams (max data segment is 1460 bytes)")
            e.AppendLine().AppendFormat("Rcvd: 50 (out of order: 0), with data: 26, total data bytes: 520")
            e.AppendLine().AppendFormat("Sent: 29 (retransmit: 0, fastretransmit: 0), with data: 26, total data bytes: 520")
            ' The trailing empty line separates this neighbor's report from the next one.
            e.AppendLine()

        Next

    End Sub


End Class


End Namespace
