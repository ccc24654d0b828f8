' Decides whether a router's named access list lets a packet through, builds a short
' model-and-interface summary, writes RIP and IGRP debug lines, and passes navigator keystrokes to
' the command parser. The access list check looks up the list by name in Router.access_lists. It
' then matches entries from first to last through a caller-supplied wildcard delegate and raises
' the TimesLogged counter of the entry that matches. The debug methods only read packet and
' Router.interface data and write through Logger, reading route and interface arrays from index 1.
' Keystroke handling first replays an optional prefix string one character at a time with
' navigator responses suppressed, then handles the real key. Two read-only properties expose the
' prompt and a stored password string.
Namespace nsEngine
Partial Public Class clsDocument

#Region "Private variables"

    ''' <summary>
    ''' Backing value returned by PasswordEntered.
    ''' </summary>
    Private Temp_Pass_Text As String
    ''' <summary>
    ''' Input text cleared by Parse_Navigator_KeyStroke when Router.Telnet_Destination is not set.
    ''' </summary>
    Private Text1 As String

#End Region

#Region "Private helpers"

    ''' <summary>
    ''' Returns True when the packet may pass the named list and False when it is blocked. Because
    ''' access_list_num is ByRef, the trim below also changes the caller's string. A STANDARD list
    ''' matches on source only, an EXTENDED list on source, destination and protocol, and in both
    ''' the first covering entry decides. A list whose AclRemark is neither value blocks every
    ''' non-ARP packet, since the result stays at the False set before the branches.
    ''' </summary>
    Friend Function Access_List_Allows_Packet_To_Be_Sent(ByRef pPacket As packet_type, ByRef access_list_num As String, coveredDelegate As Various_Functions.WildcardMatchHandler) As Boolean
        Dim access_list_pos As Integer
        Dim list_found As Boolean
        Dim line_num As Integer
        Dim protocol As String
        Dim packet_copy As packet_type
        Dim protocol_covered As Boolean

        packet_copy = pPacket

        Dim access_loop_control As Integer


        access_list_num = Trim(access_list_num)
        ' The loop does not stop at a match, so if two lists share a name the last one is used.
        For access_loop_control = 0 To Router.access_lists.Count - 1
            If Router.access_lists(access_loop_control).AclName = access_list_num Then
                access_list_pos = access_loop_control
                list_found = True
            End If
        Next

        Dim Value_Found As Boolean
        ' A name with no matching list lets every packet through.
        If Not list_found Then
            'there is no such access list
            Access_List_Allows_Packet_To_Be_Sent = True
            Exit Function
        End If

        ' ARP requests and replies pass without looking at any entry.
        If packet_copy.layer4_protocol = "ARP-REPLY" Then
            Access_List_Allows_Packet_To_Be_Sent = True
            Exit Function
        ElseIf packet_copy.layer4_protocol = "ARP-REQUEST" Then
            Access_List_Allows_Packet_To_Be_Sent = True
            Exit Function
        Else

            ' False here is the default deny, kept when no entry permits the packet.
            Access_List_Allows_Packet_To_Be_Sent = False

            If Router.access_lists(access_list_pos).AclRemark = "STANDARD" Then

                For line_num = 0 To Router.access_lists(access_list_pos).Entries.Count - 1
                    ' coveredDelegate gets the packet address, the entry address and its wildcard,
                    ' and decides whether the entry covers the address. The first covering entry
                    ' ends the loop at Exit For.
                    If coveredDelegate(packet_copy.ip_source_address, Router.access_lists(access_list_pos).Entries(line_num).SourceIp, Router.access_lists(access_list_pos).Entries(line_num).SourceWildcard) Then
                        If Router.access_lists(access_list_pos).Entries(line_num).PermitOrDeny = "PERMIT" Then
                            Value_Found = True
                            Access_List_Allows_Packet_To_Be_Sent = True
                            If Router.access_lists(access_list_pos).Entries(line_num).Logging Then
                                Logger.LogInformationalFormat("%SEC-6-IPACCESSLOGDP: list {0} permitted {1} {2} -> {3} (8/0), 1 packets", Router.access_lists(access_list_pos).AclName, Router.access_lists(access_list_pos).Entries(line_num).Protocol, packet_copy.ip_source_address, packet_copy.ip_dest_address)
                            End If
                            ' Example: an ICMP permit entry hit three times reaches TimesLogged 3,
                            ' while a TCP permit entry hit three times reaches 15.
                            If Router.access_lists(access_list_pos).Entries(line_num).Protocol = "ICMP" Then
                                Router.access_lists(access_list_pos).Entries(line_num).TimesLogged = Router.access_lists(access_list_pos).Entries(line_num).TimesLogged + 1
                            Else
                                Router.access_lists(access_list_pos).Entries(line_num).TimesLogged = Router.access_lists(access_list_pos).Entries(line_num).TimesLogged + 5
                            End If
                        Else
                            'this is a deny
                            Access_List_Allows_Packet_To_Be_Sent = False
                            If Router.access_lists(access_list_pos).Entries(line_num).Logging Then
                                Logger.LogInformationalFormat("%SEC-6-IPACCESSLOGDP: list {0} denied {1} {2} -> {3} (8/0), 1 packets", Router.access_lists(access_list_pos).AclName, Router.access_lists(access_list_pos).Entries(line_num).Protocol, packet_copy.ip_source_address, packet_copy.ip_dest_address)
                            End If
                            ' Denies add 5 whatever Protocol is, while permits add 1 for ICMP and
                            ' 5 otherwise.
                            Router.access_lists(access_list_pos).Entries(line_num).TimesLogged = Router.access_lists(access_list_pos).Entries(line_num).TimesLogged + 5
                        End If
                        Exit For
                    End If
                Next

                ' No covering entry leaves Value_Found False, so the packet is denied by default.
                If Value_Found Then
                    Exit Function
                Else
                    Access_List_Allows_Packet_To_Be_Sent = False
                End If
            ElseIf Router.access_lists(access_list_pos).AclRemark = "EXTENDED" Then

                For line_num = 0 To Router.access_lists(access_list_pos).Entries.Count - 1
                    If coveredDelegate(packet_copy.ip_source_address, Router.access_lists(access_list_pos).Entries(line_num).SourceIp, Router.access_lists(access_list_pos).Entries(line_num).SourceWildcard) Then
                        If coveredDelegate(packet_copy.ip_dest_address, Router.access_lists(access_list_pos).Entries(line_num).DestIp, Router.access_lists(access_list_pos).Entries(line_num).DestWildcard) Then
                            'see if we need to look at the protocol
                            protocol = Various_Functions.ReturnProtocol(packet_copy)
                            If protocol = "NO" Then 'protocol not specified so permit
                                Access_List_Allows_Packet_To_Be_Sent = True
                            Else
                                ' Positions are narrowed to Short here, so they must stay below
                                ' 32768. An entry whose protocol is not covered is passed over,
                                ' and the search continues with the next entry.
                                protocol_covered = Is_Protocol_Covered_In_Access_List(CShort(access_list_pos), CShort(line_num), protocol)
                                If protocol_covered Then
                                    ' A covered entry's counter rises before permit or deny is
                                    ' known: by 1 for ICMP, 5 otherwise.
                                    If Router.access_lists(access_list_pos).Entries(line_num).Protocol = "ICMP" Then
                                        Router.access_lists(access_list_pos).Entries(line_num).TimesLogged = Router.access_lists(access_list_pos).Entries(line_num).TimesLogged + 1
                                    Else
                                        Router.access_lists(access_list_pos).Entries(line_num).TimesLogged = Router.access_lists(access_list_pos).Entries(line_num).TimesLogged + 5
                                    End If

                                    If Router.access_lists(access_list_pos).Entries(line_num).PermitOrDeny = "PERMIT" Then
                                        Value_Found = True
                                        Access_List_Allows_Packet_To_Be_Sent = True
                                    Else
                                        Access_List_Allows_Packet_To_Be_Sent = False
                                        ' Together with the count above, a matching deny adds 10
                                        ' in all, or 6 when Protocol is ICMP.
                                        Router.access_lists(access_list_pos).Entries(line_num).TimesLogged = Router.access_lists(access_list_pos).Entries(line_num).TimesLogged + 5
                                        ' A deny returns False at once, so later entries can't
                                        ' permit the packet.
                                        Exit Function
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                ' Reached when no permit matched. With protocol "NO" the packet passes; otherwise
                ' it is denied. Example: a TCP packet whose addresses are covered only by entries
                ' for another protocol ends here with False.
                If Not Value_Found Then
                    protocol = Various_Functions.ReturnProtocol(packet_copy)
                    If protocol = "NO" Then
                        Access_List_Allows_Packet_To_Be_Sent = True
                    Else
                        Access_List_Allows_Packet_To_Be_Sent = False
                    End If
                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Builds a summary such as "2600:2E 1S" from Router.Model and from counts of interfaces
    ''' grouped by the first letter of their pretty name. It stores the summary in
    ''' Router.Description and returns it. Groups always appear in the order E, S, Fe, B, whatever
    ''' order the interfaces have, and empty groups are left out.
    ''' </summary>
    Public Function Return_My_model_and_componenets() As String
        Dim loop_control As Integer
        Dim serial_Interfaces As Short
        Dim fast_ethernet_interfaces As Short
        Dim ethernet_Interfaces As Short
        Dim basic_rate_isdn_interfaces As Short
        Dim temp_buffer, int_type As String

        temp_buffer = Router.Model & ":"
        ' Only indexes 1 to number_of_interfaces are counted. The IGRP receive check below also
        ' searches created interfaces.
        For loop_control = 1 To Router.number_of_interfaces
            int_type = Left(Router.[interface](loop_control).interface_name_pretty, 1)
            If int_type = "E" Then
                ethernet_Interfaces = ethernet_Interfaces + 1
            ElseIf int_type = "S" Then
                serial_Interfaces = serial_Interfaces + 1
            ElseIf int_type = "B" Then
                basic_rate_isdn_interfaces = basic_rate_isdn_interfaces + 1
            ElseIf int_type = "F" Then
                fast_ethernet_interfaces = fast_ethernet_interfaces + 1
            ElseIf int_type = "1" Then
                fast_ethernet_interfaces = fast_ethernet_interfaces + 1
            ElseIf int_type = "2" Then
                fast_ethernet_interfaces = fast_ethernet_interfaces + 1
            End If
        Next
        If ethernet_Interfaces > 0 Then
            temp_buffer = temp_buffer & ethernet_Interfaces & "E "
        End If
        If serial_Interfaces > 0 Then
            temp_buffer = temp_buffer & serial_Interfaces & "S "
        End If
        If fast_ethernet_interfaces > 0 Then
            temp_buffer = temp_buffer & fast_ethernet_interfaces & "Fe "
        End If
        If basic_rate_isdn_interfaces > 0 Then
            ' "/" is floating division, so the BRI count is divided by three: three B interfaces
            ' give "1B", while four give a fractional count.
            temp_buffer = temp_buffer & basic_rate_isdn_interfaces / 3 & "B "
        End If
        ' A device of type pc replaces the whole summary, model included, with "PC 1E".
        If Router.Device_Type = "pc" Then
            temp_buffer = "PC 1E"
        End If

        ' Trim drops the space left after the last group.
        Router.Description = Trim(temp_buffer)

        Return_My_model_and_componenets = Trim(temp_buffer)

    End Function

    Friend Sub Output_Debug_Ip_Rip_Sending(ByRef packet As packet_type, ByRef int_num As Short)
        Dim x As Integer
        If Router.rtr.rip_v2_enabled = True Then
            Logger.LogDebuggingFormat("RIP: sending v2 update to 224.0.0.9 via {0} ({1})", Router.[interface](int_num).interface_name_pretty, Router.[interface](int_num).ip_Address)
        Else
            Logger.LogDebuggingFormat("RIP: sending update to 255.255.255.255 via {0} ({1})", Router.[interface](int_num).interface_name_pretty, Router.[interface](int_num).ip_Address)
        End If
        If packet.ip_routes_number_of > 0 Then
            For x = 1 To packet.ip_routes_number_of
                Logger.LogDebuggingFormat("   subnet {0}, metric {1}", packet.route(x).route, packet.route(x).metric1)
            Next
        Else
            Logger.LogDebugging("RIP: build update entries - suppressing null update")
        End If
    End Sub

    ''' <summary>
    ''' Logs the sender and the interface, then each route with metric1 shown as a hop count. With
    ''' zero routes only the first line is written.
    ''' </summary>
    Friend Sub Output_Debug_Ip_Rip_Receiving(ByRef packet As packet_type, ByRef int_num As Short)
        Dim x As Integer
        Logger.LogDebuggingFormat("RIP: received update from {0} on {1}", packet.ip_source_address, Router.[interface](int_num).interface_name_pretty)
        For x = 1 To packet.ip_routes_number_of
            Logger.LogDebuggingFormat("     {0} in {1} hops", packet.route(x).route, packet.route(x).metric1)
        Next
    End Sub

    ''' <summary>
    ''' Logs an IGRP send summary through interface i. Every route is reported as a system route,
    ''' and an empty update adds the suppressing null update text.
    ''' </summary>
    Friend Sub Debug_IGRP_Events(ByRef packet As packet_type, ByRef i As Short, ByRef num As Short)
        Logger.LogDebuggingFormat("IGRP: sending update to 255.255.255.255 via {0} ({1})", Router.[interface](i).interface_name_pretty, Router.[interface](i).ip_Address)
        Logger.LogDebuggingFormat("IGRP: Update contains 0 interior, {0} system, and 0 exterior routes.", packet.ip_routes_number_of)
        If packet.ip_routes_number_of = 0 Then
            Logger.LogDebuggingFormat("IGRP: Total routes in update: {0} - suppressing null update", packet.ip_routes_number_of)
        Else
            Logger.LogDebuggingFormat("IGRP: Total routes in update: {0}", packet.ip_routes_number_of)
        End If
    End Sub

    ''' <summary>
    ''' Like the send summary, every received route is reported as a system route.
    ''' </summary>
    Friend Sub output_Debug_Ip_Igrp_Events_Received(ByRef packet As packet_type, ByRef i As Short)
        Logger.LogDebuggingFormat("IGRP: received update from {0} on {1}", packet.ip_source_address, Router.[interface](i).interface_name_pretty)
        Logger.LogDebuggingFormat("IGRP: Update contains 0 interior, {0} system, and 0 exterior routes.", packet.ip_routes_number_of)
        Logger.LogDebuggingFormat("IGRP: Total routes in update: {0}", packet.ip_routes_number_of)
    End Sub

    ''' <summary>
    ''' The header is logged before the loop because the loop reuses i, which is ByRef. After a
    ''' non-empty update, the caller's variable holds ip_routes_number_of + 1.
    ''' </summary>
    Friend Sub Debug_IGRP_Transactions_Sending(ByRef packet As packet_type, ByRef i As Short, ByRef interior As Short)
        If packet.ip_routes_number_of = 0 Then
            Logger.LogDebuggingFormat("IGRP: sending update to 255.255.255.255 via {0} ({1}) - suppressing null update", Router.[interface](i).interface_name_pretty, Router.[interface](i).ip_Address)
        Else
            Logger.LogDebuggingFormat("IGRP: sending update to 255.255.255.255 via {0} ({1})", Router.[interface](i).interface_name_pretty, Router.[interface](i).ip_Address)
            For i = 1 To packet.ip_routes_number_of
                Logger.LogDebuggingFormat("   subnet {0}, metric={1}", packet.route(i).route, packet.route(i).metric1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Logs one received IGRP route, chosen by num_route. The header line is written only for route
    ''' 1, so callers walk the routes in order starting at 1. metric is the caller's value, and the
    ''' packet's own metric1 is printed as the neighbor value.
    ''' </summary>
    Friend Sub output_Debug_IP_Igrp_Transactions_Receive(ByVal pPacket As packet_type, ByRef int_num As Short, ByRef num_route As Short, ByRef metric As Integer)
        Dim is_subnet As Boolean
        Dim x As Integer

        Dim packet_copy As packet_type

        packet_copy = pPacket

        If num_route = 1 Then Logger.LogDebuggingFormat("IGRP: received update from {0} on {1}", packet_copy.ip_source_address, Router.[interface](int_num).interface_name_pretty)
        is_subnet = False
        ' Created interfaces follow the physical ones in Router.interface, so both ranges are
        ' searched. A route equal to the network portion of any IGRP-enabled interface is printed
        ' as a subnet, any other route as a network.
        For x = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If Router.[interface](x).igrp_enabled Then
                If packet_copy.route(num_route).route = Router.[interface](x).ip_address_network_portion Then
                    is_subnet = True
                    Exit For
                End If
            End If
        Next
        If is_subnet Then
            Logger.LogDebuggingFormat("   subnet {0}, metric {1} (neighbor {2})", packet_copy.route(num_route).route, metric, packet_copy.route(num_route).metric1)
        Else
            Logger.LogDebuggingFormat("   network {0}, metric {1} (neighbor {2})", packet_copy.route(num_route).route, metric, packet_copy.route(num_route).metric1)
        End If
    End Sub

    ''' <summary>
    ''' Clears the input text on the telnet destination's form when Router.Telnet_Destination is
    ''' set, otherwise this document's Text1. A non-empty argument resets curr.curr_line and is
    ''' replayed through Parse_KeyStroke with responses suppressed before KeyAscii is handled.
    ''' Example: argument "sh" with KeyAscii 63 silently replays 's' and 'h', then parses '?'.
    ''' </summary>
    Public Sub Parse_Navigator_KeyStroke(ByRef KeyAscii As Short, Optional ByRef argument As String = "")
        Dim KeyAsciiLoop As Short


        If Router.Telnet_Destination Then
            frmrouter(Router.Telnet_Destination).Text1 = ""
        Else
            Text1 = ""
        End If
        If argument <> "" Then
            Array.Clear(curr.curr_line, 0, curr.curr_line.Length)

            For KeyAsciiLoop = 1 To Len(argument)
                Suppress_Navigator_Responses = True
                Parse_KeyStroke((Asc(Mid(argument, KeyAsciiLoop, 1))))
            Next
            ' Turned off again so that the final keystroke's responses reach the navigator.
            Suppress_Navigator_Responses = False
        End If
        'make this keystroke
        If KeyAscii = 32 Then
            ' A space (32) is passed on only while output is paused; otherwise it is dropped. When
            ' that space ends the pause, the navigator gets a PROMPT message with the hostname and
            ' prompt.
            If Router.Paused_Text = True Then
                Parse_KeyStroke(KeyAscii)
                If Not Router.Paused_Text Then
                    frmMain2.UPDATE_TEXT_FOR_NAVIGATOR(Router.my_router_number, "PROMPT" & vbCrLf & Router.hostname & Router.curr_prompt)
                End If
            End If
        ElseIf KeyAscii = 8 Then
            ' Backspace (8) is passed on only when Router.Function is not empty.
            If Router.[Function] <> "" Then
                Parse_KeyStroke(KeyAscii)
            End If
        ElseIf KeyAscii = 63 Then
            ' '?' (63), tab (9) and every other key go straight to Parse_KeyStroke.
            Parse_KeyStroke(KeyAscii)
        ElseIf KeyAscii = 9 Then
            Parse_KeyStroke(KeyAscii)
        Else
            Parse_KeyStroke(KeyAscii)
        End If
    End Sub

#End Region


#Region "Friend Properties"

    ''' <summary>
    ''' Hostname followed by the current prompt, the same text sent with the PROMPT update.
    ''' </summary>
    Friend ReadOnly Property CurrentPrompt() As String
        Get
            CurrentPrompt = Router.hostname & Router.curr_prompt
        End Get
    End Property


    Friend ReadOnly Property PasswordEntered() As String
        Get
            PasswordEntered = Temp_Pass_Text
        End Get
    End Property

#End Region

End Class
End Namespace
