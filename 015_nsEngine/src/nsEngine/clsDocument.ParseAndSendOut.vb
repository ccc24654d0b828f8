' Turns a typed command line into lower-case and original-case word arrays for the command parser,
' and sends packets out a router interface to the patch panel. Before the send, the packet may be
' adjusted for Frame Relay DLCIs, dialer and BRI dialing, or the choice of a port-channel member,
' and it must pass outbound access lists. IS-IS hellos are built and pushed through that same send
' routine. Other members append redistributed routes to an outgoing packet, filtered by standard
' access lists, and resolve static-route next hops and an MPLS router ID. They all read and change
' the shared Router state, while parsing fills curr from cparse.
Option Strict Off
Option Explicit On

Imports NetSim.Common
Imports System.io
Imports nsengine.clsProtocolOverloads
Imports nsEngine.IP_functions
Imports nsEngine.Various_Functions

Namespace nsEngine
Partial Public Class clsDocument
    Implements Api.IPacketSink
    Implements Api.IInterfaceEvents
    Implements Routing.OutputStream
    Implements AddressPools.IAddressPoolSource
    Implements Api.IInterfaceEvents2
    Implements IOspfProtocolEventHandler
    Implements Logging.ILogEventHandler
    Implements Api.IAccessListEvents
    Implements Api.ICommandEvents
    Implements Notifications.IAaaEvents
    Implements ISetupWizardEventHandler
    Implements App.IpsecProfiles.ICommandHost
    Implements App.IpsecProfiles.ICommandEventSource

    ''' <summary>
    ''' Holds the access-list number that parsing replaced with a range token, so it can be restored
    ''' afterwards. It keeps its value between calls and changes only when a new number is swapped.
    ''' </summary>
    Private PendingArgument As String

    Public Sub Prepare_to_Parse(ByRef Text1 As String, ByRef No_Command As Boolean)

        ' Slots 0 to 26 of all three word arrays are blanked so no word from the previous command
        ' survives; slot 0 is never refilled, so word n of the line lands in slot n.
        Dim i As Integer
        For i = 0 To 26
            curr.cmds(i) = String.Empty
            curr.foundcmds(i) = String.Empty
            curr.cmds_with_case(i) = String.Empty
        Next i
        ' The replacements run from six spaces down to two: a run of eight spaces becomes three
        ' after the six-space pass and one after the three-space pass.
        Text1 = Replace(Text1, "      ", " ") 'Replace multiple spaces with single
        Text1 = Replace(Text1, "     ", " ") 'Replace multiple spaces with single
        Text1 = Replace(Text1, "    ", " ") 'Replace multiple spaces with single
        Text1 = Replace(Text1, "   ", " ") 'Replace multiple spaces with single
        Text1 = Replace(Text1, "  ", " ") 'Replace multiple spaces with single
        Text1 = Trim(Text1)
        Dim Start_Pos As Short ' used
        Dim End_Pos As Short ' Used
        Dim modename As String = Return_Modename(Router.Device_Type, Router.mode)

        Dim actualTopText As String
        Dim l As Short
        Dim Array_Position As Short ' Used


        'Used to Count the number of space b4 the array_position
        Dim arArray As Object
        ' The parser gets the device type and mode name in front of the typed words; those two
        ' leading words are dropped again from its result after parsing.
        actualTopText = Router.Device_Type & " " & modename & " " & Text1
        arArray = Split(Text1, " ")
        For i = 0 To UBound(arArray)
            ' Once the word index passes the upper bound of curr.cmds the loop stops, so extra
            ' words are lost from the arrays but kept in full_cmd.
            If UBound(curr.cmds) < i + 1 Then Exit For
            curr.cmds_with_case(i + 1) = arArray(i)
            curr.cmds(i + 1) = LCase(arArray(i))
        Next i
        curr.full_cmd = Text1

        ' In router mode 4 an access-list number below 200 is swapped for its range token so the
        ' parser matches the grammar. The real number is kept in PendingArgument and put back after
        ' parsing. A second word that is no whole number in the Short range goes to the parser as
        ' typed.
        If Router.Device_Type = "router" And Router.mode = GlobMode Then
            If LCase(Left(curr.cmds(1), 2)) = "ac" Then
                ' TryParse is only a test here: a word such as 1000000 fails and is left alone,
                ' and values from 200 up parse but match neither branch below, so they also go
                ' through unchanged. Zero and negative numbers fall into the first branch.
                If curr.cmds(2) <> "" And Short.TryParse(curr.cmds(2), Nothing) Then
                    ' Example: for "access-list 10 permit any" (25 characters) Start_Pos is 13 and
                    ' End_Pos is 15. Array_Position keeps the prefix plus "access-list ", and l is
                    ' 25 - 15 = 10, which keeps "permit any". If the number is the last word,
                    ' End_Pos is the line length and l is 0.
                    Start_Pos = InStr(1, Text1, curr.cmds(2))
                    End_Pos = InStr(Start_Pos, Text1, " ")
                    If End_Pos = 0 Then End_Pos = Len(Text1)
                    Array_Position = Len(Router.Device_Type & " " & modename & " ") + Start_Pos - 1
                    l = Len(actualTopText) - End_Pos - Len(Router.Device_Type & " " & modename & " ")
                    ' CShort cannot fail here because TryParse already accepted the word.
                    If CShort(curr.cmds(2)) < 100 Then
                        PendingArgument = curr.cmds(2)
                        actualTopText = Left(actualTopText, Array_Position) & "<1-99> " & Right(actualTopText, l)
                    ElseIf CShort(curr.cmds(2)) < 200 Then
                        PendingArgument = curr.cmds(2)
                        actualTopText = Left(actualTopText, Array_Position) & "<100-199> " & Right(actualTopText, l)
                    End If
                End If
            End If
        End If

        With cparse
            ' No_Command is passed by reference, so whatever the parser sets in it goes back to
            ' the caller.
            .Parse_Commands(actualTopText, No_Command)
        End With

        ' Index 0 and 1 of the parser's full command hold the two prefix words, so word 2 onward
        ' moves down into foundcmds starting at slot 1.
        arArray = Split(cparse.Full_Command, " ")
        For i = 2 To UBound(arArray)
            curr.foundcmds(i - 1) = arArray(i)
        Next i
        ' Only the second word can carry a range token, because only that word was ever swapped
        ' before parsing.
        If curr.foundcmds(2) = "<1-99>" Or curr.foundcmds(2) = "<100-199>" Then
            curr.foundcmds(2) = PendingArgument
        End If
        curr.TopText = cparse.TopText
        curr.command_mode = cparse.CommandMode
    End Sub
    Friend Sub Send_Packet_Out_Interface_To_Network(ByRef pPacket As packet_type, ByVal int_num As Short)
        ' With Resume Next, a runtime error in any statement moves on to the next one instead of
        ' stopping the send.
        On Error Resume Next
        Dim i As Integer
        Dim j As String
        Dim x As Short
        Dim pString As String
        Dim something_to_send As Boolean
        Dim an_intf_is_up As Boolean


        With pPacket
            ' On Frame Relay, each map that allows broadcasts gets its own copy of the packet sent
            ' at once, with that map's DLCI as the destination.
            If Router.Interface(int_num).encapsulation = "FRAME-RELAY" Then
                For i = 1 To Router.Interface(int_num).framerelay_map_num_of
                    If Router.Interface(int_num).framerelay_map(i).Allows_broadcasts = True Then
                        .Destination_DLCI = Router.Interface(int_num).framerelay_map(i).DLCI
                        ' j gathers the DLCIs already used as a comma-separated list, so the loop
                        ' below skips them.
                        j = j & "," & .Destination_DLCI
                        If Router.Interface(int_num).access_list_ip_outbound <> "" Then
                            ' A denying list ends the whole routine, so no later map copies and no
                            ' final send happen.
                            If Not Access_List_Allows_Packet_To_Be_Sent(pPacket, Router.Interface(int_num).access_list_ip_outbound, AddressOf Is_IP_Covered_In_Access_List) Then Exit Sub
                        End If
                        If String.IsNullOrEmpty(Router.Interface(int_num).access_list_ipv6_outbound) = False Then
                            If Not Access_List_Allows_Packet_To_Be_Sent(pPacket, Router.Interface(int_num).access_list_ipv6_outbound, AddressOf Is_IPv6_Covered_In_Access_List) Then Exit Sub
                        End If
                        Output_Debugging_Information(pPacket, int_num)

                        pString = "Router" & Trim(Str(Router.my_router_number))
                        frmPatchPanel.packet_into_panel(pString, Router.Interface(int_num).interface_name_pretty, pPacket)
                        something_to_send = True
                    End If
                Next i
                .layer2_protocol = "FRAME-RELAY"
                ' Each DLCI not yet in j is added and becomes the destination in turn, so the last
                ' one added is the DLCI used by the single send further down.
                For i = 1 To Router.Interface(int_num).DLCI_Num_of
                    If InStr(1, j, Router.Interface(int_num).DLCI(i)) = 0 Then
                        .Destination_DLCI = Router.Interface(int_num).DLCI(i)
                        j = j & "," & .Destination_DLCI
                        something_to_send = True
                    End If
                Next i
                ' j is emptied so it can hold a dialer string in the BRI branch.
                j = ""
                ' This check comes after the broadcast-map copies have already gone out, so it
                ' only stops the common send below.
                If Router.Interface(int_num).shutdown_state = True Then Exit Sub
            Else
                something_to_send = True
            End If
            ' A dialer sends through the first interface numbered 1 to number_of_interfaces whose
            ' dialer pool equals its own. x keeps the dialer's number so its dialer string can be
            ' used when that interface is a BRI. An empty pool matches nothing, and the packet is
            ' dropped.
            If UCase(Left(Router.Interface(int_num).interface_name_pretty, 6)) = "DIALER" Then
                ' When no dialer is involved, x starts as the outgoing interface of route slot 0
                ' and is read only by the BRI fallbacks below.
                x = Router.ip_routes(0).outgoing_interface_number
                Dim sDialerPool As String = Trim(Router.Interface(int_num).ISDN.dialer_pool)
                For i = 1 To Router.number_of_interfaces
                    If sDialerPool <> "" And Router.Interface(i).ISDN.dialer_pool = sDialerPool Then
                        an_intf_is_up = True
                        x = int_num
                        int_num = i
                        Exit For
                    End If
                Next
                If an_intf_is_up = False Then Exit Sub
            End If
            If UCase(Left(Router.Interface(int_num).interface_name_pretty, 3)) = "BRI" Then
                ' With layer 3 up, the interface's own dialer string is used. If it is empty, the
                ' packet's IP destination is looked up in the dialer maps, where the last match
                ' wins and is recorded in current_dialer_map. Failing both, the string of
                ' interface x is used.
                If Router.Interface(int_num).layer3_isdn_state_up Then
                    something_to_send = True
                    j = Router.Interface(int_num).ISDN.dialer_string
                    If j = "" Then
                        If Router.Interface(int_num).ISDN.dialer_string <> "" Then
                            something_to_send = True
                            j = Router.Interface(int_num).ISDN.dialer_string
                        ElseIf Router.Interface(int_num).dialer_map_number_of > 0 Then
                            For i = 1 To Router.Interface(int_num).dialer_map_number_of
                                If .ip_dest_address = Router.Interface(int_num).dialer_map(i).ip Then
                                    something_to_send = True
                                    j = Router.Interface(int_num).dialer_map(i).number
                                    Router.Interface(int_num).current_dialer_map = i
                                End If
                            Next i
                        ElseIf x <> Nothing Then
                            something_to_send = True
                            j = Router.Interface(x).ISDN.dialer_string
                        End If
                    End If
                Else
                    ' With layer 3 down, a call is placed only when layer 1 is up and the packet
                    ' counts as interesting IP traffic; otherwise something_to_send stays False
                    ' and the packet is dropped.
                    something_to_send = False
                    If Router.Interface(int_num).layer1_isdn_state_up Then
                        If Is_Packet_Interesting(pPacket, int_num, "IP") Then
                            If Router.Interface(int_num).ISDN.dialer_string <> "" Then
                                something_to_send = True
                                j = Router.Interface(int_num).ISDN.dialer_string
                            ElseIf Router.Interface(int_num).dialer_map_number_of > 0 Then
                                For i = 1 To Router.Interface(int_num).dialer_map_number_of
                                    If .ip_dest_address = Router.Interface(int_num).dialer_map(i).ip Then
                                        something_to_send = True
                                        j = Router.Interface(int_num).dialer_map(i).number
                                        Router.Interface(int_num).current_dialer_map = i
                                    End If
                                Next i
                            ElseIf x <> Nothing Then
                                something_to_send = True
                                j = Router.Interface(x).ISDN.dialer_string
                            End If
                        End If
                    End If
                End If
                If something_to_send = False Then Exit Sub
                ' The PRI flag is set on the packet whenever the router uses a PRI interface,
                ' whichever BRI this is.
                If Router.Using_Pri_Interface = True Then .is_Pri_Packet = True
            End If
            If Router.Interface(int_num).interface_type = "PORTCHANNEL" Then
                ' For a port-channel the Etherchannel code picks the member interface, and from
                ' here on every check and the send use that member.
                Dim lngEtherIntfNumber As Integer = Etherchannel.EtherchannelSelectInterfaceToSendPacket(Router, pPacket, Router.Interface(int_num).portChannel.PortChannelNumber)

                ' A result of zero or less leaves the packet on the port-channel interface itself.
                If lngEtherIntfNumber > 0 Then int_num = lngEtherIntfNumber
            End If
            If something_to_send And UCase(Left(Router.Interface(int_num).interface_name_pretty, 3)) = "BRI" Then

                ' A packet already marked as a dial reply keeps that type; any other packet on a
                ' BRI becomes a dial request carrying the chosen dialer string.
                If .isdn_type <> "DIALREPLY" Then
                    .isdn_type = "DIALREQUEST"
                End If
                .isdn.dialer_string = j
            End If
            ' Outbound lists are checked on the final interface, which may be a dialer pool member
            ' or a port-channel member rather than the one passed in.
            If Router.Interface(int_num).access_list_ip_outbound <> "" Then
                If Not Access_List_Allows_Packet_To_Be_Sent(pPacket, Router.Interface(int_num).access_list_ip_outbound, AddressOf Is_IP_Covered_In_Access_List) Then Exit Sub
            End If
            If Router.Interface(int_num).access_list_ipv6_outbound <> "" Then
                If Not Access_List_Allows_Packet_To_Be_Sent(pPacket, Router.Interface(int_num).access_list_ipv6_outbound, AddressOf Is_IPv6_Covered_In_Access_List) Then Exit Sub
            End If

            Output_Debugging_Information(pPacket, int_num)

            ' The patch panel gets the sender as "Router" plus the router number, together with
            ' the interface's display name.
            pString = "Router" & Trim(Str(Router.my_router_number))
            frmPatchPanel.packet_into_panel(pString, Router.Interface(int_num).interface_name_pretty, pPacket)
        End With
        Exit Sub
    End Sub
    ''' <summary>
    ''' Only RIP and IGRP packets produce debug output, and only when the matching debug switch is
    ''' on; every other protocol passes through silently.
    ''' </summary>
    Friend Sub Output_Debugging_Information(ByRef packet As packet_type, ByRef int_num As Short)
        Select Case packet.layer4_protocol
            Case "RIP"
                If Router.Debug_IP_Rip = True Then Output_Debug_Ip_Rip_Sending(packet, int_num)
            Case "IGRP"
                If Router.Debug_ip_Igrp_Events = True Then Debug_IGRP_Events(packet, int_num, 0)
                If Router.DEbug_Ip_Igrp_Transactions = True Then Debug_IGRP_Transactions_Sending(packet, int_num, 0)
        End Select
    End Sub
    ''' <summary>
    ''' Sends one IS-IS hello out each IS-IS-enabled interface, physical or created, through the
    ''' normal send path so that access lists and link handling still apply.
    ''' </summary>
    Public Sub Send_ISIS_HELLO()
        On Error Resume Next
        Dim int_num As Short
        Dim pPacket As New packet_type

        pPacket.Initialize()
        ' Initialize runs before this check, so a router with IS-IS off still builds an empty
        ' packet and then leaves.
        If Router.rtr.isis_enabled = False Then Exit Sub
        pPacket.ip_dest_address = BroadcastAddress
        pPacket.layer3_protocol = "IP"
        pPacket.layer4_protocol = "ISISHELLO"
        ' The packet is passed ByRef and the send routine changes it (Frame Relay, BRI dialing),
        ' so each interface starts again from this clean hello (the copies share its arrays).
        Dim hello_template As packet_type = pPacket
        For int_num = 1 To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
            If Router.Interface(int_num).isis_enabled = True Then
                pPacket = hello_template
                pPacket.ip_source_address = Trim(Router.Interface(int_num).ip_Address)
                pPacket.source_interface = Router.Interface(int_num).interface_name_pretty
                pPacket.Isis_level = Router.Interface(int_num).Isis_level
                ' Every hello carries the first NET configured on the router, whichever interface
                ' sends it.
                pPacket.isis_net = Router.rtr.isis_networks(1)
                pPacket.source_interface = Router.Interface(int_num).interface_name_pretty
                pPacket.layer2_cdp.hostname = Router.hostname 'This is being sent to D3 to do DIS Calculations
                pPacket.layer2_address = Router.Interface(int_num).mac_address
                If Router.Interface(int_num).layer2_protocol = "FRAME-RELAY" Then
                    pPacket.layer2_protocol = "FRAME-RELAY"
                End If
            Else
                ' Interfaces without IS-IS skip both the field setup and the send.
                GoTo NextIntf
            End If
            Send_Packet_Out_Interface_To_Network(pPacket, int_num)
