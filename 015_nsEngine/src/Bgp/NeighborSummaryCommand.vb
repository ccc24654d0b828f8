' Writes a 'show ip bgp summary' report for an IBgpInstance: a header with router ID, local AS and
' table version, then one row per neighbor in the order the instance returns them, with state and
' uptime turned into display text.
Namespace Bgp
''' <summary>
''' Represents the cisco command 'show ip bgp summary'
''' </summary>
Friend Class NeighborSummaryCommand
    Implements Api.CommandBase

    Private _protocol As IBgpInstance

    Public Sub New(ByVal protocol As IBgpInstance)
        _protocol = protocol
    End Sub

    Public Sub WriteRoutes(ByVal output As Api.CommandOutput) Implements Api.CommandBase.WriteRoutes
        output.AppendLine().AppendFormat("BGP router identifier {0}, local AS number {1}", _protocol.LocalRouterID, _protocol.LocalAS)
        ' {0} appears twice, so one table version fills both places.
        output.AppendLine().AppendFormat("BGP table version is {0}, main routing table version {0}", _protocol.TableVersion)
        output.AppendLine()
        output.AppendLine().AppendFormat("{0,-16}{1,-2}{2,5}{3,8}{4,8}{5,9}{6,5}{7,5} {8,-9}{9}", "Neighbor", "V", "AS", "MsgRcvd", "MsgSent", "TblVer", "InQ", "OutQ", "Up/Down", "State/PfxRcd")
        For Each neighbor As IBgpNeighborStatistics In _protocol.Neighbors
            Dim stateText As String
            Dim upTimeText As String
            ' Established shows the prefix count right-aligned in eight characters; OpenSent shows
            ' 'Confirm', Stopped shows 'Idle', and any other state shows 'Updating'.
            If neighbor.State = AccessLists.PeerState.Active Then
                stateText = "Active"
            ElseIf neighbor.State = AccessLists.PeerState.Established Then
                stateText = String.Format("{0,8}", neighbor.PrefixCount)
            ElseIf neighbor.State = AccessLists.PeerState.Idle Then
                stateText = "Idle"
            ElseIf neighbor.State = AccessLists.PeerState.OpenSent Then
                stateText = "Confirm"
            ElseIf neighbor.State = AccessLists.PeerState.Stopped Then
                stateText = "Idle"
            Else
                stateText = "Updating"
            End If

            ' Zero uptime reads 'never'; otherwise only the hh, mm and ss components appear, so
            ' the TimeSpan's days component is not shown.
            If neighbor.UpTime = TimeSpan.Zero Then
                upTimeText = "never"
            Else
                upTimeText = neighbor.UpTime.ToString("hh\:mm\:ss")
            End If

            ' Version, InQ and OutQ are fixed text, and every neighbor row shows the instance's
            ' table version.
            output.AppendLine().AppendFormat("{0,-16}{1,-2}{2,5}{3,8}{4,8}{5,9}{6,5}{7,5} {8,-9}{9}", neighbor.NeighborID, "4", neighbor.RemoteAS, neighbor.MessagesReceived.ToString, neighbor.MessagesSent.ToString, _protocol.TableVersion, "0", "0", upTimeText, stateText)
        Next

    End Sub
End Class
End Namespace
