' Builds, sends and consumes DHCP, VTP and spanning-tree BPDU packets for the device held in
' Router, and answers VLAN questions about its interfaces and its switch VLAN table. Outgoing
' packets start as a fresh packet_type on which Initialize is called; fields are then filled from
' Router state and the packet goes out through ip_route_packet, SendPacketOutOfDevice,
' frmPatchPanel or Send_Packet_Out_Interface_To_Network. Incoming VTP data overwrites the switch's
' VTP settings and VLAN table, and can create MST instances. BPDU sending runs a root election per
' STP instance and stores the winner in Router's designated-root arrays before sending. Port
' connection state and frame-relay DLCIs are pulled from the patch panel and Frame_Switch tables.
Option Strict Off
Option Explicit On

Imports System.Convert
Imports System.Net.NetworkInformation

Imports System.Diagnostics

Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.FileIO

Imports Routing
Imports App.IpsecProfiles
Imports Logging
Imports AccessLists
Imports Api
Imports AddressPools
Imports Notifications

Namespace nsEngine
Partial Public Class clsDocument

    Implements IPacketSink, IInterfaceEvents, OutputStream, IAddressPoolSource, _
    IInterfaceEvents2, IOspfProtocolEventHandler, ILogEventHandler, IAccessListEvents, _
    ICommandEvents, IAaaEvents, ISetupWizardEventHandler, ICommandHost, ICommandEventSource

