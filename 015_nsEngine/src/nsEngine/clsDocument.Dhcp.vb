' Simulates two router jobs on the document's Router state: answering pending yes/no console
' prompts, and serving or relaying DHCP and DHCPv6 requests that arrive on an interface. The
' prompt handler reads the prompt text parked in Temp_Storage and acts on the typed key. It then
' clears Temp_Storage and Router.Function and zeroes the key. Each request handler picks a pool,
' records or refreshes a lease row in the router's tables, packs the lease details into the
' packet's router_config string, and sends the reply back out the arrival interface. With no pools
' configured, a request is instead recorded in the relay table and forwarded to the interface's
' helper address.
#Region "Imports"

Imports nsAcl
Imports nsSelneroOspf.Prototypes
#End Region
Namespace nsEngine
    Partial Public Class clsDocument

        ''' <summary>
        ''' Temp_Storage is matched against the exact text of each known prompt, so a prompt is only
        ''' recognised when it was stored with identical wording and line breaks. KeyAscii is ByRef
        ''' and is set to 0 before returning, so the caller sees the keystroke as consumed whichever
        ''' branch ran.
        ''' </summary>
        Public Sub Handle_Yes_No_Prompts(ByRef KeyAscii As Short)

            '======Cisco Interface and OS Prompts===============================================================


            If Temp_Storage = "Erasing the nvram filesystem will remove all files! Continue? [confirm]" Then
                output_text("" & vbCrLf & "Erasing the nvram filesystem will remove all files! Continue? [confirm]")
                ' Enter, "Y" or "y" confirm the erase; any other key skips it but still restores
                ' the prompt and clears the pending state below.
                If KeyAscii = Keys.Enter Or KeyAscii = Asc("Y") Or KeyAscii = Asc("y") Then
                    output_text("" & vbCrLf & "[OK]" & vbCrLf & "Erase of nvram: complete" & vbCrLf)
                    If Pelranix_Telnet_Interface = False Then
                        ' Only when not on the Pelranix telnet interface is the telnet side told
                        ' to leave question-and-answer mode.
                        Update_Funky_Telnet("EXIT QandA", "LINE", -1)
                    End If
                    ' Emptying startup_config is the whole effect of the erase on the simulated
                    ' router.
                    Router.startup_config = ""

                End If
                txtin.Text = Router.hostname & Router.curr_prompt
                Router.Function = ""
                Temp_Storage = ""
            ElseIf Temp_Storage = "Proceed with reload? [confirm]" Then
                ' Cleared before the key is handled, so a later key press no longer matches this
                ' prompt.
                Temp_Storage = ""
                output_text("" & vbCrLf & "Proceed with reload? [confirm]")
                If Pelranix_Telnet_Interface = False Then
                    Update_Funky_Telnet("EXIT QandA", "LINE", -1)
                    Call frmMain2.UPDATE_TEXT_FOR_NAVIGATOR(Router.my_router_number, "PROMPT" & vbCrLf & Router.hostname & Router.curr_prompt)
                End If
                If KeyAscii = Keys.Enter Or KeyAscii = Asc("Y") Or KeyAscii = Asc("y") Then
                    ' Do_Reload runs first and the mode is then forced to privileged exec, so the
                    ' mode after a confirmed reload does not depend on what Do_Reload leaves.
                    Do_Reload()
                    Router.mode = modes.privp
                End If
                ' A running setup wizard keeps its Router.Function, so confirming a reload does
                ' not end the wizard.
                If Router.Function <> "SETUP-WIZARD" Then Router.Function = ""
                KeyAscii = 0
            ElseIf Temp_Storage.Contains("Changing the Switch Priority of Switch number") Then
                ' before sending EXIT command need to complete the setting of new Priority  Changing the Switch 
                'Priority of Switch number 3 from 1 to 5 Do you want to continue?[confirm]
                Temp_Storage = ""
                If KeyAscii = Keys.Enter Or KeyAscii = Asc("Y") Or KeyAscii = Asc("y") Then
                    ' The switch number and new priority are words 2 and 4 of the current command
                    ' in curr.cmds, each converted with CInt, so a non-numeric word there makes
                    ' CInt throw.
                    Router.Switch.switchstacks(CInt(curr.cmds(2))).priority = CInt(curr.cmds(4))
                    output_text("" & vbCrLf & "New Priority has been set successfully")
                End If

            ElseIf Temp_Storage = "" & vbCrLf & "This command resets the switch.  All configured system parameters and" & vbCrLf & "static addresses will be retained.  All dynamic addresses will be removed." & vbCrLf & "Reset system, [Y]es or [N]o?" & vbCrLf Then
                Temp_Storage = ""
                If Pelranix_Telnet_Interface = False Then
                    Update_Funky_Telnet("EXIT QandA", "LINE", -1)
                    Call frmMain2.UPDATE_TEXT_FOR_NAVIGATOR(Router.my_router_number, "PROMPT" & vbCrLf & Router.hostname & Router.curr_prompt)
                End If
                ' Unlike the other prompts, Enter does not confirm here; only "Y" or "y" resets.
                If KeyAscii = Asc("Y") Or KeyAscii = Asc("y") Then
                    Do_Reload()
                    Router.mode = modes.privp
                    ' The prompt text is set along with the mode, taken from the prompts table at
                    ' the privileged-exec index.
                    Router.curr_prompt = prompts(modes.privp)
                End If
                KeyAscii = 0
            End If

            'M$ says to do all this though it is a bit ridiculous.
            If Router.Function <> "SETUP-WIZARD" Then Router.Function = ""

            'Below we could have this in the MAIN_CONSOLE_OUT Loop
            ' but were trying to see what happens if we do it quickly here   
            KeyAscii = 0

        End Sub

