' Builds and sends RIPng route updates, sends NTP requests, decides whether a packet should
' trigger a dial link, handles the switch commands that erase configuration, add static or
' restricted MAC entries and show the MAC table, and sends ARP request broadcasts. All of it works
' on the shared Router device, with rlocal holding its local MAC and ARP tables. SendRIPngUpdates
' calls GetRIPngUpdates once, then fills one packet per eligible IPv6 subinterface. Delete_NVRAM
' needs two calls: the first prompts for confirmation and the second acts on the answer, with
' old_text carrying the pending state between them. Packets leave through
' frmPatchPanel.packet_into_panel, Forward_Packet_from_Vlan_Int or
' Send_Packet_Out_Interface_To_Network.
Option Strict Off
Option Explicit On


Namespace nsEngine
    Partial Public Class clsDocument

        ''' <summary>
        ''' Holds the saved hostname while Delete_NVRAM waits for a Y/N answer. Empty means no
        ''' confirmation is pending, and "nothing" stands for an empty hostname so that a pending
        ''' state is never read as empty.
        ''' </summary>
        Private old_text As String
        ''' <summary>
        ''' The device whose state these methods read and change; most methods here use it directly
        ''' instead of taking a device argument.
        ''' </summary>
        Private Router As router_type
        ''' <summary>
        ''' Local tables of the device: mac_table is filled by Add_Permanent_MAC and arp_table by
        ''' Add_Restricted_MAC, and build_mac_table reads both.
        ''' </summary>
        Private rlocal As local_router
        ''' <summary>
        ''' Console input box; Delete_NVRAM writes its confirmation prompt here and later reads the
        ''' answer typed after that prompt.
        ''' </summary>
        Public txtin As ThreadSafeTextbox

        ''' <summary>
        ''' Collects the routes a RIPng update carries. First it adds a connected route for each
        ''' valid IPv6 address on a created subinterface whose parent is up and has RIPng enabled,
        ''' then it adds each RIP ("R") route from the routing table. Created interfaces follow the
        ''' physical ones, so with 4 physical and 2 created interfaces the scan covers indexes 5 and
        ''' 6.
        ''' </summary>
        Friend Function GetRIPngUpdates(ByVal device As router_type) As IEnumerable(Of routing_table_mail_type)
            Dim i As Integer
            Dim entry As routing_table_mail_type
            Dim routes As New List(Of routing_table_mail_type)
            For i = device.number_of_interfaces + 1 To device.number_of_interfaces + device.number_of_Created_Interfaces
                ' The subinterface's own type and address are tested, but the up state and the
                ' RIPng flag come from its parent physical interface, found through
                ' Parent_int_number.
                If device.[interface](i).interface_type = "IPV6" AndAlso device.[interface](device.[interface](i).Parent_int_number).protocol_state = "up" AndAlso device.[interface](device.[interface](i).Parent_int_number).rip_ipv6_enabled AndAlso ip_routines.Is_Valid_IPV6_Address(device.[interface](i).ip_Address) Then
                    entry = New routing_table_mail_type
                    ' Connected networks are advertised at metric 1, using the network address
                    ' computed from the interface address and prefix.
                    entry.metric1 = 1
                    entry.route = ip_routines.Return_IPv6_Subnet(device.[interface](i).ip_Address, device.[interface](i).subnet_mask)
                    entry.Mask = device.[interface](i).subnet_mask
                    entry.Protocol = "R"
                    entry.originating_router = device.my_router_number
                    ' Interface number 0 never equals a real parent interface number, so
                    ' SendRIPngUpdates' split-horizon test never drops connected routes.
                    entry.incoming_interface_number = 0
                    ' Records the subinterface's link-local address; SendRIPngUpdates overwrites
                    ' this field for each outgoing interface anyway.
                    entry.ospf_link_id = device.[interface](i).ipv6_link_local
                    routes.Add(entry)
                End If
            Next
            ' Routing table entries are indexed from 1. Learned entries keep their
            ' incoming_interface_number, which the split-horizon test in SendRIPngUpdates relies
            ' on.
            For i = 1 To device.ip_routes_number_of
                If device.ip_routes(i).Protocol = "R" Then
                    entry = New routing_table_mail_type
                    entry = Router.ip_routes(i)
                    entry.metric1 = entry.metric1
                    entry.age_timer = 1
                    routes.Add(entry)
                End If
            Next
            Return routes
        End Function

        ''' <summary>
        ''' Does nothing unless RIPng is enabled on the router and at least one route exists.
        ''' Otherwise it sends one packet out of each IPv6 subinterface that passes the same test
        ''' used in GetRIPngUpdates. Errors are logged, not raised.
        ''' </summary>
        Public Sub SendRIPngUpdates()
            Dim defaultRoute As routing_table_mail_type
            Dim i As Short
            Dim packet As New packet_type
            Dim updates As List(Of routing_table_mail_type)
            Dim count As Integer
            Dim update As routing_table_mail_type
            Try
                If Not Router.rtr.rip_ipv6_enabled Then
                    Exit Sub
                End If
                ' The cast holds because GetRIPngUpdates builds a List; the same list is reused
                ' for every outgoing interface.
                updates = CType(GetRIPngUpdates(Router), List(Of routing_table_mail_type))
                If updates.Count = 0 Then
                    Exit Sub
                End If
                For i = Router.number_of_interfaces + 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                    If Router.[interface](i).interface_type = "IPV6" AndAlso Router.[interface](Router.[interface](i).Parent_int_number).protocol_state = "up" AndAlso Router.[interface](Router.[interface](i).Parent_int_number).rip_ipv6_enabled AndAlso ip_routines.Is_Valid_IPV6_Address(Router.[interface](i).ip_Address) Then
                        ' A fresh packet per interface keeps route slots and counts from the
                        ' previous interface from carrying over.
                        packet = New packet_type
                        packet.Initialize()
                        packet.hop_count = 1
                        packet.layer2_protocol = Router.[interface](i).layer2_protocol
                        packet.layer2_address = Router.[interface](i).mac_address
                        packet.layer2_keepalive = False
                        packet.layer2_cdp.is_cdp_packet = False
                        ' The destination is the broadcast string and the source is the
                        ' subinterface's link-local address; the layer 4 value "RIP3" labels the
                        ' packet as RIPng.
                        packet.ip_dest_address = "255.255.255.255"
                        packet.ip_source_address = Router.[interface](i).ipv6_link_local
                        packet.layer3_protocol = "IP"
                        packet.layer4_protocol = "RIP3"
                        packet.source_interface = Router.[interface](Router.[interface](i).Parent_int_number).interface_name_pretty
                        ' Default-information mode: any mode other than Only sends the regular
                        ' routes, and any mode other than None adds a default route. So Only sends
                        ' just the default route, None sends just the regular routes, and any
                        ' other mode sends both.
                        If Router.[interface](Router.[interface](i).Parent_int_number).rip_ipv6_default_information <> LinkModes.LinkMode.Only Then
                            count = 0
                            For Each update In updates
                                ' Split horizon: routes learned on this parent interface are not
                                ' sent back out of it. For example, with 3 updates where one came
                                ' in on this parent, count ends at 2 and only slots 1 and 2 are
                                ' filled.
                                If Router.[interface](i).Parent_int_number <> update.incoming_interface_number Then
                                    count += 1
                                    packet.route(count) = update
                                    ' Each copied route is stamped with the sending subinterface's
                                    ' link-local address.
                                    packet.route(count).ospf_link_id = Router.[interface](i).ipv6_link_local
                                End If
                            Next
                            packet.ip_routes_number_of = CShort(count)
                        End If
                        If Router.[interface](Router.[interface](i).Parent_int_number).rip_ipv6_default_information <> LinkModes.LinkMode.None Then
                            ' The default route ::/0 is built as a RIP route at metric 1, stamped
                            ' the same way as the other routes.
                            defaultRoute = New routing_table_mail_type
                            defaultRoute.route = "::"
                            defaultRoute.Mask = "0"
                            defaultRoute.originating_router = Router.my_router_number
                            defaultRoute.Protocol = "R"
                            defaultRoute.metric1 = 1
                            defaultRoute.ospf_link_id = Router.[interface](i).ipv6_link_local
                            ' The count is raised before the store, so the default route takes the
                            ' next 1-based slot; after 2 regular routes it lands in slot 3.
                            packet.ip_routes_number_of += 1
                            packet.route(packet.ip_routes_number_of) = defaultRoute
                        End If
                        ' Interfaces whose name starts with "vlan" in any case are marked as
                        ' running RIP and flooded with a broadcast MAC through VLAN forwarding;
                        ' all other interfaces send straight out of the parent physical interface.
                        If LCase(Left(Router.[interface](i).interface_name_pretty, 4)) = "vlan" Then
                            Set_Switch_Interface_Routing_Protocol("RIP", i)
                            packet.layer2_dest_mac = "FFFF.FFFF.FFFF"
                            Forward_Packet_from_Vlan_Int(i, packet, "")
                        Else
                            Send_Packet_Out_Interface_To_Network(packet, Router.[interface](i).Parent_int_number)
                        End If
                    End If
                Next
            Catch ex As Exception
                LogError(ex.ToString(), "SendRIPngUpdates")
            End Try
        End Sub

        ''' <summary>
        ''' Picks the send path given to the NTP component: devices whose type starts with "switch"
        ''' send through UnicastPacket_Switch, and all others through ip_route_packet. Failures are
        ''' logged with a fixed message and not rethrown.
        ''' </summary>
        Public Sub SendNtpRequestPackets()
            Try
                If LCase(Left(Router.Device_Type, 6)) = "switch" Then
                    Router.ntp.SendNtpRequests(New PacketHandler(AddressOf UnicastPacket_Switch))
                Else
                    Router.ntp.SendNtpRequests(New PacketHandler(AddressOf ip_route_packet))
                End If
            Catch ex As Exception
                LogError("Error sending NTP packet requests.", "clsDocument::SendNtpRequestPackets()")
            End Try
        End Sub

        ''' <summary>
        ''' Decides whether a packet should bring up a dial link on the given interface. It resolves
        ''' the interface's dialer group, then marks the packet interesting if a permit dialer-list
        ''' entry for that group and protocol either has no access list or has one that allows the
        ''' packet. Packets whose layer 4 protocol is "ISDNDOD" are interesting unless the pool
        ''' lookup has already returned False.
        ''' </summary>
        Friend Function Is_Packet_Interesting(ByRef pPacket As packet_type, ByRef interface_Num As Short, ByRef Protocol As String) As Boolean
            Dim poolFound As Boolean
            Dim dialerGroup As String = Nothing
            Dim i As Integer
            Dim interesting As Boolean = False
            ' A nonzero dialer_group is used directly as text. Otherwise a dialer pool name is
            ' mapped to the group of a created interface in the same pool. If neither is set,
            ' dialerGroup stays Nothing.
            If Router.[interface](interface_Num).isdn.dialer_group <> 0 Then
                dialerGroup = Trim(CStr(Router.[interface](interface_Num).isdn.dialer_group))
            ElseIf Router.[interface](interface_Num).isdn.dialer_pool <> "" Then
                dialerGroup = Trim(Router.[interface](interface_Num).isdn.dialer_pool)
                Dim baseIndex As Integer = Router.number_of_interfaces
                ' The scan does not stop at the first match, so when several created interfaces
                ' share the pool, the last one's group is used.
                For i = 1 To Router.number_of_Created_Interfaces
                    If Router.[interface](baseIndex + i).isdn.dialer_pool = dialerGroup Then
                        dialerGroup = CStr(Router.[interface](baseIndex + i).isdn.dialer_group)
                        poolFound = True
                    End If
                Next
                ' A pool with no matching created interface returns False at once, before the
                ' ISDNDOD check.
                If Not poolFound Then
                    Return interesting
                End If
            End If
            If Router.dialer_list_number_of > 0 Then
                For i = 1 To Router.dialer_list_number_of
                    ' The list protocol is upper-cased before the comparison, so the caller must
                    ' pass Protocol in upper case. The group is compared as text, so group 1
                    ' matches dialer_number "1".
                    If CStr(Router.dialer_list(i).dialer_number) = dialerGroup AndAlso UCase(Router.dialer_list(i).permit_deny) = "PERMIT" AndAlso UCase(Router.dialer_list(i).Protocol) = Protocol Then
                        If Router.dialer_list(i).List <> "" Then
                            ' One matching entry is enough, because later entries never set
                            ' interesting back to False.
                            If Access_List_Allows_Packet_To_Be_Sent(pPacket, Router.dialer_list(i).List, New Various_Functions.WildcardMatchHandler(AddressOf Various_Functions.Is_IP_Covered_In_Access_List)) Then
                                interesting = True
                            End If
                        Else
                            interesting = True
                        End If
                    End If
                Next
            End If
            If pPacket.layer4_protocol = "ISDNDOD" Then
                interesting = True
            End If
            Return interesting
        End Function

        ''' <summary>
        ''' Two-step erase. The first call prints a warning, saves the hostname in old_text and
        ''' shows the confirmation prompt by placing it in both the hostname and the input box. The
        ''' next call reads the answer and either resets the switch or restores the hostname.
        ''' </summary>
        Public Sub Delete_NVRAM()
            Dim banner As String
            If old_text = "" Then
                output_text(vbCrLf & "This command resets the switch with factory defaults.  All system " & vbCrLf)
                output_text("will revert to their default factory settings.  All static " & vbCrLf)
                output_text("and dynamic addresses will be removed." & vbCrLf)
                old_text = Router.hostname
                If Router.hostname = "" Then
                    old_text = "nothing"
                End If
                Router.hostname = "Reset system with factory defaults, [Y]es or [N]o?"
                txtin.Text = Router.hostname
            Else
                ' The search starts at character 50, which is the final "?" of the 50-character
                ' prompt. This skips the "[Y]" inside the prompt, so only a Y typed after the
                ' prompt counts.
                If InStr(50, UCase(txtin.Text), "Y") <> 0 Then
                    Router.[Function] = ""
                    If old_text = "nothing" Then
                        Router.hostname = ""
                    Else
                        Router.hostname = ""
                    End If
                    ' The blank lines scroll the console before the simulated boot banner is
                    ' printed.
                    banner = vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf
                    output_text(banner)
                    banner = "Selnero Operating Simulation System (BOSS) for C1900 Console" & vbCrLf
                    banner = banner & "Copyright (c) Selnero Software, Inc.  1998-" & COPYRIGHT & vbCrLf
                    banner &= "All rights reserved." & vbCrLf
                    banner &= "Simulated Enterprise Edition Software" & vbCrLf
                    banner &= "Simulated Address:      00-30-80-0D-CE-C0" & vbCrLf & vbCrLf
                    output_text(banner)
                    banner = "PCA Number:            73-3122-04" & vbCrLf
                    banner &= "PCA Serial Number:     FAB033132D8" & vbCrLf
                    banner &= "Sim. Model number:     WS -C1912 - EN" & vbCrLf
                    banner &= "System Serial Number:  FAB0333T0P8" & vbCrLf
                    banner &= "Power Supply S/N:      PHI032102YJ" & vbCrLf
                    banner &= "PCB Serial Number:     FAB033132D8,73-3122-04" & vbCrLf
                    banner &= "-------------------------------------------------" & vbCrLf & vbCrLf & vbCrLf
                    banner &= "      CLI session with the switch is open." & vbCrLf
                    banner &= "      To end the CLI session, enter [Exit]." & vbCrLf & vbCrLf
                    output_text(banner)
                    ' After the reset the device is back in user mode with a ">" prompt and an
                    ' empty hostname, and its ARP entry count is set to zero.
                    Initialize_Switch_to_Defaults()
                    rlocal.number_arp_entries = 0
                    temp_router.mode = UserMode
                    temp_router.curr_prompt = prompts(UserMode)
                    Router.mode = UserMode
                    Router.curr_prompt = ">"
                    UpdateInText(">", False)
                ElseIf UCase(Left(curr.cmds(1), 1)) = "N" Then
                    Router.[Function] = ""
                    If old_text = "nothing" Then
                        Router.hostname = ""
                        old_text = ""
                        UpdateInText("", False)
                    Else
                        Router.hostname = old_text
                        UpdateInText(old_text, False)
                        old_text = ""
                    End If
                Else
                    ' Any other answer leaves old_text set, so the prompt stays pending and the
                    ' next call checks the answer again.
                    Exit Sub
                End If
                ' A Y or N answer clears the pending state, so the next call prints the warning
                ' again.
                old_text = ""
            End If
        End Sub

        ''' <summary>
        ''' Appends a static MAC entry. 2900-series commands give the MAC, VLAN and interface as
        ''' parsed words 3, 5, 7 and 8. Other models give "mac type port" in TopText, and the VLAN
        ''' is taken from the resolved interface. An invalid MAC prints an invalid-input message and
        ''' copies the pending show output from temp_router.
        ''' </summary>
        Public Sub Add_Permanent_MAC()
            Dim macAddress As String
            Dim interfaceNumber, firstSpace, secondSpace As Short
            Dim interfaceType As String
            Dim entry As Integer
            Dim interfacePort, vlan As String
            If Router.Series = "2900" Then
                macAddress = curr.cmds_with_case(3)
                vlan = curr.cmds(5)
                interfaceNumber = newswitch.Return_Interface_number(curr.cmds(7), curr.cmds(8))
            Else
                ' The text is split on the first two spaces. For "aaaa.bbbb.cccc Ethernet 0/1" the
                ' spaces fall at 15 and 24, so the MAC is the first 14 characters, the type is the
                ' trimmed Mid(15, 9) "Ethernet", and the port is the last 27-24=3 characters
                ' "0/1".
                firstSpace = CShort(InStr(1, curr.TopText, " "))
                secondSpace = CShort(InStr(firstSpace + 1, curr.TopText, " "))
                macAddress = Trim(Left(curr.TopText, firstSpace - 1))
                interfaceType = Trim(Mid(curr.TopText, firstSpace, secondSpace - firstSpace))
                interfacePort = Trim(Right(curr.TopText, Len(curr.TopText) - secondSpace))
                interfaceNumber = newswitch.Return_Interface_number(interfaceType, interfacePort)
                vlan = temp_router.[interface](interfaceNumber).vlan
            End If
            If Various_Functions.IsMacAddressValid(macAddress) Then
                ' The entry is appended at the next 1-based slot with no duplicate check. Type
                ' "STATIC" sets it apart from learned entries, whose type build_mac_table treats
                ' as empty.
                rlocal.number_mac_entries += 1
                entry = rlocal.number_mac_entries
                rlocal.mac_table(entry).[interface] = interfaceNumber
                rlocal.mac_table(entry).mac_add = macAddress
                rlocal.mac_table(entry).type = "STATIC"
                rlocal.mac_table(entry).vlan = vlan
            Else
                execute_cmd.Invalid_Input()
                Router.show_output = temp_router.show_output
                Router.show_output_exist = temp_router.show_output_exist
            End If
            Router.[Function] = ""
        End Sub

        ''' <summary>
        ''' Prints the MAC address table. 2900-series switches and the 1912, 3550 and 3750 models
        ''' get a VLAN table filtered by the third command word (interface, none, dynamic or
        ''' static), followed by a total. Other models print counts and rows from the ARP table.
        ''' Output is piped through FilterShowOutput when the command contains "|".
        ''' </summary>
        Public Sub build_mac_table()
            Dim matchCount As Short
            Dim i, interfaceNumber As Integer
            Dim dynamicCount As Short
            Dim permanentCount As Short = 0
            dynamicCount = 0
            matchCount = 0
            Dim output As String
            If Router.Series = "2900" Or Router.Model = "1912" Or Router.Model = "3550" Or Router.Model.Contains("3750") Then
                output = vbCrLf
                output &= "          Mac Address Table" & vbCrLf
                output &= "------------------------------------------" & vbCrLf
                output &= "Vlan    Mac Address       Type       Ports" & vbCrLf
                output &= "----    -----------       ----       -----" & vbCrLf
                ' For "interface", the interface is resolved from words 4 and 5. An unknown
                ' interface resolves to 0, which lists no rows and gives a total of 0.
                If backupCurr.foundcmds(3) = "interface" Then
                    interfaceNumber = Various_Functions.Return_Routers_Interface_number(curr.cmds(4), curr.cmds(5))
                    If interfaceNumber <> 0 Then
                        matchCount = 0
                        For i = 1 To rlocal.number_mac_entries
                            If interfaceNumber = rlocal.mac_table(i).[interface] Then
                                ' The VLAN is right-aligned in 4 characters, so VLAN 1 prints as "
                                ' 1". It is read from the entry's interface, not from the entry's
                                ' own vlan field.
                                output = output & String.Format("{0,4}    ", Router.[interface](rlocal.mac_table(i).[interface]).vlan) & rlocal.mac_table(i).mac_add & "    "
                                If rlocal.mac_table(i).type = "" Then
                                    output &= "DYNAMIC    "
                                Else
                                    output &= "STATIC     "
                                End If
                                ' Removing "stEthernet" shortens a name such as "FastEthernet0/1"
                                ' to "Fa0/1".
                                output = output & Replace(Router.[interface](rlocal.mac_table(i).[interface]).interface_name_pretty, "stEthernet", "") & vbCrLf
                                matchCount += 1
                            End If
                        Next
                    End If
                ElseIf backupCurr.foundcmds(3) = "" Then
                    For i = 1 To rlocal.number_mac_entries
                        output = output & String.Format("{0,4}    ", Router.[interface](rlocal.mac_table(i).[interface]).vlan) & rlocal.mac_table(i).mac_add & "    "
                        If rlocal.mac_table(i).type = "" Then
                            output &= "DYNAMIC    "
                        Else
                            output &= "STATIC     "
                        End If
                        output = output & Replace(Router.[interface](rlocal.mac_table(i).[interface]).interface_name_pretty, "stEthernet", "") & vbCrLf
                    Next
                    ' With no filter, the total is simply the number of table entries.
                    matchCount = rlocal.number_mac_entries
                ElseIf backupCurr.foundcmds(3) = "dynamic" Then
                    For i = 1 To rlocal.number_mac_entries
                        If rlocal.mac_table(i).type = "" Then
                            output = output & String.Format("{0,4}    ", Router.[interface](rlocal.mac_table(i).[interface]).vlan) & rlocal.mac_table(i).mac_add & "    DYNAMIC    "
                            output = output & Replace(Router.[interface](rlocal.mac_table(i).[interface]).interface_name_pretty, "stEthernet", "") & vbCrLf
                            matchCount += 1
                        End If
                    Next
                ElseIf backupCurr.foundcmds(3) = "static" Then
                    For i = 1 To rlocal.number_mac_entries
                        If rlocal.mac_table(i).type <> "" Then
                            output = output & String.Format("{0,4}    ", Router.[interface](rlocal.mac_table(i).[interface]).vlan) & rlocal.mac_table(i).mac_add & "    STATIC     "
                            output = output & Replace(Router.[interface](rlocal.mac_table(i).[interface]).interface_name_pretty, "stEthernet", "") & vbCrLf
                            matchCount += 1
                        End If
                    Next
                End If
                ' A third word that matches none of the branches leaves only the header, with a
                ' total of 0.
                output = output & vbCrLf & "Total Mac Addresses for this criterion: " & CStr(matchCount) & vbCrLf
            Else
                ' Entries are tallied by type: "PERMANENT" in any case counts as permanent and an
                ' empty type counts as dynamic. Any other type is counted in neither total but is
                ' still listed. The restricted static count is always printed as 0.
                For i = 1 To rlocal.number_arp_entries
                    Select Case UCase(rlocal.arp_table(i).type)
                        Case "PERMANENT"
                            permanentCount += 1
                        Case ""
                            dynamicCount += 1
                    End Select
                Next
                output = vbCrLf
                output = output & "Number of permanent addresses : " & CStr(permanentCount) & vbCrLf
                output &= "Number of restricted static addresses : 0" & vbCrLf
                output = output & "Number of dynamic addresses : " & CStr(dynamicCount) & vbCrLf & vbCrLf
                output &= "Address           Dest Interface    Type         Source Interface List" & vbCrLf
                output &= "----------------------------------------------------------------------" & vbCrLf & vbCrLf
                For i = 1 To rlocal.number_arp_entries
                    output = output & UCase(rlocal.arp_table(i).mac_address) & "    "
                    ' The interface name is padded with spaces and cut to 18 characters to keep
                    ' the columns aligned.
                    output &= Left(rlocal.arp_table(i).interface_name_pretty & "               ", 18)
                    If rlocal.arp_table(i).type = "" Then
                        output &= "Dynamic      All" & vbCrLf
                    Else
                        output = output & rlocal.arp_table(i).type & "    All" & vbCrLf
                    End If
                Next
            End If
            Router.[Function] = ""
            If curr.full_cmd.Contains("|") Then
                FilterShowOutput(output, curr)
            End If
            output_text(output)
        End Sub

        ''' <summary>
        ''' Parses "mac type port" from TopText the same way Add_Permanent_MAC does, then appends a
        ''' "Permanent" entry to the ARP table stamped with Krang_Time. build_mac_table counts these
        ''' entries as permanent. The MAC is not validated here.
        ''' </summary>
        Public Sub Add_Restricted_MAC()
            Dim macAddress As Object
            Dim interfaceNumber As Short
            Dim firstSpace As Short = CShort(InStr(1, curr.TopText, " "))
            Dim secondSpace As Short = CShort(InStr(firstSpace + 1, curr.TopText, " "))
            macAddress = Trim(Left(curr.TopText, firstSpace - 1))
            Dim interfaceType As Object = Trim(Mid(curr.TopText, firstSpace, secondSpace - firstSpace))
            Dim entry As Integer
            Dim interfacePort As String = Trim(Right(curr.TopText, Len(curr.TopText) - secondSpace))
            interfaceNumber = newswitch.Return_Interface_number(CStr(interfaceType), interfacePort)
            rlocal.number_arp_entries += 1
            entry = rlocal.number_arp_entries
            rlocal.arp_table(entry).age = Krang_Time
            ' The interface field stores the interface name, not its number, and the name is
            ' copied into interface_name_pretty for display.
            rlocal.arp_table(entry).[interface] = temp_router.[interface](interfaceNumber).interface_name_pretty
            rlocal.arp_table(entry).interface_name_pretty = rlocal.arp_table(entry).[interface]
            rlocal.arp_table(entry).mac_address = CStr(macAddress)
            rlocal.arp_table(entry).type = "Permanent"
            rlocal.arp_table(entry).vlan = temp_router.[interface](interfaceNumber).vlan
            Router.[Function] = ""
        End Sub

        ''' <summary>
        ''' Builds one ARP request for destination and hands it to the patch panel on the given
        ''' interface, with a broadcast MAC and TTL 1. For IPv6 destinations (those containing ":")
        ''' the source becomes the address of the first IPv6 subinterface under this interface. If
        ''' there is none, nothing is sent. Errors are logged.
        ''' </summary>
        Friend Sub Do_SingleInterface_Broadcast_ARP(ByRef device As router_type, ByVal interfaceIndex As Integer, ByVal destination As String)
            Dim packet As packet_type = Nothing
            Try
                packet.Initialize()
                packet.source_interface = device.[interface](interfaceIndex).interface_name_pretty
                packet.layer2_protocol = device.[interface](interfaceIndex).layer2_protocol
                packet.layer2_address = device.[interface](interfaceIndex).mac_address
                packet.layer2_dest_mac = "FFFF.FFFF.FFFF"
                packet.layer2_keepalive = False
                packet.layer3_protocol = "IP"
                packet.ip_source_address = device.[interface](interfaceIndex).ip_Address
                packet.ip_dest_address = destination
                packet.layer4_protocol = "ARP-REQUEST"
                If destination.Contains(":") Then
                    Dim interfaceNumber As Integer
                    ' The scan covers physical and created interfaces in index order, and the
                    ' first match wins.
                    For interfaceNumber = 1 To device.number_of_interfaces + device.number_of_Created_Interfaces
                        If device.[interface](interfaceNumber).interface_type = "IPV6" AndAlso device.[interface](interfaceNumber).Parent_int_number = interfaceIndex AndAlso Not String.IsNullOrEmpty(device.[interface](interfaceNumber).ip_Address) Then
                            packet.ip_source_address = device.[interface](interfaceNumber).ip_Address
                            Exit For
                        End If
                    Next
                    ' If no IPv6 source was found, the IPv4 interface address would still be in
                    ' place, so the request is not sent.
                    If Not packet.ip_source_address.Contains(":") Then
                        Exit Sub
                    End If
                End If
                ' When element 0 of isl_routing is set, element 1 holds the VLAN number, which is
                ' parsed into TaggedVlan.
                If device.[interface](interfaceIndex).isl_routing(0) <> "" Then
                    packet.TaggedVlan = CInt(device.[interface](interfaceIndex).isl_routing(1))
                End If
                packet.ttl = 1
                ' The panel names devices as "Router" followed by the number, so router 3 becomes
                ' "Router3"; Trim removes the leading space that Str adds.
                frmPatchPanel.packet_into_panel("Router" & Trim(Str(device.my_router_number)), device.[interface](interfaceIndex).interface_name_pretty, packet)
            Catch ex As Exception
                LogError(ex.ToString(), "Do_SingleInterface_Broadcast_ARP()")
            End Try
        End Sub

        Friend Sub Do_Broadcast_ARP(ByRef pPacket As packet_type, ByRef temp_string As String, ByRef matched_route As Short, ByRef good_matched_route As Short)
            ' Starts from the caller's packet and overwrites the addressing and protocol fields
            ' below.
            Dim arpPacket As packet_type = pPacket
            Dim broadcastAll As Boolean = False
            If Left(temp_string, 2) = "AA" Then
                If matched_route = 99 Then
                    matched_route = good_matched_route
                    broadcastAll = True
                End If
                arpPacket.ip_dest_address = Right(temp_string, Len(temp_string) - 2)
                arpPacket.layer2_dest_mac = "FFFF.FFFF.FFFF"
                arpPacket.layer4_protocol = "ARP-REQUEST"
                Dim interfaceNumber As Integer
                Dim sourceInterface As String
                If broadcastAll Then
                    For interfaceNumber = 1 To Router.number_of_interfaces
                        ' This mode skips Serial interfaces and interfaces without an IPv4
                        ' address. It does not scan created interfaces beyond
                        ' number_of_interfaces.
                        If Router.[interface](interfaceNumber).ip_Address <> "" AndAlso Left(Router.[interface](interfaceNumber).interface_name_pretty, 6) <> "Serial" Then
                            sourceInterface = Router.[interface](interfaceNumber).interface_name_pretty
                            arpPacket.source_interface = sourceInterface
                            arpPacket.ip_source_address = Router.[interface](interfaceNumber).ip_Address
                            arpPacket.layer2_protocol = Router.[interface](interfaceNumber).layer2_protocol
                            arpPacket.layer2_address = Router.[interface](interfaceNumber).mac_address
                            arpPacket.layer2_keepalive = False
                            arpPacket.layer3_protocol = "IP"
                            arpPacket.ttl = 1
                            frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), Router.[interface](interfaceNumber).interface_name_pretty, arpPacket)
                        End If
                    Next
                Else
                    sourceInterface = Router.ip_routes(matched_route).outgoing_interface
                    arpPacket.source_interface = sourceInterface
                    Dim sourceAddress As String = Router.ip_routes(matched_route).outgoing_interface_ip
                    arpPacket.ip_source_address = sourceAddress
                    ' For IPv6 targets on directly connected ("D") routes, the source becomes the
                    ' address of the first IPv6 subinterface under the outgoing interface.
                    If Router.ip_routes(matched_route).Protocol = "D" AndAlso arpPacket.ip_dest_address.Contains(":") Then
                        Dim ipv6Interface As Integer
                        For ipv6Interface = Router.number_of_interfaces + 1 To Router.number_of_Created_Interfaces + Router.number_of_interfaces
                            If Router.[interface](ipv6Interface).interface_type = "IPV6" AndAlso Router.[interface](ipv6Interface).Parent_int_number = Router.ip_routes(matched_route).outgoing_interface_number Then
                                arpPacket.ip_source_address = Router.[interface](ipv6Interface).ip_Address
                                Exit For
                            End If
                        Next
                    End If
                    arpPacket.layer2_protocol = Router.[interface](Router.ip_routes(matched_route).outgoing_interface_number).layer2_protocol
                    arpPacket.layer2_address = Router.[interface](Router.ip_routes(matched_route).outgoing_interface_number).mac_address
                    arpPacket.layer2_keepalive = False
                    arpPacket.layer3_protocol = "IP"
                    ' The ISL tag is taken from the outgoing interface, in the same way as in
                    ' Do_SingleInterface_Broadcast_ARP.
                    If Router.[interface](Router.ip_routes(matched_route).outgoing_interface_number).isl_routing(0) <> "" Then
                        arpPacket.TaggedVlan = CInt(Router.[interface](Router.ip_routes(matched_route).outgoing_interface_number).isl_routing(1))
                    End If
                    arpPacket.ttl = 1
                    frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), Router.[interface](Router.ip_routes(matched_route).outgoing_interface_number).interface_name_pretty, arpPacket)
                End If
            End If
        End Sub

    End Class
End Namespace
