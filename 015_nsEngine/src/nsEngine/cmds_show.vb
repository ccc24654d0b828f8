Option Strict Off
Option Explicit On

Imports System.Globalization
Imports VB = Microsoft.VisualBasic
Imports System.Text

Namespace nsEngine
''' <summary>
''' Show-command text built from the active device (temp_router).
''' </summary>
Friend Module cmds_show

    Private ReadOnly mRandom As New Random()

    ''' <summary>
    ''' A random whole number between the two bounds, both included, in either order, as text (it
    ''' goes into output and into numbers alike).
    ''' </summary>
    Public Function Rand(ByVal pBound1 As Double, ByVal pBound2 As Double) As String
        Dim low As Long = CLng(Math.Min(pBound1, pBound2))
        Dim high As Long = CLng(Math.Max(pBound1, pBound2))
        SyncLock mRandom
            Return CStr(low + CLng(Math.Floor(mRandom.NextDouble() * (high - low + 1))))
        End SyncLock
    End Function

    ''' <summary>
    ''' The active device's clock as "show clock" prints it, e.g. "10:15:32.123 UTC Mon Mar 1
    ''' 1993": the time set with "clock set" plus the engine seconds since, or, when it was never
    ''' set, "*" and the engine seconds since 00:00 on Mar 1 1993.
    ''' </summary>
    Public Function build_show_clock() As String
        Dim clock = temp_router.clock
        Dim start As Date = New Date(1993, 3, 1)
        Dim elapsed As Integer = Krang_Time
        Dim prefix As String = "*"
        If clock.clock_is_set Then
            Dim setAt As Date
            Dim text As String = String.Format(CultureInfo.InvariantCulture, "{0} {1} {2} {3}:{4}:{5}", clock.clock_month, clock.clock_day, clock.clock_year, clock.clock_hour, clock.clock_minute, clock.clock_second)
            If Date.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, setAt) Then
                start = setAt
                elapsed = Krang_Time - clock.krang_time_at_setting
                prefix = ""
            End If
        End If
        Dim now As Date = start.AddSeconds(elapsed).AddMilliseconds(Date.Now.Millisecond)
        Return prefix & now.ToString("HH:mm:ss.fff 'UTC' ddd MMM d yyyy", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The running configuration of the active device: global settings, DHCP, QoS maps, crypto,
    ''' VLANs, one block per interface, routing processes, static routes, access lists, prefix
    ''' lists, route maps, the traffic generator, the console, aux and vty lines and NTP, ending
    ''' with "end".
    ''' It starts with a line break so that callers can put it after their header.
    ''' </summary>
    Public Function Build_Running_Config() As String
        Dim r As router_type = temp_router
        Dim sb As New StringBuilder
        sb.Append(vbCrLf & "!" & vbCrLf)
        If Not String.IsNullOrEmpty(r.ServiceDebugConfiguration) Then sb.Append(r.ServiceDebugConfiguration & vbCrLf)
        If Not String.IsNullOrEmpty(r.ServiceLogConfiguration) Then sb.Append(r.ServiceLogConfiguration & vbCrLf)
        sb.Append(If(r.service_password_encrypt, "service password-encryption", "no service password-encryption") & vbCrLf)
        sb.Append("!" & vbCrLf)
        sb.Append("hostname " & r.hostname & vbCrLf)
        sb.Append("!" & vbCrLf)
        If Not String.IsNullOrEmpty(r.enable_password) Then sb.Append("enable password " & r.enable_password & vbCrLf & "!" & vbCrLf)
        If Not String.IsNullOrEmpty(r.ip_domain_name) Then sb.Append("ip domain-name " & r.ip_domain_name & vbCrLf)
        If Not r.ip_domain_lookup AndAlso r.Device_Type <> "pc" Then sb.Append("no ip domain-lookup" & vbCrLf)
        If r.Device_Type = "router" AndAlso Not r.cef_enabled Then sb.Append("no ip cef" & vbCrLf)
        sb.Append("!" & vbCrLf)
        sb.Append(RunningConfigDhcp(r))
        sb.Append(cmds_queuing.Build_Class_Map_Config(r))
        sb.Append(cmds_queuing.Build_Policy_Map_Config(r))
        If r.Device_Type = "router" Then sb.Append(cmds_crypto.Build_Crypto_Config(r))
        sb.Append(RunningConfigVlans(r))

        For i As Integer = 1 To r.number_of_interfaces + r.number_of_Created_Interfaces
            If r.interface(i).interface_type = "IPV6" Then Continue For
            sb.Append(RunningConfigInterface(r, i))
            sb.Append("!" & vbCrLf)
        Next

        sb.Append(RunningConfigEigrp(r))
        If r.rtr.rip_enabled Then
            sb.Append("router rip" & vbCrLf)
            If r.rtr.rip_v2_enabled Then sb.Append(" version 2" & vbCrLf)
            For n As Integer = 1 To r.rtr.rip_number_of_networks
                sb.Append(" network " & r.rtr.rip_networks(n) & vbCrLf)
            Next
            If r.rtr.rip_v2_enabled AndAlso Not r.rtr.rip_auto_summary Then sb.Append(" no auto-summary" & vbCrLf)
            sb.Append("!" & vbCrLf)
        End If
        If r.rtr.OspfV2 IsNot Nothing Then
            Dim ospf As String = r.rtr.OspfV2.GetRunningConfig()
            If Not String.IsNullOrEmpty(ospf) Then sb.Append(ospf & vbCrLf)
        End If
        sb.Append(RunningConfigBgp(r))

        If r.Device_Type = "router" OrElse r.Switch.ip_Routing_Enabled Then sb.Append("ip classless" & vbCrLf)
        For i As Integer = 1 To r.static_routes_number_of
            With r.static_routes(i)
                If .network Is Nothing OrElse .network.Contains(":") Then Continue For
                sb.Append("ip route " & .network & " " & .Subnet & " " & .next_hop)
                If Not String.IsNullOrEmpty(.admin_distance) AndAlso .admin_distance <> "1" Then sb.Append(" " & .admin_distance)
                sb.Append(vbCrLf)
            End With
        Next
        If VB.Left(UCase(r.Device_Type), 6) = "SWITCH" AndAlso Not String.IsNullOrEmpty(r.Switch.default_gateway) Then
            sb.Append("ip default-gateway " & r.Switch.default_gateway & vbCrLf)
        End If
        Dim staticMacs As String = If(VB.Left(UCase(r.Device_Type), 6) = "SWITCH", Various_Functions.GetStaticMacShowRun(r, temp_rlocal, r.Device_Type), "")
        If Not String.IsNullOrWhiteSpace(staticMacs) Then sb.Append(staticMacs & vbCrLf)
        sb.Append("!" & vbCrLf)
        sb.Append(RunningConfigAccessLists(r, False))
        sb.Append(RunningConfigPrefixLists(r))
        sb.Append(RunningConfigAccessLists(r, True))
        sb.Append(RunningConfigRouteMaps(r))
        If r.TrafficGenerator IsNot Nothing Then
            Dim generator As String = r.TrafficGenerator.ShowRun()
            If Not String.IsNullOrEmpty(generator) Then sb.Append(generator & "!" & vbCrLf)
        End If

        If Not String.IsNullOrEmpty(r.banner) Then sb.Append("banner motd " & r.banner & vbCrLf & "!" & vbCrLf)
        If r.Device_Type <> "pc" Then
            sb.Append("line con 0" & vbCrLf)
            If Not String.IsNullOrEmpty(r.console_password) Then sb.Append(" password " & r.console_password & vbCrLf)
            If r.console_login Then sb.Append(" login" & vbCrLf)
            sb.Append("line aux 0" & vbCrLf)
            If Not String.IsNullOrEmpty(r.aux_password) Then sb.Append(" password " & r.aux_password & vbCrLf)
            If r.aux_login Then sb.Append(" login" & vbCrLf)
            sb.Append("line vty 0 4" & vbCrLf)
            If Not String.IsNullOrEmpty(r.vty_password) Then sb.Append(" password " & r.vty_password & vbCrLf)
            If r.vty_login_local Then
                sb.Append(" login local" & vbCrLf)
            ElseIf r.vty_login_set Then
                sb.Append(" login" & vbCrLf)
            End If
            sb.Append("!" & vbCrLf)
        End If
        If r.ntp IsNot Nothing Then
            Dim ntp As String = r.ntp.GetRunningConfig()
            If Not String.IsNullOrEmpty(ntp) Then sb.Append(ntp & "!" & vbCrLf)
        End If
        sb.Append("end" & vbCrLf)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' One interface block of the running configuration.
    ''' </summary>
    Friend Function RunningConfigInterface(ByRef r As router_type, ByVal i As Integer) As String
        Dim sb As New StringBuilder
        Dim isSwitch As Boolean = VB.Left(UCase(r.Device_Type), 6) = "SWITCH"
        With r.interface(i)
            sb.Append("interface " & .interface_name_pretty.Replace(" ", "") & vbCrLf)
            If Not String.IsNullOrEmpty(.Description) Then sb.Append(" description " & .Description & vbCrLf)
            Dim switchPort As Boolean = isSwitch AndAlso i <= r.number_of_interfaces AndAlso Not .Switchport_Disabled
            If switchPort Then
                If .trunk = "on" Then
                    sb.Append(" switchport mode trunk" & vbCrLf)
                ElseIf Not String.IsNullOrEmpty(.vlan) AndAlso .vlan <> "1" Then
                    sb.Append(" switchport access vlan " & .vlan & vbCrLf)
                End If
            ElseIf Not String.IsNullOrEmpty(.ip_Address) Then
                sb.Append(" ip address " & .ip_Address & " " & .subnet_mask & vbCrLf)
            ElseIf r.Device_Type <> "pc" Then
                sb.Append(" no ip address" & vbCrLf)
            End If
            If Not String.IsNullOrEmpty(.access_list_ip_inbound) Then sb.Append(" ip access-group " & .access_list_ip_inbound & " in" & vbCrLf)
            If Not String.IsNullOrEmpty(.access_list_ip_outbound) Then sb.Append(" ip access-group " & .access_list_ip_outbound & " out" & vbCrLf)
            If Not String.IsNullOrEmpty(.dhcp_helper_Address) Then sb.Append(" ip helper-address " & .dhcp_helper_Address & vbCrLf)
            If .Tunnel IsNot Nothing Then sb.Append(NhrpProtocol.ConfigWriter.FormatConfig(.Tunnel.NhrpClient))
            If .Nbar IsNot Nothing Then
                Dim nbar As String = .Nbar.ShowRun(" ")
                If Not String.IsNullOrEmpty(nbar) Then sb.Append(nbar.TrimEnd(ControlChars.Cr, ControlChars.Lf) & vbCrLf)
            End If
            If .OspfInterface IsNot Nothing Then
                Dim ospf As String = .OspfInterface.ShowRunningConfig(" ")
                If Not String.IsNullOrEmpty(ospf) Then sb.Append(ospf)
            End If
            If .encapsulation <> "" AndAlso .encapsulation <> "HDLC" AndAlso .encapsulation <> "ARPA" Then sb.Append(" encapsulation " & LCase(.encapsulation) & vbCrLf)
            If Not String.IsNullOrEmpty(.Bandwidth) Then sb.Append(" bandwidth " & .Bandwidth & vbCrLf)
            If .shutdown_state Then sb.Append(" shutdown" & vbCrLf)
            If .is_DCE AndAlso Not String.IsNullOrEmpty(.clock_rate) Then sb.Append(" clock rate " & .clock_rate & vbCrLf)
            For m As Integer = 1 To .num_of_crypto_maps
                sb.Append(" crypto map " & .crypto_map(m) & vbCrLf)
            Next
            If Not String.IsNullOrEmpty(.service_policy.input_policy) Then sb.Append(" service-policy input " & .service_policy.input_policy & vbCrLf)
            If Not String.IsNullOrEmpty(.service_policy.output_policy) Then sb.Append(" service-policy output " & .service_policy.output_policy & vbCrLf)
        End With
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The "redistribute" lines of the routing process whose protocol letter is pProtocol (R, D,
    ''' O, i, I, B), one per line with a leading space: static, connected, then each protocol
    ''' redistributed into it with its process number, metric, "subnets" and route map.
    ''' </summary>
    Public Function Show_REdistribution_Commands(ByRef pRouter As router_type, ByVal pProtocol As String) As String
        Dim sb As New StringBuilder
        If pRouter.rtr.REDISTRIBUTION Is Nothing Then Return ""
        For i As Integer = 1 To UBound(pRouter.rtr.REDISTRIBUTION)
            With pRouter.rtr.REDISTRIBUTION(i)
                If .Protocol <> pProtocol Then Continue For
                Dim suffix As String = ""
                If Not String.IsNullOrEmpty(.metric) Then suffix &= " metric " & .metric
                If .redistribute_subnets Then suffix &= " subnets"
                If Not String.IsNullOrEmpty(.Route_Map) Then suffix &= " route-map " & .Route_Map
                If .redistribute_static Then sb.Append(" redistribute static" & suffix & vbCrLf)
                If .Redistribute_connected Then sb.Append(" redistribute connected" & suffix & vbCrLf)
                If .ForWhatProtocol Is Nothing Then Continue For
                For k As Integer = 1 To UBound(.ForWhatProtocol)
                    If String.IsNullOrEmpty(.ForWhatProtocol(k)) Then Continue For
                    Dim source As String = LCase(IP_Functions.Return_Protocol_Name(.ForWhatProtocol(k)))
                    If .ForWhatProtocolAsNum IsNot Nothing AndAlso k <= UBound(.ForWhatProtocolAsNum) AndAlso .ForWhatProtocolAsNum(k) > 0 Then source &= " " & .ForWhatProtocolAsNum(k)
                    sb.Append(" redistribute " & source & suffix & vbCrLf)
                Next
            End With
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' One interface's block of the running configuration, for "show running-config interface":
    ''' the interface lines and the closing "!". The remaining arguments are the caller's list
    ''' positions, which a single interface does not need.
    ''' </summary>
    Public Function Build_Running_Config_Interfaces_Specific(ByRef pRouter As router_type, ByVal pInterfaceNumber As Integer, ByVal pFirst As Integer, ByVal pLast As Integer, ByVal pDepth As Integer, ByVal pAll As Boolean) As String
        If pInterfaceNumber < 1 OrElse pInterfaceNumber > pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces Then Return ""
        Return RunningConfigInterface(pRouter, pInterfaceNumber) & "!" & vbCrLf
    End Function

    ''' <summary>
    ''' "show ip interface brief": one line per interface with its address (or "unassigned"),
    ''' how it was set, and its line and protocol states ("administratively down" when shut).
    ''' </summary>
    Public Function build_show_ip_int_brief(ByRef pRouter As router_type) As String
        Dim sb As New StringBuilder
        sb.Append("Interface                  IP-Address      OK? Method Status                Protocol" & vbCrLf)
        For i As Integer = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            With pRouter.interface(i)
                If .interface_type = "IPV6" OrElse String.IsNullOrEmpty(.interface_name_pretty) Then Continue For
                Dim address As String = If(String.IsNullOrEmpty(.ip_Address), "unassigned", .ip_Address)
                Dim method As String = If(String.IsNullOrEmpty(.ip_Address), "unset", If(String.IsNullOrEmpty(.dhcp_info), "manual", "DHCP"))
                Dim status As String = If(.shutdown_state, "administratively down", If(.line_state = "up", "up", "down"))
                Dim protocol As String = If(.protocol_state = "up", "up", "down")
                sb.Append(String.Format("{0,-27}{1,-16}YES {2,-7}{3,-22}{4}", .interface_name_pretty.Replace(" ", ""), address, method, status, protocol) & vbCrLf)
            End With
        Next
        Return sb.ToString()
    End Function

End Module
End Namespace
