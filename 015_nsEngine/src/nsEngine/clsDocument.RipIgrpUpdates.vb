Option Strict Off
Option Explicit On

Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' The periodic RIP (pProtocol "RIP") or IGRP ("IGRP") update, which the receiving side in
    ''' clsDocument.SwitchRouting reads: out of every interface that is up, has an address and runs the
    ''' protocol (RIP: not passive), one packet with the connected networks of the protocol's
    ''' interfaces and the routes learned through it, leaving out (split horizon) those whose
    ''' interface is the sending one, then the redistributed routes. Masks go as prefix lengths.
    ''' RIP sends its hop count plus one (16 and more is not sent) and marks version 2 routes;
    ''' IGRP sends its metric, 1 for a connected network, which the receiver converts.
    ''' </summary>
    Friend Sub Send_Routing_Updates(ByVal pProtocol As String)
        Try
            Dim isRip As Boolean = pProtocol = "RIP"
            If isRip AndAlso Not Router.rtr.rip_enabled Then Exit Sub
            If Not isRip AndAlso Not Router.rtr.igrp_enabled Then Exit Sub
            Dim learned As String = If(isRip, "R", "I")
            Dim total As Short = Router.number_of_interfaces + Router.number_of_Created_Interfaces
            For i As Short = 1 To total
                Dim sending As int_type = Router.interface(i)
                If sending.shutdown_state OrElse sending.protocol_state <> "up" OrElse String.IsNullOrEmpty(sending.ip_Address) Then Continue For
                If isRip AndAlso (Not sending.rip_enabled OrElse Router.rtr.IsRipInterfacePassive(sending.interface_name_pretty)) Then Continue For
                If Not isRip AndAlso Not sending.igrp_enabled Then Continue For

                Dim packet As New packet_type
                packet.Initialize()
                packet.hop_count = 1
                packet.layer2_protocol = sending.layer2_protocol
                packet.layer2_address = sending.mac_address
                packet.layer2_keepalive = False
                packet.layer2_cdp.is_cdp_packet = False
                packet.ip_dest_address = If(isRip AndAlso Router.rtr.rip_v2_enabled, "224.0.0.9", BroadcastAddress)
                packet.ip_source_address = sending.ip_Address
                packet.layer3_protocol = "IP"
                packet.layer4_protocol = pProtocol
                packet.source_interface = sending.interface_name_pretty

                Dim count As Short = 0
                For r As Integer = 1 To Router.ip_routes_number_of
                    Dim route As routing_table_mail_type = Router.ip_routes(r)
                    If route.outgoing_interface_number = i OrElse route.route Is Nothing OrElse route.route.Contains(":") Then Continue For
                    Dim connected As Boolean = route.Protocol = "C"
                    If connected Then
                        If route.outgoing_interface_number < 1 OrElse route.outgoing_interface_number > total Then Continue For
                        Dim own As int_type = Router.interface(route.outgoing_interface_number)
                        If Not If(isRip, own.rip_enabled, own.igrp_enabled) Then Continue For
                        route.originating_router = Router.my_router_number
                    ElseIf route.Protocol <> learned Then
                        Continue For
                    End If
                    If isRip Then
                        route.metric1 = If(connected, 1, route.metric1 + 1)
                        If route.metric1 >= 16 Then Continue For
                    ElseIf connected Then
                        route.metric1 = 1
                    End If
                    If count >= UBound(packet.route) Then Exit For
                    count += 1S
                    packet.route(count) = route
                Next
                packet.ip_routes_number_of = count
                Dim interfaceNumber As Short = i
                Add_Redistributed_Routes(packet, interfaceNumber, pProtocol)
                For r As Integer = 1 To packet.ip_routes_number_of
                    If packet.route(r).Mask IsNot Nothing AndAlso packet.route(r).Mask.Contains(".") Then packet.route(r).Mask = CStr(RouteTable.MaskLength(packet.route(r).Mask))
                    If isRip Then packet.route(r).rip_v2 = Router.rtr.rip_v2_enabled
                Next

                ' A VLAN interface of a switch floods the update through its VLAN.
                If LCase(Left(sending.interface_name_pretty, 4)) = "vlan" Then
                    Set_Switch_Interface_Routing_Protocol(pProtocol, interfaceNumber)
                    packet.layer2_dest_mac = BroadcastMac
                    Forward_Packet_from_Vlan_Int(i, packet, "")
                Else
                    Send_Packet_Out_Interface_To_Network(packet, i)
                End If
            Next
        Catch ex As Exception
            LogError(ex.ToString(), "Send_Routing_Updates")
        End Try
    End Sub

End Class
End Namespace