#Region "DHCP"

    ''' <summary>
    ''' Upserts a stateless DHCPv6 reply into Router's 1-based table, keyed by Originator_iaid. An
    ''' existing entry with the same IAID is replaced in place; otherwise the table grows by one.
    ''' Example: with a count of 2 and no match, the count becomes 3 and the data lands at index 3.
    ''' </summary>
    Private Sub Handle_DHCPv6_Stateless_Response(ByVal pStatelessData As Dhcpv6StatelessData)

        ' Defaults to False, so the append below runs unless the scan finds a match.
        Dim Var_Found As Boolean
        For i As Integer = 1 To Router.dhcpv6_stateless_table_count
            If Router.dhcpv6_stateless_table(i).Originator_iaid = pStatelessData.Originator_iaid Then
                Router.dhcpv6_stateless_table(i) = pStatelessData
                Var_Found = True
                Exit For
            End If
        Next
        If Not Var_Found Then
            Router.dhcpv6_stateless_table_count = Router.dhcpv6_stateless_table_count + 1
            ' ReDim Preserve keeps entries 1..count-1 and makes room for the new last index.
            ReDim Preserve Router.dhcpv6_stateless_table(Router.dhcpv6_stateless_table_count)
            Router.dhcpv6_stateless_table(Router.dhcpv6_stateless_table_count) = pStatelessData
        End If
    End Sub

    ''' <summary>
    ''' Sends a stateless DHCPv6 request for a logical interface, but only when its parent interface
    ''' (Parent_int_number) has a DHCPv6 helper address set. The packet is routed with
    ''' ip_route_packet rather than pushed out a fixed port, so the routing table chooses the exit
    ''' toward the helper.
    ''' </summary>
    Public Sub Send_DHCPv6_Stateless_Request(ByVal pInterfaceIndex As Integer, ByVal requestTimestamp As Long)

        Dim packet As packet_type

        ' Helper address, MAC and source-interface name all come from the parent interface; only
        ' layer2_protocol and the source IP come from pInterfaceIndex itself.
        If Not String.IsNullOrEmpty(Router.interface(Router.interface(pInterfaceIndex).Parent_int_number).dhcpv6_helper_Address) Then
            packet = New packet_type
            packet.Initialize()

            packet.hop_count = 1
            packet.layer2_protocol = Router.interface(pInterfaceIndex).layer2_protocol
            packet.layer2_address = Router.interface(Router.interface(pInterfaceIndex).Parent_int_number).mac_address

            packet.layer2_keepalive = False
            packet.layer2_cdp.is_cdp_packet = False
            packet.ip_dest_address = Router.interface(Router.interface(pInterfaceIndex).Parent_int_number).dhcpv6_helper_Address
            packet.ip_source_address = Router.interface(pInterfaceIndex).ip_Address
            packet.layer3_protocol = "IP"
            packet.layer4_protocol = "DHCP-REQUEST"
            packet.ttl = 15
            '/stateless
            packet.DHCPv6_Stateless = True
            packet.DHCPv6 = True
            ' The caller's timestamp is carried in the request, which lets the reply be matched to
            ' this request.
            packet.DHCPv6_Stateless_Data.Request_Timestamp = requestTimestamp

            packet.source_interface = Router.interface(Router.interface(pInterfaceIndex).Parent_int_number).interface_name_pretty

            ip_route_packet(packet)
        End If

    End Sub

    ''' <summary>
    ''' IPv6 entry point. The literal "ipv6" is the flag value Send_DHCP_REQUEST tests for.
    ''' </summary>
    Public Sub Send_DHCPv6_REQUEST()

        Send_DHCP_REQUEST("ipv6")

    End Sub

    ''' <summary>
    ''' Broadcasts a DHCP request on every interface that is not shut down and whose protocol_state
    ''' is "up". destinationadd only selects the family: the exact string "ipv6" gives DHCPv6, and
    ''' any other value gives IPv4. One packet object is reconfigured for each interface before it
    ''' is sent.
    ''' </summary>
    Public Sub Send_DHCP_REQUEST(ByVal destinationadd As String)

        Dim packet As packet_type
        Dim i As Short
        Dim Var_ipv6 As Boolean

        packet = New packet_type
        packet.Initialize()


        If destinationadd = "ipv6" Then
            Var_ipv6 = True
        End If

        ' Router.Function is cleared before any request goes out.
        Router.Function = ""
        packet.ip_dest_address = BroadcastAddress
        packet.layer2_dest_mac = BroadcastMac
        packet.layer4_protocol = "DHCP-REQUEST"
        ' Placeholder source; the loop overwrites it for each interface with the link-local (IPv6)
        ' or interface (IPv4) address.
        packet.ip_source_address = "0.0.0.0"
        packet.ttl = 10
        packet.source_device_num = Router.my_router_number
        For i = 1 To Router.number_of_interfaces
            If Router.interface(i).shutdown_state = False And Router.interface(i).protocol_state = "up" Then
                packet.layer2_protocol = Router.interface(i).layer2_protocol
                packet.layer2_address = Router.interface(i).mac_address
                packet.layer2_keepalive = False
                packet.layer2_cdp.is_cdp_packet = False
                If Var_ipv6 Then
                    packet.ip_source_address = Router.interface(i).ipv6_link_local
                    packet.DHCPv6 = True
                    packet.DHCPv6_link_local = Router.interface(i).ipv6_link_local

                Else
                    packet.ip_source_address = Router.interface(i).ip_Address
                End If
                packet.layer3_protocol = "IP"
                packet.source_interface = Router.interface(i).interface_name_pretty
                packet.source_mac = Router.interface(i).mac_address

                If Var_ipv6 Then
                    ' DHCPv6 client ID is the device DUID and the interface IAID joined by a
                    ' colon.
                    packet.DHCP_Client_ID = Router.ipv6_duid & ":" & Router.interface(i).ipv6_iaid
                Else
                    ' IPv4 client ID is a text built from a fixed prefix, the interface MAC and
                    ' the short interface name from getInterfaceNameShort2. DHCP_Client_ID_To_Hex
                    ' then converts it to hex.
                    Dim SimulatedMacAddress As String = "cisco-" & Router.interface(i).mac_address & "-" & _
                                                        getInterfaceNameShort2(Router.interface(i).interface_name_pretty, 2)

                    packet.DHCP_Client_ID = DHCP_Client_ID_To_Hex(SimulatedMacAddress)
                End If

                ' When element 2 of the current command's found tokens is "/release" or
                ' "/release6", the packet is sent with ipx_routes_number_of set to 100. The packet
                ' is reused across interfaces, so once this is set it stays on the packet for the
                ' later interfaces too.
                If curr.foundcmds(2) = "/release" Or curr.foundcmds(2) = "/release6" Then
                    packet.ipx_routes_number_of = 100

                End If


                SendPacketOutOfDevice(Router, i, packet)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Floods the VTP database out of trunk ports, but only on a switch that is not loading a
    ''' config, is in VTP "Server" mode and has a non-empty domain name. The STP instance that
    ''' carries VLAN 1 decides which per-instance STP port state gates each interface.
    ''' </summary>
    Public Sub Send_VTP_Packet()

        Dim i As Short
        Dim packet As packet_type
        Dim t As Short
        Dim VlanToGetSTPInstanceInfo As String
        Dim InstanceChosen As Short

        packet = New packet_type
        packet.Initialize()


        ' During config loading no VTP traffic is produced, so partial VLAN tables are never
        ' advertised.
        If Loading_config = True Then Exit Sub
        ' Only device types starting with "S" take part in VTP.
        If Left(Router.Device_Type, 1) <> "S" Then Exit Sub
        If Router.Switch.vtp_mode <> "Server" Then Exit Sub
        'make sure the vtp name is set
        If Router.Switch.vtp_name = "" Then Exit Sub

        ' Picks the first instance from 0 upward whose VLAN list contains VLAN 1. If none does,
        ' InstanceChosen keeps its default of 0.
        For t = 0 To Router.STP_Instance_Num_of
            VlanToGetSTPInstanceInfo = "1"
            If Is_Vlan_in_List(VlanToGetSTPInstanceInfo, Router.Switch.STP_MST_Inst(t).vlans) Then
                InstanceChosen = t
                Exit For
            End If
        Next

        packet.VTP.domain_name = Router.Switch.vtp_name
        ' The advertisement is stamped with the current Krang_Time value.
        packet.VTP.update_timestamp = Krang_Time
        packet.VTP.Vlan_number_of = Router.Switch.Vlan_number_of
        packet.VTP.revision_Number = Router.Switch.vtp_revision

        ' Copies switch VLAN entries 1..Vlan_number_of; packet.VTP.vlans is indexed the same
        ' 1-based way.
        For i = 1 To Router.Switch.Vlan_number_of
            packet.VTP.vlans(i) = Router.Switch.vlans(i)
        Next


        packet.VTP.vtp_passwd = Router.Switch.vtp_passwd

        If Router.Switch.vtp_pruning_enabled = True Then
            packet.VTP.vtp_pruning_enabled = True
        Else
            packet.VTP.vtp_pruning_enabled = False
        End If

        If Router.Switch.vtp_ver2_on = True Then
            packet.VTP.vtp_ver2_on = True
        Else
            packet.VTP.vtp_ver2_on = False
        End If

        packet.VTP.STP_PVST = Router.Switch.Running_PVST


        packet.ip_dest_address = BroadcastAddress
        packet.layer2_dest_mac = BroadcastMac
        packet.layer4_protocol = "VTP-Packet"
        packet.ttl = 10
        packet.ip_source_address = Router.Switch.ip_Address

        For i = 1 To Router.number_of_interfaces
            ' An interface qualifies when it is not shut down, its protocol is up and STP has not
            ' shut it in the chosen instance.
            If Router.interface(i).shutdown_state = False And Router.interface(i).protocol_state = "up" And Router.interface(i).STP_Int(InstanceChosen).STP_Shutdown = False Then
                If Router.interface(i).STP_Int(InstanceChosen).STP_Recalculating = True Then

                    ' While STP is recalculating on the port, sending waits until
                    ' STP_Delayed_Timer is below Krang_Time. Example: a timer of 120 with
                    ' Krang_Time 100 skips the port, and the same port is used again once
                    ' Krang_Time passes 120.
                    If Router.interface(i).STP_Int(InstanceChosen).STP_Delayed_Timer >= Krang_Time Then GoTo SkipInterface
                End If

                packet.layer2_protocol = Router.interface(i).layer2_protocol

                ' Only trunks in mode "on" or "auto" get the packet; access ports never carry VTP
                ' here.
                If Router.interface(i).trunk = "on" Or Router.interface(i).trunk = "auto" Then

                    ' The patch panel addresses devices as "Router" plus the number; Trim removes
                    ' the leading space that Str puts before positive numbers.
                    frmPatchPanel.packet_into_panel("Router" & Trim(Str(Router.my_router_number)), Router.interface(i).interface_name_pretty, packet)
                End If

            End If
SkipInterface:
        Next


    End Sub


    ''' <summary>
    ''' Applies a received VTP advertisement to this switch. It does so only when the passwords
    ''' match exactly, the domain matches or can be adopted, the incoming revision is strictly
    ''' higher, and the switch is not in transparent mode. Accepting the update replaces the
    ''' revision, password, pruning and version-2 flags, and the whole VLAN table.
    ''' </summary>
    Friend Sub Process_VTP_Packet(ByRef pPacket As packet_type)

        Dim i As Integer
        Dim packet As packet_type
        packet = pPacket

        If packet.VTP.vtp_passwd <> Router.Switch.vtp_passwd Then Exit Sub

        ' A switch whose domain name is the text "NULL" adopts the sender's domain. This happens
        ' before the revision and transparent-mode checks, so the new name is kept even if the
        ' update is then rejected.
        If Router.Switch.vtp_name = "NULL" And packet.VTP.domain_name <> "NULL" Then
            Router.Switch.vtp_name = packet.VTP.domain_name
        ElseIf packet.VTP.domain_name <> Router.Switch.vtp_name Then
            Exit Sub
        End If


        ' Equal revisions are ignored. Example: a local revision of 5 rejects an incoming 5 and
        ' accepts an incoming 6.
        If packet.VTP.revision_Number <= Router.Switch.vtp_revision Then Exit Sub
        'make sure not on transparent mode
        If LCase(Left(Router.Switch.vtp_mode, 1)) = "t" Then Exit Sub


        'if here the vtp info will be updated 

        'Accepts the vtp info

        Router.Switch.vtp_revision = packet.VTP.revision_Number

        Router.Switch.vtp_passwd = packet.VTP.vtp_passwd

        If packet.VTP.vtp_pruning_enabled = True Then
            Router.Switch.vtp_pruning_enabled = True
        Else
            Router.Switch.vtp_pruning_enabled = False
        End If

        If packet.VTP.vtp_ver2_on = True Then
            Router.Switch.vtp_ver2_on = True
        Else
            Router.Switch.vtp_ver2_on = False
        End If

        ' The local VLAN count becomes the sender's count, so entries beyond it are no longer
        ' reached by loops bounded by Vlan_number_of.
        Router.Switch.Vlan_number_of = packet.VTP.Vlan_number_of

        For i = 1 To Router.Switch.Vlan_number_of
            Router.Switch.vlans(i) = packet.VTP.vlans(i)
            'find if vlan exist on current MST instancing
            Dim VlanExist As Boolean = True
            Dim J As Short


            ' VlanExist stays True only when no MST instance from 1 upward has a VLAN list exactly
            ' equal to this VLAN number as text. A list such as "10,20" does not count as a match
            ' for 10.
            For J = 1 To Router.STP_Instance_Num_of
                If Router.Switch.STP_MST_Inst(J).vlans = CStr(packet.VTP.vlans(i).vlan_number) Then
                    VlanExist = False
                    Exit For
                End If
            Next


            ' Under PVST, each VLAN without its own instance gets one through Create_MST_Instance,
            ' named by the VLAN's table position i.
            If Router.Switch.Running_PVST = True And VlanExist = True Then Create_MST_Instance(Router, CStr(i), CStr(packet.VTP.vlans(i).vlan_number))

        Next


    End Sub

    ''' <summary>
    ''' Decides whether an interface carries current_vlan. With no Vlan_List, several shortcuts are
    ''' tried in order before the range-aware check against Trunked_Vlans. A non-empty Vlan_List
    ''' goes straight to that final check.
    ''' </summary>
    Public Function Vlan_Is_Supported(ByRef current_vlan As String, ByRef int_num As Short, Optional ByRef Vlan_List As String = "") As Boolean

        Vlan_Is_Supported = False
        If Vlan_List = "" Then
            ' Access case: trunk is "off" (any case) and the port's own VLAN equals current_vlan.
            ' If this fails, the result is still decided by the trunk checks below.
            If LCase(Router.interface(int_num).trunk) = "off" And Router.interface(int_num).vlan = current_vlan Then
                Vlan_Is_Supported = True
                Exit Function
            Else
                Vlan_Is_Supported = False

            End If

            ' The full range "1-4094" counts only when trunk is "on" in any case, so "auto" trunks
            ' fall through.
            If Router.interface(int_num).Trunked_Vlans = "1-4094" And UCase(Router.interface(int_num).trunk) = "ON" Then
                Vlan_Is_Supported = True
                Exit Function
            End If

            ' A trunk list of exactly "1" accepts every VLAN.
            If Router.interface(int_num).Trunked_Vlans = "1" Then
                Vlan_Is_Supported = True
                Exit Function
            End If

            ' For these models an "on" trunk with an empty allowed list accepts every VLAN.
            If (Router.Model = "1912" Or Router.Series = "2900" Or Router.Model = "3550" Or Router.Model.Contains("3750")) And Router.interface(int_num).trunk = "on" And Router.interface(int_num).Trunked_Vlans = "" Then
                Vlan_Is_Supported = True
                Exit Function
            End If

            ' Commas are added at both ends so that whole items are matched. Example: "1,10,20"
            ' becomes ",1,10,20," which contains ",10,", while ",1," does not match inside
            ' ",110,". InStr returns a position, and any nonzero position is treated as True.
            If InStr(1, "," & Router.interface(int_num).Trunked_Vlans & ",", "," & current_vlan & ",") Then
                Vlan_Is_Supported = True
                Exit Function
            End If

        End If
        ' Final check, which also handles ranges and lists through IS_Vlan_List_in_List.
        Vlan_Is_Supported = IS_Vlan_List_in_List(current_vlan, Router.interface(int_num).Trunked_Vlans)

    End Function

    ''' <summary>
    ''' Returns the shutdown flag of the switch VLAN whose number equals vlannumber. Text that does
    ''' not parse as a number, or a number not in the table, gives False.
    ''' </summary>
    Public Function Vlan_Is_Shutdown(ByVal vlannumber As String) As Boolean

        Dim i As Integer
        Dim var_VlanNumber As Short

        If Integer.TryParse(vlannumber, var_VlanNumber) Then
            For i = 1 To Router.Switch.Vlan_number_of
                If var_VlanNumber = Router.Switch.vlans(i).vlan_number Then
                    Return Router.Switch.vlans(i).shutdown
                End If
            Next i
        End If

        'if operation gets here then the parsing failed or the vlan was not found
        Return False
    End Function
    ''' <summary>
    ''' Reports whether at least one VLAN in vlannumber exists in the switch table. vlannumber may
    ''' be a single number, a comma list whose items are numbers or ranges, or a single range such
    ''' as "20-30". The first hit ends the search. Text of any other shape leaves the default result
    ''' of False.
    ''' </summary>
    Public Function Vlan_Exist_On_Switch(ByRef vlannumber As String) As Boolean
        Dim i As Integer
        Dim t As Integer
        Dim var_VlanNumber As Short


        If IsNumeric(vlannumber) Then
            var_VlanNumber = CInt(vlannumber)
            Vlan_Exist_On_Switch = False

            For i = 1 To Router.Switch.Vlan_number_of
                If var_VlanNumber = Router.Switch.vlans(i).vlan_number Then
                    Vlan_Exist_On_Switch = True
                    Exit For
                End If
            Next i
        Else
            'xxx,y..zzz-zzzz
            Dim AllVlanKeywords() As String
            ' Comma lists are checked item by item. Example: "10,20-30" against a table holding 25
            ' misses on "10", then Number_in_The_Range matches 25 within "20-30".
            If InStr(vlannumber, ",") > 0 Then
                Dim StringVlanNum As String
                AllVlanKeywords = Split(vlannumber, ",")
                For i = 0 To UBound(AllVlanKeywords)
                    If InStr(AllVlanKeywords(i), "-") > 0 Then
                        For t = 1 To Router.Switch.Vlan_number_of
                            StringVlanNum = Router.Switch.vlans(t).vlan_number
                            If Number_in_The_Range(StringVlanNum, AllVlanKeywords(i)) = True Then
                                Vlan_Exist_On_Switch = True
                                GoTo ExitTheLoop
                            End If
                        Next
                    Else
                        var_VlanNumber = CInt(AllVlanKeywords(i))
                        For t = 1 To Router.Switch.Vlan_number_of
                            If var_VlanNumber = Router.Switch.vlans(t).vlan_number Then
                                Vlan_Exist_On_Switch = True
                                GoTo ExitTheLoop
                            End If
                        Next
                    End If
                Next

