' Handles interface state events and the console's configuration wizards for a simulated device.
' Protocol-up, protocol-down and admin-down events come in through the IInterfaceEvents handlers.
' Each handler turns the sender's component name into an interface index and passes it to a
' private routine. That routine updates line and protocol state, logs console messages, and
' notifies EIGRP, OSPF, tunnels, port channels, VRRP/HSRP, STP and ARP. Each Initialize*Wizard
' hooks the wizard's events, shows its prompt in txtin, sets Router.Function and
' temp_router.Function, and stores the wizard in ConfigurationWizard; the matching *Complete
' handler performs the action, prints pending show output, unhooks the handlers and clears
' ConfigurationWizard.
#Region "Imports"
Imports NetSim.Device.Command_Line_Interface.Configuration_Wizard
Imports NetSim.Device.Command_Line_Interface.Configuration_Wizard.Setup_Wizard
Imports NetSim.Device.Command_Line_Interface.Configuration_Wizard.Extended_Ping
Imports NetSim.Device.Command_Line_Interface.Configuration_Wizard.Extended_TraceRoute
Imports NetSim.Device.Command_Line_Interface.Configuration_Wizard.Copy_TFTP
Imports AccessLists
Imports Api
Imports EigrpRouting
#End Region

Namespace nsEngine
    Partial Public Class clsDocument

        ''' <summary>
        ''' Set by InitializeCopyTftpWizard when the command copies from tftp into running-config.
        ''' CopyTftpWizardComplete reads it to choose Loading_config over Copying_Config, then
        ''' resets it to False.
        ''' </summary>
        Private mIsLoadingConfigFromTftp As Boolean

#Region "Mac Tables"
        ''' <summary>
        ''' Updates the entry whose address matches macaddress case-insensitively, or appends a new
        ''' one at number_mac_entries + 1, since the table is 1-based. Example: with 3 entries and
        ''' no match, the new entry goes to index 4 and the count becomes 4. Null or empty addresses
        ''' change nothing. The new index is not checked against the length of mac_table.
        ''' </summary>
        Public Sub Add_or_Update_Mac_Table(ByVal vlan As String, ByVal macaddress As String, ByVal int_num As Integer)

            Dim entryIndex As Integer
            If Not String.IsNullOrEmpty(macaddress) Then
                Dim found As Boolean = False
                Dim i As Integer

                ' A linear scan where the first match wins. Both the match here and the append
                ' below also require Various_Functions.IsStringEmpty to be false for the address.
                For i = 1 To rlocal.number_mac_entries
                    If macaddress.ToLower = rlocal.mac_table(i).mac_add.ToLower And Not Various_Functions.IsStringEmpty(macaddress) Then
                        found = True
                        entryIndex = i
                        Exit For
                    End If
                Next

                ' Only a miss grows the count. On a hit, entryIndex is the matched slot, so the
                ' existing entry takes the new interface and vlan, which moves a known address to
                ' another port.
                If Not found And Not Various_Functions.IsStringEmpty(macaddress) Then
                    entryIndex = rlocal.number_mac_entries + 1
                    rlocal.number_mac_entries = entryIndex
                End If
                rlocal.mac_table(entryIndex).interface = int_num
                rlocal.mac_table(entryIndex).mac_add = macaddress
                rlocal.mac_table(entryIndex).vlan = vlan
            End If

        End Sub

#End Region

#Region "Static Routes Code Will Return IP Address To Be Used"
        ''' <summary>
        ''' Does not delete anything. Static ("S") candidate routes whose outgoing_interface equals
        ''' name exactly get age_timer set to RouteTable.WithdrawnAge, and code that reads age_timer
        ''' acts on them. Other protocols' routes through the same interface are untouched.
        ''' </summary>
        Public Sub RemoveStaticRoutesForInterface(ByVal name As String)
            For i As Integer = 1 To Router.ip_routes_possible_number_of
                If Router.ip_routes_possible(i).Protocol = "S" AndAlso _
                    Router.ip_routes_possible(i).outgoing_interface = name Then
                    Router.ip_routes_possible(i).age_timer = RouteTable.WithdrawnAge
                End If
            Next
        End Sub

        ''' <summary>
        ''' Re-installs each configured route in Router.static_routes (1-based) through
        ''' set_ip_route, passing its network, mask, next hop and admin distance, with True for both
        ''' trailing flags.
        ''' </summary>
        Public Sub RenewStaticRoutes()
            For i As Integer = 1 To Router.static_routes_number_of
                set_ip_route(Router.static_routes(i).network, Router.static_routes(i).Subnet, Router.static_routes(i).next_hop, Router.static_routes(i).admin_distance, True, True)
            Next
        End Sub

        ''' <summary>
        ''' OSPF protocol messages are written to the console, each starting on a new line.
        ''' </summary>
        Friend Sub OutputMessage(ByVal sender As Object, ByVal e As MessageEventArgs) Implements IOspfProtocolEventHandler.OutputMessage
            output_text(vbCrLf & e.Message)
        End Sub

        ''' <summary>
        ''' Reacts to line protocol coming up on interface i, a 1-based index into Router.interface
        ''' that covers both physical and created interfaces.
        ''' </summary>
        Private Sub InterfaceProtocolUp(ByVal i As Integer)

            Dim interface_int As Integer
            Dim TargetProtocol As OspfProtocol

            ' IPv6 interfaces map to the OSPFv3 instance and all others to OSPFv2.
            If Router.interface(i).interface_type = "IPV6" Then
                TargetProtocol = Router.rtr.OspfV3
            Else
                TargetProtocol = Router.rtr.OspfV2
            End If

            ' The up message is logged only for non-child interfaces on devices other than PCs;
            ' subinterfaces stay silent here.
            If UCase(Router.Device_Type) <> "PC" And Not Router.interface(i).is_a_Child Then
                Logger.LogNoticeFormat("%LINEPROTO-5-UPDOWN: Line protocol on Interface {0}, changed state to up", New Object() {Router.interface(i).interface_name_pretty})
            End If
            ' A subinterface becomes protocol up here only when its parent (Parent_int_number
            ' indexes the same array) uses frame-relay encapsulation and connects to an FR switch.
            ' The DLCI ACTIVE messages are logged for each of its DLCIs either way.
            If Router.interface(i).is_a_Child Then
                If Router.interface(CInt(Router.interface(i).Parent_int_number)).connected_to_FR_Switch = True And Router.interface(CInt(Router.interface(i).Parent_int_number)).encapsulation = "FRAME-RELAY" Then
                    Router.interface(i).protocol_state = "up"
                End If
                For interface_int = 1 To Router.interface(i).DLCI_Num_of
                    Logger.LogNoticeFormat("%FR-5-DLCICHANGE: Interface {0} - DLCI {1} state changed to ACTIVE", New Object() {Router.interface(i).interface_name_pretty, Router.interface(i).DLCI(interface_int)})
                Next
            Else
                Router.interface(i).protocol_state = "up"
                If Router.interface(i).connected_to_FR_Switch = True And Router.interface(i).encapsulation = "FRAME-RELAY" Then
                    For interface_int = 1 To Router.interface(i).DLCI_Num_of
                        Logger.LogNoticeFormat("%FR-5-DLCICHANGE: Interface {0} - DLCI {1} state changed to ACTIVE", New Object() {Router.interface(i).interface_name_pretty, Router.interface(i).DLCI(interface_int)})
                    Next
                End If
            End If
            ' Ethernet-family subinterfaces (names starting FastEthernet, Ethernet or Gig) follow
            ' their parent: they go up when the parent's protocol_state is already "up".
            If Router.interface(i).is_a_Child = True And TextHelpers.StartsWithAny(Router.interface(i).interface_name_pretty, New String() {"FastEthernet", "Ethernet", "Gig"}) _
                And Router.interface(CInt(Router.interface(i).Parent_int_number)).protocol_state = "up" Then
                Router.interface(i).protocol_state = "up"
            End If

            newswitch.SetNewManagementVlan(Router, i)

            ' EIGRP is only touched when at least one AS exists. The interface is brought up in
            ' EIGRP first, then ReevaluateEigrp broadcasts QUERY and UPDATE.
            If Not Router.rtr.eigrp_AS Is Nothing AndAlso Router.rtr.eigrp_AS.Count > 0 Then
                EigrpFunctions.InterfaceUp(Router, i, False)
                ReevaluateEigrp()
            End If
            ' For a non-IPv6 interface, OSPFv2 comes up on it, and OSPFv3 comes up on each created
            ' IPv6 interface whose parent is i. Created interfaces occupy indices after the
            ' physical ones. Example: with 4 physical and 2 created interfaces, the loop checks
            ' indices 5 and 6.
            If Router.interface(i).interface_type <> "IPV6" Then
                If Router.rtr.ospf_enabled = True Then
                    OspfCommandHandler.OspfInterfaceUp(Router, TargetProtocol, i)
                End If
                If Router.rtr.ospf_v3_enabled = True Then
                    For interface_int = Router.number_of_interfaces + 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                        If Router.interface(interface_int).Parent_int_number = i And Router.interface(interface_int).interface_type = "IPV6" Then
                            OspfCommandHandler.OspfInterfaceUp(Router, Router.rtr.OspfV3, interface_int)
                        End If
                    Next
                End If
            End If
            ' Each tunnel whose destination interface has the same pretty name as interface i
            ' re-attempts its configuration, so a tunnel carried over this interface can react to
            ' the change.
            For interface_int = Router.number_of_interfaces + 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If Router.interface(interface_int).interface_type = "TUNNEL" Then
                    If Router.interface(interface_int).Tunnel.Dest_Interface_Pointer(Router.interface).interface_name_pretty = Router.interface(i).interface_name_pretty Then
                        Router.interface(interface_int).Tunnel.Attempt_TunnelConfig()
                    End If
                End If
            Next

            ' The down-to-up event is raised only after internal state and the protocols have been
            ' updated, so listeners see the new state.
            OnInterfaceLineProtocolChanged(Router.interface(i).interface_name_pretty, InterfaceProtocolState.down, InterfaceProtocolState.up)

            ' A port-channel interface refreshes its own group. A member interface
            ' (channel_group_number > 0) refreshes the group it belongs to.
            If Router.interface(i).interface_type = "PORTCHANNEL" Then
                Etherchannel.PortChannelRefreshInterfaceStates(Router, Router.interface(i).portChannel.PortChannelNumber)
            ElseIf Router.interface(i).Etherchannel.channel_group_number > 0 Then
                Etherchannel.PortChannelRefreshInterfaceStates(Router, Router.interface(i).Etherchannel.channel_group_number)
            End If

            Various_Functions.Vrrp_Tracked_Obj_State_Change(Router, i)

        End Sub

        ''' <summary>
        ''' Reacts to line protocol going down on interface i. BRI interfaces follow a separate,
        ''' narrower path for state and logging. The routing, VRRP, tunnel, STP and ARP steps after
        ''' the branch run for every interface type.
        ''' </summary>
        Private Sub InterfaceProtocolDown(ByVal i As Integer)
            Dim interface_int As Integer
            Dim other_interface_int As Integer
            If Left(Router.interface(i).interface_name_pretty, 3) = "Bri" Then
                ' Only a BRI name without ":" and with PPP encapsulation is set down and logged.
                ' Other BRI names keep their state, but the shared steps below still run.
                If InStr(1, Router.interface(i).interface_name_pretty, ":") = 0 AndAlso Router.interface(i).encapsulation = "PPP" Then
                    Router.interface(i).line_state = "down"
                    Router.interface(i).protocol_state = "down"
                    Logger.LogErrorFormat("%LINK-3-UPDOWN: Interface {0}, changed state to down", New Object() {Router.interface(i).interface_name_pretty})
                    Logger.LogNoticeFormat("%LINEPROTO-5-UPDOWN: Line protocol on Interface {0}, changed state to down", New Object() {Router.interface(i).interface_name_pretty})
                End If
            Else
                ' Non-child interfaces on non-PC devices log both LINK and LINEPROTO down
                ' messages. Tunnels log only LINEPROTO, and PCs log nothing for ordinary
                ' interfaces.
                If Not Router.interface(i).is_a_Child Then
                    If UCase(Router.Device_Type) <> "PC" AndAlso Router.interface(i).interface_type <> "TUNNEL" Then
                        Logger.LogErrorFormat("%LINK-3-UPDOWN: Interface {0}, changed state to down", New Object() {Router.interface(i).interface_name_pretty})
                        Logger.LogNoticeFormat("%LINEPROTO-5-UPDOWN: Line protocol on Interface {0}, changed state to down", New Object() {Router.interface(i).interface_name_pretty})
                    Else
                        If Router.interface(i).interface_type = "TUNNEL" Then
                            Logger.LogNoticeFormat("%LINEPROTO-5-UPDOWN: Line protocol on Interface {0}, changed state to down", New Object() {Router.interface(i).interface_name_pretty})
                        End If
                    End If
                End If
                ' Switches and tunnels keep their line_state; only protocol_state drops for them.
                If Left(Router.Device_Type, 6) <> "Switch" AndAlso Router.interface(i).interface_type <> "TUNNEL" Then
                    Router.interface(i).line_state = "down"
                End If
                Router.interface(i).protocol_state = "down"

                ' A multilink bundle interface is disabled outright. A PPP multilink member is
                ' removed from the bundle named "Multilink" plus its group number (group 2 gives
                ' "Multilink2"). A lookup result of 0 means no such bundle, and it is skipped.
                If Router.interface(i).interface_type = "MULTILINK" Then
                    Router.interface(i).Multilink.Enable = False
                End If

                If GlobalAccessors.GetPPPMultilinkStatus(Router, i) = True And GlobalAccessors.GetMultilinkGroup(Router, i) > 0 Then
                    other_interface_int = GetInterfaceNumberFromInterfaceName_v2("Multilink" & GlobalAccessors.GetMultilinkGroup(Router, i))
                    If other_interface_int > 0 Then
                        Router.interface(other_interface_int).Multilink.DisableMember(i)
                    End If
                End If
                ' Each configured DLCI gets an INACTIVE message; with DLCI_Num_of = 0 nothing is
                ' logged.
                If Router.interface(i).encapsulation = "FRAME-RELAY" Then
                    If Router.interface(i).DLCI_Num_of <> 0 Then
                        For interface_int = 1 To Router.interface(i).DLCI_Num_of
                            Logger.LogErrorFormat("%FR-5-DLCICHANGE: Interface {0} - DLCI {1} state changed to INACTIVE", New Object() {Router.interface(i).interface_name_pretty, Router.interface(i).DLCI(interface_int)})
                        Next
                    End If
                End If
            End If

            ' Here VRRP tracked objects are updated before the routing protocols, whereas the up
            ' path does it last.
            Various_Functions.Vrrp_Tracked_Obj_State_Change(Router, i)

            If Not Router.rtr.eigrp_AS Is Nothing AndAlso Router.rtr.eigrp_AS.Count > 0 Then
                EigrpFunctions.InterfaceDown(Router, i, False, "interface")
                ReevaluateEigrp()
            End If

            ' When ospf_enabled is set, the interface's own OSPF instance is brought down: v3 for
            ' IPv6 interfaces, v2 otherwise. When ospf_v3_enabled is set, its IPv6 child
            ' interfaces are brought down in OSPFv3 as well.
            If Router.rtr.ospf_enabled = True Then
                If Router.interface(i).interface_type = "IPV6" Then
                    OspfCommandHandler.OspfInterfaceDown(Router, Router.rtr.OspfV3, i)
                Else
                    OspfCommandHandler.OspfInterfaceDown(Router, Router.rtr.OspfV2, i)
                End If
            End If
            If Router.rtr.ospf_v3_enabled = True Then
                For interface_int = Router.number_of_interfaces + 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                    If Router.interface(interface_int).Parent_int_number = i And Router.interface(interface_int).interface_type = "IPV6" Then
                        OspfCommandHandler.OspfInterfaceDown(Router, Router.rtr.OspfV3, interface_int)
                    End If
                Next
            End If

            ' HSRP/VRRP master election is recalculated only if this interface has joined at least
            ' one group.
            If Router.interface(i).hsrp_vrrp_groups_joined_num > 0 Then
                calculate_vrrp_hsrp_master(False)
            End If

            ' Same tunnel re-check as on the up path, using the tunnel's resolved destination
            ' interface.
            For interface_int = Router.number_of_interfaces + 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If Router.interface(interface_int).interface_type = "TUNNEL" Then
                    Dim Temp_Int As int_type
                    Temp_Int = Router.interface(interface_int).Tunnel.Dest_Interface_Pointer(Router.interface)
                    If Temp_Int.interface_name_pretty = Router.interface(i).interface_name_pretty Then
                        Router.interface(interface_int).Tunnel.Attempt_TunnelConfig()
                    End If
                End If
            Next

            OnInterfaceLineProtocolChanged(Router.interface(i).interface_name_pretty, InterfaceProtocolState.up, InterfaceProtocolState.down)

            ' Asks STP to recalculate for this interface, passing -1 and the index narrowed to
            ' Short.
            newswitch.Set_STP_Recalculation(Router, -1, CShort(i), False)

            ' Clears ARP entries learned on interface i.
            Clear_Arp_Table(False, i)

            ' A non-empty Send_STP_TCN requests topology-change BPDUs. It is cleared before the
            ' send so the request is consumed once, and the BPDUs go out on ALL ports.
            If Len(Router.Switch.Send_STP_TCN) <> 0 Then
                Router.Switch.Send_STP_TCN = ""
                Send_STP_BPDU_Topology_Change_Packets("ALL", False, i, Nothing)
            End If

        End Sub

        ''' <summary>
        ''' Administrative shutdown sets shutdown_state and line_state but leaves protocol_state
        ''' alone. It raises the up-to-down event whatever the previous state was.
        ''' </summary>
        Private Sub InterfaceAdminDown(ByVal interfaceIndex As Integer)
            Router.interface(interfaceIndex).shutdown_state = True
            Router.interface(interfaceIndex).line_state = "down"
            Logger.LogErrorFormat("%LINK-5-CHANGED: Interface {0}, changed state to administratively down", New Object() {Router.interface(interfaceIndex).interface_name_pretty})
            OnInterfaceLineProtocolChanged(Router.interface(interfaceIndex).interface_name_pretty, InterfaceProtocolState.up, InterfaceProtocolState.down)
        End Sub
#End Region

        ''' <summary>
        ''' The sender must be a StatefulComponent, or DirectCast throws. An index of 0 means no
        ''' interface has that component name, and the event is ignored.
        ''' </summary>
        Public Sub Interface_ProtocolUp(ByVal sender As Object, ByVal e As AvailabilityEventArgs) Implements IInterfaceEvents.ProtocolUp
            Dim sinterface As StatefulComponent = DirectCast(sender, StatefulComponent)
            Dim index As Integer = Various_Functions.FindInterfaceIndexByName(Router, sinterface.ComponentName)
            If index <> 0 Then
                InterfaceProtocolUp(index)
            End If
        End Sub

        Public Sub Interface_ProtocolDown(ByVal sender As Object, ByVal e As AvailabilityEventArgs) Implements IInterfaceEvents.ProtocolDown
            Dim sinterface As StatefulComponent = DirectCast(sender, StatefulComponent)
            Dim index As Integer = Various_Functions.FindInterfaceIndexByName(Router, sinterface.ComponentName)
            If index <> 0 Then
                InterfaceProtocolDown(index)
            End If
        End Sub

        ''' <summary>
        ''' Line-up and line-down events perform no work; state changes here are driven by the
        ''' protocol and admin-down events.
        ''' </summary>
        Public Sub Interface_LineUp(ByVal sender As Object, ByVal e As ModeEventArgs) Implements IInterfaceEvents.LineUp

        End Sub

        Public Sub Interface_LineDown(ByVal sender As Object, ByVal e As ModeEventArgs) Implements IInterfaceEvents.LineDown

        End Sub

        Public Sub Interface_LineAdminDown(ByVal sender As Object, ByVal e As ModeIdleEventArgs) Implements IInterfaceEvents.LineAdminDown

            Dim sinterface As StatefulComponent = DirectCast(sender, StatefulComponent)
            Dim index As Integer = Various_Functions.FindInterfaceIndexByName(Router, sinterface.ComponentName)
            If index <> 0 Then
                InterfaceAdminDown(index)
            End If

        End Sub

        ''' <summary>
        ''' The same non-empty-AS guard as the callers. Both QUERY and UPDATE are broadcast, in that
        ''' order, with the flag True.
        ''' </summary>
        Private Sub ReevaluateEigrp()
            If Not Router.rtr.eigrp_AS Is Nothing AndAlso Router.rtr.eigrp_AS.Count > 0 Then
                EigrpFunctions.BroadcastEigrpPacket3(Router, "QUERY", True)
                EigrpFunctions.BroadcastEigrpPacket3(Router, "UPDATE", True)
            End If
        End Sub

        ''' <summary>
        ''' Outbound packets go through the normal IP routing path.
        ''' </summary>
        Friend Sub SendPacket(ByVal packet As packet_type)
            ip_route_packet(packet)
        End Sub

        ''' <summary>
        ''' Sets Validated only when some physical or created interface has exactly this pretty
        ''' name; otherwise the flag stays as the wizard left it.
        ''' </summary>
        Private Sub InterfaceNameCheck(ByVal sender As Object, ByVal e As InterfaceNameCheckEventArgs)
            For i As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
                If (Router.interface(i).interface_name_pretty = e.Name) Then
                    e.Validated = True
                    Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' Setup wizard output is echoed to the console on a new line.
        ''' </summary>
        Private Sub ISetupWizardEventHandler_OutputReceived(ByVal sender As Object, ByVal e As OutputReceivedEventArgs) Implements ISetupWizardEventHandler.OutputReceived
            output_text(vbCrLf & e.Output)
        End Sub

        ''' <summary>
        ''' The wizard gathers the extended ping options prompt by prompt. Setting Function on both
        ''' Router and temp_router marks the console as being inside this wizard until
        ''' ExtendedPingWizardComplete runs.
        ''' </summary>
        Private Sub InitializeExtendedPingWizard()
            Dim ewiz As New ExtendedPing
            AddHandler ewiz.WizardCompleted, AddressOf ExtendedPingWizardComplete
            AddHandler ewiz.OutputReceived, AddressOf ConfigurationWizardOutputReceived
            AddHandler ewiz.InterfaceNameChecked, AddressOf InterfaceNameCheck
            txtin.Text = ewiz.CurrentPrompt
            Router.Function = "EXTENDED-PING"
            temp_router.Function = "EXTENDED-PING"

            ConfigurationWizard = ewiz

        End Sub

        ''' <summary>
        ''' do_ping is called with the target address and the wizard's commands, then
        ''' temp_router.do_ping_packet is executed. The 2900 series and the 1912 and 5002 models use
        ''' the switch executor; every other device uses the IP one. Unhooking the handlers and
        ''' clearing ConfigurationWizard ends the wizard.
        ''' </summary>
        Private Sub ExtendedPingWizardComplete(ByVal sender As ExtendedPing)
            IP_Functions.do_ping(sender.TargetIPAddress.ToString_Renamed, sender.ToCommands, TftpPacketEnum.None)
            Router.Function = "PINGING"
            temp_router.Function = "PINGING"
            If temp_router.Series = "2900" Or temp_router.Model = "1912" Or temp_router.Model = "5002" Then
                switch_ip_ping_execute(temp_router.do_ping_packet)
            Else
                ip_ping_execute(temp_router.do_ping_packet)
            End If
            If Router.show_output_exist = True Then
                output_text(Router.show_output)
            End If
            RemoveHandler sender.OutputReceived, AddressOf ConfigurationWizardOutputReceived
            RemoveHandler sender.WizardCompleted, AddressOf ExtendedPingWizardComplete
            RemoveHandler sender.InterfaceNameChecked, AddressOf InterfaceNameCheck
            ConfigurationWizard = Nothing

        End Sub

        ''' <summary>
        ''' Follows the same pattern as the ping wizard but hooks no interface-name check.
        ''' </summary>
        Private Sub InitializeExtendedTracerouteWizard()
            Dim twiz As New ExtendedTraceroute
            AddHandler twiz.OutputReceived, AddressOf ConfigurationWizardOutputReceived
            AddHandler twiz.WizardCompleted, AddressOf ExtendedTracerouteWizardComplete
            txtin.Text = twiz.CurrentPrompt
            Router.Function = "EXTENDED-TRACEROUTE"
            temp_router.Function = "EXTENDED-TRACEROUTE"

            ConfigurationWizard = twiz

        End Sub

        ''' <summary>
        ''' Traceroute reuses the ping path through do_ping and the same executor choice; only the
        ''' TRACEROUTE function value differs.
        ''' </summary>
        Private Sub ExtendedTracerouteWizardComplete(ByVal sender As ExtendedTraceroute)
            IP_Functions.do_ping(sender.TargetIPAddress.ToString_Renamed, sender.ToCommands, TftpPacketEnum.None)
            Router.Function = "TRACEROUTE"
            temp_router.Function = "TRACEROUTE"
            If temp_router.Series = "2900" Or temp_router.Model = "1912" Or temp_router.Model = "5002" Then
                switch_ip_ping_execute(temp_router.do_ping_packet)
            Else
                ip_ping_execute(temp_router.do_ping_packet)
            End If
            If Router.show_output_exist = True Then
                output_text(Router.show_output)
            End If
            RemoveHandler sender.OutputReceived, AddressOf ConfigurationWizardOutputReceived
            RemoveHandler sender.WizardCompleted, AddressOf ExtendedTracerouteWizardComplete

            ConfigurationWizard = Nothing

        End Sub

        Private Sub InitializeCopyTftpWizard()
            ' A third token starting with "tftp" makes tftp the source, meaning the file is
            ' fetched from the server; anything else makes it the destination.
            Dim twiz As New CopyTftp(If(Left(curr.foundcmds(2), 4) = "tftp", CopyTftp.CopyTftpDirectionEnum.Source, CopyTftp.CopyTftpDirectionEnum.Destination))
            AddHandler twiz.OutputReceived, AddressOf ConfigurationWizardOutputReceived
            AddHandler twiz.WizardCompleted, AddressOf CopyTftpWizardComplete
            txtin.Text = twiz.CurrentPrompt
            Router.Function = "COPY-TFTP"
            temp_router.Function = "COPY-TFTP"
            ConfigurationWizard = twiz
            'use this so we can set the no supress debugging if this is not just for load of flash
            If Left(curr.foundcmds(2), 4) = "tftp" AndAlso curr.foundcmds(3) = "running-config" Then
                mIsLoadingConfigFromTftp = True
            End If

        End Sub

        ''' <summary>
        ''' For a destination copy, the file name and the built running config are joined with "$"
        ''' and sent as a Store. For a source copy, a Request is sent, and the shared flag picks
        ''' Loading_config or Copying_Config.
        ''' </summary>
        Private Sub CopyTftpWizardComplete(ByVal sender As CopyTftp)

            Dim targetHost As String
            Dim targetFile As String

            If sender.CopyDirection = CopyTftp.CopyTftpDirectionEnum.Destination Then
                Copying_Config = True
                targetHost = If(sender.HostType = HostTypeEnum.Address, sender.HostAddress.ToString_Renamed, sender.Hostname)
                targetFile = sender.Filename & "$" & cmds_show.Build_Running_Config
                IP_Functions.do_ping(targetHost, targetFile, TftpPacketEnum.Store)
            Else
                If mIsLoadingConfigFromTftp Then
                    Loading_config = True
                Else
                    Copying_Config = True
                End If
                targetHost = If(sender.HostType = HostTypeEnum.Address, sender.HostAddress.ToString_Renamed, sender.Hostname)
                targetFile = sender.Filename
                IP_Functions.do_ping(targetHost, targetFile, TftpPacketEnum.Request)
            End If

            Router.Function = "PINGING"
            temp_router.Function = "PINGING"
            ' The flag is reset before the transfer runs, so the next copy starts from False.
            mIsLoadingConfigFromTftp = False
            If temp_router.Series = "2900" Or temp_router.Model = "1912" Or temp_router.Model = "5002" Then
                switch_ip_ping_execute(temp_router.do_ping_packet)
            Else
                ip_ping_execute(temp_router.do_ping_packet)
            End If
            If Router.show_output_exist = True Then
                output_text(Router.show_output)
            End If
            RemoveHandler sender.OutputReceived, AddressOf ConfigurationWizardOutputReceived
            RemoveHandler sender.WizardCompleted, AddressOf CopyTftpWizardComplete
            ConfigurationWizard = Nothing

        End Sub

        Private Sub InitializeSetupWizard()
            ' A Device_Type whose first letter is "s", in either case, gives the switch wizard;
            ' everything else gives the router wizard. Me is passed so the wizard can call back
            ' into this document.
            Dim deviceType As SetupWizard.SetupWizardDeviceTypeEnum = If(Left(LCase(Router.Device_Type), 1) = "s", SetupWizard.SetupWizardDeviceTypeEnum.Switch, SetupWizard.SetupWizardDeviceTypeEnum.Router)
            Dim swiz As New SetupWizard(deviceType, Me)
            AddHandler swiz.WizardCompleted, AddressOf SetupWizardComplete
            txtin.Text = swiz.CurrentPrompt
            Router.Function = "SETUP-WIZARD"
            temp_router.Function = "SETUP-WIZARD"

            ConfigurationWizard = swiz

        End Sub

        Private Sub SetupWizardComplete(ByVal sender As SetupWizard)

            ' RestartWithoutSave sets INIT-SETUP-WIZARD so setup starts over. Any other choice
            ' returns to normal input, and only SaveAndExit stores the configuration and reloads.
            If sender.FinishSelection = SetupWizard.SetupWizardFinishEnum.RestartWithoutSave Then
                Router.Function = "INIT-SETUP-WIZARD"
                temp_router.Function = "INIT-SETUP-WIZARD"
            Else
                Router.Function = ""
                temp_router.Function = ""
                If sender.FinishSelection = SetupWizard.SetupWizardFinishEnum.SaveAndExit Then
                    ' The stored startup config has "enable secret 5" rewritten to "enable
                    ' secret", so "enable secret 5 abc" becomes "enable secret abc". The display
                    ' copy comes separately from GetCreatedConfiguration(True).
                    Router.startup_config = Replace(sender.GetCreatedConfiguration(False), "enable secret 5", "enable secret")
                    Router.startup_config_for_display = sender.GetCreatedConfiguration(True)
                    Do_Reload()
                End If
            End If

            If Router.show_output_exist = True Then
                output_text(Router.show_output)
            End If

            RemoveHandler sender.WizardCompleted, AddressOf SetupWizardComplete
            ConfigurationWizard = Nothing

        End Sub

        ''' <summary>
        ''' A third token of "ip" selects OSPFv2; any other value selects v3. The fourth token
        ''' becomes the process id when numeric, otherwise -1 is passed to the wizard. Example: "10"
        ''' gives process 10.
        ''' </summary>
        Private Sub InitializeConfirmClearWizard()
            Dim processId As Integer = -1
            Dim version As OspfProtocol.eOspfVersion
            If (curr.foundcmds(2) = "ip") Then
                version = OspfProtocol.eOspfVersion.Version2
            Else
                version = OspfProtocol.eOspfVersion.Version3
            End If

            If IsNumeric(curr.cmds(4)) Then
                processId = CInt(curr.cmds(4))
            End If

            Dim conWiz As OspfProcessResetWizard = New OspfProcessResetWizard(version, processId)
            AddHandler conWiz.OutputReceived, AddressOf ConfigurationWizardOutputReceived
            AddHandler conWiz.WizardCompleted, AddressOf ConfirmClearWizardComplete
            txtin.Text = conWiz.CurrentPrompt
            Router.Function = "CONFIRM-CLEAR-OSPF"
            temp_router.Function = "CONFIRM-CLEAR-OSPF"

            ConfigurationWizard = conWiz

        End Sub

        ''' <summary>
        ''' If confirmed, ClearProcess runs on temp_router's OSPF instance of the chosen version. A
        ''' sender of the wrong type throws before any handler is removed.
        ''' </summary>
        Private Sub ConfirmClearWizardComplete(ByVal sender As Object)

            Dim conWiz As OspfProcessResetWizard = TryCast(sender, OspfProcessResetWizard)
            If conWiz IsNot Nothing Then
                If conWiz.ResetConfirmed Then
                    If conWiz.Version = OspfProtocol.eOspfVersion.Version2 Then
                        temp_router.rtr.OspfV2.ClearProcess(conWiz.ProcessId)
                    Else
                        temp_router.rtr.OspfV3.ClearProcess(conWiz.ProcessId)
                    End If
                End If

                If Router.show_output_exist = True Then
                    output_text(Router.show_output)
                End If
            Else
                Throw New ArgumentException("sender is not an instance of ConfirmClearOSPF")
            End If
            RemoveHandler conWiz.OutputReceived, AddressOf ConfigurationWizardOutputReceived
            RemoveHandler conWiz.WizardCompleted, AddressOf ConfirmClearWizardComplete
            ConfigurationWizard = Nothing
            Router.Function = ""
            temp_router.Function = ""

        End Sub

        Private Sub InitializeEigrpConversionWizard()
            ' The conversion maps the current numbered AS and its address family to the process
            ' name given as the trimmed third token.
            Dim asNumber As Integer = Router.rtr.eigrp_current_AS.AS_Number
            Dim newProcessNumber As String = Trim(curr.cmds(3))
            Dim conWiz As New EigrpConversionWizard(asNumber, newProcessNumber, Router.rtr.eigrp_current_AS.AddressFamilyType)
            AddHandler conWiz.OutputReceived, AddressOf ConfigurationWizardOutputReceived
            AddHandler conWiz.Completed, AddressOf EigrpConversionWizardComplete
            txtin.Text = conWiz.CurrentPrompt
            Router.Function = "UPGRADE-EIGRP"
            temp_router.Function = "UPGRADE-EIGRP"

            ConfigurationWizard = conWiz

        End Sub

        ''' <summary>
        ''' On confirmation, a new named RoutingProcess takes the current AS as an address family
        ''' and is added to the named configurations. The old AS config is then applied with
        ''' Disable, and the console returns to global config mode.
        ''' </summary>
        Private Sub EigrpConversionWizardComplete(ByVal sender As Object)
            Dim conWiz As EigrpConversionWizard = TryCast(sender, EigrpConversionWizard)
            If conWiz IsNot Nothing Then
                If conWiz.IsConfirmed Then
                    Dim newProcess As New RoutingProcess(conWiz.ToName)
                    newProcess.AddFamily(Router, Router.rtr.eigrp_current_AS)
                    Router.rtr.eigrp_named_configurations.Add(newProcess)
                    Router.rtr.eigrp_current_AS.ApplyConfig(Router, ConfigResult.Disable)
                    Router.mode = GlobMode
                    Router.curr_prompt = prompts(GlobMode)
                    ' An Unknown address family logs the plain "router eigrp" message; any other
                    ' family logs the "ipv6 router eigrp" variant.
                    If Router.rtr.eigrp_current_AS.AddressFamilyType = Common.ChecksumMode.Unknown Then
                        Logger.LogInformationalFormat("EIGRP: Conversion of router eigrp {0} to router eigrp {1} - Completed.", New Object() {conWiz.FromAs, conWiz.ToName})
                    Else
                        Logger.LogInformationalFormat("EIGRP: Conversion of ipv6 router eigrp {0} to router eigrp {1} - Completed.", New Object() {conWiz.FromAs, conWiz.ToName})
                    End If
                End If
                If Router.show_output_exist = True Then
                    output_text(Router.show_output)
                End If
            Else
                Throw New ArgumentException("sender is not an instance of Eigrp.UpgradeWizard")
            End If
            RemoveHandler conWiz.OutputReceived, AddressOf ConfigurationWizardOutputReceived
            RemoveHandler conWiz.Completed, AddressOf EigrpConversionWizardComplete
            ConfigurationWizard = Nothing
            Router.Function = ""
            temp_router.Function = ""

        End Sub

    End Class
End Namespace
