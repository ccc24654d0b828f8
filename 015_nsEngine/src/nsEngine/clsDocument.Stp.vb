Option Strict Off
Option Explicit On


Imports VB = Microsoft.VisualBasic
Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' Sends topology-change BPDUs for the instances in pInstances ("ALL" or a comma list of
    ''' instance numbers): out of interface pInterface when one is given, otherwise towards the
    ''' root over each instance's root port (out of every active port when this switch is the
    ''' root). pFast marks a change that needs no waiting; pReceived is the change being passed
    ''' on, if any, whose incoming port is not used again.
    ''' </summary>
    Friend Sub Send_STP_BPDU_Topology_Change_Packets(ByVal pInstances As String, ByVal pFast As Boolean, ByVal pInterface As Integer, ByVal pReceived As packet_type)
        If VB.Left(Router.Device_Type, 1) <> "S" OrElse String.IsNullOrEmpty(pInstances) Then Exit Sub
        Dim packet As New packet_type
        packet.Initialize()
        ReDim packet.STP(Router.STP_Instance_Num_of)
        packet.STP_Instance_Num_of = Router.STP_Instance_Num_of
        packet.layer2_dest_mac = BroadcastMac
        packet.layer3_protocol = "IP"
        packet.layer4_protocol = "STP-Packet"
        packet.ip_dest_address = BroadcastAddress
        packet.stp_Topology_Change = True
        packet.stp_TopologyChange_fast = pFast
        packet.source_device_num = Router.my_router_number
        packet.ttl = 6

        Dim ports As New SortedSet(Of Integer)
        For t As Integer = 0 To Router.STP_Instance_Num_of
            If UCase(pInstances) <> "ALL" AndAlso Not Array.Exists(Split(pInstances, ","), Function(x) Trim(x) = CStr(t)) Then Continue For
            packet.STP(t).TopologyChange = True
            packet.STP(t).sending_mac = Router.my_Lowest_Mac
            If pInterface > 0 Then
                ports.Add(pInterface)
                Continue For
            End If
            Dim rootPort As Integer = 0
            For z As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If IsStpPort(z, t) AndAlso Router.interface(z).STP_Int(t).Is_Root_Port Then rootPort = z
            Next
            For z As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If IsStpPort(z, t) AndAlso (z = rootPort OrElse rootPort = 0) AndAlso Router.interface(z).interface_name_pretty <> pReceived.source_interface Then ports.Add(z)
            Next
        Next
        For Each z As Integer In ports
            Dim copy As packet_type = packet
            copy.layer2_address = Router.interface(z).mac_address
            copy.layer2_protocol = Router.interface(z).layer2_protocol
            copy.source_interface = Router.interface(z).interface_name_pretty
            frmPatchPanel.packet_into_panel("Router" & Router.my_router_number, Router.interface(z).interface_name_pretty, copy)
        Next
    End Sub

    Private Function IsStpPort(ByVal pPort As Integer, ByVal pInstance As Integer) As Boolean
        With Router.interface(pPort)
            If pPort > Router.number_of_interfaces AndAlso .interface_type <> "PORTCHANNEL" Then Return False
            Return .Is_Connected AndAlso Not .shutdown_state AndAlso .STP_Int IsNot Nothing AndAlso UBound(.STP_Int) >= pInstance
        End With
    End Function

    ''' <summary>
    ''' Ports whose forward delay (STP_Delayed_Timer) has run out while they recalculate: the roles
    ''' of their instance are worked out again from what the ports have learned, so that a port
    ''' that no BPDU reached does not stay blocked. Run on the one-second timer.
    ''' </summary>
    Private Sub End_Stp_Forward_Delays()
        For t As Integer = 0 To Router.STP_Instance_Num_of
            Dim ended As Integer = 0
            For z As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If Not IsStpPort(z, t) Then Continue For
                With Router.interface(z).STP_Int(t)
                    If .STP_Recalculating AndAlso .STP_Delayed_Timer <= Krang_Time Then
                        .STP_Recalculating = False
                        ended = z
                    End If
                End With
            Next
            If ended > 0 Then newswitch.Find_STP_DP_RP(ended, t, Router)
        Next
    End Sub

    ''' <summary>
    ''' A BPDU received on pPort: each instance it carries updates what the port has learned (the
    ''' root, its cost through the port and the neighbour) and the roles are worked out again. A
    ''' topology change flushes the learned MAC addresses and is passed on towards the root.
    ''' </summary>
    Private Sub ProcessStpPacket(ByRef pPacket As packet_type, ByVal pPort As Integer)
        If pPacket.STP Is Nothing OrElse VB.Left(Router.Device_Type, 1) <> "S" Then Exit Sub
        Dim changed As New List(Of String)
        For t As Integer = 0 To Math.Min(pPacket.STP_Instance_Num_of, UBound(pPacket.STP))
            If Not IsStpPort(pPort, t) OrElse pPacket.STP(t).mode = "UNSUPPORTED" Then Continue For
            If pPacket.stp_Topology_Change Then
                If pPacket.STP(t).TopologyChange Then changed.Add(CStr(t))
                Continue For
            End If
            With Router.interface(pPort).STP_Int(t)
                .Best_Learned_Priority = pPacket.STP(t).Best_priority
                .Best_Learned_mac = pPacket.STP(t).Best_mac
                .Best_Learned_Cost = pPacket.STP(t).current_cost + If(.cost > 0, .cost, newswitch.DefaultStpPortCost)
                .neighbor_mac = pPacket.STP(t).sending_mac
                .neighbor_priority = pPacket.STP(t).sending_priority
                .Age_Time = Krang_Time
                .BPDU_Recieved_Count += 1
            End With
            newswitch.Find_STP_DP_RP(pPort, t, Router)
        Next
        If changed.Count > 0 Then
            Dim kept As Integer = 0
            For i As Integer = 1 To rlocal.number_mac_entries
                If String.IsNullOrEmpty(rlocal.mac_table(i).type) Then Continue For
                kept += 1
                rlocal.mac_table(kept) = rlocal.mac_table(i)
            Next
            rlocal.number_mac_entries = CShort(kept)
            Dim relay As packet_type = pPacket
            relay.source_interface = Router.interface(pPort).interface_name_pretty
            If Not Array.TrueForAll(changed.ToArray(), Function(t) Router.stp_is_root_bridge IsNot Nothing AndAlso CInt(t) <= UBound(Router.stp_is_root_bridge) AndAlso Router.stp_is_root_bridge(CInt(t))) Then
                Send_STP_BPDU_Topology_Change_Packets(String.Join(",", changed), pPacket.stp_TopologyChange_fast, 0, relay)
            End If
        End If
    End Sub

End Class
End Namespace