' Reached by GoTo on the first match, skipping the remaining list items.
ExitTheLoop:
            ElseIf InStr(vlannumber, "-") > 0 Then
                Dim StringVlanNum As String
                For i = 1 To Router.Switch.Vlan_number_of
                    StringVlanNum = Router.Switch.vlans(i).vlan_number
                    If Number_in_The_Range(StringVlanNum, vlannumber) Then
                        Vlan_Exist_On_Switch = True
                        Exit For
                    End If
                Next
            End If

        End If

    End Function

    ''' <summary>
    ''' Elects a spanning-tree root for every instance from 0 to STP_Instance_Num_of, writes the
    ''' winner into Router's designated-root arrays, and sends one BPDU per port that carries all
    ''' instances. The packet is sized for every instance before the device-type check. Any runtime
    ''' error ends the routine quietly through command1_err.
    ''' </summary>
    Public Sub Send_STP_BPDU_Packets()
        On Error GoTo command1_err

        Dim packet As packet_type
        Dim t As Short
        Dim ii As Integer
        Dim z As Short

        Dim Lowest_priority_interface As Short

        Dim Var_Int As Short

        Dim lowest_learned_mac As String
        Dim Best_Root_Priority As Integer
        Dim Lowest_Learned_Root_Cost As Short
        Dim Lowest_Learned_root_port As String
        Dim HasActiveLayer As Boolean
        Dim HasActiveInstance As Boolean

        packet = New packet_type
        packet.Initialize()

        ' packet.STP is indexed by instance number, from 0 to STP_Instance_Num_of.
        ReDim packet.STP(Router.STP_Instance_Num_of)
        packet.STP_Instance_Num_of = Router.STP_Instance_Num_of


        If Left(Router.Device_Type, 1) <> "S" Then Exit Sub


        For t = 0 To Router.STP_Instance_Num_of

            Var_Int = t

            HasActiveInstance = False

            ' Instances beyond the bounds of stp_designated_root_add are not elected. The else
            ' branch trims the packet's instance count and moves on to sending.
            If t <= UBound(Router.stp_designated_root_add) Then
                packet.ip_dest_address = BroadcastAddress

                packet.layer2_dest_mac = BroadcastMac

                packet.layer4_protocol = "STP-Packet"
                packet.ttl = 6

                packet.ip_source_address = Router.Switch.ip_Address

                packet.source_device_num = Router.my_router_number

                ' This switch starts as the candidate root: its own lowest MAC, its configured
                ' priority for the instance, and a root cost of 300.
                lowest_learned_mac = Return_lowest_mac(Router, "", 0)
                Router.my_Lowest_Mac = lowest_learned_mac

                Lowest_Learned_Root_Cost = 300 'set high so any learned cost will be lower
                Best_Root_Priority = CInt(Router.stp_Priority(Var_Int))

                Lowest_Learned_root_port = "1/1"

                ' Find all the best learned bpdu info from the devices connected to this machine
                Lowest_priority_interface = 0
                ' Covers physical interfaces plus created interfaces, but created ones take part
                ' only if they are port-channels.
                For z = 1 To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
                    If z <= Router.number_of_interfaces Or Router.interface(z).interface_type = "PORTCHANNEL" Then
                        If IsDeviceSwitchingOnInterface(Router, z) Then
                            ' A switching port is eligible when it is connected and is either not
                            ' shut down or has STP_Shutdown set. Under MST it must also belong to
                            ' the instance. A port where the device is not switching counts as
                            ' active without these checks.
                            If (Router.interface(z).shutdown_state = False Or Router.interface(z).STP_Int(Var_Int).STP_Shutdown = True) _
                                And Router.interface(z).Is_Connected = True Then
                                If Router.Switch.Running_MST = True Then
                                    If Int_In_STP_Instance(Router, Var_Int, z) = True Then HasActiveLayer = True

                                Else
                                    HasActiveLayer = True
                                End If
                            End If

                        Else
                            HasActiveLayer = True
                        End If

                        If HasActiveLayer = True Then
                            HasActiveInstance = True

                            ' Candidate order: a lower learned priority wins outright. On equal
                            ' priority, the lower MAC string wins, and on an equal MAC the lower
                            ' cost wins. Example: own priority 32768 loses to a port that learned
                            ' 4096, whatever the MACs.
                            If Router.interface(z).STP_Int(Var_Int).Best_Learned_Priority < Best_Root_Priority Then

                                ' need to check for all the available mac address and compare which one is lower 
                                Lowest_priority_interface = z
                            ElseIf Router.interface(z).STP_Int(Var_Int).Best_Learned_Priority = Best_Root_Priority Then
                                If Router.interface(z).STP_Int(Var_Int).Best_Learned_mac < lowest_learned_mac Then
                                    Lowest_priority_interface = z
                                ElseIf Router.interface(z).STP_Int(Var_Int).Best_Learned_mac = lowest_learned_mac And Router.interface(z).STP_Int(Var_Int).Best_Learned_Cost < Lowest_Learned_Root_Cost Then
                                    Lowest_priority_interface = z
                                End If
                                HasActiveLayer = False
                            End If
                            ' A nonzero interface number is treated as True; the winning port's
                            ' priority, MAC and cost become the new best, and its name becomes the
                            ' root port.
                            If Lowest_priority_interface Then
                                lowest_learned_mac = Router.interface(z).STP_Int(Var_Int).Best_Learned_mac
                                Best_Root_Priority = Router.interface(z).STP_Int(Var_Int).Best_Learned_Priority
                                Lowest_Learned_Root_Cost = Router.interface(z).STP_Int(Var_Int).Best_Learned_Cost
                                Lowest_Learned_root_port = Router.interface(z).interface_name_pretty
                                Lowest_priority_interface = 0
                            End If
                            HasActiveLayer = False
                        End If
                    End If
                Next


                ' When no port beat this switch's own MAC, the switch is root for the instance and
                ' advertises a cost of 0.
                If lowest_learned_mac = Router.my_Lowest_Mac Then
                    Lowest_Learned_Root_Cost = 0
                    Lowest_priority_interface = 0
                    Router.stp_is_root_bridge(Var_Int) = True

                Else
                    Router.stp_is_root_bridge(Var_Int) = False
                End If

                packet.STP(Var_Int).Age_Time = Krang_Time
                packet.STP(Var_Int).current_cost = Lowest_Learned_Root_Cost
                packet.STP(Var_Int).Best_priority = Best_Root_Priority
                packet.STP(Var_Int).Best_mac = lowest_learned_mac
                packet.STP(Var_Int).vlans = Router.Switch.STP_MST_Inst(t).vlans
                If Router.Switch.Running_PVST Then
                    packet.STP(Var_Int).mode = "PVST"
                Else
                    packet.STP(Var_Int).mode = "MST"
                End If
                ' An instance with no active port is sent with mode "UNSUPPORTED" instead of PVST
                ' or MST.
                If HasActiveInstance = False Then packet.STP(Var_Int).mode = "UNSUPPORTED"

                packet.STP(Var_Int).sending_mac = Router.my_Lowest_Mac

                Router.stp_designated_root_add(Var_Int) = lowest_learned_mac


                Router.stp_designated_root_cost(Var_Int) = Lowest_Learned_Root_Cost
                Router.stp_designated_root_port(Var_Int) = Lowest_Learned_root_port


                ' The stored designated priority is only ever lowered, and a stored value of 0 is
                ' never replaced.
                If Router.stp_designated_root_priority(Var_Int) <> 0 Then
                    If Best_Root_Priority < Router.stp_designated_root_priority(Var_Int) Then
                        Router.stp_designated_root_priority(Var_Int) = Best_Root_Priority
                    End If
                End If

                packet.STP(Var_Int).sending_mac = Router.my_Lowest_Mac

            Else

                ' Rolls back to the last instance that was elected, so both the sending loop and
                ' the packet's instance count stop there.
                Var_Int = Var_Int - 1
                packet.STP_Instance_Num_of = Var_Int
                GoTo finish_bpdu
            End If
        Next
