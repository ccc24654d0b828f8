' Translates parsed OSPF configuration commands into calls on an OspfProtocol object and its
' processes, and keeps per-interface OSPF state in step with address and link changes.
' ExecuteOspfCommand handles router-level commands and ConfigureInterfaceCommand handles
' interface-level ones. Both read keywords from foundcmds and values from cmds at fixed positions,
' and report bad input through Invalid_Input or through router.show_output with show_output_exist.
' Address edits flow through OspfAddressChanged into OspfInterfaceUp and OspfInterfaceDown, and
' AddOspfProcess raises eligible interfaces when the first process is created. The two
' route-reporting helpers collect OspfRedistributedRoute objects and hand them to the OSPFv2
' instance one at a time, passing False only on the last call of each batch.
Imports nsEngine
Imports RouteFilters
Imports Routing
Imports Routing2

Namespace Api
    Module OspfCommandHandler
        ''' <summary>
        ''' Executes an OSPF router configuration command
        ''' </summary>
        ''' <param name="command">Command, which needs to be parsed</param>
        Public Sub ExecuteOspfCommand(ByRef router As router_type, ByRef protocol As OspfProtocol, ByRef command As curr_type)
            ' Filled from router.rtr.OspfCurrentProcess, the process currently being configured;
            ' several branches below read that field again directly instead of using this copy.
            Dim processId As Double
            Dim index As Integer
            Dim interfaceName As String

            ' Only the network branch fills this; no other branch reads it.
            Dim wildcard As String = String.Empty

            processId = router.rtr.OspfCurrentProcess

            ' foundcmds holds the matched keywords and cmds the raw words at the same positions,
            ' so keyword tests use foundcmds while addresses, IDs and numbers are taken from cmds.
            Select Case command.foundcmds(1)
                Case "area"
                    ' For "area <id> stub|nssa|range ...", cmds(2) carries the area ID and
                    ' foundcmds(3) selects the area feature.
                    If command.foundcmds(3) = "stub" Then
                        ' A process that redistributes routes (an ASBR) may not turn an area into
                        ' a stub; the "no" form skips this check so an existing stub setting can
                        ' still be removed.
                        If RouteRedistribution.IsRoutingProtocolRedistributing(router, "OSPF") And command.a_NO_command = False Then
                            router.show_output = vbCrLf & "OSPF: Stub command is invalid when it is ASBR"
                            router.show_output_exist = True
                        ElseIf Len(command.foundcmds(4)) = 0 Then
                            protocol.ConfigureStub(processId, command.cmds(2), Not command.a_NO_command, False)
                        Else
                            protocol.ConfigureStub(processId, command.cmds(2), Not command.a_NO_command, True)
                        End If
                    ElseIf command.foundcmds(3) = "nssa" Then
                        ' Same pattern as stub: a keyword at position 4 switches the final
                        ' ConfigureNssa argument to True.
                        If Len(command.foundcmds(4)) = 0 Then
                            protocol.ConfigureNssa(processId, command.cmds(2), Not command.a_NO_command, False)
                        Else
                            protocol.ConfigureNssa(processId, command.cmds(2), Not command.a_NO_command, True)
                        End If
                    ElseIf command.foundcmds(3) = "range" Then
                        If (IPv4Address.IsValidAddress(command.cmds(4)) And IPv4Mask.IsValidMask(ip_routines.Return_Subnet_Slash(command.cmds(5)))) Then
                            protocol.ConfigureInternalSummary(processId, New OspfSummary(New IPv4Subnet(New IPv4Address(command.cmds(4)), New IPv4Mask(ip_routines.Return_Subnet_Slash(command.cmds(5))))), CDbl(command.cmds(2)), Not command.a_NO_command)
                        Else
                            Invalid_Input()
                        End If
                    End If
                Case "clear"
                    ' "clear ip ospf <id>" clears one process and "clear ip ospf process" passes
                    ' -1 in place of an ID; other words after "ip ospf" are invalid, and a clear
                    ' not followed by "ip ospf" does nothing.
                    If command.foundcmds(2) = "ip" And command.foundcmds(3) = "ospf" Then
                        If IsNumeric(command.cmds(4)) Then
                            protocol.ClearProcess(command.cmds(4))
                        ElseIf command.foundcmds(4) = "process" Then
                            protocol.ClearProcess(-1)
                        Else
                            Invalid_Input()
                        End If
                    End If
                Case "debug"
                    ' The ip and ipv6 forms set the same protocol.Debugging flags; foundcmds(4)
                    ' picks the flag, so "debug ip ospf hello" sets Hello to True and prints the
                    ' matching message.
                    If command.foundcmds(2) = "ip" Or command.foundcmds(2) = "ipv6" Then
                        If command.a_NO_command Then
                            If command.foundcmds(4) = "adj" Then
                                protocol.Debugging.Adjacencies = False
                                router.show_output = vbCrLf & "OSPF adjacency events debugging is off"
                            ElseIf command.foundcmds(4) = "events" Then
                                protocol.Debugging.Events = False
                                router.show_output = vbCrLf & "OSPF events debugging is off"
                            ElseIf command.foundcmds(4) = "hello" Then
                                protocol.Debugging.Hello = False
                                router.show_output = vbCrLf & "OSPF hello events debugging is off"
                            ElseIf command.foundcmds(4) = "database-timers" Then
                                protocol.Debugging.DatabaseTimers = False
                                ' A single DatabaseTimers flag covers both timer and rate-limit
                                ' timer debugging, so two status lines are printed.
                                router.show_output = vbCrLf & "OSPF timer events debugging is off" & vbCrLf & "OSPF rate limit timer events debugging is off"
                            ElseIf command.foundcmds(4) = "flood" Then
                                protocol.Debugging.Flood = False
                                router.show_output = vbCrLf & "OSPF flooding debugging is off"
                            End If
                            router.show_output_exist = True
                        Else
                            If command.foundcmds(4) = "adj" Then
                                protocol.Debugging.Adjacencies = True
                                router.show_output = vbCrLf & "OSPF adjacency events debugging is on"
                            ElseIf command.foundcmds(4) = "events" Then
                                protocol.Debugging.Events = True
                                router.show_output = vbCrLf & "OSPF events debugging is on"
                            ElseIf command.foundcmds(4) = "hello" Then
                                protocol.Debugging.Hello = True
                                router.show_output = vbCrLf & "OSPF hello events debugging is on"
                            ElseIf command.foundcmds(4) = "database-timers" Then
                                protocol.Debugging.DatabaseTimers = True
                                router.show_output = vbCrLf & "OSPF timer events debugging is on" & vbCrLf & "OSPF rate limit timer events debugging is on"
                            ElseIf command.foundcmds(4) = "flood" Then
                                protocol.Debugging.Flood = True
                                router.show_output = vbCrLf & "OSPF flooding debugging is on"
                            End If
                            router.show_output_exist = True
                        End If
                    End If
                Case "network"
                    If ip_routines.Is_Mask_Valid(command.cmds(3)) And Not command.cmds(3) = "0.0.0.0" And Not command.cmds(3) = "255.255.255.255" Then
                        wildcard = InvertMask(command.cmds(3))
                    ElseIf IPv4Wildcard.IsValidWildcard(command.cmds(3)) Then
                        wildcard = command.cmds(3)
                    Else
                        Invalid_Input()
                        ' Leaving the Select here stops the command before any network is added or
                        ' removed with an empty wildcard.
                        Exit Select
                    End If

                    If IPv4Address.IsValidAddress(command.cmds(2)) And IsNumeric(command.cmds(5)) Then
                        If command.a_NO_command Then
                            RemoveOspfNetwork(router, router.rtr.OspfCurrentProcess, command.cmds(5), command.cmds(2), wildcard)
                        Else
                            AddOspfNetwork(router, router.rtr.OspfCurrentProcess, curr.cmds(5), curr.cmds(2), wildcard)
                        End If
                    Else
                        Invalid_Input()
                    End If
                Case "router-id"
                    ' "no router-id" passes Nothing to ConfigureRouterID; a False return means the
                    ' change did not apply at once, and the user is told to reload or clear the
                    ' process, with VersionText naming the protocol in the hint.
                    If curr.a_NO_command Then
                        If Not protocol.GetProcessByID(router.rtr.OspfCurrentProcess).ConfigureRouterID(Nothing) Then
                            router.show_output = vbCrLf & String.Format("Reload or use ""clear {0} ospf process"" command, for this to take effect", protocol.VersionText)
                            router.show_output_exist = True
                        End If
                    Else
                        If IPv4Address.IsValidAddress(command.cmds(2)) Then
                            ' For OSPFv3, once a router ID is accepted, each created IPV6 entry
                            ' that has an address and whose parent interface is line and protocol
                            ' up is raised again with InterfaceProtocolUp. Created entries follow
                            ' the physical ones in router.interface, hence the loop start at
                            ' number_of_interfaces + 1 and the state read through
                            ' Parent_int_number.
                            If protocol.GetProcessByID(router.rtr.OspfCurrentProcess).ConfigureRouterID(New IPv4Address(curr.cmds(2))) Then
                                If protocol.OspfVersion = OspfProtocol.eOspfVersion.Version3 Then
                                    For index = router.number_of_interfaces + 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
                                        If router.interface(index).interface_type = "IPV6" AndAlso (Not IsStringEmpty(router.interface(index).ip_Address) And router.interface(router.interface(index).Parent_int_number).line_state = "up" And router.interface(router.interface(index).Parent_int_number).protocol_state = "up") Then
                                            protocol.InterfaceProtocolUp(router.interface(index).OspfInterface)
                                        End If
                                    Next
                                End If
                            Else
                                router.show_output = vbCrLf & String.Format("Reload or use ""clear {0} ospf process"" command, for this to take effect", protocol.VersionText)
                                router.show_output_exist = True
                            End If
                        Else
                            Invalid_Input()
                        End If
                    End If

                Case "log-adjacency-changes"
                    If command.a_NO_command Then
                        protocol.GetProcessByID(router.rtr.OspfCurrentProcess).LogNeighborChanges = False
                    Else
                        protocol.GetProcessByID(router.rtr.OspfCurrentProcess).LogNeighborChanges = True
                    End If
                Case "default-metric"
                    ' "no default-metric" stores 0; the positive form assigns the cmds(2) string,
                    ' relying on implicit conversion to the property type.
                    If (command.a_NO_command) Then
                        protocol.GetProcessByID(router.rtr.OspfCurrentProcess).DefaultMetric = 0
                    Else
                        protocol.GetProcessByID(router.rtr.OspfCurrentProcess).DefaultMetric = command.cmds(2)
                    End If
                Case "default-information"
                    ' A new DefaultOriginate is built for each command and passed to
                    ' DefaultInformationConfigured, so any field not set here takes
                    ' DefaultOriginate's own default rather than the previous setting.
                    Dim defaultInfo As DefaultOriginate
                    If command.foundcmds(2) = "originate" And command.foundcmds(3) = "always" Then
                        defaultInfo = New DefaultOriginate
                        If command.a_NO_command Then
                            defaultInfo.IsEnabled = True
                        Else
                            defaultInfo.IsEnabled = True
                            defaultInfo.AlwaysAdvertise = True
                        End If
                        protocol.GetProcessByID(router.rtr.OspfCurrentProcess).DefaultInformationConfigured(defaultInfo)
                    ElseIf command.foundcmds(2) = "originate" Then
                        defaultInfo = New DefaultOriginate
                        ' For plain "originate", the "no" form leaves IsEnabled at its default
                        ' value before the object is passed on.
                        If Not command.a_NO_command Then
                            defaultInfo.IsEnabled = True
                        End If
                        protocol.GetProcessByID(router.rtr.OspfCurrentProcess).DefaultInformationConfigured(defaultInfo)
                    End If
                Case "distance"
                    Dim distance As OspfDistance
                    If command.foundcmds(2) = "ospf" Then
                        ' The new OspfDistance starts as a copy of the process's current three
                        ' distances, so any kind not named in the command keeps its present value.
                        distance = New OspfDistance
                        distance.IntraAreaDistance = protocol.GetProcessByID(router.rtr.OspfCurrentProcess).IntraAreaDistance
                        distance.InterAreaDistance = protocol.GetProcessByID(router.rtr.OspfCurrentProcess).InterAreaDistance
                        distance.ExternalDistance = protocol.GetProcessByID(router.rtr.OspfCurrentProcess).ExternalDistance
                        With distance
                            ' With "no", the copied current values are passed back unchanged.
                            If command.a_NO_command = False Then
                                Dim position As Integer
                                ' Keywords sit at positions 3, 5 and 7 with their values one place
                                ' later, and the loop stops at the first unrecognised or empty
                                ' keyword. Example: "distance ospf intra-area 100 external 150"
                                ' sets intra-area to 100 from cmds(4) and external to 150 from
                                ' cmds(6), then the empty foundcmds(7) ends the loop and
                                ' inter-area stays as it was.
                                For position = 3 To 7 Step 2
                                    Select Case command.foundcmds(position)
                                        Case "intra-area"
                                            .IntraAreaDistance = command.cmds(position + 1)
                                        Case "inter-area"
                                            .InterAreaDistance = command.cmds(position + 1)
                                        Case "external"
                                            .ExternalDistance = command.cmds(position + 1)
                                        Case Else
                                            Exit For
                                    End Select
                                Next position
                            End If
                            protocol.GetProcessByID(router.rtr.OspfCurrentProcess).DistanceConfigured(distance)
                        End With
                    Else
                        ' "distance <n>" with n from 1 to 255 sets all three distances to n; its
                        ' "no" form passes a new OspfDistance holding that type's default values.
                        If Common.IsNumericRange(command.cmds(2), 1, 255) Then
                            If command.a_NO_command Then
                                protocol.GetProcessByID(router.rtr.OspfCurrentProcess).DistanceConfigured(New OspfDistance)
                            Else
                                protocol.GetProcessByID(router.rtr.OspfCurrentProcess).DistanceConfigured(New OspfDistance With {.IntraAreaDistance = command.cmds(2), .InterAreaDistance = command.cmds(2), .ExternalDistance = command.cmds(2)})
                            End If
                        Else
                            Invalid_Input()
                        End If
                    End If
                ' distribute-list and neighbor are accepted here without any effect.
                Case "distribute-list"
                Case "neighbor"
                Case "passive-interface"
                    ' The previous default is read before the change so the per-interface loop
                    ' runs only when the default actually changes; it then sets IsPassive on every
                    ' entry, physical or created, that has an OspfInterface object.
                    If (curr.foundcmds(2) = "default") Then
                        Dim previousDefault As PassiveDefault
                        previousDefault = protocol.GetProcessByID(router.rtr.OspfCurrentProcess).PassiveInterfaceDefault
                        If (curr.a_NO_command) Then
                            protocol.GetProcessByID(router.rtr.OspfCurrentProcess).UnsetPassiveInterfaceDefault()
                        Else
                            protocol.GetProcessByID(router.rtr.OspfCurrentProcess).SetPassiveInterfaceDefault(PassiveDefault.PassiveActual)
                        End If

                        If (previousDefault <> protocol.GetProcessByID(router.rtr.OspfCurrentProcess).PassiveInterfaceDefault) Then
                            For index = 1 To router.number_of_interfaces + router.number_of_Created_Interfaces
                                If (router.interface(index).OspfInterface IsNot Nothing) Then
                                    router.interface(index).OspfInterface.IsPassive = Not curr.a_NO_command
                                End If
                            Next
                        End If
                    Else
                        ' Return_Routers_Interface_number resolves the interface from its name in
                        ' cmds(2) and number in cmds(3); a result of 0 or less leaves the command
                        ' silently ignored. The flag is set on the interface object and the pretty
                        ' name is added to or removed from the process list, wrapped in a
                        ' one-element list.
                        index = Return_Routers_Interface_number(curr.cmds(2), curr.cmds(3))
                        If index > 0 Then
                            router.interface(index).OspfInterface.IsPassive = Not curr.a_NO_command
                            interfaceName = router.interface(index).interface_name_pretty
                            If (curr.a_NO_command) Then
                                protocol.GetProcessByID(router.rtr.OspfCurrentProcess).UnsetPassiveInterface(New List(Of String)(New String() {interfaceName}))
                            Else
                                protocol.GetProcessByID(router.rtr.OspfCurrentProcess).SetPassiveInterface(New List(Of String)(New String() {interfaceName}))
                            End If
                        End If
                    End If
                Case "summary-address"
                    If (IPv4Address.IsValidAddress(command.cmds(2)) And IPv4Mask.IsValidMask(ip_routines.Return_Subnet_Slash(command.cmds(3)))) Then
                        protocol.ConfigureExternalSummary(processId, New OspfSummary(New IPv4Subnet(New IPv4Address(command.cmds(2)), New IPv4Mask(ip_routines.Return_Subnet_Slash(command.cmds(3))))), Not command.a_NO_command)
                    Else
                        Invalid_Input()
                    End If
                Case Else

            End Select
        End Sub
        ''' <summary>
        ''' Applies an interface-level OSPF command to the OspfInterface of
        ''' router.interface(interfaceNumber): foundcmds(3) names the setting and cmds(4) onward
        ''' hold its values, with unmatched keywords handled as a process-to-area assignment.
        ''' </summary>
        Public Sub ConfigureInterfaceCommand(ByRef router As router_type, ByRef protocol As OspfProtocol, ByVal interfaceNumber As Integer, ByRef command As curr_type)
            Dim ospfInterface As IOspfInterface
            Dim areaMask As OspfAreaMask = Nothing
            Dim currentInterface, defaultInterface As IOspfInterface

            ospfInterface = router.interface(interfaceNumber).OspfInterface

            Select Case command.foundcmds(3)
                Case "priority"
                    ' The "no" forms of priority, cost, hello-interval and dead-interval all write
                    ' -1 rather than a number, which is the value these properties receive when
                    ' the setting is cleared.
                    If command.a_NO_command Then
                        ospfInterface.RouterPriority = -1
                    Else
                        ospfInterface.RouterPriority = command.cmds(4)
                    End If
                Case "cost"
                    If command.a_NO_command Then
                        ospfInterface.ConfiguredCost = -1
                    Else
                        ospfInterface.ConfiguredCost = command.cmds(4)
                    End If
                Case "network"
                    currentInterface = router.interface(interfaceNumber).OspfInterface
                    ' The "no" form builds the object this router would create by default through
                    ' GetIOspfInterfaceObject and swaps it in with ConfigureNetworkType only when
                    ' its class differs from the current one, so an interface already of the
                    ' default type keeps its object and state.
                    If command.a_NO_command Then
                        defaultInterface = Various_Functions.GetIOspfInterfaceObject(router, protocol, interfaceNumber, frmrouter(router.my_router_number))
                        If Not currentInterface.GetType Is defaultInterface.GetType Then
                            protocol.ConfigureNetworkType(router, protocol, interfaceNumber, defaultInterface)
                        End If
                    Else
                        Dim newInterface As IOspfInterface
                        ' A loopback OSPF interface accepts only the point-to-point type; any
                        ' other request prints an error and changes nothing.
                        If router.interface(interfaceNumber).OspfInterface.GetType Is GetType(OspfLoopbackInterface) AndAlso command.foundcmds(4) <> "point-to-point" Then
                            router.show_output = vbCrLf & String.Format("% OSPF: Invalid type for interface {0}", router.interface(interfaceNumber).interface_name_pretty)
                            router.show_output_exist = True
                        Else
                            If command.foundcmds(4) = "broadcast" Then
                                newInterface = New OspfBroadcastInterface(router.interface(interfaceNumber).interface_name_pretty, protocol.OspfVersion, protocol.Debugging, frmrouter(router.my_router_number))
                            ElseIf command.foundcmds(4) = "point-to-point" Then
                                newInterface = New OspfPointToPointInterface(router.interface(interfaceNumber).interface_name_pretty, protocol.OspfVersion, protocol.Debugging, frmrouter(router.my_router_number))
                            End If

                            ' The new object is given the interface bandwidth, an EUI-64
                            ' link-local address derived from the interface MAC, and the interface
                            ' number before ConfigureNetworkType sees it; nothing is replaced when
                            ' the requested class matches the current one.
                            newInterface.Bandwidth = CInt(TrafficFunctions.GetBandwidthByInterface(router, interfaceNumber))
                            newInterface.LinkLocal = ip_routines.MacToLinkLocalEui64(router.interface(interfaceNumber).mac_address)
                            newInterface.InterfaceID = interfaceNumber
                            If Not currentInterface.GetType Is newInterface.GetType Then
                                protocol.ConfigureNetworkType(router, protocol, interfaceNumber, newInterface)
                            End If
                        End If
                    End If
                Case "hello-interval"
                    If command.a_NO_command Then
                        ospfInterface.HelloInterval = -1
                    Else
                        ospfInterface.HelloInterval = command.cmds(4)
                    End If

                Case "dead-interval"
                    If command.a_NO_command Then
                        ospfInterface.RouterDeadInterval = -1
                    Else
                        ospfInterface.RouterDeadInterval = command.cmds(4)
                    End If

                Case "authentication"
                    ' "no authentication" and "message-digest null" both disable authentication,
                    ' "message-digest" calls EnableAuthentication with True, and any other form
                    ' calls it with False.
                    If command.a_NO_command Then
                        ospfInterface.Authentication.DisableAuthentication()
                    Else
                        If command.foundcmds(4) = "message-digest" Then
                            If command.foundcmds(5) = "null" Then
                                ospfInterface.Authentication.DisableAuthentication()
                            Else
                                ospfInterface.Authentication.EnableAuthentication(True)
                            End If

                        Else
                            ospfInterface.Authentication.EnableAuthentication(False)
                        End If
                    End If

                Case "authentication-key"
                    If command.a_NO_command Then
                        ' The "no" form passes cmds(4) to RemoveKey; a False result from
                        ' ConfigureKey is reported as invalid input.
                        ospfInterface.Authentication.RemoveKey(command.cmds(4))
                    Else
                        If Not ospfInterface.Authentication.ConfigureKey(command.cmds(4)) Then
                            Invalid_Input()
                        End If
                    End If

                Case "message-digest-key"
                    ' The key ID in cmds(4) must be numeric for both forms; when adding, the key
                    ' itself is read from cmds(6), skipping position 5, and a False result from
                    ' ConfigureMDKey is reported as invalid input.
                    If IsNumeric(command.cmds(4)) Then
                        If command.a_NO_command Then
                            ospfInterface.Authentication.RemoveMDKey(command.cmds(4))
                        Else
                            If Not ospfInterface.Authentication.ConfigureMDKey(command.cmds(4), command.cmds(6)) Then
                                Invalid_Input()
                            End If
                        End If
                    Else
                        Invalid_Input()
                    End If
                Case Else
                    ' Any other keyword is treated as "<process> area <area>", with a numeric
                    ' process ID in cmds(3) and the area in cmds(5); commands of another shape are
                    ' ignored silently.
                    If IsNumeric(command.cmds(3)) And command.foundcmds(4) = "area" Then
                        If command.a_NO_command Then
                            If IsNumeric(command.cmds(5)) Then
                                ' Removal builds the mask for the same process and area and clears
                                ' it on both the interface (ConfigureAreaMask with False) and the
                                ' protocol, so the two stay in agreement.
                                areaMask = New OspfAreaMask(command.cmds(3), command.cmds(5), ospfInterface.Name)
                                ospfInterface.ConfigureAreaMask(command.cmds(3), command.cmds(5), False)
                                protocol.RemoveInterfaceMask(command.cmds(3), areaMask)
                            Else
                                Invalid_Input()
                            End If
                        Else
                            If (IsNumeric(command.cmds(5))) Then
                                areaMask = New OspfAreaMask(CDbl(command.cmds(3)), CDbl(command.cmds(5)), ospfInterface.Name)
                                ' A process that does not exist yet is created through
                                ' AddOspfProcess, and the router-level OSPF flag (plus the v3 flag
                                ' for OSPFv3) is set, so the area assignment has a process to
                                ' attach to.
                                If Not protocol.ProcessExists(command.cmds(3)) Then
                                    router.rtr.ospf_enabled = True
                                    If (protocol.OspfVersion = OspfProtocol.eOspfVersion.Version3) Then
                                        router.rtr.ospf_v3_enabled = True
                                    End If
                                    AddOspfProcess(router, protocol, command.cmds(3))
                                End If
                                ' When the interface is not down and already sits in another area,
                                ' the old assignment is withdrawn from interface and protocol
                                ' first, and areaMask is rebuilt for the new area because the
                                ' variable was reused for the removal. Example: moving process 1
                                ' from area 0 to area 1 removes mask (1, 0), then configures (1,
                                ' 1).
                                If ospfInterface.State <> OspfBaseInterface.eOspfInterfaceState.emDown Then
                                    If ospfInterface.AreaID <> curr.cmds(5) Then
                                        ospfInterface.ConfigureAreaMask(command.cmds(3), ospfInterface.AreaID, False)
                                        areaMask = New OspfAreaMask(CDbl(command.cmds(3)), ospfInterface.AreaID, ospfInterface.Name)
                                        protocol.RemoveInterfaceMask(command.cmds(3), areaMask)
                                        areaMask = New OspfAreaMask(command.cmds(3), command.cmds(5), ospfInterface.Name)
                                    End If
                                End If
                                ' The same process and area are applied to the interface and then
                                ' to the protocol so both sides record the same assignment.
                                ospfInterface.ConfigureAreaMask(CDbl(command.cmds(3)), CDbl(command.cmds(5)), True)
                                protocol.ConfigureInterfaceMask(command.cmds(3), areaMask)
                            Else
                                Invalid_Input()
                            End If
                        End If
                    End If
            End Select
            ospfInterface = Nothing
        End Sub
        ''' <summary>
        ''' Sorts the words in cmds(startIndex) through cmds(16) into LSA type, advertiser and
        ''' link-state ID by lowercase matching; when a category matches more than once, the later
        ''' word wins. The three ByRef outputs are cleared first so no value from the caller
        ''' survives.
        ''' </summary>
        Private Sub ParseDatabaseArguments(ByRef command As curr_type, ByRef lsaType As String, ByRef advertiser As String, ByRef linkStateId As String, Optional ByVal startIndex As Integer = 4)
            Dim index As Integer
            Dim word As String

            lsaType = ""
            advertiser = ""
            linkStateId = ""

            For index = startIndex To 16
                word = LCase(command.cmds(index))
                If word = "router" Or word = "network" Or word = "summary" Or word = "asbr-summary" Or word = "nssa-external" Or word = "external" Then
                    lsaType = word
                ElseIf word = "self-originate" Or word = "adv-router" Then
                    advertiser = word
                ElseIf Not IsStringEmpty(word) Then
                    linkStateId = word
                End If
            Next index
            If IsStringEmpty(advertiser) And Not IsStringEmpty(linkStateId) Then
                advertiser = linkStateId
                linkStateId = ""
            End If
        End Sub
        ''' <summary>
        ''' Adds a network to a router's OSPFv2 configuration
        ''' </summary>
        ''' <param name="router">Router configuration</param>
        ''' <param name="processId">OSPF process ID</param>
        ''' <param name="areaId">OSPF area ID</param>
        ''' <param name="address">OSPF Network IP</param>
        ''' <param name="wildcard">Wildcard mask of the network</param>
        Public Sub AddOspfNetwork(ByRef router As router_type, ByVal processId As Double, ByVal areaId As Integer, ByVal address As String, ByVal wildcard As String)
            Try
                If (router.rtr.OspfV2 IsNot Nothing) Then
                    Dim process As OspfProcess
                    Dim network As OspfNetwork
                    Dim networkAddress As IPv4Address
                    Dim networkWildcard As IPv4Wildcard
                    ' Nothing happens when the router has no OSPFv2 instance or the process ID is
                    ' unknown; otherwise the address, wildcard and area are registered with
                    ' ConfigureInterfaceMask.
                    process = router.rtr.OspfV2.GetProcessByID(processId)
                    If (process IsNot Nothing) Then
                        networkAddress = New IPv4Address(address)
                        networkWildcard = New IPv4Wildcard(wildcard)
                        network = New OspfNetwork(networkAddress, networkWildcard, areaId)
                        router.rtr.OspfV2.ConfigureInterfaceMask(processId, network)
                    End If
                End If
            Catch ex As Exception
                ' Any exception while building or registering the network is logged with
                ' NetSimLogError and not rethrown, so the command handler carries on.
                NetSimLogError("Ospf::AddOspfNetwork()", ex.ToString)
            End Try
        End Sub
        ''' <summary>
        ''' Removes a network from a router's OSPFv2 configuration
        ''' </summary>
        ''' <param name="router">Router configuration</param>
        ''' <param name="processId">OSPF process ID</param>
        ''' <param name="areaId">OSPF area ID</param>
        ''' <param name="address">OSPF Network IP</param>
        ''' <param name="wildcard">Wildcard mask of the network</param>
        Public Sub RemoveOspfNetwork(ByRef router As router_type, ByVal processId As Double, ByVal areaId As Integer, ByVal address As String, ByVal wildcard As String)
            Try
                If router.rtr.OspfV2 IsNot Nothing Then
                    Dim network As OspfNetwork
                    Dim networkAddress As IPv4Address
                    Dim networkWildcard As IPv4Wildcard
                    ' Unlike AddOspfNetwork, the process is not looked up here. The ID goes
                    ' straight to RemoveInterfaceMask.
                    networkAddress = New IPv4Address(address)
                    networkWildcard = New IPv4Wildcard(wildcard)
                    network = New OspfNetwork(networkAddress, networkWildcard, areaId)
                    router.rtr.OspfV2.RemoveInterfaceMask(processId, network)
                End If
            Catch ex As Exception
                ' As in AddOspfNetwork, failures are logged and swallowed rather than passed to
                ' the caller.
                NetSimLogError("Ospf::RemoveOspfNetwork()", ex.ToString)
            End Try
        End Sub
        ''' <summary>
        ''' Reacts to an interface address edit by comparing previousAddress with the current
        ''' ip_Address: a first address, a removed address, and a changed address each take a
        ''' different path. The factory objects are built only when a new address exists; otherwise
        ''' they stay Nothing.
        ''' </summary>
        Public Sub OspfAddressChanged(ByRef router As router_type, ByRef protocol As OspfProtocol, ByVal interfaceNumber As Integer, ByVal previousAddress As String)
            Dim subnet As IIPSubnet, address As IIPAddress
            subnet = Nothing : address = Nothing

            Try
                With router.interface(interfaceNumber)
                    If Len(.ip_Address) <> 0 Then
                        address = OspfUtilities.FactoryGetIPAddress(.ip_Address)
                        subnet = OspfUtilities.FactoryGetIPSubnet(.ip_Address, ip_routines.Return_Subnet_Slash(.subnet_mask))
                    End If
                    ' First address: it is configured and then brought up when the interface is
                    ' usable; for an IPV6 entry the shutdown and line state are read from its
                    ' parent interface.
                    If Len(previousAddress) = 0 Then
                        .OspfInterface.ConfigureAddress(address, subnet.Mask)
                        If .interface_type = "IPV6" Then
                            If Not router.interface(.Parent_int_number).shutdown_state And router.interface(.Parent_int_number).line_state = "up" Then
                                OspfInterfaceUp(router, protocol, interfaceNumber)
                            End If
                        Else
                            If Not .shutdown_state And .line_state = "up" Then
                                OspfInterfaceUp(router, protocol, interfaceNumber)
                            End If
                        End If
                    ElseIf Len(.ip_Address) = 0 Then 'if previous address was set, but not new address.
                        'Means, previous address was removed by user.
                        OspfInterfaceDown(router, protocol, interfaceNumber)
                        ' The interface is taken down before its address is cleared, so it goes
                        ' down while still holding the old address.
                        .OspfInterface.ConfigureAddress(Nothing, Nothing)
                    Else
                        ' Changed address: the interface is taken down first only when its numeric
                        ' State is above 1, then reconfigured, then brought up if it is not shut
                        ' down and its line is up; this path reads the entry's own shutdown and
                        ' line state, even for IPV6.
                        If CInt(.OspfInterface.State) > 1 Then
                            OspfInterfaceDown(router, protocol, interfaceNumber)
                        End If
                        .OspfInterface.ConfigureAddress(address, subnet.Mask)

                        If Not .shutdown_state And .line_state = "up" Then
                            OspfInterfaceUp(router, protocol, interfaceNumber)
                        End If
                    End If
                End With
            Catch ex As Exception
                NetSimLogError("Ospf::OspfAddressChanged()", ex.ToString)
            End Try
        End Sub
        Public Sub OspfInterfaceUp(ByRef router As router_type, ByRef protocol As OspfProtocol, ByVal interfaceNumber As Integer)
            Try
                ' An interface without an address is never brought up; the call then does nothing.
                If Not IsStringEmpty(router.interface(interfaceNumber).ip_Address) Then
                    protocol.InterfaceProtocolUp(router.interface(interfaceNumber).OspfInterface)
                End If
            Catch ex As Exception
                NetSimLogError("Ospf::OspfInterfaceUp()", ex.ToString)
            End Try
        End Sub
        Public Sub OspfInterfaceDown(ByRef router As router_type, ByRef protocol As OspfProtocol, ByVal interfaceNumber As Integer)

            Try
                protocol.InterfaceProtocolDown(router.interface(interfaceNumber).OspfInterface)
            Catch ex As Exception
                NetSimLogError("Ospf::OspfInterfaceDown()", ex.ToString)
            End Try
        End Sub

        Public Sub AddOspfProcess(ByRef router As router_type, ByRef protocol As OspfProtocol, ByVal processId As Double)
            Dim index As Integer

            Try
                ' An existing process ID leaves everything unchanged. Only when the new process
                ' will be the first are eligible interfaces raised before AddProcess: for OSPFv2,
                ' each non-IPV6 entry with an address and line and protocol up; for OSPFv3, each
                ' created IPV6 entry with an address whose parent is line and protocol up. Later
                ' processes skip this loop.
                If Not protocol.ProcessExists(processId) Then
                    If protocol.ProcessCount = 0 Then
                        If (protocol.OspfVersion = OspfProtocol.eOspfVersion.Version2) Then
                            For index = 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
                                If (router.interface(index).interface_type <> "IPV6") AndAlso (Not IsStringEmpty(router.interface(index).ip_Address) And router.interface(index).line_state = "up" And router.interface(index).protocol_state = "up") Then
                                    protocol.InterfaceProtocolUp(router.interface(index).OspfInterface)
                                End If
                            Next
                        Else
                            For index = router.number_of_interfaces + 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
                                If (router.interface(index).interface_type = "IPV6") AndAlso (Not IsStringEmpty(router.interface(index).ip_Address) And router.interface(router.interface(index).Parent_int_number).line_state = "up" And router.interface(router.interface(index).Parent_int_number).protocol_state = "up") Then
                                    protocol.InterfaceProtocolUp(router.interface(index).OspfInterface)
                                End If
                            Next
                        End If
                    End If
                    protocol.AddProcess(processId)
                End If
            Catch ex As Exception
                NetSimLogError("Ospf::AddOspfProcess()", ex.ToString)
            End Try
        End Sub

        Public Sub RemoveOspfProcess(ByRef router As router_type, ByRef protocol As OspfProtocol, ByVal processId As Double)
            Try
                ' Unknown process IDs are ignored; errors are logged instead of propagated.
                If protocol.ProcessExists(processId) Then
                    protocol.RemoveProcess(processId)
                End If
            Catch ex As Exception
                NetSimLogError("Ospf::RemoveOspfProcess()", ex.ToString)
            End Try
        End Sub
        ''' <summary>
        ''' Adds, updates or removes a redistribution of an OSPFv2 process
        ''' </summary>
        ''' <param name="router">Router configuration</param>
        ''' <param name="processId">OSPF process ID</param>
        ''' <param name="redistribution">Redistribution parameters</param>
        ''' <param name="remove">True to remove the redistribution</param>
        Public Sub UpdateRedistribution(ByRef router As router_type, ByVal processId As Double, ByRef redistribution As RedistributionData, Optional ByVal remove As Boolean = False)
            Dim process As OspfProcess
            Dim existing As RedistributionData

            ' Contains, IndexOf and Remove are all called with True as the second argument so
            ' entries are matched the same way throughout. Present and remove: it is removed;
            ' present otherwise: replaced only when subnets, metric or metric type differ; absent
            ' and not remove: added; absent and remove: no change.
            process = router.rtr.OspfV2.GetProcessByID(processId)

            If (process.RedistributionsConfigured.Contains(redistribution, True)) Then
                If remove Then
                    process.RedistributionsConfigured.Remove(redistribution, True)
                Else
                    existing = process.RedistributionsConfigured.Item(process.RedistributionsConfigured.IndexOf(redistribution, True))
                    ' in case the protocol is already being redistributed, but we reconfigured parameters
                    ' ex: no redistribute connected subnets
                    '      redistribute connected
                    If existing.IsSubnets <> redistribution.IsSubnets Or existing.Metric <> redistribution.Metric Or existing.MetricType <> redistribution.MetricType Then
                        process.RedistributionsConfigured.Remove(existing, True)
                        process.RedistributionsConfigured.Add(redistribution)
                    End If
                End If
            Else
                If Not (remove) Then
                    process.RedistributionsConfigured.Add(redistribution)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Resets the metric of the routes redistributed into an OSPF process from the given protocol
        ''' </summary>
        ''' <param name="router">Router configuration</param>
        ''' <param name="processId">OSPF process ID</param>
        ''' <param name="protocolCode">Code of the redistributed protocol</param>
        Public Sub ResetRedistributedRoutesByProtocol(ByRef router As router_type, ByVal processId As Double, ByVal protocolCode As String, ByVal asNumber As Integer)
            Dim index As Integer
            Dim routes, resetRoutes As OrderedList
            Dim route As OspfRedistributedRoute

            ' Runs only when OSPFv2 is enabled. Routes whose protocol code equals protocolCode, or
            ' is "C", get Metric -1 and are collected for reporting.
            If (router.rtr.OspfV2.IsEnabled) Then
                routes = router.rtr.OspfV2.GetRedistributedRoutesForProcess(processId)
                If (routes.Count > 0) Then
                    resetRoutes = New OrderedList
                    For index = 0 To routes.Count - 1
                        route = routes.Item(index)
                        If (route.Protocol.ToString = protocolCode OrElse route.Protocol.ToString = "C") Then
                            route.Metric = -1
                            resetRoutes.Add(route)
                        End If
                    Next
                    If (resetRoutes.Count > 0) Then
                        ' All but the last route are reported with True and the last with False.
                        ' After For index = 0 To Count - 2 finishes, index holds Count - 1, so the
                        ' following line takes the last route: with 3 routes, routes 0 and 1 pass
                        ' True and route 2 passes False; with 1 route the loop body is skipped and
                        ' index stays 0.
                        For index = 0 To resetRoutes.Count - 2
                            route = resetRoutes.Item(index)
                            router.rtr.OspfV2.RedistributedRouteChanged(processId, route, True)
                        Next
                        route = resetRoutes.Item(index)
                        router.rtr.OspfV2.RedistributedRouteChanged(processId, route, False)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Redistributes the given routing table entries into an OSPFv2 process
        ''' </summary>
        ''' <param name="router">Router configuration</param>
        ''' <param name="redistribution">Redistribute command parameters</param>
        ''' <param name="routes">Routes to redistribute</param>
        ''' <param name="processId">OSPF process ID</param>
        Public Sub ApplyRedistribution(ByRef router As router_type, ByRef redistribution As Redistribute_Command_TYPE, ByRef routes() As routing_table_mail_type, ByVal processId As Integer)
            Dim count, index, metric As Integer
            Dim redistributedRoutes As OrderedList
            Dim route As OspfRedistributedRoute, map As RouteMap
            Dim permitted As Boolean
            Dim subnet As IIPSubnet

            ' A Nothing array counts as zero routes and nothing is reported; otherwise the count
            ' is UBound + 1.
            If routes Is Nothing Then
                count = 0
            Else
                count = UBound(routes) + 1
            End If

            If (count > 0) Then
                redistributedRoutes = New OrderedList
                For index = 0 To count - 1
                    ' A route qualifies when its protocol is being redistributed, or when it is a
                    ' connected "C" route whose outgoing interface runs EIGRP for any AS while "D"
                    ' redistribution is configured.
                    If IsRedistributingForProtocol(redistribution, routes(index).Protocol) OrElse (routes(index).Protocol = "C" AndAlso router.interface(routes(index).outgoing_interface_number).IsEigrpRunningForAnyAS() AndAlso IsRedistributingForProtocol(redistribution, "D")) Then
                        permitted = True
                        'redistributing
                        If (routes(index).metric1 = -1) Then
                            metric = -1
                        ElseIf (Len(redistribution.metric) <> 0) Then
                            metric = redistribution.metric
                        ElseIf (Left(routes(index).Protocol, 1) = "B") Then
                            metric = 1
                        Else
                            metric = 20
                        End If
                        If redistribution.redistribute_subnets Then
                            subnet = OspfUtilities.FactoryGetIPSubnet(routes(index).route, routes(index).Mask)
                        Else
                            subnet = OspfUtilities.FactoryGetIPSubnet(routes(index).route, ip_routines.Return_Class_Mask(routes(index).route))
                        End If
                        route = New OspfRedistributedRoute(subnet, metric, RouteCode.FromText(routes(index).Protocol), redistribution.OspfMetricType)
                        ' ExternalMetric keeps the source route's original metric1, while the
                        ' metric chosen above is the one passed to the constructor.
                        route.ExternalMetric = routes(index).metric1
                        ' Once a route map is named, a route passes only if the map is found and
                        ' ApplyToUpdate returns True; a name that finds no map blocks every route.
                        If Not String.IsNullOrEmpty(redistribution.Route_Map) Then
                            map = RouteMapLookup.FindByName(router.RouteMaps, redistribution.Route_Map)
                            permitted = False
                            If map IsNot Nothing Then
                                permitted = map.ApplyToUpdate(route)
                            End If
                        End If
                        If (permitted) Then
                            ' Contains with True skips a route already collected, which matters
                            ' when classful masking maps several source routes to the same subnet.
                            If Not redistributedRoutes.Contains(route, True) Then
                                redistributedRoutes.Add(route)
                            End If
                        End If
                    End If
                Next
                ' Reported with the same batching as ResetRedistributedRoutesByProtocol: True for
                ' each route but the last, False for the last, using the index left by the For
                ' loop.
                If redistributedRoutes.Count > 0 Then
                    For index = 0 To redistributedRoutes.Count - 2
                        route = redistributedRoutes.Item(index)
                        router.rtr.OspfV2.RedistributedRouteChanged(processId, route, True)
                    Next
                    route = redistributedRoutes.Item(index)
                    router.rtr.OspfV2.RedistributedRouteChanged(processId, route, False)
                End If
            End If
        End Sub

    End Module
End Namespace
