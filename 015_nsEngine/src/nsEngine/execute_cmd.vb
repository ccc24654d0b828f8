Namespace nsEngine
''' <summary>
''' The dispatcher: runs one command that the parser found. clsDocument loads temp_router,
''' temp_rlocal and curr before exec_cmd and writes temp_router and temp_rlocal back after it.
''' Keywords are read from curr.foundcmds (expanded by the parser), values from curr.cmds; a "no"
''' form has curr.a_NO_command set. Output goes to temp_router.show_output.
''' </summary>
Partial Module execute_cmd

    ''' <summary>True while the console input box was empty when Enter was pressed.</summary>
    Public first_command As Boolean

    ''' <summary>Mode numbers by name, as global.vb's constants.</summary>
    Public Enum modes As Short
        privp = PrivMode
    End Enum

    Public Sub exec_cmd()
        Dim handled As Boolean
        ' The line as dispatched, for the builders that run after the command (build_mac_table).
        backupCurr = curr
        If temp_router.Device_Type = "Switch5000" Then
            handled = Exec_Cat_Command()
        ElseIf Left(temp_router.Device_Type, 6) = "Switch" Then
            handled = newswitch.Exec_2950_Cmd()
        End If
        If Not handled Then handled = Exec_Mode_Command()
        If Not handled Then handled = Exec_Config_Command()
        If Not handled Then handled = Exec_Show_Command()
        If Not handled Then Invalid_Input()
    End Sub

    ''' <summary>
    ''' Commands typed in BGP router mode. The process is found by its AS number; the commands the
    ''' process itself carries are run on it, mode changes as in any other mode.
    ''' </summary>
    Public Sub ExecuteBgpCommand(ByRef pRouter As router_type, ByRef pCurr As curr_type)
        Dim process As AccessLists.BgpProcess = pRouter.rtr.BgpProcess
        Dim instance As Routing.Bgp.BgpInstance = TryCast(process, Routing.Bgp.BgpInstance)
        temp_router = pRouter
        If process IsNot Nothing AndAlso pCurr.foundcmds(1) = "clear" Then
            ' clear ip bgp * | <as>, run after the command through Function "CLEARIPBGP".
            If pCurr.cmds(4) = "*" Then
                process.ResetAllPeers()
            ElseIf IsNumeric(pCurr.cmds(4)) Then
                process.ResetPeersByAsn(CInt(pCurr.cmds(4)))
            End If
        ElseIf process IsNot Nothing AndAlso pCurr.foundcmds(1) = "bgp" Then
            If pCurr.foundcmds(2) = "router-id" Then
                If pCurr.a_NO_command Then
                    process.ClearRouterId()
                ElseIf Ip_Routines.Is_Ip_Valid(pCurr.cmds(3)) Then
                    process.SetRouterId(New IPv4Address(pCurr.cmds(3)))
                Else
                    Invalid_Input()
                End If
            ElseIf pCurr.foundcmds(2) = "default" AndAlso pCurr.foundcmds(3) = "local-preference" Then
                If pCurr.a_NO_command Then
                    process.ClearDefaultLocalPreference()
                Else
                    process.SetDefaultLocalPreference(CInt(pCurr.cmds(4)))
                End If
            ElseIf pCurr.foundcmds(2) = "log-neighbor-changes" AndAlso instance IsNot Nothing Then
                instance.SetLogNeighborChanges(If(pCurr.a_NO_command, AccessLists.AdminState.Disabled, AccessLists.AdminState.Enabled))
            Else
                Invalid_Input()
            End If
        ElseIf instance IsNot Nothing AndAlso pCurr.foundcmds(1) = "neighbor" Then
            Bgp_Neighbor(instance, pCurr)
        ElseIf instance IsNot Nothing AndAlso pCurr.foundcmds(1) = "network" Then
            Bgp_Network(instance, pCurr)
        ElseIf Not Exec_Mode_Command() Then
            Invalid_Input()
        End If
        pRouter = temp_router
    End Sub

    ''' <summary>
    ''' Reads "ip route" / "ipv6 route" for set_ip_route, in its order: network, mask (an IPv6
    ''' prefix length), next hop (an address or an interface) and administrative distance.
    ''' </summary>
    Public Function ParseIPRouteCommand(ByRef pRouter As router_type, ByRef pCurr As curr_type, ByRef pNetwork As String, ByRef pMask As String, ByRef pNextHop As String, ByRef pDistance As String) As Boolean
        Dim hop As Integer
        If pCurr.cmds(3).Contains(":") Then
            If Not pCurr.cmds(3).Contains("/") Then Return False
            pNetwork = UCase(Split(pCurr.cmds(3), "/")(0))
            pMask = Split(pCurr.cmds(3), "/")(1)
            hop = 4
        Else
            If Not (Ip_Routines.Is_Ip_Valid(pCurr.cmds(3)) And Ip_Routines.Is_Ip_Valid(pCurr.cmds(4))) Then Return False
            pNetwork = pCurr.cmds(3)
            pMask = pCurr.cmds(4)
            hop = 5
        End If
        pNextHop = pCurr.cmds_with_case(hop)
        If pNextHop = "" Then Return False
        ' An interface may be typed as two words, "serial 0/0".
        If Not pNextHop.Contains(":") AndAlso Not Ip_Routines.Is_Ip_Valid(pNextHop) AndAlso Left(pCurr.cmds(hop + 1), 1) Like "#" AndAlso Not IsNumeric(pCurr.cmds(hop + 1)) Then
            hop += 1
            pNextHop = pNextHop & pCurr.cmds(hop)
        End If
        pDistance = pCurr.cmds(hop + 1)
        If pDistance = "" Then pDistance = "1"
        Return IsNumeric(pDistance)
    End Function

    ''' <summary>
    ''' Adds the interface Virtual-Access&lt;number&gt; (a PPPoE session's) after the created
    ''' interfaces, down until the session brings it up.
    ''' </summary>
    Public Sub create_virtual_access_interface(ByRef pRouter As router_type, ByVal number As Integer)
        pRouter.number_of_Created_Interfaces += 1
        Dim index As Integer = pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
        If UBound(pRouter.interface) < index Then ReDim Preserve pRouter.interface(index)
        pRouter.interface(index).Initialize()
        pRouter.interface(index).interface_name_pretty = "Virtual-Access" & number
        pRouter.interface(index).interface_number = CStr(number)
        pRouter.interface(index).interface_type = "VIRTUAL-ACCESS"
        pRouter.interface(index).type_of_interface = "VIRTUAL-ACCESS"
        pRouter.interface(index).encapsulation = "PPP"
        pRouter.interface(index).layer2_protocol = "PPP"
        pRouter.interface(index).Is_Connected = True
        pRouter.interface(index).shutdown_state = False
        pRouter.interface(index).line_state = "down"
        pRouter.interface(index).protocol_state = "down"
    End Sub

    ''' <summary>
    ''' Reports a value the handler refuses, with the caret under the last word typed.
    ''' </summary>
    Public Sub Invalid_Input()
        Dim column As Integer = Len(temp_router.hostname) + Len(temp_router.curr_prompt) + InStrRev(Trim(curr.full_cmd), " ")
        If curr.a_NO_command Then column += 3
        temp_router.show_output = temp_router.show_output & vbCrLf & Space(column) & "^" & vbCrLf & "% Invalid input detected at '^' marker." & vbCrLf
        temp_router.show_output_exist = True
    End Sub

    ''' <summary>
    ''' The output modifier typed after "|": begin, include or exclude the lines matching the
    ''' regular expression that follows it.
    ''' </summary>
    Public Sub FilterShowOutput(ByRef output As String, ByRef pCurr As curr_type)
        Dim modifier() As String = Split(Trim(Mid(pCurr.full_cmd, InStr(pCurr.full_cmd, "|") + 1)), " ", 2)
        If UBound(modifier) < 1 OrElse modifier(0) = "" Then Exit Sub
        Dim pattern As Text.RegularExpressions.Regex
        Try
            pattern = New Text.RegularExpressions.Regex(Trim(modifier(1)))
        Catch ex As ArgumentException
            Exit Sub
        End Try
        Dim kept As New List(Of String)
        Dim begun As Boolean
        For Each line As String In Split(output, vbCrLf)
            If "begin".StartsWith(LCase(modifier(0))) Then
                begun = begun OrElse pattern.IsMatch(line)
                If begun Then kept.Add(line)
            ElseIf "include".StartsWith(LCase(modifier(0))) Then
                If pattern.IsMatch(line) Then kept.Add(line)
            ElseIf "exclude".StartsWith(LCase(modifier(0))) Then
                If Not pattern.IsMatch(line) Then kept.Add(line)
            Else
                Exit Sub
            End If
        Next
        output = vbCrLf & String.Join(vbCrLf, kept) & vbCrLf
    End Sub

    Private Sub Output(ByVal text As String)
        temp_router.show_output = temp_router.show_output & text
        temp_router.show_output_exist = True
    End Sub

    Private Sub Set_Mode(ByVal mode As Short)
        temp_router.mode = mode
        temp_router.curr_prompt = prompts(mode)
    End Sub

    ''' <summary>Moving between modes: enable, disable, configure, interface, router, exit, end.</summary>
    Private Function Exec_Mode_Command() As Boolean
        Select Case curr.foundcmds(1)
            Case "enable"
                If temp_router.mode <> UserMode Then Return False
                If temp_router.enable_password <> "" Then
                    temp_router.getpass = GetPass_Enable
                    temp_router.curr_prompt = "Password:"
                Else
                    Set_Mode(PrivMode)
                End If
            Case "disable"
                Set_Mode(UserMode)
            Case "configure"
                Output(vbCrLf & "Enter configuration commands, one per line.  End with CNTL/Z.")
                Set_Mode(GlobMode)
            Case "logout"
                Set_Mode(NoLogMode)
                temp_router.Function = "WAITING-FOR-A-RETURN"
            Case "exit"
                Select Case temp_router.mode
                    Case UserMode, PrivMode
                        Set_Mode(NoLogMode)
                        ' clsDocument waits for Enter, then starts a new exec.
                        temp_router.Function = "WAITING-FOR-A-RETURN"
                    Case GlobMode, VlanMode
                        Set_Mode(PrivMode)
                    Case PmapModeC
                        Set_Mode(PmapMode)
                    Case KeychainKeyMode
                        Set_Mode(KeychainMode)
                    Case Else
                        Set_Mode(GlobMode)
                End Select
                Clear_Interface_Selection()
            Case "end"
                If temp_router.mode < GlobMode Then Return False
                Set_Mode(PrivMode)
                Clear_Interface_Selection()
            Case "interface"
                If curr.a_NO_command Then Return False
                ' An unknown interface is reported by Return_Routers_Interface_number itself.
                Dim number As Short = Return_Routers_Interface_number(curr.cmds(2), curr.cmds(3))
                If number = 0 Then Return True
                temp_router.SetCurrentInterfaceNumber(number)
                Set_Mode(Interface_Mode(curr.cmds(2) & curr.cmds(3)))
            Case "router"
                If curr.foundcmds(2) = "bgp" AndAlso IsNumeric(curr.cmds(3)) Then
                    Router_Bgp()
                    Return True
                End If
                If curr.foundcmds(2) = "rip" Or curr.foundcmds(2) = "igrp" Then
                    Router_Rip_Igrp()
                    Return True
                End If
                If curr.foundcmds(2) = "eigrp" AndAlso IsNumeric(curr.cmds(3)) Then
                    Router_Eigrp(CInt(curr.cmds(3)))
                    Return True
                End If
                If curr.foundcmds(2) <> "ospf" OrElse Not IsNumeric(curr.cmds(3)) Then Return False
                If curr.a_NO_command Then
                    Api.OspfCommandHandler.RemoveOspfProcess(temp_router, temp_router.rtr.OspfV2, CDbl(curr.cmds(3)))
                Else
                    temp_router.rtr.ospf_enabled = True
                    Api.OspfCommandHandler.AddOspfProcess(temp_router, temp_router.rtr.OspfV2, CDbl(curr.cmds(3)))
                    temp_router.rtr.OspfCurrentProcess = CDbl(curr.cmds(3))
                    Set_Mode(OspfMode)
                End If
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' router eigrp &lt;as&gt;: starts the IPv4 process of that AS (EnableEigrpProcess leaves a
    ''' running one as it is) and edits it; the "no" form stops it.
    ''' </summary>
    Private Sub Router_Eigrp(ByVal asNumber As Integer)
        If Not curr.a_NO_command Then EigrpRouting.EigrpFunctions.EnableEigrpProcess(temp_router, asNumber)
        For Each process As EigrpRouting.IRouterConfigurator In temp_router.rtr.eigrp_AS
            If process.Number = asNumber AndAlso process.Version = Common.ChecksumMode.IPv4 Then
                If curr.a_NO_command Then
                    EigrpRouting.EigrpFunctions.StopEigrpProcess(temp_router, temp_router.rtr.eigrp_AS.IndexOf(process))
                Else
                    temp_router.rtr.eigrp_current_AS = process
                    Set_Mode(EigrpMode)
                End If
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>Commands of the EIGRP process being edited (router eigrp).</summary>
    Private Function Exec_Eigrp_Command() As Boolean
        Dim asIndex As Integer = temp_router.rtr.eigrp_AS.IndexOf(temp_router.rtr.eigrp_current_AS)
        Dim number As Short
        If asIndex < 0 Then Return False
        Select Case curr.foundcmds(1)
            Case "network"
                If curr.a_NO_command Then
                    EigrpRouting.EigrpFunctions.RemoveEigrpNetwork(temp_router, asIndex, curr.cmds(2), curr.cmds(3))
                Else
                    EigrpRouting.EigrpFunctions.AddEigrpNetwork(temp_router, asIndex, curr.cmds(2), curr.cmds(3))
                End If
            Case "auto-summary"
                EigrpRouting.EigrpFunctions.SetEigrpAutoSummary(temp_router, asIndex, Not curr.a_NO_command)
            Case "eigrp"
                If curr.foundcmds(2) <> "router-id" Then Return False
                If curr.a_NO_command Then
                    EigrpRouting.EigrpFunctions.ClearRouterId(temp_router, asIndex)
                ElseIf Ip_Routines.Is_Ip_Valid(curr.cmds(3)) Then
                    EigrpRouting.EigrpFunctions.SetRouterId(temp_router, asIndex, curr.cmds(3))
                Else
                    Invalid_Input()
                End If
            Case "passive-interface"
                If curr.foundcmds(2) = "default" Then
                    If curr.a_NO_command Then
                        EigrpRouting.EigrpFunctions.ClearPassiveInterfaceDefault(temp_router, asIndex)
                    Else
                        EigrpRouting.EigrpFunctions.SetPassiveInterfaceDefault(temp_router, asIndex, Api.PassiveDefault.Enabled)
                    End If
                    Return True
                End If
                number = Return_Routers_Interface_number(curr.cmds(2), curr.cmds(3))
                If number = 0 Then Return True
                If curr.a_NO_command Then
                    EigrpRouting.EigrpFunctions.RemoveEigrpPassiveInterface(temp_router, number, asIndex)
                Else
                    EigrpRouting.EigrpFunctions.AddEigrpPassiveInterface(temp_router, number, asIndex)
                End If
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>Leaving a mode ends the interface selection.</summary>
    Private Sub Clear_Interface_Selection()
        temp_router.SetCurrentInterfaceNumber(0)
        temp_router.SetCurrentInterfaceRange(New List(Of Short))
    End Sub

    ''' <summary>
    ''' ping / traceroute: with no target the extended dialog starts; a name is looked up through
    ''' the domain servers first. clsDocument sends the packets after the command (Function).
    ''' </summary>
    Private Sub Start_Ping(ByVal trace As Boolean)
        Dim target As String = curr.cmds_with_case(2)
        If target = "" Then
            temp_router.Function = If(trace, "INIT-EXTENDED-TRACEROUTE", "INIT-EXTENDED-PING")
            Exit Sub
        End If
        If Not (target.Contains(":") Or Ip_Routines.Is_Ip_Valid(target)) Then
            If Not temp_router.ip_domain_lookup OrElse temp_router.ip_domain_server Is Nothing OrElse temp_router.ip_domain_server.Count = 0 Then
                Output(vbCrLf & "% Unrecognized host or address, or protocol not running." & vbCrLf)
                Exit Sub
            End If
            temp_router.IsNameResolveRequired = True
            temp_router.NameIsResolved = False
            temp_router.NameToResolve = target
        Else
            IP_Functions.do_ping(target, "", TftpPacketEnum.None)
        End If
        temp_router.Function = If(trace, "TRACEROUTE", "PINGING")
    End Sub

    ''' <summary>
    ''' crypto isakmp policy &lt;priority&gt;: edits the policy of that priority, a new one starting
    ''' from the defaults (SetDefaultIsaKmpPolicies).
    ''' </summary>
    Private Sub Enter_Isakmp_Policy(ByVal priority As Short)
        Dim i As Short
        For i = 1 To temp_router.crypto.isakmp.num_of_policies
            If temp_router.crypto.isakmp.policies(i).priority = priority Then Exit For
        Next
        If i > temp_router.crypto.isakmp.num_of_policies Then
            temp_router.crypto.isakmp.num_of_policies = i
            ReDim Preserve temp_router.crypto.isakmp.policies(i)
            temp_router.crypto.isakmp.curr_policy_index = i
            SetDefaultIsaKmpPolicies()
            temp_router.crypto.isakmp.policies(i).priority = priority
            temp_router.crypto.isakmp.policies(i).encryption = "des"
        End If
        temp_router.crypto.isakmp.curr_policy_index = i
        Set_Mode(IsaKmpMode)
    End Sub

    ''' <summary>The settings of the ISAKMP policy being edited; "no" puts back the default.</summary>
    Private Sub Set_Isakmp_Policy_Value()
        Dim index As Short = temp_router.crypto.isakmp.curr_policy_index
        Dim value As String = curr.foundcmds(2)
        Select Case curr.foundcmds(1)
            Case "encryption"
                temp_router.crypto.isakmp.policies(index).encryption = If(curr.a_NO_command, "des", value)
            Case "hash"
                temp_router.crypto.isakmp.policies(index).Hash = If(curr.a_NO_command, "md5", value)
            Case "authentication"
                temp_router.crypto.isakmp.policies(index).authentication = If(curr.a_NO_command, "pre-share", value)
            Case "group"
                temp_router.crypto.isakmp.policies(index).group = If(curr.a_NO_command, 1S, CShort(Val(curr.cmds(2))))
            Case "lifetime"
                temp_router.crypto.isakmp.policies(index).lifetime = If(curr.a_NO_command, 86400, CInt(Val(curr.cmds(2))))
        End Select
    End Sub

    ''' <summary>
    ''' no ip route / no ipv6 route: the static route through the next hop typed, or without one
    ''' every static route to that network and mask.
    ''' </summary>
    Private Sub No_IP_Route()
        Dim network As String = "", mask As String = "", hop As String = "", distance As String = ""
        ParseIPRouteCommand(temp_router, curr, network, mask, hop, distance)
        If network = "" Then
            Invalid_Input()
        ElseIf hop <> "" Then
            Remove_IP_Route(temp_router, network, mask, hop, 0, "")
        Else
            For i As Integer = temp_router.static_routes_number_of To 1 Step -1
                If temp_router.static_routes(i).network = network AndAlso temp_router.static_routes(i).Subnet = mask Then
                    Remove_IP_Route(temp_router, network, mask, temp_router.static_routes(i).next_hop, 0, "")
                End If
            Next
        End If
    End Sub

    ''' <summary>A [confirm] question answered by clsDocument.Handle_Yes_No_Prompts.</summary>
    Private Sub Ask_To_Confirm(ByVal question As String)
        Temp_Storage = question
        temp_router.Function = "YES-NO"
    End Sub

    ''' <summary>Stores the text of a banner: motd (the default), login or exec.</summary>
    Public Sub Set_Banner(ByRef pRouter As router_type, ByVal kind As String, ByVal text As String)
        Select Case kind
            Case "login"
                pRouter.banner_login = text
            Case "exec"
                pRouter.banner_exec = text
            Case Else
                pRouter.banner = text
        End Select
    End Sub

    ''' <summary>The words typed from index first on, case kept (free text such as a description).</summary>
    Private Function Rest_Of_Line(ByVal first As Integer) As String
        Dim words As New List(Of String)
        For i As Integer = first To UBound(curr.cmds_with_case)
            If curr.cmds_with_case(i) <> "" Then words.Add(curr.cmds_with_case(i))
        Next
        Return Join(words.ToArray(), " ")
    End Function

    ''' <summary>The configuration mode of an interface, by the first letter of its name.</summary>
    Private Function Interface_Mode(ByVal name As String) As Short
        If InStr(name, ".") <> 0 Then Return SubIntMode
        Dim isSwitch As Boolean = Left(temp_router.Device_Type, 6) = "Switch"
        Select Case UCase(Left(name, 1))
            Case "S"
                Return SeriMode
            Case "B"
                Return BriMode
            Case "V"
                Return VlanIntMode
            Case "T"
                Return TunnMode
            Case "M"
                Return MultilinkMode
            Case "D"
                Return DialerMode
            Case "P"
                Return PortChannelMode
            Case "F", "G"
                If isSwitch Then Return FastEtherMode
        End Select
        If isSwitch Then Return EtherMode
        Return EtheMode
    End Function

    ''' <summary>Configuration commands, by mode and first word, to their handlers.</summary>
    Private Function Exec_Config_Command() As Boolean
        Dim n As Integer
        If temp_router.mode = OspfMode Then
            Select Case curr.foundcmds(1)
                Case "area", "clear", "debug", "network", "router-id", "log-adjacency-changes", "default-metric",
                     "default-information", "distance", "distribute-list", "neighbor", "passive-interface", "summary-address"
                    Api.OspfCommandHandler.ExecuteOspfCommand(temp_router, temp_router.rtr.OspfV2, curr)
                    Return True
            End Select
        End If
        If temp_router.mode = EigrpMode AndAlso Exec_Eigrp_Command() Then Return True
        If temp_router.mode = DHCPmode AndAlso Exec_DHCP_Pool_Command() Then Return True
        If temp_router.mode = KeychainKeyMode AndAlso Exec_Keychain_Key_Command() Then Return True
        If temp_router.mode = RMapMode AndAlso Exec_Route_Map_Command() Then Return True
        If (temp_router.mode = RipMode Or temp_router.mode = IgrpMode) AndAlso Exec_Rip_Igrp_Command() Then Return True
        Select Case curr.foundcmds(1)
            Case "hostname"
                If curr.a_NO_command Then
                    temp_router.hostname = If(Left(temp_router.Device_Type, 6) = "Switch", "Switch", "Router")
                Else
                    temp_router.hostname = curr.cmds_with_case(2)
                End If
            Case "clock"
                If curr.foundcmds(2) = "rate" AndAlso temp_router.current_interface_number <> 0 Then
                    ' The serial interface's clock; the running config shows it on a DCE end.
                    For Each n In temp_router.CurrentInterfaceToConfigure
                        temp_router.interface(n).clock_rate = If(curr.a_NO_command, "", curr.cmds(3))
                    Next
                    Return True
                End If
                If curr.foundcmds(2) <> "set" Then Return False
                ' clock set hh:mm:ss day month year
                SetDeviceClock(temp_router, curr.cmds(3) & ":" & curr.cmds(4) & ":" & StrConv(curr.cmds(5), VbStrConv.ProperCase) & ":" & curr.cmds(6))
            Case "shutdown"
                If temp_router.current_interface_number = 0 Then Return False
                For Each n In temp_router.CurrentInterfaceToConfigure
                    temp_router.interface(n).shutdown_state = Not curr.a_NO_command
                    If Not curr.a_NO_command Then temp_router.interface(n).line_state = "down"
                Next
            Case "banner"
                Dim text As String = Rest_Of_Line(3)
                If curr.a_NO_command Then
                    Set_Banner(temp_router, curr.foundcmds(2), "")
                ElseIf text = "" Then
                    Return False
                ElseIf InStr(2, text, Left(text, 1)) > 0 Then
                    Set_Banner(temp_router, curr.foundcmds(2), Mid(text, 2, InStr(2, text, Left(text, 1)) - 2))
                Else
                    ' The lines that follow are collected by clsDocument.Do_Banner.
                    Output(vbCrLf & "Enter TEXT message.  End with the character '" & Left(text, 1) & "'." & vbCrLf)
                    temp_router.Function = "BANNER"
                End If
            Case "ping", "traceroute"
                If curr.a_NO_command Then Return False
                Start_Ping(curr.foundcmds(1) = "traceroute")
            Case "tracert"
                ' A PC's traceroute.
                If curr.a_NO_command Then Return False
                Start_Ping(True)
            Case "ipconfig"
                ' A PC's DHCP client: /renew asks for a lease, /release gives it back; the request
                ' goes out after the command (Send_DHCP_REQUEST reads which one from curr).
                If curr.a_NO_command Or curr.foundcmds(2) = "" Then Return False
                temp_router.Function = If(Right(curr.foundcmds(2), 1) = "6", "DHCPV6_REQUEST", "DHCP_REQUEST")
            Case "setup"
                temp_router.Function = "INIT-SETUP-WIZARD"
            Case "resume"
                temp_router.Function = "RESUME-TELNET"
            Case "reload"
                If temp_router.mode <> PrivMode Then Return False
                Ask_To_Confirm("Proceed with reload? [confirm]")
            Case "erase"
                If temp_router.mode <> PrivMode Or curr.a_NO_command Then Return False
                Ask_To_Confirm("Erasing the nvram filesystem will remove all files! Continue? [confirm]")
            Case "copy", "write"
                If temp_router.mode <> PrivMode Or curr.a_NO_command Then Return False
                If curr.foundcmds(1) = "copy" And curr.foundcmds(2) = "tftp" Then
                    temp_router.Function = "INIT-COPY-TFTP"
                    Return True
                End If
                If curr.foundcmds(1) = "copy" And (curr.foundcmds(2) <> "running-config" Or curr.foundcmds(3) <> "startup-config") Then Return False
                temp_router.startup_config = cmds_show.Build_Running_Config()
                Output(vbCrLf & "Building configuration..." & vbCrLf & "[OK]" & vbCrLf)
            Case "description"
                If temp_router.current_interface_number = 0 Then Return False
                For Each n In temp_router.CurrentInterfaceToConfigure
                    temp_router.interface(n).Description = If(curr.a_NO_command, "", Rest_Of_Line(2))
                Next
            Case "ip"
                Return Exec_Ip_Command()
            Case "ipv6"
                If curr.foundcmds(2) <> "route" Then Return False
                If curr.a_NO_command Then
                    No_IP_Route()
                Else
                    temp_router.Function = "IPV6ROUTE"
                End If
            Case "clear"
                If curr.foundcmds(2) = "counters" Then
                    ClearCounters(curr)
                ElseIf curr.foundcmds(2) = "ip" And curr.foundcmds(3) = "dhcp" And curr.foundcmds(4) = "binding" Then
                    Clear_DHCP_Binding(temp_router, curr.cmds(5))
                ElseIf curr.foundcmds(2) = "arp-cache" Then
                    temp_router.Function = "CLEARARP"
                ElseIf curr.foundcmds(2) = "ip" And curr.foundcmds(3) = "ospf" Then
                    temp_router.Function = "INIT-CONFIRM-CLEAR-OSPF"
                ElseIf curr.foundcmds(2) = "ip" And curr.foundcmds(3) = "route" Then
                    temp_router.Function = "CLEARIPROUTE"
                ElseIf curr.foundcmds(2) = "ip" And curr.foundcmds(3) = "bgp" Then
                    temp_router.Function = "CLEARIPBGP"
                Else
                    Return False
                End If
            Case "access-list"
                If curr.a_NO_command And curr.foundcmds(3) = "remark" Then
                    Remove_ACL_Remark(CShort(curr.cmds(2)), Rest_Of_Line(4))
                ElseIf curr.a_NO_command Then
                    Remove_Access_List(curr.cmds(2))
                ElseIf curr.foundcmds(3) = "remark" Then
                    Add_ACL_Remark(CShort(curr.cmds(2)), Rest_Of_Line(4))
                ElseIf Val(curr.cmds(2)) < 100 Then
                    Parse_Standard_Access_List(curr)
                Else
                    Parse_Extended_Access_List(curr)
                End If
            Case "network"
                If temp_router.mode <> DHCPmode Then Return False
                Add_DHCP_Network()
            Case "aaa"
                If curr.foundcmds(2) = "authentication" Then
                    If curr.a_NO_command Then Delete_AAA_Authentication(curr) Else Add_AAA_Authentication(curr)
                ElseIf curr.foundcmds(2) = "authorization" Then
                    Add_AAA_Authorization(curr)
                Else
                    Return False
                End If
            Case "tacacs"
                ' tacacs add NAME password PASS [enable PASS] | delete NAME password PASS | list:
                ' the TACACS+ user database of the device.
                Select Case curr.foundcmds(2)
                    Case "add"
                        Add_Tacacs_User(curr)
                    Case "delete"
                        Delete_Tacacs_User(curr)
                    Case "list"
                        List_Tacacs_Users()
                    Case Else
                        Return False
                End Select
            Case "username"
                If Not curr.a_NO_command Then Return False
                Remove_Username()
            Case "standby", "vrrp"
                HSRP_VRRP_Command()
            Case "dialer-list"
                If curr.a_NO_command Then
                    Remove_Dialer_List(curr.cmds(2), curr.cmds(4), curr.cmds(5))
                Else
                    Add_Dialer_List(curr)
                End If
            Case "dialer"
                If curr.foundcmds(2) <> "map" Then Return False
                Dialer_Map_Commands()
            Case "frame-relay"
                If curr.foundcmds(2) = "map" Then
                    If curr.a_NO_command Then Remove_Frame_Map(curr.cmds(4)) Else add_frame_map()
                ElseIf curr.foundcmds(2) = "interface-dlci" Then
                    If curr.a_NO_command Then Remove_DlCI(curr.cmds(3)) Else Add_DLCI()
                Else
                    Return False
                End If
            Case "set"
                If temp_router.mode <> CryptoMapMode Then Return False
                If curr.foundcmds(2) = "peer" Then
                    If curr.a_NO_command Then Clear_Crypto_Map_Peer(curr) Else Add_Crypto_Map_Peer(curr)
                ElseIf curr.foundcmds(2) = "transform-set" Then
                    If curr.a_NO_command Then Clear_Crypto_Map_TS() Else Add_Crypto_Map_TS(curr)
                Else
                    Return False
                End If
            Case "policy-map"
                If curr.a_NO_command Then Return False
                Edit_Policy_Map(curr.cmds_with_case(2), temp_router)
                Set_Mode(PmapMode)
            Case "class"
                If temp_router.mode <> PmapMode Or curr.a_NO_command Then Return False
                Config_Pmap_Class_Action(curr, temp_router)
            Case "fair-queue", "random-detect"
                If temp_router.mode <> PmapModeC Then Return False
                Set_Class_Map_Strategy(curr)
            Case "authorization"
                If temp_router.mode <> VtyMode Then Return False
                Set_Vty_Authorization(curr)
            Case "redistribute"
                If temp_router.mode <> RipMode And temp_router.mode <> IgrpMode And temp_router.mode <> EigrpMode And temp_router.mode <> OspfMode Then Return False
                Setup_or_Remove_Redistribution()
            Case "crypto"
                If Not curr.a_NO_command Then
                    If curr.foundcmds(2) <> "isakmp" Or curr.foundcmds(3) <> "policy" Or Not IsNumeric(curr.cmds(4)) Then Return False
                    Enter_Isakmp_Policy(CShort(curr.cmds(4)))
                ElseIf curr.foundcmds(2) = "ipsec" And curr.foundcmds(3) = "transform-set" Then
                    Clear_Transform_Set(curr)
                ElseIf curr.foundcmds(2) = "isakmp" And curr.foundcmds(3) = "key" Then
                    Clear_Isakmp_Key(curr)
                Else
                    Return False
                End If
            Case "encryption", "hash", "authentication", "group", "lifetime"
                If temp_router.mode <> IsaKmpMode Then Return False
                Set_Isakmp_Policy_Value()
            Case "bandwidth"
                If temp_router.mode <> PmapModeC Then Return False
                Set_Class_Map_Bandwidth(curr)
            Case "priority"
                If temp_router.mode <> PmapModeC Then Return False
                Set_Class_Map_Priority(curr)
            Case "service-policy"
                Config_Service_Policy()
            Case "queue-list"
                Queue_List_Cmds(curr)
            Case "track"
                ' no track <n>: the tracked object goes, and with it from every HSRP group.
                If Not curr.a_NO_command Or Not IsNumeric(curr.cmds(2)) Then Return False
                temp_router.TrackObjects.Remove(CInt(curr.cmds(2)))
                HSRP_VRRP_Remove_Track_From_All_Groups(temp_router, CInt(curr.cmds(2)))
            Case "key"
                Return Exec_Key_Command()
            Case "route-map"
                Route_Map_Command()
            Case "ntp"
                Return Exec_Ntp_Command()
            Case "ppp"
                ' ppp multilink [group <n> | interleave] on the interfaces being configured.
                If curr.foundcmds(2) <> "multilink" Or temp_router.current_interface_number = 0 Then Return False
                For Each n In temp_router.CurrentInterfaceToConfigure
                    Select Case curr.foundcmds(3)
                        Case ""
                            SetPPPMultilinkStatus(temp_router, n, Not curr.a_NO_command)
                        Case "group"
                            SetMultilinkGroup(temp_router, n, If(curr.a_NO_command, 0, CInt(Val(curr.cmds(4)))))
                        Case "interleave"
                            SetMultilinkInterleaveStatus(temp_router, n, Not curr.a_NO_command)
                        Case Else
                            Return False
                    End Select
                Next
            Case "mls"
                If curr.foundcmds(2) <> "qos" Or curr.foundcmds(3) <> "trust" Or temp_router.current_interface_number = 0 Then Return False
                For Each n In temp_router.CurrentInterfaceToConfigure
                    SetMlsQosInterface(temp_router, n, curr)
                Next
            Case Else
                Return False
        End Select
        Return True
    End Function

    Private Function Exec_Ip_Command() As Boolean
        Select Case curr.foundcmds(2)
            Case "address"
                If temp_router.current_interface_number = 0 Then Return False
                If curr.a_NO_command Then
                    ip_address_set_interface(temp_router, temp_router.current_interface_number, "", "")
                ElseIf Is_Command_Allowed(curr.cmds(3), curr.cmds(4), "") Then
                    ip_address_set_interface(temp_router, temp_router.current_interface_number, curr.cmds(3), curr.cmds(4))
                End If
                Set_Rip_Igrp_Interfaces()
            Case "access-group"
                ' ip access-group <list> in|out on the interfaces being configured.
                If temp_router.current_interface_number = 0 Or (curr.foundcmds(4) <> "in" And curr.foundcmds(4) <> "out") Then Return False
                For Each n As Integer In temp_router.CurrentInterfaceToConfigure
                    If curr.foundcmds(4) = "in" Then
                        temp_router.interface(n).access_list_ip_inbound = If(curr.a_NO_command, "", curr.cmds_with_case(3))
                    Else
                        temp_router.interface(n).access_list_ip_outbound = If(curr.a_NO_command, "", curr.cmds_with_case(3))
                    End If
                Next
            Case "helper-address"
                ' DHCP requests heard on the interface are relayed to this server.
                If temp_router.current_interface_number = 0 Or Not (curr.a_NO_command Or Ip_Routines.Is_Ip_Valid(curr.cmds(3))) Then Return False
                For Each n As Integer In temp_router.CurrentInterfaceToConfigure
                    temp_router.interface(n).dhcp_helper_Address = If(curr.a_NO_command, "", curr.cmds(3))
                Next
            Case "route"
                If curr.a_NO_command Then
                    No_IP_Route()
                    Return True
                End If
                ' Added after the command by clsDocument through ParseIPRouteCommand.
                temp_router.Function = "IPROUTE"
            Case "host"
                If Not curr.a_NO_command Then Return False
                Remove_IP_HOST()
            Case "dhcp"
                If curr.foundcmds(3) = "excluded-address" Then
                    Dim high As String = If(curr.cmds(5) = "", curr.cmds(4), curr.cmds(5))
                    If curr.a_NO_command Then
                        Remove_DHCP_Excluded_Address(curr.cmds(4), high)
                    Else
                        Add_DHCP_Excluded_Address(curr.cmds(4), high)
                    End If
                ElseIf curr.foundcmds(3) = "pool" Then
                    If curr.a_NO_command Then
                        Remove_DHCP_Pool()
                    Else
                        Enter_DHCP_Pool(curr.cmds_with_case(4))
                    End If
                Else
                    Return False
                End If
            Case "ospf"
                If temp_router.current_interface_number = 0 Then Return False
                Api.OspfCommandHandler.ConfigureInterfaceCommand(temp_router, temp_router.rtr.OspfV2, temp_router.current_interface_number, curr)
            Case "authentication"
                Return Ip_Authentication_Eigrp()
            Case "summary-address"
                Return Ip_Summary_Address_Eigrp()
            Case "prefix-list"
                Return Ip_Prefix_List()
            Case "igmp"
                If curr.foundcmds(3) <> "join-group" Then Return False
                If curr.a_NO_command Then Remove_Igmp_Group(curr.cmds(4)) Else Add_Igmp_Group(curr.cmds(4))
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>show commands, to the builders of the modules.</summary>
    Private Function Exec_Show_Command() As Boolean
        If curr.foundcmds(1) <> "show" Or curr.a_NO_command Then Return False
        Select Case curr.foundcmds(2)
            Case "running-config"
                Output(cmds_show.Build_Running_Config())
            Case "clock"
                Output(vbCrLf & cmds_show.build_show_clock() & vbCrLf)
            Case "arp"
                temp_router.Function = "SHOWARP"
            Case "glbp"
                Output(Api.GlbpReport.BuildGlbpSummary(temp_router))
            Case "standby"
                Output(Build_Show_Standby_Brief())
            Case "track"
                Output(Build_Show_Track())
            Case "key"
                If curr.foundcmds(3) <> "chain" Then Return False
                Output(If(curr.cmds(4) = "", GetShowKeyChain(temp_router), GetShowKeyChainSpecific(temp_router, curr.cmds_with_case(4))))
            Case "dhcp"
                ' What this device, a DHCP client, was given: its servers and its leases.
                If curr.foundcmds(3) = "server" Then
                    Output(Build_Show_DHCP_Server())
                ElseIf curr.foundcmds(3) = "lease" Then
                    Output(Build_Show_DHCP_Lease())
                Else
                    Return False
                End If
            Case "class-map"
                Output(Show_Class_Map(temp_router, curr.cmds_with_case(3)))
            Case "policy-map"
                If curr.foundcmds(3) = "interface" Then
                    Output(Show_Policy_Interface(curr))
                Else
                    Output(Show_Policy_Map(temp_router, curr.cmds_with_case(3)))
                End If
            Case "crypto"
                Output(crypto_show(curr))
            Case "isdn"
                Isdn_Show(curr)
            Case "etherchannel"
                If curr.foundcmds(3) <> "load-balance" Then Return False
                Output(ShowEtherchannelLoadBalance(temp_router))
            Case "ipv6"
                Select Case curr.foundcmds(3)
                    Case "route"
                        Output(build_show_ipv6_route())
                    Case "protocols"
                        Output(Build_Show_IPv6_Protocols())
                    Case "rip"
                        If curr.foundcmds(4) = "next-hops" Then
                            Output(GetShowIPv6RipNextHops(temp_router))
                        ElseIf curr.foundcmds(4) = "database" Then
                            Output(GetShowIPv6RipDatabase(temp_router))
                        Else
                            Output(GetShowIPv6Rip(temp_router))
                        End If
                    Case "dhcp"
                        Select Case curr.foundcmds(4)
                            Case "binding"
                                Output(Build_show_ipv6_dhcp_binding(temp_router))
                            Case "interface"
                                Output(Build_show_ipv6_dhcp_interface(temp_router))
                            Case "pool"
                                Output(Api.Ipv6Helpers.BuildDhcpv6PoolSummary(temp_router))
                            Case Else
                                Output(Api.Ipv6Helpers.BuildDhcpv6Duid(temp_router))
                        End Select
                    Case "interface"
                        If curr.foundcmds(4) = "brief" Then
                            Output(build_show_ipv6_int_brief())
                        Else
                            Output(build_show_ipv6_int())
                        End If
                    Case Else
                        Return False
                End Select
            Case "ip"
                Select Case curr.foundcmds(3)
                    Case "route"
                        Output(cmds_show.build_show_ip_route(temp_router))
                    Case "interface"
                        If curr.foundcmds(4) <> "brief" Then Return False
                        Output(vbCrLf & cmds_show.build_show_ip_int_brief(temp_router))
                    Case "dhcp"
                        Select Case curr.foundcmds(4)
                            Case "binding"
                                Output(Build_Show_DHCP_Bindings(temp_router))
                            Case "pool"
                                Output(Build_Show_DHCP_Pool(temp_router))
                            Case "server"
                                Output(Build_Show_DHCP_serv_stats(temp_router))
                            Case "lease"
                                Output(Build_Show_DHCP_Lease())
                            Case Else
                                Return False
                        End Select
                    Case "bgp"
                        Output(Show_Ip_Bgp())
                    Case "prefix-list"
                        Output(Show_Ip_Prefix_List())
                    Case "ospf"
                        Select Case curr.foundcmds(4)
                            Case "neighbor"
                                Output(temp_router.rtr.OspfV2.ShowNeighbors())
                            Case "database"
                                Output(temp_router.rtr.OspfV2.ShowDatabase())
                            Case "interface"
                                Output(temp_router.rtr.OspfV2.ShowInterface())
                            Case Else
                                Output(temp_router.rtr.OspfV2.ShowOspf())
                        End Select
                    Case Else
                        Return False
                End Select
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>The set/show/clear commands of the Catalyst 5000.</summary>
    Private Function Exec_Cat_Command() As Boolean
        Select Case curr.foundcmds(1)
            Case "enable"
                If temp_router.mode <> SUserMode Then Return False
                Set_Mode(SwitchMode)
            Case "disable"
                Set_Mode(SUserMode)
            Case "set"
                Select Case curr.foundcmds(2)
                    Case "vtp"
                        Select Case curr.foundcmds(3)
                            Case "domain"
                                Set_Cat_VTP_Domain(curr.cmds_with_case(4), curr.cmds(6))
                            Case "mode"
                                Set_Cat_VTP_Mode(curr.cmds(4))
                            Case "pruning"
                                Set_VTP_Pruning(curr.cmds(4))
                            Case "trap"
                                Set_VTP_Trap(curr.cmds(4))
                            Case Else
                                Return False
                        End Select
                    Case "spantree"
                        Cat_Set_Spantree(curr.foundcmds(3), curr.cmds(4), curr.cmds(5))
                    Case Else
                        Return False
                End Select
            Case "clear"
                If curr.foundcmds(2) <> "config" Then Return False
                Clear_Cat_Config()
            Case "show"
                Select Case curr.foundcmds(2)
                    Case "version"
                        Output(build_cat_show_ver())
                    Case "vtp"
                        Output(Cat_Show_VTP_Domain())
                    Case "config"
                        Output(Cat_Show_Config())
                    Case "trunk"
                        Output(Cat_Show_Trunk(curr.cmds(3)))
                    Case "port"
                        Output(Build_Show_Port_Specific())
                    Case "spantree"
                        If curr.foundcmds(3) = "summary" Then
                            Output(Cat_Show_Spantree_Summary())
                        ElseIf curr.foundcmds(3) = "blockedports" Then
                            Output(Cat_Show_Blocked_Ports())
                        ElseIf curr.foundcmds(3) = "portvlancost" Then
                            Output(Cat_Show_Spantree_portvlancost(curr.cmds(4)))
                        ElseIf curr.cmds(3) = "" Then
                            Output(Cat_Show_Spantree())
                        Else
                            Output(Cat_Show_Spantree_Specific(curr.cmds(3)))
                        End If
                    Case Else
                        Return False
                End Select
            Case Else
                Return False
        End Select
        Return True
    End Function

End Module
End Namespace
