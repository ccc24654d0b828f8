' Edits the router being configured (temp_router) in response to commands parsed into curr. It
' removes RIP, IGRP and IS-IS networks, manages IS-IS summaries and per-interface IGMP groups,
' sets PC addresses and manages name servers. Its largest routine builds a redistribution entry
' and then notifies EIGRP or OSPF. The rest are protocol-letter conversions and dotted-address
' sorts. Most lists are one-based arrays paired with a count field: removal shifts later entries
' down one place, then clears or trims the last slot and decrements the count.
Imports Api
Imports EigrpRouting

Namespace nsEngine
Partial Module IP_Functions
    ''' <summary>
    ''' Deletes one RIP network from temp_router.rtr.rip_networks, compacting the one-based array
    ''' and keeping it in address order.
    ''' </summary>
    Public Sub remove_Rip_Network(ByRef network As String)
        Dim del As Boolean = False
        ' The parameter is ByRef, so the caller's variable also ends up holding the classful form
        ' used for matching.
        network = get_classful_network(network)

        ' Once a match sets del, every later slot takes its successor's value, stopping before the
        ' last index. Example: with [A,B,C] and count 3, removing B copies C into slot 2, exits at
        ' ii = 3, then clears slot 3 to give [A,C]. If the match is the last entry, slot count + 1
        ' is copied into it before the clear.
        For ii As Integer = 1 To temp_router.rtr.rip_number_of_networks
            If del = True And ii = temp_router.rtr.rip_number_of_networks Then
                Exit For
            End If
            If temp_router.rtr.rip_networks(ii) = network Then del = True

            If del Then temp_router.rtr.rip_networks(ii) = temp_router.rtr.rip_networks(ii + 1)
        Next

        If del Then
            ' The last occupied slot now duplicates its predecessor or is stale, so it is blanked
            ' before the count shrinks. No match leaves the array and count unchanged.
            temp_router.rtr.rip_networks(temp_router.rtr.rip_number_of_networks) = ""
            temp_router.rtr.rip_number_of_networks = temp_router.rtr.rip_number_of_networks - 1
        End If

        ' Re-sorts the remaining entries one-based by numeric octets, using Sort_Protocol_Networks
        ' below.
        Sort_Protocol_Networks(temp_router.rtr.rip_networks, temp_router.rtr.rip_number_of_networks)
    End Sub

    ''' <summary>
    ''' Uses the same shift-down removal as remove_Rip_Network, keyed on the classful form and
    ''' counted by igrp_number_of_routes. Unlike the RIP version, it does not re-sort afterwards.
    ''' </summary>
    Public Sub remove_igrp_network(ByRef network As String)
        Dim del As Boolean = False

        network = get_classful_network(network)


        For jj As Integer = 1 To temp_router.rtr.igrp_number_of_routes
            If del = True And jj = temp_router.rtr.igrp_number_of_routes Then
                Exit For
            End If
            If temp_router.rtr.igrp_networks(jj) = network Then del = True
            If del = True Then
                temp_router.rtr.igrp_networks(jj) = temp_router.rtr.igrp_networks(jj + 1)
            End If
        Next
        If del = True Then
            temp_router.rtr.igrp_networks(temp_router.rtr.igrp_number_of_routes) = ""
            temp_router.rtr.igrp_number_of_routes = temp_router.rtr.igrp_number_of_routes - 1
        End If
    End Sub

    ''' <summary>
    ''' Stores an IPv6 address on both the PC record and the interface returned by
    ''' Return_IPv6_Interface_Number. Nothing changes unless that number is positive and the address
    ''' passes Is_Valid_IPV6_Address.
    ''' </summary>
    Sub Set_PC_IPV6_Address(ByRef pRouter As router_type, ByRef ipaddress As String, ByRef submask As String)
        Dim ifNum As Integer
        ifNum = show_ipv6_module.Return_IPv6_Interface_Number(pRouter, 1)
        If ifNum > 0 AndAlso Is_Valid_IPV6_Address(ipaddress) Then
            pRouter.PC.ipv6_address = ipaddress
            pRouter.PC.ipv6_subnet_mask = submask

            pRouter.[Interface](ifNum).ip_Address = ipaddress
            pRouter.[Interface](ifNum).subnet_mask = submask

        End If
    End Sub

    ''' <summary>
    ''' Configures a PC-style device: the IPv4 address goes on the PC record and on interface 1. A
    ''' non-empty gateway is then turned into a default route command.
    ''' </summary>
    Public Sub Set_PC_IP_Address(ByRef pRouter As router_type, ByRef ipaddress As String, ByRef submask As String, ByRef default_gateway As String)
        pRouter.PC.ip_Address = ipaddress
        pRouter.PC.subnet_mask = submask
        pRouter.PC.default_gateway = default_gateway
        pRouter.[Interface](1).ip_Address = ipaddress
        pRouter.[Interface](1).subnet_mask = submask
        ' Interface 1 is made current before ip_address_set_interface applies the address and mask
        ' to it.
        pRouter.SetCurrentInterfaceNumber(1)
        ip_address_set_interface(pRouter, 1, ipaddress, submask)
        If default_gateway <> "" Then
            curr.cmds(3) = "0.0.0.0"
            curr.cmds(4) = "0.0.0.0"

            curr.cmds_with_case(5) = default_gateway
            curr.cmds(5) = default_gateway
            curr.cmds(6) = ""

            pRouter.Function = "IPROUTE"
        End If
    End Sub

    ''' <summary>
    ''' Removes the IS-IS network named by curr.cmds(2), together with its area. Only the first
    ''' matching entry is removed; if nothing matches, nothing changes.
    ''' </summary>
    Public Sub remove_isis_network()
        Dim ii, kk As Integer
        Dim del As Boolean = False
        Dim nn As Int16
        For ii = 1 To temp_router.rtr.isis_networks_num_of
            If temp_router.rtr.isis_networks(ii) = curr.cmds(2) Then del = True : nn = ii : Exit For
        Next
        If del = True Then

            ' isis_networks and isis_area are parallel arrays, so both shift together to keep each
            ' network aligned with its area.
            For kk = nn To temp_router.rtr.isis_networks_num_of - 1
                temp_router.rtr.isis_networks(kk) = temp_router.rtr.isis_networks(kk + 1)
                temp_router.rtr.isis_area(kk) = temp_router.rtr.isis_area(kk + 1)

            Next
            temp_router.rtr.isis_networks(temp_router.rtr.isis_networks_num_of) = ""
            temp_router.rtr.isis_area(temp_router.rtr.isis_networks_num_of) = ""

            temp_router.rtr.isis_networks_num_of = temp_router.rtr.isis_networks_num_of - 1
        End If
    End Sub

    ''' <summary>
    ''' Adds an IS-IS summary. The address is first reduced to its subnet (ByRef, so the caller's ip
    ''' changes too). The array grows by one slot at the end, indexed from 1.
    ''' </summary>
    Public Sub addIsisSummaryAddress(ByRef ip As String, ByRef Mask As String, ByRef Level As String)

        ip = Return_IP_Subnet(ip, Mask)
        Dim ii As Integer
        For ii = 1 To temp_router.rtr.isis_summary_num_of
            ' An existing entry with the same subnet and mask ends the call without touching
            ' anything, so its level is not updated.
            If temp_router.rtr.isis_Summary(ii).ip = ip AndAlso temp_router.rtr.isis_Summary(ii).Mask = Mask Then Exit Sub
        Next

        temp_router.rtr.isis_summary_num_of += 1
        ' ReDim Preserve keeps existing entries; index 0 stays unused because entries run from 1
        ' to isis_summary_num_of.
        ReDim Preserve temp_router.rtr.isis_Summary(temp_router.rtr.isis_summary_num_of)
        temp_router.rtr.isis_Summary(temp_router.rtr.isis_summary_num_of).ip = ip
        temp_router.rtr.isis_Summary(temp_router.rtr.isis_summary_num_of).Mask = Mask
        temp_router.rtr.isis_Summary(temp_router.rtr.isis_summary_num_of).Isis_level = Level
        temp_router.rtr.isis_Summary(temp_router.rtr.isis_summary_num_of).Protocol = "i su"

        ' Child routes are gathered into the new summary before Set_Summary_Route_Properties
        ' derives its properties from them, so these two calls must stay in this order.
        Collect_Child_Routes(temp_router.rtr.isis_Summary(temp_router.rtr.isis_summary_num_of), temp_router)
        Set_Summary_Route_Properties(temp_router.rtr.isis_Summary(temp_router.rtr.isis_summary_num_of), temp_router, 0)
    End Sub

    ''' <summary>
    ''' Finds a summary by normalized subnet and mask, shifts later entries down, and trims the
    ''' array by one. Only the first match is removed.
    ''' </summary>
    Public Sub removeIsisSummaryAddress(ByRef ip As String, ByRef Mask As String, ByRef Level As String)
        ip = Return_IP_Subnet(ip, Mask)
        For ii As Int16 = 1 To temp_router.rtr.isis_summary_num_of
            If temp_router.rtr.isis_Summary(ii).ip = ip AndAlso temp_router.rtr.isis_Summary(ii).Mask = Mask Then
                For jj As Int16 = ii To temp_router.rtr.isis_summary_num_of - 1
                    temp_router.rtr.isis_Summary(jj) = temp_router.rtr.isis_Summary(jj + 1)

                Next
                temp_router.rtr.isis_summary_num_of -= 1
                ReDim Preserve temp_router.rtr.isis_Summary(temp_router.rtr.isis_summary_num_of)
                Exit For
            End If
        Next
    End Sub



    ''' <summary>
    ''' This procedure when called will set the right properties for the ASBR either setting it up for the first time or editing it's properties
    ''' </summary>
    Public Sub Setup_or_Remove_Redistribution()
        ' The router mode picks the target protocol, and one of six REDISTRIBUTION slots is chosen
        ' for it. Up to ten tokens of curr.foundcmds are then applied to that slot. Two flags
        ' record what changed: change means a source is newly enabled, and change_name means an
        ' option of an existing entry changed. They decide how EIGRP or OSPF is told at the end.
        Dim protocol As String
        Dim ii, kk As Integer
        Dim zz As Int16
        Dim nn As Int16 = Nothing
        Dim found, change As Boolean
        Dim sourceLetter As String
        Dim temp_as_num As Integer
        Dim protocol1 As String
        Dim jj As Integer
        Dim change_name As Boolean
        Dim LogData As New RedistributionData
        change = False
        change_name = False

        ' nn becomes the seed metric for redistributed sources: 16 for RIP, 20 for OSPF, 1 for
        ' BGP, and 0 for other modes. A mode outside this list leaves protocol as Nothing.
        If temp_router.mode = RipMode Then
            protocol = "R"
            nn = 16
        ElseIf temp_router.mode = IgrpMode Then
            protocol = "I"
        ElseIf temp_router.mode = EigrpMode Or temp_router.mode = EigrpAddressFamilyTopologyMode Then
            protocol = "D"
        ElseIf temp_router.mode = OspfMode Then
            protocol = "O"
            nn = 20
        ElseIf temp_router.mode = BgpMode Then
            protocol = "B"
            nn = 1
        ElseIf temp_router.mode = IsisMode Then
            protocol = "i"
        End If


        'find the element for the specified element from which we are being redistributed from (in an array of 6)
        zz = 0
        ' Scans slots 1 to 6 for one already owned by this protocol, remembering the first empty
        ' slot on the way. When a match exits the loop, ii still points at it.
        ii = 1
        Do
            If temp_router.rtr.REDISTRIBUTION(ii).Protocol = protocol Then found = True : Exit Do
            If found = False And zz = 0 And temp_router.rtr.REDISTRIBUTION(ii).Protocol = "" Then
                zz = ii
            End If
            ii += 1
            If ii > 6 Then Exit Do
        Loop

        If found = True Then
            zz = ii
        End If

        ' If no slot matches and none is empty, zz stays 0 and slot 0 is used.
        With temp_router.rtr.REDISTRIBUTION(zz)
            .Protocol = protocol

            If protocol = "O" Then
                ' The warning is only printed for a positive command whose current OSPF process
                ' reports that redistribution is not allowed. The entry is still built.
                If curr.a_NO_command = False And temp_router.rtr.OspfV2.GetProcessByID(temp_router.rtr.OspfCurrentProcess).IsRedistributionAllowed() = False Then
                    temp_router.show_output = vbNewLine + "Warning: Router is currently an ASBR while having only one area which is a stub area" + vbNewLine
                    temp_router.show_output_exist = True
                End If

                ' The metric type is reset to 2 on every call and only changed again if a
                ' metric-type token follows, so a command without one sets type 2.
                .OspfMetricType = 2
                .Process_ASNum = temp_router.rtr.OspfCurrentProcess
                LogData.SourceProtocol = "OSPF"
                LogData.SourceAS = temp_router.rtr.OspfCurrentProcess
            End If


            ' Tokens 1 to 10 of curr.foundcmds are examined in turn. The arguments of a keyword
            ' are read from curr.cmds at ii + 1 onward.
            ii = 1
            Do While True

                Select Case curr.foundcmds(ii)

                    Case "static"
                        If curr.a_NO_command = True Then
                            .redistribute_static = False
                        Else
                            .redistribute_static = True
                        End If
                        LogData.DestinationProtocol = "STATIC"
                        LogData.DestinationAS = -1

                    Case "connected"
                        If curr.a_NO_command = True Then
                            ' A bare "no ... connected" on OSPF with connected redistribution
                            ' currently on counts as an option change, so the apply path below
                            ' runs instead of the reset path.
                            If protocol = "O" And .Redistribute_connected = True And String.IsNullOrEmpty(curr.foundcmds(ii + 1)) Then
                                change_name = True
                            End If

                            .Redistribute_connected = False


                        Else
                            ' Turning connected redistribution on for OSPF counts as a new source,
                            ' which triggers ApplyRedistribution after the loop.
                            If protocol = "O" And .Redistribute_connected = False Then
                                change = True
                            End If

                            .Redistribute_connected = True


                        End If
                        LogData.DestinationProtocol = "CONNECTED"

                        LogData.DestinationAS = -1
                    Case "subnets"
                        If curr.a_NO_command = True Then
                            If found = True And protocol = "O" Then
                                change_name = True
                            End If

                            .redistribute_subnets = False
                        Else
                            ' found starts out meaning the slot already existed. The
                            ' distribute-list and source-protocol branches overwrite it, so after
                            ' such a token earlier in the line it carries their result instead.
                            If found = True And .redistribute_subnets = False Then
                                change_name = True
                            End If

                            .redistribute_subnets = True
                        End If
                        LogData.IsSubnets = .redistribute_subnets

                    Case "default-information"

                        If curr.foundcmds(ii + 1) = "originate" Then
                            If curr.a_NO_command = True Then
                                .redistribute_default = False
                            Else
                                .redistribute_default = True
                            End If
                        End If
                    Case "route-map"

                        ' The name is only stored or cleared when an argument follows. The
                        ' case-preserving copy from cmds_with_case is what gets saved and
                        ' compared.
                        If curr.cmds(ii + 1) <> "" Then
                            If curr.a_NO_command = True Then
                                If String.IsNullOrEmpty(.Route_Map) = False Then
                                    change_name = True
                                End If
                                .Route_Map = String.Empty
                            Else
                                If .Route_Map <> curr.cmds_with_case(ii + 1) Then
                                    change_name = True
                                End If
                                .Route_Map = curr.cmds_with_case(ii + 1)
                            End If

                        End If
                        LogData.RouteMap = curr.cmds_with_case(ii + 1)

                    Case "distribute-list"

                            found = False
                            ' Looks for one of five distribute-list slots with the same interface
                            ' and direction. Failing that, it takes the first slot with an empty
                            ' direction. If both searches fail, kk ends at 6.
                            Dim distributinterface As Int16 = newswitch.Return_Interface_number(curr.cmds(ii + 2), curr.cmds(ii + 3))
                            kk = 1
                            Do Until .distribute_lists(kk).distribute_list_interface = distributinterface And .distribute_lists(kk).distribute_list_direction = curr.cmds(ii + 2)
                                kk = kk + 1
                                If kk > 5 Then Exit Do
                            Loop
                            If kk <= 5 Then found = True
                            If found = False Then

                                found = False
                                kk = 1
                                Do
                                    If .distribute_lists(kk).distribute_list_direction = "" Then found = True : Exit Do
                                    kk = kk + 1
                                    If kk > 5 Then Exit Do
                                Loop
                            End If


                            ' A no command clears the chosen slot; otherwise it stores the ACL,
                            ' the direction and the resolved interface number.
                            If curr.a_NO_command Then
                                .distribute_lists(kk).distribute_list_acl = ""
                                .distribute_lists(kk).distribute_list_direction = ""
                                .distribute_lists(kk).distribute_list_interface = 0
                            Else
                                .distribute_lists(kk).distribute_list_acl = curr.cmds(ii + 1)
                                .distribute_lists(kk).distribute_list_direction = curr.cmds(ii + 2)
                                .distribute_lists(kk).distribute_list_interface = distributinterface

                            End If

                    Case "default-metric"

                        ' IGRP and EIGRP take a five-part metric, stored as one space-joined
                        ' string, with Metric_Value fixed at 870. Other protocols take a single
                        ' number, which is also parsed into Metric_Value.
                        If protocol = "I" Or protocol = "D" Then
                            .Metric_Value = 870
                            .Default_Metric = curr.cmds(ii + 1) + " " + curr.cmds(ii + 2) + " " + curr.cmds(ii + 3) + " " + curr.cmds(ii + 4) + " " + curr.cmds(ii + 5)
                        Else
                            .Default_Metric = curr.cmds(ii + 1)
                            .Metric_Value = CInt(curr.cmds(ii + 1))
                        End If

                    Case "metric"

                        ' Follows the same five-part versus single-value split as default-metric.
                        ' A differing value on an existing entry also sets change_name.
                        If protocol = "I" Or protocol = "D" Then
                            .Metric_Value = 870
                            If found = True And .metric <> curr.cmds(ii + 1) + " " + curr.cmds(ii + 2) + " " + curr.cmds(ii + 3) + " " + curr.cmds(ii + 4) + " " + curr.cmds(ii + 5) Then change_name = True
                            .metric = curr.cmds(ii + 1) + " " + curr.cmds(ii + 2) + " " + curr.cmds(ii + 3) + " " + curr.cmds(ii + 4) + " " + curr.cmds(ii + 5)
                        Else
                            If found = True And .metric <> curr.cmds(ii + 1) Then
                                change_name = True
                            End If

                            .metric = curr.cmds(ii + 1)
                            .Metric_Value = CInt(curr.cmds(ii + 1))

                        End If
                        LogData.Metric = .Metric_Value
                    Case "metric-type"

                        ' Applies to OSPF only. A no command restores type 2, and any other value
                        ' is taken from the next token with CShort.
                        If protocol = "O" Then
                            If curr.a_NO_command = True Then
                                .OspfMetricType = 2
                            Else
                                .OspfMetricType = CShort(curr.cmds(ii + 1))
                            End If
                            LogData.MetricType = .OspfMetricType
                        End If

                    Case "distance"
                        If curr.a_NO_command = True Then
                            .Distance = ""
                            .Distance_wcard = ""
                            .Distance_wmask = ""
                            .Distance_acl = ""
                        Else
                            .Distance = curr.cmds(ii + 1)
                            .Distance_wcard = curr.cmds(ii + 2)
                            .Distance_wmask = curr.cmds(ii + 3)
                            .Distance_acl = curr.cmds(ii + 4)
                        End If

                    Case Else
                        ' Any other token is tried as a source protocol name.
                        ' Return_Protocol_Letter takes it ByRef, so this token is uppercased in
                        ' place, which lets the "RIP", "OSPF" and similar comparisons below match.
                        ' Only a one-character result is treated as a protocol; a number such as
                        ' "100" comes back unchanged and is ignored.
                        protocol1 = Return_Protocol_Letter(curr.foundcmds(ii))
                        If Len(protocol1) = 1 Then

                            .Metric_Value = nn
                            found = False
                            jj = 1
                            ' Looks for this source among the seven ForWhatProtocol slots. If it
                            ' is absent, jj moves to the first empty slot instead, reaching 8 when
                            ' all seven are taken.
                            Do
                                If .ForWhatProtocol(jj) = protocol1 Then found = True : Exit Do
                                jj = jj + 1
                                If jj > 7 Then Exit Do
                            Loop
                            If jj = 8 Then jj = jj - 1


                            If found = False Then

                                jj = 1
                                Do While .ForWhatProtocol(jj) <> ""
                                    jj = jj + 1
                                    If jj > 7 Then Exit Do
                                Loop
                            End If

                            ' A no command reads the source letter and its process or AS number,
                            ' then withdraws that source before freeing its slot.
                            If curr.a_NO_command = True Then
                                If curr.foundcmds(ii) = "RIP" Then
                                    sourceLetter = "R"

                                ElseIf curr.foundcmds(ii) = "IGRP" Then
                                    sourceLetter = "I"
                                    temp_as_num = CInt(curr.cmds(ii + 1))

                                ElseIf curr.foundcmds(ii) = "EIGRP" Then
                                    sourceLetter = "D"
                                    temp_as_num = CInt(curr.cmds(ii + 1))

                                ElseIf curr.foundcmds(ii) = "OSPF" Then
                                    sourceLetter = "O"
                                    temp_as_num = CInt(curr.cmds(ii + 1))
                                ElseIf curr.foundcmds(ii) = "ISIS" Then
                                    sourceLetter = "i"
                                    If IsNumeric(curr.cmds(ii + 1)) Then
                                        temp_as_num = CInt(curr.cmds(ii + 1))
                                    End If
                                ElseIf curr.foundcmds(ii) = "BGP" Then
                                    sourceLetter = "B"
                                    temp_as_num = CInt(curr.cmds(ii + 1))
                                End If

                                ' For EIGRP, every routing-table entry learned from the withdrawn
                                ' source is reported lost. When that source is OSPF, connected
                                ' routes on interfaces of the same OSPF process ID are also
                                ' reported lost, since those are redistributed as well.
                                If protocol = "D" Then
                                    Dim found2 As Boolean = False
                                    For routeIndex As Integer = 1 To temp_router.ip_routes_number_of
                                        If Return_Protocol_Letter((temp_router.ip_routes(routeIndex).Protocol)) = sourceLetter Then
                                            found2 = True
                                            EigrpFunctions.OnExternalRouteLost(temp_router, 0, temp_router.ip_routes(routeIndex), False)
                                        ElseIf Return_Protocol_Letter((temp_router.ip_routes(routeIndex).Protocol)) = "C" Then
                                            If sourceLetter = "O" Then
                                                If temp_router.[Interface](temp_router.ip_routes(routeIndex).outgoing_interface_number).OspfInterface IsNot Nothing Then
                                                    If temp_router.[Interface](temp_router.ip_routes(routeIndex).outgoing_interface_number).OspfInterface.ProcessID = temp_as_num Then
                                                        EigrpFunctions.OnExternalRouteLost(temp_router, 0, temp_router.ip_routes(routeIndex), False)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' Only a lost non-connected route sets found2. A QUERY
                                    ' broadcast goes out before the UPDATE.
                                    If found2 Then
                                        EigrpFunctions.BroadcastEigrpPacket3(temp_router, "QUERY", True)

                                        EigrpFunctions.BroadcastEigrpPacket3(temp_router, "UPDATE", True)
                                    End If

                                End If

                                LogData.DestinationProtocol = curr.foundcmds(ii)
                                ' An empty argument is logged as AS -1; otherwise the token string
                                ' itself is used.
                                LogData.DestinationAS = IIf(String.IsNullOrEmpty(curr.cmds(ii + 1)), -1, curr.cmds(ii + 1))

                                .ForWhatProtocol(jj) = ""
                                .ForWhatProtocolAsNum(jj) = 0

                                ' After clearing this source, scans for any remaining one. If all
                                ' seven slots are empty, Protocol is blanked so the REDISTRIBUTION
                                ' slot counts as free in the next search.
                                jj = 1
                                Do While .ForWhatProtocol(jj) = ""
                                    jj = jj + 1
                                    If jj > 7 Then Exit Do
                                Loop
                                If jj > 7 Then .Protocol = ""
                            ElseIf curr.foundcmds(ii) = "RIP" Then
                                .ForWhatProtocol(jj) = "R"
                                LogData.DestinationProtocol = "RIP"
                                LogData.DestinationAS = -1

                            ElseIf curr.foundcmds(ii) = "IGRP" Then
                                .ForWhatProtocol(jj) = "I"

                                .ForWhatProtocolAsNum(jj) = CInt(curr.cmds(ii + 1))
                                LogData.DestinationProtocol = "IGRP"
                                LogData.DestinationAS = CInt(curr.cmds(ii + 1))

                            ElseIf curr.foundcmds(ii) = "EIGRP" Then
                                .ForWhatProtocol(jj) = "D"
                                .ForWhatProtocolAsNum(jj) = CInt(curr.cmds(ii + 1))
                                LogData.DestinationProtocol = "EIGRP"
                                LogData.DestinationAS = CInt(curr.cmds(ii + 1))

                            ElseIf curr.foundcmds(ii) = "OSPF" Then
                                .ForWhatProtocol(jj) = "O"
                                .ForWhatProtocolAsNum(jj) = CInt(curr.cmds(ii + 1))
                                LogData.DestinationProtocol = "OSPF"
                                LogData.DestinationAS = CInt(curr.cmds(ii + 1))

                            ElseIf curr.foundcmds(ii) = "ISIS" Then
                                .ForWhatProtocol(jj) = "i"
                                If IsNumeric(curr.cmds(ii + 1)) Then
                                    .ForWhatProtocolAsNum(jj) = CInt(curr.cmds(ii + 1))
                                End If
                                LogData.DestinationProtocol = "ISIS"
                                LogData.DestinationAS = -1

                            ElseIf curr.foundcmds(ii) = "BGP" Then
                                .ForWhatProtocol(jj) = "B"
                                .ForWhatProtocolAsNum(jj) = CInt(curr.cmds(ii + 1))
                                LogData.DestinationProtocol = "BGP"
                                LogData.DestinationAS = CInt(curr.cmds(ii + 1))
                            End If
                            ' For EIGRP and OSPF, a source that was not listed before and is being
                            ' added counts as a new source.
                            If protocol = "D" Or protocol = "O" Then
                                If found = False And curr.a_NO_command = False Then change = True
                            End If
                        End If
                End Select

                ii = ii + 1
                If ii > 10 Then Exit Do
            Loop

            ' jj still holds the slot of the last source token processed, so only that source's
            ' routes are announced. Matching connected routes on the same OSPF process are
            ' included, as in the withdrawal path.
            If change = True And protocol = "D" Then
                Dim found2 As Boolean = False
                For routeIndex As Integer = 1 To temp_router.ip_routes_number_of
                    If Return_Protocol_Letter((temp_router.ip_routes(routeIndex).Protocol)) = .ForWhatProtocol(jj) Then
                        found2 = True
                        EigrpFunctions.OnExternalRouteAdded(temp_router, 0, temp_router.ip_routes(routeIndex), False)

                    ElseIf Return_Protocol_Letter((temp_router.ip_routes(routeIndex).Protocol)) = "C" Then
                        If .ForWhatProtocol(jj) = "O" Then
                            If temp_router.[Interface](temp_router.ip_routes(routeIndex).outgoing_interface_number).OspfInterface IsNot Nothing Then
                                If temp_router.[Interface](temp_router.ip_routes(routeIndex).outgoing_interface_number).OspfInterface.ProcessID = .ForWhatProtocolAsNum(jj) Then
                                    EigrpFunctions.OnExternalRouteAdded(temp_router, 0, temp_router.ip_routes(routeIndex), False)
                                End If
                            End If
                        End If
                    End If
                Next
                If found2 = True Then
                    EigrpFunctions.BroadcastEigrpPacket3(temp_router, "UPDATE", True)
                End If

            ElseIf change = True And protocol = "O" Then
                ' A new source and a changed option on OSPF both re-apply the whole entry to the
                ' current process and log it as an addition.
                OspfCommandHandler.ApplyRedistribution(temp_router, temp_router.rtr.REDISTRIBUTION(zz), temp_router.ip_routes, temp_router.rtr.OspfCurrentProcess)
                OspfCommandHandler.UpdateRedistribution(temp_router, temp_router.rtr.OspfCurrentProcess, LogData, False)
            ElseIf change_name = True And protocol = "O" Then

                OspfCommandHandler.ApplyRedistribution(temp_router, temp_router.rtr.REDISTRIBUTION(zz), temp_router.ip_routes, temp_router.rtr.OspfCurrentProcess)
                OspfCommandHandler.UpdateRedistribution(temp_router, temp_router.rtr.OspfCurrentProcess, LogData, False)

            ElseIf protocol = "O" And curr.a_NO_command = True Then
                OspfCommandHandler.ResetRedistributedRoutesByProtocol(temp_router, temp_router.rtr.OspfCurrentProcess, Return_Protocol_Letter(LogData.DestinationProtocol), LogData.DestinationAS)
                OspfCommandHandler.UpdateRedistribution(temp_router, temp_router.rtr.OspfCurrentProcess, LogData, True)
            End If
        End With
    End Sub

    Public Function Return_Protocol_Letter(ByRef Protocol As String) As String
        ' The argument is ByRef, so a multi-letter name passed in, such as an element of
        ' curr.foundcmds, comes back uppercased. Single letters are
        ' left alone so that "i" for IS-IS is not turned into "I" for IGRP.
        If Len(Protocol) > 1 Then Protocol = UCase(Protocol)
        ' Order matters because the names overlap: EIGRP is replaced before IGRP, since doing IGRP
        ' first would turn "EIGRP" into "EI". Route codes such as "O E2", "D EX" and "I L2" become
        ' O, D and i. Strings that match nothing come back unchanged.
        Dim temp As String = Protocol
        temp = Replace(temp, "RIP", "R")
        temp = Replace(temp, "EIGRP", "D")
        temp = Replace(temp, "OSPF", "O")
        temp = Replace(temp, "ISIS", "i")
        temp = Replace(temp, "IGRP", "I")
        temp = Replace(temp, "BGP", "B")
        temp = Replace(temp, "O E2", "O")
        temp = Replace(temp, "D EX", "D")
        temp = Replace(temp, "I L2", "i")
        Return temp
    End Function


    ''' <summary>
    ''' Reverses Return_Protocol_Letter for the six single letters; any other input comes back
    ''' unchanged. With no As clause, the return type is Object.
    ''' </summary>
    Public Function Return_Protocol_Name(ByRef Single_Letter As String)
        Dim Temp As String = Single_Letter
        Select Case Temp
            Case "R"
                Temp = Replace(Temp, "R", "RIP")
            Case "D"
                Temp = Replace(Temp, "D", "EIGRP")
            Case "O"
                Temp = Replace(Temp, "O", "OSPF")
            Case "i"
                Temp = Replace(Temp, "i", "ISIS")
            Case "I"
                Temp = Replace(Temp, "I", "IGRP")
            Case "B"
                Temp = Replace(Temp, "B", "BGP")

        End Select
        Return Temp
    End Function


    ''' <summary>
    ''' Returns the indexes of the input in ascending numeric address order, leaving the input array
    ''' untouched. A clone is sorted zero-based, then each sorted address is located in the
    ''' original. An empty array gives an empty list.
    ''' </summary>
    Public Function GetSortedAddresses(pUnsortedAddresses As String()) As List(Of Integer)
        Dim _sortedIndexes As New List(Of Integer)()
        Dim _clonedAddresses(pUnsortedAddresses.Length - 1) As String
        Array.Copy(pUnsortedAddresses, _clonedAddresses, pUnsortedAddresses.Length)
        Sort_Protocol_Networks(_clonedAddresses, pUnsortedAddresses.Length, True)
        For Each address As String In _clonedAddresses
            ' IndexOf returns the first match, so duplicate addresses both map to the index of
            ' their first occurrence.
            _sortedIndexes.Add(Array.IndexOf(pUnsortedAddresses, address))
        Next
        Return _sortedIndexes
    End Function


    ''' <summary>
    ''' Converts each address to text with ToString_Renamed and delegates to the string overload, so
    ''' the result indexes the same positions.
    ''' </summary>
    Public Function GetSortedAddresses(pUnsortedAddresses As IIPAddress()) As List(Of Integer)
        Dim _pUnsortedAddressString As New List(Of String)
        For Each _ipAddresses As IIPAddress In pUnsortedAddresses
            _pUnsortedAddressString.Add(_ipAddresses.ToString_Renamed())
        Next
        Return GetSortedAddresses(_pUnsortedAddressString.ToArray())
    End Function


    ''' <summary>
    ''' Exchange-sorts routing entries in ascending order of their dotted route, comparing the four
    ''' parts as numbers. Each route must split into four numeric parts, or CInt fails.
    ''' </summary>
    Public Sub sort_routes(ByRef routes() As routing_table_mail_type, ByRef number As Int16, Optional ByVal pIsZeroBase As Boolean = False)
        Dim Isa() As String
        Dim Isb() As String
        Dim bbase As Integer

        If pIsZeroBase = True Then
            bbase = 1
        End If


        ' bbase shifts the range, so one-based arrays sort slots 1 to number and zero-based arrays
        ' sort slots 0 to number - 1.
        For ii As Integer = 1 - bbase To number - bbase

            For jj As Integer = ii + 1 To number - bbase
                Isa = Split(routes(ii).route, ".")
                Isb = Split(routes(jj).route, ".")

                If CInt(Isa(0)) > CInt(Isb(0)) OrElse (CInt(Isa(0)) = CInt(Isb(0)) And CInt(Isa(1)) > CInt(Isb(1))) OrElse (CInt(Isa(0)) = CInt(Isb(0)) And CInt(Isa(1)) = CInt(Isb(1)) And CInt(Isa(2)) > CInt(Isb(2))) OrElse (CInt(Isa(0)) = CInt(Isb(0)) And CInt(Isa(1)) = CInt(Isb(1)) And CInt(Isa(2)) = CInt(Isb(2)) And CInt(Isa(3)) > CInt(Isb(3))) Then
                    Dim temp As routing_table_mail_type
                    temp = routes(ii)
                    routes(ii) = routes(jj)
                    routes(jj) = temp
                End If
            Next
        Next
    End Sub


#Region "Temporary Changed block"
    ''' <summary>
    ''' Performs the same numeric four-octet exchange sort as sort_routes, applied to plain address
    ''' strings.
    ''' </summary>
    Public Sub Sort_Protocol_Networks(ByRef network() As String, ByRef number As Int16, Optional ByVal pIsZeroBase As Boolean = False)
        Dim Isa() As String
        Dim Isb() As String
        Dim bbase As Integer

        If pIsZeroBase = True Then
            bbase = 1
        End If

        For ii As Integer = 1 - bbase To number - bbase
            For jj As Integer = ii + 1 To number - bbase
                Isa = Split(network(ii), ".")
                Isb = Split(network(jj), ".")
                ' Without parentheses this still groups like sort_routes, because And binds
                ' tighter than OrElse in Visual Basic.
                If CInt(Isa(0)) > CInt(Isb(0)) OrElse CInt(Isa(0)) = CInt(Isb(0)) And CInt(Isa(1)) > CInt(Isb(1)) OrElse CInt(Isa(0)) = CInt(Isb(0)) And CInt(Isa(1)) = CInt(Isb(1)) And CInt(Isa(2)) > CInt(Isb(2)) OrElse CInt(Isa(0)) = CInt(Isb(0)) And CInt(Isa(1)) = CInt(Isb(1)) And CInt(Isa(2)) = CInt(Isb(2)) And CInt(Isa(3)) > CInt(Isb(3)) Then
                    Dim temp As String
                    temp = network(ii)
                    network(ii) = network(jj)
                    network(jj) = temp
                End If
            Next
        Next

    End Sub

#End Region

    ''' <summary>
    ''' Exchange-sorts slots 1 to number by ascending vlan_number; slot 0 is not touched.
    ''' </summary>
    Public Sub Sort_Vlans(ByRef vlanarray() As vlan_type, ByRef number As Int16)
        For ii As Integer = 1 To number
            For jj As Integer = ii + 1 To number
                Dim a, b As Int16
                a = vlanarray(ii).vlan_number
                b = vlanarray(jj).vlan_number
                If a > b Then
                    Dim temp As vlan_type
                    temp = vlanarray(ii)
                    vlanarray(ii) = vlanarray(jj)
                    vlanarray(jj) = temp

                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Removes the first copy of a group from the current interface's one-based IGMP list by
    ''' shifting later entries down.
    ''' </summary>
    Sub Remove_Igmp_Group(ByRef groupAddress As String)
        Dim found As Boolean

        Dim nn As Int16
        For ii = 1 To temp_router.[Interface](temp_router.current_interface_number).igmp_groups_num_of
            If temp_router.[Interface](temp_router.current_interface_number).igmp_groups(ii) = groupAddress Then found = True : nn = ii : Exit For
        Next
        If found = True Then

            For kk = nn To temp_router.[Interface](temp_router.current_interface_number).igmp_groups_num_of - 1
                temp_router.[Interface](temp_router.current_interface_number).igmp_groups(kk) = temp_router.[Interface](temp_router.current_interface_number).igmp_groups(kk + 1)
            Next
            temp_router.[Interface](temp_router.current_interface_number).igmp_groups_num_of -= 1
            ' Shrinks the array to the new count, dropping the duplicated last slot.
            ReDim Preserve temp_router.[Interface](temp_router.current_interface_number).igmp_groups(temp_router.[Interface](temp_router.current_interface_number).igmp_groups_num_of)
        End If

    End Sub

    ''' <summary>
    ''' Appends a group to the current interface unless it is already present, growing the array by
    ''' one slot.
    ''' </summary>
    Sub Add_Igmp_Group(ByRef groupAddress As String)
        Dim found As Boolean
        For ii = 1 To temp_router.[Interface](temp_router.current_interface_number).igmp_groups_num_of
            If temp_router.[Interface](temp_router.current_interface_number).igmp_groups(ii) = groupAddress Then found = True : Exit For
        Next
        If found <> True Then
            temp_router.[Interface](temp_router.current_interface_number).igmp_groups_num_of += 1
            ReDim Preserve temp_router.[Interface](temp_router.current_interface_number).igmp_groups(temp_router.[Interface](temp_router.current_interface_number).igmp_groups_num_of)
            temp_router.[Interface](temp_router.current_interface_number).igmp_groups(temp_router.[Interface](temp_router.current_interface_number).igmp_groups_num_of) = groupAddress
        End If
    End Sub

    ''' <summary>
    ''' Adds a name server unless one with the same text form is already listed. RemoveIPNameServer
    ''' keeps at least one entry in the list, which the index-0 check below relies on.
    ''' </summary>
    Friend Sub AddIPNameServer(ByRef pRouter As router_type, pAddress As IIPAddress)
        For Each _nameserver As IIPAddress In pRouter.ip_domain_server
            If _nameserver.ToString_Renamed() = pAddress.ToString_Renamed() Then
                Exit Sub
            End If
        Next

        If pRouter.ip_domain_server(0).ToString_Renamed() = "255.255.255.255" Then
            pRouter.ip_domain_server.RemoveAt(0)
        End If

        pRouter.ip_domain_server.Add(pAddress)
    End Sub


    ''' <summary>
    ''' Removes the name server whose text form matches and restores the placeholder if the list
    ''' becomes empty.
    ''' </summary>
    Friend Sub RemoveIPNameServer(ByRef pRouter As router_type, pAddress As IIPAddress)
        For Each _nameserver As IIPAddress In pRouter.ip_domain_server
            If _nameserver.ToString_Renamed() = pAddress.ToString_Renamed() Then
                ' The loop exits right after Remove, so the For Each never advances over the
                ' changed list.
                pRouter.ip_domain_server.Remove(_nameserver)
                Exit For
            End If
        Next

        ' Keeps the list non-empty, so that AddIPNameServer can always read entry 0.
        If pRouter.ip_domain_server.Count = 0 Then
            pRouter.ip_domain_server.Add(New IPv4Address("255.255.255.255"))
        End If
    End Sub

End Module
End Namespace