NextIntf:
        Next
    End Sub
    ''' <summary>
    ''' Appends to pPacket's route list each router route that the matching redistribution entry
    ''' brings into Protocol, skipping routes denied by outbound distribute lists on int_num. New
    ''' routes get a metric, protocol letter and admin distance. When Protocol is OSPF nothing is
    ''' appended.
    ''' </summary>
    Friend Sub Add_Redistributed_Routes(ByRef pPacket As packet_type, ByRef int_num As Short, ByRef Protocol As String)
        On Error GoTo HandleErr
        Dim i As Integer
        Dim string_redistributed_route_types As String = String.Empty
        Dim short_protocol As String
        Dim redistribution_number As Short
        Dim add As Boolean
        Dim new_route As Integer
        Dim X As Integer

        With pPacket

            short_protocol = Return_Protocol_Letter(Protocol)

            redistribution_number = 0
            i = 1
            ' Slots 1 to 6 are searched for the entry whose protocol letter matches; the loop
            ' leaves at 7 before reading past slot 6, and no match ends the routine.
            Do While Router.rtr.redistribution(i).Protocol <> short_protocol
                i = i + 1
                If i > 6 Then Exit Do
            Loop
            If i <= 6 Then redistribution_number = i
            If redistribution_number = 0 Then Exit Sub

            ' The source protocol letters, except any equal to Protocol itself, are joined into a
            ' comma list such as "R,S,C," that route protocols are matched against by first
            ' letter.
            For i = 1 To 7
                If Router.rtr.redistribution(redistribution_number).ForWhatProtocol(i) <> Protocol Then
                    string_redistributed_route_types = string_redistributed_route_types & Router.rtr.redistribution(redistribution_number).ForWhatProtocol(i) & ","
                End If
            Next

            If Router.rtr.redistribution(redistribution_number).redistribute_default Or Router.rtr.redistribution(redistribution_number).redistribute_static Then
                string_redistributed_route_types = string_redistributed_route_types & "S,"
            End If

            If Router.rtr.redistribution(redistribution_number).Redistribute_connected = True Then
                string_redistributed_route_types = string_redistributed_route_types & "C,"
            End If
            Dim ospf_has_connected As Boolean
            ' This is True whenever a capital C appears anywhere in the list.
            If InStr(1, string_redistributed_route_types, "C") <> 0 Then ospf_has_connected = True

            For i = 1 To Router.ip_routes_number_of
                add = False
                ' Connected routes are always candidates, whether or not connected redistribution
                ' is set.
                If InStr(1, string_redistributed_route_types, Left(Router.ip_routes(i).Protocol, 1)) <> 0 Or Left(Router.ip_routes(i).Protocol, 1) = "C" Then
                    add = True
                    If ospf_has_connected = False Then
                        If Router.ip_routes(i).Protocol = "i" Then
                            For X = 1 To Router.ip_routes_number_of
                                If Router.ip_routes(i).route = Router.ip_routes(X).route And Router.ip_routes(i).Mask = Router.ip_routes(X).Mask Then
                                    If Router.ip_routes(X).Protocol = "C" Then
                                        add = False
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
                If Router.rtr.redistribution(redistribution_number).Route_Map <> "" Then
                End If

                For X = 1 To 5 'Can have 4 distribute lists.  But use 5 to stop the first full cycle
                    ' A denying outbound list turns add off; a permitting one leaves add as it
                    ' was.
                    If Router.rtr.redistribution(redistribution_number).distribute_lists(X).distribute_list_interface = int_num Then
                        If Router.rtr.redistribution(redistribution_number).distribute_lists(X).distribute_list_direction = "OUT" Then
                            If Standard_Access_List_Allows(int_num, Router.ip_routes(i).route, Router.rtr.redistribution(redistribution_number).distribute_lists(X).distribute_list_acl) = False Then add = False
                        End If
                    End If
                Next

                If add = True Then
                    If short_protocol <> "O" Then
                        ' The new route goes one past the packet's current count, and the count is
                        ' raised right away so later calls append after it.
                        new_route = .ip_routes_number_of
                        new_route = new_route + 1
                        .route(new_route) = Router.ip_routes(i)
                        .ip_routes_number_of = new_route
                        ' A configured redistribution metric replaces the copied one.
                        If Router.rtr.redistribution(redistribution_number).Metric_Value <> Nothing Then
                            .route(new_route).metric1 = Router.rtr.redistribution(redistribution_number).Metric_Value
                        End If
                        ' With no configured metric, a copied metric of 0 becomes 0 + 10 = 10,
                        ' while a nonzero metric is kept as it is.
                        If .route(new_route).metric1 = Nothing Then
                            .route(new_route).metric1 = Router.ip_routes(i).metric1 + 10
                        End If
                        .route(new_route).Protocol = short_protocol
                        ' The default distance is that of the packet's first route, which is the
                        ' copied route itself when the packet had none before.
                        .route(new_route).admin_distance = .route(1).admin_distance
                        If short_protocol = "D" Then
                            .route(new_route).admin_distance = 90
                            .route(new_route).Protocol = "D EX"
                        ElseIf short_protocol = "O" Then
                            .route(new_route).admin_distance = 110
                        ElseIf short_protocol = "R" Then
                            .route(new_route).admin_distance = 120
                            If Router.rtr.rip_v2_enabled = True Then
                                .route(new_route).rip_v2 = True
                            End If
                        ElseIf InStr(1, short_protocol, "i") <> 0 Then
                            .route(new_route).admin_distance = 115
                        ElseIf short_protocol = "I" Then
                            .route(new_route).admin_distance = 100
                        End If
                        ' A configured distance applies to every route when no distance ACL is
                        ' set. With an ACL, permitted routes get the distance and a denied route
                        ' is taken back by lowering the count; its data stays in the array past
                        ' the count.
                        If Router.rtr.redistribution(redistribution_number).Distance <> "" Then
                            If Router.rtr.redistribution(redistribution_number).Distance_acl <> "" Then
                                If Standard_Access_List_Allows(int_num, Router.ip_routes(i).route, Router.rtr.redistribution(redistribution_number).Distance_acl) = False Then
                                    add = False
                                    .ip_routes_number_of = new_route - 1
                                Else
                                    .route(new_route).admin_distance = Router.rtr.redistribution(redistribution_number).Distance
                                End If
                            Else
                                .route(new_route).admin_distance = Router.rtr.redistribution(redistribution_number).Distance
                            End If
                        End If
                    End If
                End If
            Next
        End With
        Exit Sub