#Region "DHCP"


        ''' <summary>
        ''' Runs for every request, so a Temp_Storage that matched no prompt still ends the current
        ''' function unless it is the setup wizard. int_num indexes Router.interface for the port
        ''' the request came in on, while int_num_ipv6 is the interface whose ip_Address is used as
        ''' the IPv6 source and advertised server address. Configured pools make this router the
        ''' server; with none, a valid DHCPv6 helper address makes it a relay.
        ''' </summary>
        Friend Sub Handle_DHCPv6_Request(ByRef pPacket As packet_type, ByVal int_num As Int16)

            Dim pPacket_temp As packet_type

            pPacket_temp = pPacket

            Dim temp_router_config As String = String.Empty

            ' Eleven slots (0 to 10), so reading config_fields(8) cannot go out of range.
            Dim config_fields() As String = New String(10) {}

            Dim int_num_ipv6 As Integer = Return_IPv6_Interface_Number(Router, int_num)

            Dim i As Int16

            If Router.dhcp_number_of > 0 Then

                Dim pool_index As Integer

                ' If the interface names no IPv6 pool or no IPv6 pool matches, pool_index
                ' stays 0, and slot 0 of Dhcp_Pool is read below.
                If Not (String.IsNullOrEmpty(Router.interface(int_num).ipv6_dhcp_server_pool)) Then
                    ' Only pools flagged ipv6 can match, and the first whose name equals the
                    ' interface's pool name wins.
                    For i = 1 To Router.dhcp_number_of

                        If Router.Dhcp_Pool(i).ipv6 AndAlso Router.Dhcp_Pool(i).pool_name = Router.interface(int_num).ipv6_dhcp_server_pool Then
                            pool_index = i
                            Exit For
                        End If
                    Next
                End If

                Dim client_ipv6_address, prefix, leasetime, time As String
                Dim Stateless As Boolean

                ' Stateless requests get DNS servers, domain and an NTP server but no address, and
                ' are sent to the requester or its relay rather than broadcast. After sending,
                ' control still goes on to the lease-table lookup below, because the local
                ' Stateless flag is only set in the other branch.
                If pPacket_temp.DHCPv6_Stateless Then  'rapid commit wont be used anyhow so just reply
                    pPacket_temp.DHCPv6_Stateless_Data.DNS_Servers = Router.Dhcp_Pool(pool_index).dns_server
                    pPacket_temp.DHCPv6_Stateless_Data.DNS_Domains = Router.Dhcp_Pool(pool_index).domain_name
                    pPacket_temp.DHCPv6_Stateless_Data.Has_DNS = True
                    pPacket_temp.DHCPv6_Stateless_Data.NTP_Server = Router.interface(int_num_ipv6).ip_Address  'assume this is our address but has to be ipv6
                    pPacket_temp.layer3_protocol = "IP"
                    pPacket_temp.layer4_protocol = "DHCP-REPLY"
                    pPacket_temp.ttl = 1
                    If String.IsNullOrEmpty(pPacket_temp.DHCP_RELAY_IP) Then
                        pPacket_temp.ip_dest_address = pPacket_temp.ip_source_address
                    Else
                        pPacket_temp.ip_dest_address = pPacket_temp.DHCP_RELAY_IP
                    End If
                    pPacket_temp.ip_source_address = Router.interface(int_num_ipv6).ip_Address


                    Dim temp_str As String = pPacket_temp.layer2_address
                    ' The request's layer2 address becomes the destination MAC and this
                    ' interface's MAC the source, so the reply goes back toward the sender.
                    pPacket_temp.layer2_address = Router.interface(int_num).mac_address
                    pPacket_temp.layer2_dest_mac = temp_str

                    ' Interfaces whose pretty name contains "vlan" in any case go through the VLAN
                    ' forwarding path; all others hand the packet straight to the patch panel
                    ' under "Router" plus the router number.
                    If Router.interface(int_num).interface_name_pretty.ToLower.Contains("vlan") Then
                        Forward_Packet_from_Vlan_Int(int_num, pPacket_temp, "")
                    Else
                        frmPatchPanel.packet_into_panel("Router" & Router.my_router_number, Router.interface(int_num).interface_name_pretty, pPacket_temp)
                    End If

                Else



                    If Not (String.IsNullOrEmpty(Router.Dhcp_Pool(pool_index).network_start_add)) _
                    AndAlso Not (String.IsNullOrEmpty(Router.Dhcp_Pool(pool_index).network_submask)) Then

                        ' An address is built only when the pool has both a network start and a
                        ' mask; the client's part comes from its link-local address through
                        ' BuildEui64Address. Otherwise Stateless is set, which later stops a table
                        ' row being added.
                        client_ipv6_address = Api.Ipv6Helpers.BuildEui64Address(Router.Dhcp_Pool(pool_index).network_start_add, Router.Dhcp_Pool(pool_index).network_submask, pPacket.DHCPv6_link_local)

                    Else
                        Stateless = True
                    End If

                    ' Fixed values: a /128 address and a lease of 172800 seconds, which is two
                    ' days (2 × 86400).
                    prefix = "128"
                    leasetime = "172800"
                    time = Krang_Time.ToString

                    temp_router_config = ""
                    'the time command as this type of packet estimates time
                    temp_router_config = temp_router_config & "$" & Router.Dhcp_Pool(pool_index).dns_server
                    ' temp_router_config starts with "$", so the final reply config reads
                    ' address$128$$dns$domain$time$server$expiry, with an empty field at index 2.
                    temp_router_config = temp_router_config & "$" & Router.Dhcp_Pool(pool_index).domain_name
                    temp_router_config = temp_router_config & "$" & time

                    temp_router_config = temp_router_config & "$" & Router.interface(int_num_ipv6).ip_Address 'What is the NTP server, assume we are as not wise to answer all other questions
                    ' time holds Krang_Time as text and CInt turns it back into a number for the
                    ' sum; at time 1000 the expiry field is 1000 + 172800 = 173800.
                    temp_router_config = temp_router_config & "$" & CInt(time) + CInt(leasetime)


                End If

                ' The table is created with slots 0 to 20 only on first use; rows are numbered
                ' from 1, so slot 0 stays unused.
                If Router.dhcpv6_table Is Nothing Then ReDim Router.dhcpv6_table(20)

                Dim existing_ent As Boolean

                For i = 1 To Router.dhcpv6_num_of_entries
                    ' A row matches on client DUID, and only if it already holds an address; on a
                    ' match i keeps that row's index for the code below.
                    If Router.dhcpv6_table(i).ipv6_address IsNot Nothing AndAlso Router.dhcpv6_table(i).client_duid = pPacket_temp.DHCP_Client_ID Then
                        GoTo existing_entry
                    End If
                Next

                ' Reached only when the loop found no match, so the renewal block is skipped and
                ' existing_ent stays False.
                GoTo none_existing_entry

existing_entry:
                existing_ent = True

                'this is some long way to say the address doesn't need to change but a renewal date

                If leasetime <> "" Then 'if replying to a req with no router config then there is no lease time so again no need to update

                    ' On the stateless reply path leasetime is never assigned, and a Nothing
                    ' string compares equal to "" in Visual Basic, so no renewal happens there;
                    ' otherwise the expiry moves to two days from now.
                    Router.dhcpv6_table(i).expiration = Krang_Time + CDbl(leasetime)
                End If

                'use the single entry in dhcp table but change to be server address
none_existing_entry:
                ' A packet whose ipx_routes_number_of equals 100 gets no reply; if its client
                ' already has a row, that row is removed through Remove_DHCPv6_Entry using the
                ' index i left by the lookup.
                If pPacket_temp.ipx_routes_number_of = 100 Then 'mac in use checked only here
                    If existing_ent Then
                        DhcpCommands.Remove_DHCPv6_Entry(Router, i) 'no need to receive our returned request
                    End If
                Else
                    If Not Stateless Then
                        ' A new row is added only for an unknown client with a valid built
                        ' address. A known client is answered again; otherwise the sub exits without any reply.
                        If existing_ent = False AndAlso Not client_ipv6_address Is Nothing AndAlso is_valid_ipv6_address(client_ipv6_address) Then
                            ' The count is raised before use, so rows occupy 1 to
                            ' dhcpv6_num_of_entries.
                            Router.dhcpv6_num_of_entries += 1
                            Dim ii As Integer = Router.dhcpv6_num_of_entries
                            Router.dhcpv6_table(ii).ipv6_address = client_ipv6_address
                            Router.dhcpv6_table(ii).pool_member_list_number = CStr(pool_index)
                            Router.dhcpv6_table(ii).link_local_address = pPacket_temp.DHCPv6_link_local
                            Router.dhcpv6_table(ii).client_duid = pPacket_temp.DHCP_Client_ID
                            Router.dhcpv6_table(ii).expiration = Krang_Time + CDbl(leasetime)
                            Router.dhcpv6_table(ii).lease = leasetime
                            ' A zero lease would make the expiry equal Krang_Time, and it is then
                            ' pushed one day (86400 seconds) ahead; with the fixed 172800 lease
                            ' used in this method that case does not arise.
                            If Router.dhcpv6_table(ii).expiration = Krang_Time Then Router.dhcpv6_table(ii).expiration = CStr(Krang_Time) + 86400 'only for infinite lease
                            Router.dhcpv6_table(ii).sourcedevnum = pPacket_temp.source_device_num
                        ElseIf Not existing_ent Then
                            Exit Sub
                        End If
                    End If

                    ' When isl_routing(1) is set, it becomes the VLAN tag on the reply.
                    If Router.interface(int_num).isl_routing(1) <> "" Then pPacket_temp.TaggedVlan = CInt(Router.interface(int_num).isl_routing(1))
                    pPacket_temp.layer3_protocol = "IP"
                    pPacket_temp.layer4_protocol = "DHCP-REPLY"

                    pPacket_temp.router_config = client_ipv6_address & "$" & prefix & "$" & temp_router_config
                    pPacket_temp.ttl = 1
                    If String.IsNullOrEmpty(pPacket_temp.DHCP_RELAY_IP) Then
                        ' With no relay the reply is broadcast; through a relay it is sent to the
                        ' relay's recorded address.
                        pPacket_temp.ip_dest_address = BroadcastAddress
                    Else
                        pPacket_temp.ip_dest_address = pPacket_temp.DHCP_RELAY_IP
                    End If
                    pPacket_temp.ip_source_address = Router.interface(int_num_ipv6).ip_Address
                    Dim temp_str As String = pPacket_temp.layer2_address
                    pPacket_temp.layer2_address = Router.interface(int_num).mac_address
                    pPacket_temp.layer2_dest_mac = temp_str

                    'now send

                    If Router.interface(int_num).interface_name_pretty.ToLower.Contains("vlan") Then

                        Forward_Packet_from_Vlan_Int(int_num, pPacket_temp, "")
                    Else
                        frmPatchPanel.packet_into_panel("Router" & Router.my_router_number, Router.interface(int_num).interface_name_pretty, pPacket_temp)
                    End If
                End If
            ElseIf is_valid_ipv6_address(Router.interface(int_num).dhcpv6_helper_Address) AndAlso int_num_ipv6 > 0 Then 'relay - (>0 needed as might have helper but no ipv6)

                ' Relay mode needs a valid IPv6 helper and an IPv6 interface number above 0. A
                ' relay row keyed on interface and source device is added only once, so a repeated
                ' request from the same device on the same port adds no duplicate.
                Dim existing_entry As Boolean
                For i = 1 To Router.dhcp_relay_table_num_of
                    If Router.dhcp_relay_table(i).interface_number = int_num And Router.dhcp_relay_table(i).sourcedevnum = pPacket.source_device_num Then
                        existing_entry = True
                    End If
                Next

                If existing_entry = False Then 'need to add it
                    Router.dhcp_relay_table_num_of += 1
                    Router.dhcp_relay_table(Router.dhcp_relay_table_num_of).interface_number = int_num
                    Router.dhcp_relay_table(Router.dhcp_relay_table_num_of).sourcedevnum = pPacket.source_device_num
                    Router.dhcp_relay_table(Router.dhcp_relay_table_num_of).source_mac_add = pPacket.source_mac

                    Router.dhcp_relay_table(Router.dhcp_relay_table_num_of).source_mac_add = pPacket.layer2_address
                End If

                ' Unlike the server path, which works on pPacket_temp, the relay path edits
                ' pPacket itself, and since it is ByRef the caller sees the new addresses.
                pPacket.ip_dest_address = Router.interface(int_num).dhcpv6_helper_Address
                pPacket.ip_source_address = Router.interface(int_num_ipv6).ip_Address
                pPacket.ttl = 10

                ' With an outgoing interface index set, the request leaves straight through that
                ' interface carrying this interface's link-local as relay address. Otherwise the
                ' global address of the IPv6 interface is used and the packet goes through normal
                ' IP routing.
                If Router.interface(int_num).dhcpv6_helper_address_out_interface_index > 0 Then

                    pPacket.DHCP_RELAY_IP = Router.interface(int_num).ipv6_link_local
                    Send_Packet_Out_Interface_To_Network(pPacket, Router.interface(int_num).dhcpv6_helper_address_out_interface_index)

                Else
                    pPacket.DHCP_RELAY_IP = Router.interface(int_num_ipv6).ip_Address
                    ip_route_packet(pPacket)


                End If

            End If

        End Sub

        ''' <summary>
        ''' Pool choice runs in three passes, each taking the first match. The first wants a pool
        ''' whose client_identifier equals the packet's client ID, ignoring case, and which has a
        ''' host address; such a match is a static binding. The second wants a pool whose network
        ''' covers the receiving interface's address, and the third one covering the relay IP. For a
        ''' request relayed from an address in pool 2's network, arriving on an interface that lies
        ''' in no pool, the third pass picks pool 2.
        ''' </summary>
        Friend Sub Handle_DHCP_Request(ByRef pPacket As packet_type, ByRef int_num As Int16)
            Dim pPacket_temp As packet_type

            pPacket_temp = pPacket
            Dim temp_router_config As String = String.Empty

            Dim config_fields() As String = New String(10) {}
            Dim ip_add, subnet_add As String
            Dim leasetime As String
            Dim existing_entry As Boolean
            Dim i As Int16

            Dim static_binding As Boolean = False

            If Router.dhcp_number_of > 0 Then

                Dim pool_index As Integer

                'first need to check any static mappings match the mac address (but can't rely on maps as a client might not have a fixed mac)
                For i = 1 To Router.dhcp_number_of

                    If Not (String.IsNullOrEmpty(Router.Dhcp_Pool(i).client_identifier)) AndAlso Not (String.IsNullOrEmpty(pPacket_temp.DHCP_Client_ID)) AndAlso Router.Dhcp_Pool(i).client_identifier.ToLower = pPacket_temp.DHCP_Client_ID.ToLower _
                            AndAlso Not (String.IsNullOrEmpty(Router.Dhcp_Pool(i).host_add)) Then
                        pool_index = i
                        static_binding = True
                        Exit For
                    End If
                Next

                If pool_index = 0 Then
                    For i = 1 To Router.dhcp_number_of

                        If Various_Functions.Is_IP_Covered_In_subnet(Router.interface(int_num).ip_Address, Router.Dhcp_Pool(i).network_start_add, Router.Dhcp_Pool(i).network_submask) Then
                            pool_index = i
                            Exit For
                        End If
                    Next
                End If

                If pool_index = 0 And pPacket_temp.DHCP_RELAY_IP <> "" Then
                    For i = 1 To Router.dhcp_number_of

                        If Various_Functions.Is_IP_Covered_In_subnet(pPacket_temp.DHCP_RELAY_IP, Router.Dhcp_Pool(i).network_start_add, Router.Dhcp_Pool(i).network_submask) Then
                            pool_index = i
                            Exit For
                        End If
                    Next

                End If

                ' If no pool matched, pool_index stays 0 and slot 0 of Dhcp_Pool is read.
                ' Pools without host_add hand out the next pool address; host pools give their
                ' fixed address and mask.
                If String.IsNullOrEmpty(Router.Dhcp_Pool(pool_index).host_add) Then
                    ' The next pool address comes from DhcpCommands; if ip_add comes back Nothing,
                    ' no lease row or reply is made below.
                    DhcpCommands.Return_DHCP_Pool_Next_Add(Router, ip_add, subnet_add, pool_index)
                Else ' its a fixed add        
                    ip_add = Router.Dhcp_Pool(pool_index).host_add
                    subnet_add = Router.Dhcp_Pool(pool_index).host_mask
                End If

                'the time command as this type of packet estimates time
                If pPacket_temp.router_config <> "" Then
                    ' The incoming config is split on ":" and its field at index 8 is used as the
                    ' lease time. When router_config is empty, config_fields stays the blank
                    ' 11-slot array, so config_fields(8) is Nothing and the expiry refreshes
                    ' further down are skipped.
                    config_fields = Split(pPacket_temp.router_config, ":")
                    If config_fields(8) <> "" Then leasetime = config_fields(8)
                Else
                    ' The three lease slots are weighted as days, hours and minutes: 1, 2 and 30
                    ' give 86400 + 7200 + 1800 = 95400 seconds.
                    leasetime = CStr((Me.Router.Dhcp_Pool(pool_index).lease(0) * 86400) + (Me.Router.Dhcp_Pool(pool_index).lease(1) * 3600) + (Me.Router.Dhcp_Pool(pool_index).lease(2) * 60))
                End If

                'need to test we can send and empty default router
                'loop will also help with multiple server pool

                For i = 1 To 8

                    ' Default routers sit in slots 1 to 8, and each non-empty one is followed by a
                    ' comma unless it is in slot 8, so routers A and B in slots 1 and 2 give
                    ' "A,B,".
                    If Me.Router.Dhcp_Pool(pool_index).default_routers(i) <> "" Then
                        temp_router_config = temp_router_config & Me.Router.Dhcp_Pool(pool_index).default_routers(i)
                        If i < 8 Then
                            temp_router_config = temp_router_config & "," 'check
                        End If
                    End If
                Next

                '<Default_Router>, <DNS_Server>, <Domain_Name>:<NetBIOS_Name_Server>:<Krang_TIME>:<IP_source_Address>

                'call DNS, domain name, nbns and ntp server for convenience full stops and so forth - though do check
                temp_router_config = temp_router_config & ":" & Router.Dhcp_Pool(pool_index).dns_server
                temp_router_config = temp_router_config & ":" & Me.Router.Dhcp_Pool(pool_index).domain_name
                temp_router_config = temp_router_config & ":" & Me.Router.Dhcp_Pool(pool_index).netbios_name_server
                ' Krang_Time is written twice: once as the current time and once, plus the lease,
                ' as the absolute expiry; time 5000 and lease 95400 give 100400.
                temp_router_config = temp_router_config & ":" & Krang_Time
                temp_router_config = temp_router_config & ":" & Router.interface(int_num).ip_Address
                temp_router_config = temp_router_config & ":" & Krang_Time + CDbl(leasetime)
                temp_router_config = temp_router_config & ":" & leasetime

                For i = 1 To Router.dhcp_num_of_entries

                    ' A row matches on source device number and a non-empty address, not on MAC;
                    ' the first match stops the search with i on that row.
                    If Router.dhcp_table(i).sourcedevnum = pPacket_temp.source_device_num And Not (Router.dhcp_table(i).ip_add = Nothing) Then ' the mac-address check might not be correct due to allowing clients to make their own mac address or multiple vms
                        existing_entry = True
                        If config_fields(8) <> "" Then 'if replying to a req with no router config then there is no lease time so again no need to update
                            Router.dhcp_table(i).expiration = Krang_Time + CDbl(leasetime)
                        End If
                        Exit For

                    End If
                Next
                'use the single entry in dhcp table but change to be server address

                If pPacket_temp.ipx_routes_number_of = 100 Then 'mac in use checked only here
                    ' Counted as dropped whether or not a row existed; Releases only rises when a
                    ' row was actually removed through Remove_DHCP_Entry at index i.
                    Router.dhcp_server_stats.Discovers_Dropped_Function += 1
                    If existing_entry Then
                        DhcpCommands.Remove_DHCP_Entry(Router, i) 'no need to receive our returned request
                        Router.dhcp_server_stats.Releases += 1
                    End If
                Else
                    If existing_entry = False AndAlso ip_add IsNot Nothing Then

                        Dim j As Integer
                        ' For a static binding, a row with the same client ID is reused. If it
                        ' belongs to the same device, only its expiry is refreshed (when field 8
                        ' is present) and the jump skips the reply. If it belongs to another
                        ' device, row j is overwritten below with this device's details.
                        If static_binding Then
                            For i = 1 To Router.dhcp_num_of_entries
                                If Not (String.IsNullOrEmpty(Router.dhcp_table(i).client_id)) AndAlso Router.dhcp_table(i).client_id.ToLower = pPacket_temp.DHCP_Client_ID.ToLower AndAlso Not (String.IsNullOrEmpty(Router.dhcp_table(i).ip_add)) Then
                                    j = i
                                    existing_entry = True
                                    If Router.dhcp_table(i).sourcedevnum = pPacket_temp.source_device_num Then
                                        'if ipexists then update time only
                                        If config_fields(8) <> "" Then Router.dhcp_table(i).expiration = Krang_Time + CDbl(leasetime)
                                        GoTo NoReleaseRenew
                                    End If
                                End If
                            Next
                        End If


                        ' With no row to reuse, a new row is appended at the next number.
                        If existing_entry = False Then
                            Router.dhcp_num_of_entries += 1
                            j = Router.dhcp_num_of_entries
                            existing_entry = False
                        End If
                        Router.dhcp_table(j).ip_add = ip_add

                        Router.dhcp_table(j).list_num = pool_index
                        Router.dhcp_table(j).mac_add = pPacket_temp.source_mac
                        Router.dhcp_table(j).client_id = pPacket_temp.DHCP_Client_ID

                        Router.dhcp_table(j).expiration = Krang_Time + CDbl(leasetime)
                        Router.dhcp_table(j).lease = leasetime
                        ' A zero lease would leave the expiry at Krang_Time; such a lease gets one
                        ' day (86400 seconds) instead.
                        If Router.dhcp_table(j).expiration = Krang_Time Then Router.dhcp_table(j).expiration = CStr(Krang_Time) + 86400 'only for infinite lease
                        Router.dhcp_table(j).isStaticBinding = static_binding
                        Router.dhcp_table(j).sourcedevnum = pPacket_temp.source_device_num

                        ' Discover, offer and ack are all counted once here, for the single reply
                        ' this method sends.
                        Router.dhcp_server_stats.Discovers_Off_Network += 1
                        Router.dhcp_server_stats.Real_Offered += 1
                        Router.dhcp_server_stats.Acks_Sent += 1

                        If Router.interface(int_num).isl_routing(1) <> "" Then pPacket_temp.TaggedVlan = CInt(Router.interface(int_num).isl_routing(1))
                        pPacket_temp.layer3_protocol = "IP"
                        pPacket_temp.layer4_protocol = "DHCP-REPLY"

                        ' The reply config reads
                        ' ip:mask:routers:dns:domain:netbios:time:server:expiry:lease, so index 8
                        ' holds the absolute expiry and index 9 the lease length.
                        pPacket_temp.router_config = ip_add & ":" & subnet_add & ":" & temp_router_config 'might need check - all hosts send this or none due to imaginary environmental factors
                        pPacket_temp.ttl = 1
                        If pPacket_temp.DHCP_RELAY_IP = "" Then
                            pPacket_temp.ip_dest_address = BroadcastAddress
                        Else
                            pPacket_temp.ip_dest_address = pPacket_temp.DHCP_RELAY_IP
                        End If
                        pPacket_temp.ip_source_address = Router.interface(int_num).ip_Address
                        Dim temp_str As String = pPacket_temp.layer2_address
                        pPacket_temp.layer2_address = Router.interface(int_num).mac_address
                        pPacket_temp.layer2_dest_mac = temp_str
                        'now send

                        If Router.interface(int_num).interface_name_pretty.ToLower.Contains("vlan") Then

                            Forward_Packet_from_Vlan_Int(int_num, pPacket_temp, "")
                        Else
                            frmPatchPanel.packet_into_panel("Router" & Router.my_router_number, Router.interface(int_num).interface_name_pretty, pPacket_temp)
                        End If
                    End If
                End If
            ElseIf is_ip_valid(Router.interface(int_num).dhcp_helper_Address) Then
                ' The IPv4 relay needs only a valid helper address. It records the client once per
                ' interface and device, as in the IPv6 relay.
                existing_entry = False
                For i = 1 To Router.dhcp_relay_table_num_of
                    If Router.dhcp_relay_table(i).interface_number = int_num And Router.dhcp_relay_table(i).sourcedevnum = pPacket.source_device_num Then
                        existing_entry = True
                    End If
                Next

                If existing_entry = False Then 'need to add it
                    Router.dhcp_relay_table_num_of += 1
                    Router.dhcp_relay_table(Router.dhcp_relay_table_num_of).interface_number = int_num
                    Router.dhcp_relay_table(Router.dhcp_relay_table_num_of).sourcedevnum = pPacket.source_device_num
                    Router.dhcp_relay_table(Router.dhcp_relay_table_num_of).source_mac_add = pPacket.source_mac
                    Router.dhcp_relay_table(Router.dhcp_relay_table_num_of).source_mac_add = pPacket.layer2_address
                End If

                pPacket.ip_dest_address = Router.interface(int_num).dhcp_helper_Address
                pPacket.ip_source_address = Router.interface(int_num).ip_Address
                ' The relay IP is this interface's IPv4 address, which is what the server's third
                ' pool pass matches against pool networks.
                pPacket.DHCP_RELAY_IP = Router.interface(int_num).ip_Address
                pPacket.ttl = 10

                ip_route_packet(pPacket)

            End If
' Target of the static-binding renewal jump; every other path also ends here.
NoReleaseRenew:
        End Sub


#End Region

    End Class

End Namespace