finish_bpdu:
        ' Var_Int now holds the last instance handled, and it decides port eligibility for the
        ' whole multi-instance BPDU.
        For z = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If z <= Router.number_of_interfaces Or Router.interface(z).interface_type = "PORTCHANNEL" Then
                If IsDeviceSwitchingOnInterface(Router, z) = True Then
                    If Router.interface(z).Is_Connected = True And (Router.interface(z).shutdown_state = False Or Router.interface(z).STP_Int(Var_Int).STP_Shutdown = True) Then

                        HasActiveLayer = Int_In_STP_Instance(Router, Var_Int, z)

                        If HasActiveLayer = True Then
                            packet.layer2_protocol = Router.interface(z).layer2_protocol
                            packet.layer2_address = Router.interface(z).mac_address
                            'port info gathering
                            packet.STP(0).transmitting_switch_port_number = z
                            ' Each instance entry gets this port's number and its own per-instance
                            ' port priority, so receivers can compare ports per instance.
                            packet.STP(0).sending_priority = Router.interface(z).STP_Int(0).MyPortPriority

                            For ii = 1 To packet.STP_Instance_Num_of
                                packet.STP(ii).sending_priority = Router.interface(z).STP_Int(ii).MyPortPriority
                                packet.STP(ii).transmitting_switch_port_number = z
                            Next

                            ' The BPDU is tagged with the interface's VLAN converted to an
                            ' integer.
                            packet.TaggedVlan = CInt(Router.interface(z).vlan)


                            Send_Packet_Out_Interface_To_Network(packet, z)
                            ' One transmission counts as a sent BPDU for every instance it
                            ' carried.
                            For ii = 0 To packet.STP_Instance_Num_of
                                Router.interface(z).STP_Int(ii).BPDU_Sent_Count += 1
                            Next
                        End If

                    End If
                End If
            End If
        Next

        Exit Sub