' Any error is logged under this routine's name and the routine ends, and routes appended before
' the error stay in the packet.
HandleErr:
        Common.NetSimLogError("Add_redistributed_Routes()", "")
    End Sub
    ''' <summary>
    ''' Checks an address against the named standard access list, whose entries use source address
    ''' and wildcard; the distribute-list and distance filters above rely on it.
    ''' </summary>
    Public Function Standard_Access_List_Allows(ByRef int_num As Short, ByRef ip As String, ByRef acl_num As String) As Boolean

        Dim acl_position As Integer = -1
        Dim i As Integer
        Dim comp As Boolean
        Dim I2 As Integer
        Standard_Access_List_Allows = True
        ' The last list with a matching name is used. With no match there is no such access list,
        ' and the address is allowed.
        For I2 = 0 To Router.access_lists.Count - 1
            ' Names are compared exactly, so case and spacing must match the stored AclName.
            If Router.access_lists(I2).AclName = acl_num Then
                acl_position = I2
            End If
        Next
        If acl_position = -1 Then Exit Function

        ' Lists whose remark is anything other than STANDARD are not searched at all.
        If Router.access_lists(acl_position).AclRemark = "STANDARD" Then
            ' The first entry that covers the address decides, whether it permits or denies.
            For i = 0 To Router.access_lists(acl_position).Entries.Count - 1
                If Is_IP_Covered_In_Access_List(ip, Router.access_lists(acl_position).Entries(i).SourceIp, Router.access_lists(acl_position).Entries(i).SourceWildcard) = True Then
                    If Router.access_lists(acl_position).Entries(i).PermitOrDeny = "PERMIT" Then
                        comp = True
                        Standard_Access_List_Allows = True
                        Exit For
                    Else
                        Standard_Access_List_Allows = False
                        Exit For
                    End If
                End If
            Next
        End If
        ' The result rests only on comp: it is True only if the first entry covering the address
        ' permits, and a non-standard list gives False.
        If comp = False Then
            Standard_Access_List_Allows = False
        Else
            Standard_Access_List_Allows = True
        End If
    End Function
    ''' <summary>
    ''' A key pressed in the output box is handled as if typed at the prompt, and focus goes back to
    ''' the input box.
    ''' </summary>
    Public Sub txtout_KeyPress(ByRef KeyAscii As Short)
        Dim i As Short
        i = KeyAscii
        Parse_KeyStroke(i)
        txtin.Focus()
    End Sub
    ''' <summary>
    ''' Finds the interface that reaches a static route's next hop; the result is 0 when nothing
    ''' matches.
    ''' </summary>
    Public Function Find_Static_Route_Source_IP_From_Next_Hop(ByRef nexthop As String) As Short
        Dim i As Integer
        Dim j As String
        Dim Sm As String
        ' A colon marks IPv6. The first interface with an IPv6 address whose subnet covers the
        ' next hop gives its Parent_int_number, not its own index.
        If InStr(1, nexthop, ":") <> 0 Then 'Is IPv6 Address
            For i = 1 To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
                If InStr(1, Router.Interface(i).ip_Address, ":") <> 0 Then
                    j = Router.Interface(i).ip_Address
                    Sm = Router.Interface(i).subnet_mask
                    If j <> "" Then
                        If Is_IPv6_Covered_In_subnet(nexthop, j, Sm) = True Then
                            Find_Static_Route_Source_IP_From_Next_Hop = Router.Interface(i).Parent_int_number
                            Exit For
                        End If
                    End If
                End If
            Next
        ElseIf ip_routines.Is_Ip_Valid(nexthop) Then
            For i = 1 To (Router.number_of_interfaces + Router.number_of_Created_Interfaces)
                'Next Hop can resolve either by interface address, or if in the same subnet of a interface
                j = Router.Interface(i).ip_Address
                Sm = Router.Interface(i).subnet_mask
                If j <> "" Then
                    If Is_IP_Covered_In_subnet(nexthop, j, Sm) = True And Router.Interface(i).line_state = "up" Then
                        Find_Static_Route_Source_IP_From_Next_Hop = i
                        Exit For
                    End If
                End If
            Next
        Else
            ' Anything else is treated as an interface name and must equal the display name
            ' exactly.
            For i = 1 To ((Router.number_of_interfaces + Router.number_of_Created_Interfaces))
                If Router.Interface(i).interface_name_pretty = nexthop Then
                    Find_Static_Route_Source_IP_From_Next_Hop = i
                    Exit For
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Returns the address of the first loopback with an address, else the OSPF router ID.
    ''' </summary>
    Public Function Return_MPLS_Router_ID() As String
        Dim int_num As Integer
        ' The scan starts at number_of_interfaces, so the last physical interface is checked along
        ' with the created ones. With 4 physical and 2 created interfaces it checks 4 to 6.
        For int_num = Router.number_of_interfaces To (Router.number_of_interfaces + Router.number_of_Created_Interfaces) 'Prefer a Loopback Address
            If Router.Interface(int_num).interface_type = "LOOPBACK" And Router.Interface(int_num).ip_Address <> "" Then Exit For
        Next int_num
        ' A loop that finds nothing leaves int_num one past the last index (7 in that example),
        ' which selects the OSPF router ID.
        If int_num = Router.number_of_interfaces + Router.number_of_Created_Interfaces + 1 Then
            Return_MPLS_Router_ID = Find_Ospf_Router_ID(Router)
        Else
            Return_MPLS_Router_ID = Router.Interface(int_num).ip_Address
        End If

    End Function

End Class
End Namespace