command1_err:

    End Sub
    ''' <summary>
    ''' Runs Find_STP_DP_RP on this document's Router for the given interface and instance.
    ''' </summary>
    Public Sub Find_STP_DP_RP_Wrapper(ByVal interface_Num As Integer, ByVal instance As Integer)
        Find_STP_DP_RP(interface_Num, instance, Router)
    End Sub

    ''' <summary>
    ''' Refreshes connection state for physical interfaces from the patch panel. A port with no
    ''' switch connection is then checked for a frame-relay switch, and if it has one its DLCIs are
    ''' loaded. The frame-switch flag is only written for unconnected ports, so a connected port
    ''' keeps its previous value.
    ''' </summary>
    Public Sub Find_Ports_That_Are_Connected()

        Dim i As Short

        ' Find if the interfaces are connected to active switches 
        For i = 1 To Router.number_of_interfaces
            If frmPatchPanel.Is_Interface_Connected("Router" & Router.my_router_number, Router.interface(i).interface_name_pretty) = True Then
                Router.interface(i).Is_Connected = True
            Else
                Router.interface(i).Is_Connected = False
            End If
            If Router.interface(i).Is_Connected = False Then
                If (frmPatchPanel.Determine_if_interface_is_connected_to_frame_Switch("Router" & Router.my_router_number, Router.interface(i).interface_name_pretty) = True) Then
                    Router.interface(i).connected_to_FR_Switch = True

                    Call Store_DLCI_Values(i)

                Else
                    Router.interface(i).connected_to_FR_Switch = False
                End If
            End If

        Next i

    End Sub

    ''' <summary>
    ''' Finds this router's interface in each Frame_Switch device table and copies DLCIs 1 to 8 from
    ''' the matching row. The GoTo leaves only the current switch, so a later switch with a matching
    ''' entry overwrites the values.
    ''' </summary>
    Public Sub Store_DLCI_Values(ByRef interface_Renamed As Short)

        Dim Switch_Num_Local_var, DLCI_number As Integer
        Dim device_original_number_int As Integer


        For Switch_Num_Local_var = 1 To Frame_Switch_number_of
            For device_original_number_int = 1 To Frame_Switch(Switch_Num_Local_var).number_of_devices

                If Frame_Switch(Switch_Num_Local_var).device(device_original_number_int) = "Router" & Router.my_router_number And Frame_Switch(Switch_Num_Local_var).device_Int(device_original_number_int) = Router.interface(interface_Renamed).interface_name_pretty Then
                    For DLCI_number = 1 To 8
                        Router.interface(interface_Renamed).Connected_Dlcis(DLCI_number) = Frame_Switch(Switch_Num_Local_var).DLCIs(device_original_number_int, DLCI_number)
                    Next
                    GoTo end_loop
                End If
            Next
end_loop:
        Next Switch_Num_Local_var
    End Sub

#End Region


End Class
End Namespace
