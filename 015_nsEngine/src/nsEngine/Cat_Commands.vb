' Builds the text replies of a simulated switch's set, show, clear and save commands, and applies
' the settings those commands change, all against the current device record temp_router. The
' setter subs (VTP trap, pruning, domain and mode, spanning-tree values, and Clear_Cat_Config)
' write into temp_router and temp_router.Switch. The show and save functions read those same
' fields back, so a value set here appears in the next Cat_Show_Config, Cat_Show_VTP_Domain or
' Cat_Show_Spantree output. Most builders return their text, while Set_Cat_VTP_Domain and
' Set_Cat_VTP_Mode, and Build_Show_Port_Specific when no port matches, put a message in
' show_output and raise show_output_exist for the caller to print. Ports are found by a linear
' scan of Interface(1..number_of_interfaces) comparing interface_name_pretty with the typed port
' text, and Cat_Show_Config and Cat_Save_Config share the same VTP, VLAN and trunk emission rules,
' so a change to one usually needs the same change in the other.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace nsEngine
Module Cat_Commands

    Private cmd As String
    Private routine As String

    Public Function build_cat_show_ver() As String
        Dim time_Str As String
        build_cat_show_ver = "" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "WS-C" & temp_router.Model & " Selnero Operating Simulation Software (BOSS), Version 15.b" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "Copyright (c) 1998-" & COPYRIGHT & " by Selnero Software" & vbCrLf & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "Simulated System Bootstrap Version: 2.1" & vbCrLf & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "Simulated Hardware Version: 1.8  Model: WS-C5002" & vbCrLf & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "Mod Port Model      Serial #  Versions" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "--- ---- ---------- --------- ----------------------------------------" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "1   2    WS-X5009   002678785 Hw : 1.8" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "                              Fw : 2.1" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "                              Fw1: 2.1" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "                              Sw : 4.5(5)" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "2   12   WS-X5213A  007403981 Hw : 2.1" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "                              Fw : 3.1(1)" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "                              Sw : 4.5(5)" & vbCrLf & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "   Sim-DRAM                Sim-FLASH               Sim-NVRAM" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "Module Total   Used    Free    Total   Used    Free    Total Used  Free" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "------ ------- ------- ------- ------- ------- ------- ----- ----- -----" & vbCrLf
        build_cat_show_ver = build_cat_show_ver & "1       20480K  10036K  10444K   4096K   3584K    512K  256K  107K  149K" & vbCrLf & vbCrLf
        ' Format_Time is called with the Verbose option on Krang_Time, and the fixed text 1
        ' minute(s) is then appended to whatever it returns, so the trailing minute count in the
        ' uptime line is always 1.
        time_Str = Format_Time(Krang_Time, Various_Functions.SelectionOption.Verbose)
        time_Str = time_Str & "1 minute(s)"
        build_cat_show_ver = build_cat_show_ver & "Uptime is " & time_Str & vbCrLf
    End Function

    ''' <summary>
    ''' Renders the management-interface listing: a fixed sl0 entry with zero addresses, then sc0
    ''' with a VLAN plus the IP address, netmask and broadcast from temp_router.Switch. No As clause
    ''' is given, so under Option Strict Off the function returns an Object holding the String, and
    ''' the text ends without a line break after the broadcast address.
    ''' </summary>
    Public Function build_cat_show_interface()
        build_cat_show_interface = "" & vbCrLf
        build_cat_show_interface = build_cat_show_interface & "sl0: flags=51<UP,POINTOPOINT,RUNNING>" & vbCrLf
        build_cat_show_interface = build_cat_show_interface & "        slip 0.0.0.0 dest 0.0.0.0" & vbCrLf
        build_cat_show_interface = build_cat_show_interface & "sc0: flags=63<UP,BROADCAST,RUNNING>" & vbCrLf
        ' The sc0 VLAN shown is taken from the first interface's vlan field, not from
        ' Switch.management_vlan, so changing the management VLAN alone does not change this line.
        build_cat_show_interface = build_cat_show_interface & "        vlan " & temp_router.Interface(1).vlan
        build_cat_show_interface = build_cat_show_interface & " inet " & temp_router.Switch.ip_Address & " netmask "
        build_cat_show_interface = build_cat_show_interface & temp_router.Switch.subnet_mask
        build_cat_show_interface = build_cat_show_interface & " broadcast " & temp_router.Switch.broadcast
    End Function

    ''' <summary>
    ''' Sets the VTP trap flag from a keyword: enable turns it on, disable turns it off, and an
    ''' empty string or any other word leaves the flag as it was. Status is ByRef but never
    ''' assigned, so the caller's string is not altered.
    ''' </summary>
    Public Sub Set_VTP_Trap(ByRef Status As String)
        If Status = "enable" Then
            temp_router.Switch.vtp_trap_enabled = True
        ElseIf Status = "disable" Then
            temp_router.Switch.vtp_trap_enabled = False
        ElseIf Status = "" Then
        End If
    End Sub

    ''' <summary>
    ''' Same keyword rule as Set_VTP_Trap, applied to vtp_pruning_enabled; Cat_Show_VTP_Domain,
    ''' Cat_Show_Config and Cat_Save_Config all read this flag to print the pruning state.
    ''' </summary>
    Public Sub Set_VTP_Pruning(ByRef Status As String)
        If Status = "enable" Then
            temp_router.Switch.vtp_pruning_enabled = True
        ElseIf Status = "disable" Then
            temp_router.Switch.vtp_pruning_enabled = False
        ElseIf Status = "" Then
        End If
    End Sub

    ''' <summary>
    ''' Applies a VTP domain name and, optionally, a mode, then prepares the confirmation message.
    ''' The mode is checked first: a non-empty mode other than client, server or transparent, in any
    ''' letter case, makes the sub return before the domain name or any output is touched. A valid
    ''' mode is stored capitalised, e.g. SERVER becomes Server; an empty mode leaves vtp_mode
    ''' unchanged and only the domain is applied.
    ''' </summary>
    Public Sub Set_Cat_VTP_Domain(ByRef Name As String, ByRef mode As String)
        Dim temp_old_domain As String
        'set the mode
        If mode <> "" Then
            If LCase(mode) = "client" Then
                temp_router.Switch.vtp_mode = "Client"
            ElseIf LCase(mode) = "server" Then
                temp_router.Switch.vtp_mode = "Server"
            ElseIf LCase(mode) = "transparent" Then
                temp_router.Switch.vtp_mode = "Transparent"
            Else
                Exit Sub
            End If
        End If
        ' The previous domain name is captured before it is overwritten, because both the revision
        ' reset and the 2900 message compare against it. A stored name of NULL is carried through
        ' as the text NULL.
        If temp_router.Switch.vtp_name = "NULL" Then
            temp_old_domain = "NULL"
        Else
            temp_old_domain = temp_router.Switch.vtp_name
        End If
        temp_router.Switch.vtp_name = Name
        ' vtp_on is set on every call that gets past the mode check, even when Name repeats the
        ' current domain or is empty.
        temp_router.Switch.vtp_on = True
        'If the domain's are different reset the revision number to 0
        If Loading_config = False Then
            If temp_old_domain <> temp_router.Switch.vtp_name Then
                temp_router.Switch.vtp_revision = 0
            End If
        End If
        temp_router.show_output = vbCrLf & vbCrLf & "VTP domain " & temp_router.Switch.vtp_name & " modified" & vbCrLf
        ' The generic modified message is written for every device, but show_output_exist is
        ' raised here only when the device is neither a Switch1900 nor a 2900 series, so for a
        ' Switch1900 this sub stores the text without raising the flag.
        If temp_router.Device_Type <> "Switch1900" And temp_router.Series <> "2900" Then
            temp_router.show_output_exist = True
        End If
        ' A 2900 series device replaces the generic message with a from-to form, e.g. Changing VTP
        ' domain from NULL to lab, and raises the output flag.
        If temp_router.Series = "2900" Then
            temp_router.show_output = vbCrLf & "Changing VTP domain from " & temp_old_domain & " to " & temp_router.Switch.vtp_name
            temp_router.show_output_exist = True
        End If
    End Sub

    Public Function Cat_Show_VTP_Domain() As String
        Cat_Show_VTP_Domain = vbCrLf
        Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "Domain Name                      Domain Index VTP Version Local Mode  Password" & vbCrLf
        Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "-------------------------------- ------------ ----------- ----------- ----------" & vbCrLf
        ' The name is padded with 15 spaces and cut to 14 characters, so lab prints as lab plus 11
        ' spaces and a 20-character name loses its last 6 characters.
        Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & Left(temp_router.Switch.vtp_name & "               ", 14)
        Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "                   1            2           "
        ' An empty vtp_mode is shown as Server with the - password column. Otherwise the mode is
        ' padded with 12 spaces and a dash and cut to 13 characters: Client (6 letters) gives
        ' Client plus 7 spaces, so for any non-empty mode the dash falls past the cut and does not
        ' appear.
        If temp_router.Switch.vtp_mode = "" Then
            Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "Server      -" & vbCrLf
        Else
            Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & Left(temp_router.Switch.vtp_mode & "            -", 13) & vbCrLf
        End If
        Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & vbCrLf
        Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "Vlan-count Max-vlan-storage Config Revision Notifications" & vbCrLf
        Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "---------- ---------------- --------------- -------------" & vbCrLf
        ' The + binds tighter than &, so 5 is added to the count before the text is joined: with 3
        ' user VLANs stored the column shows 8. The extra 5 matches the fixed VLANs 1, 1002, 1003,
        ' 1004 and 1005 that Cat_Show_Config lists beside the user entries.
        Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & temp_router.Switch.Vlan_number_of + 5 & "          1023             0               disabled" & vbCrLf
        Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & vbCrLf
        Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "Last Updater    V2 Mode  Pruning  PruneEligible on Vlans" & vbCrLf
        Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "--------------- -------- -------- -------------------------" & vbCrLf
        Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "0.0.0.0         "
        ' The V2 and pruning words are each 9 characters wide (enabled plus two spaces, disabled
        ' plus one), so the next column stays aligned whichever state is printed.
        If temp_router.Switch.vtp_ver2_on = True Then
            Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "enabled  "
        Else
            Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "disabled "
        End If
        ' Pruning state comes from vtp_pruning_enabled, while the eligible range 2-1000 is fixed
        ' text.
        If temp_router.Switch.vtp_pruning_enabled = True Then
            Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "enabled  2-1000" & vbCrLf
        Else
            Cat_Show_VTP_Domain = Cat_Show_VTP_Domain & "disabled 2-1000" & vbCrLf
        End If
    End Function

    ''' <summary>
    ''' Changes only the VTP mode. An empty mode does nothing, and a word other than client, server
    ''' or transparent in any letter case is rejected without a message; the three accepted cases
    ''' have empty branches because the If chain only filters and the match itself needs no action.
    ''' </summary>
    Public Sub Set_Cat_VTP_Mode(ByRef mode As String)
        If mode <> "" Then
            If LCase(mode) = "client" Then
            ElseIf LCase(mode) = "server" Then
            ElseIf LCase(mode) = "transparent" Then
            Else
                Exit Sub
            End If
            ' Unlike Set_Cat_VTP_Domain, the mode is stored lowercased, e.g. Client becomes
            ' client, and the show builders print it exactly as stored. The domain name is not
            ' changed but is echoed in the message, and the output flag is raised for every device
            ' type.
            temp_router.Switch.vtp_mode = LCase(mode)
            temp_router.show_output = vbCrLf & vbCrLf & "VTP domain " & temp_router.Switch.vtp_name & " modified" & vbCrLf
            temp_router.show_output_exist = True
        End If
    End Sub

    ''' <summary>
    ''' Builds the show trunk report for one port. The port row shows the interface's trunk mode,
    ''' and the allowed list shows its Trunked_Vlans; encapsulation isl, status not-trunking and
    ''' native VLAN 1 are fixed text, and the active-in-domain section prints
    ''' Switch.management_vlan. The final section holds only the padded port name, with no VLANs and
    ''' no closing line break.
    ''' </summary>
    Public Function Cat_Show_Trunk(ByRef Port As String) As String
        Dim t, t1 As Integer
        ' The scan does not stop at a hit, so if two interfaces share a pretty name the last one
        ' wins; when nothing matches, t1 keeps its default of 0 and Interface(0) is what gets read
        ' below.
        For t = 1 To temp_router.number_of_interfaces
            If temp_router.Interface(t).interface_name_pretty = Port Then
                t1 = t
            End If
        Next
        Cat_Show_Trunk = vbCrLf
        Cat_Show_Trunk = Cat_Show_Trunk & "Port      Mode         Encapsulation  Status        Native vlan" & vbCrLf
        Cat_Show_Trunk = Cat_Show_Trunk & "--------  -----------  -------------  ------------  -----------" & vbCrLf
        ' Port names are padded to 5 characters, e.g. 2/1 becomes 2/1 plus two spaces. The trunk
        ' mode is padded with 7 spaces and cut to 9, so auto prints as auto plus 5 spaces and the
        ' isl column starts at a fixed place.
        Cat_Show_Trunk = Cat_Show_Trunk & " " & Left(Port & "     ", 5) & "    "
        Cat_Show_Trunk = Cat_Show_Trunk & Left(temp_router.Interface(t1).trunk & "       ", 9) & "    isl            not-trunking  1" & vbCrLf & vbCrLf
        Cat_Show_Trunk = Cat_Show_Trunk & "Port      Vlans allowed on trunk" & vbCrLf
        Cat_Show_Trunk = Cat_Show_Trunk & "--------  ---------------------------------------------------------------------" & vbCrLf
        ' Trunked_Vlans is printed verbatim, e.g. 1-1005 after Clear_Cat_Config.
        Cat_Show_Trunk = Cat_Show_Trunk & " " & Left(Port & "     ", 5) & "    " & temp_router.Interface(t1).Trunked_Vlans & vbCrLf & vbCrLf
        Cat_Show_Trunk = Cat_Show_Trunk & "" & "Port      Vlans allowed and active in management domain" & vbCrLf
        Cat_Show_Trunk = Cat_Show_Trunk & "--------  ---------------------------------------------------------------------" & vbCrLf
        Cat_Show_Trunk = Cat_Show_Trunk & " " & Left(Port & "     ", 5) & "    " & CStr(temp_router.Switch.management_vlan) & vbCrLf & vbCrLf
        Cat_Show_Trunk = Cat_Show_Trunk & "Port      Vlans in spanning tree forwarding state and not pruned" & vbCrLf
        Cat_Show_Trunk = Cat_Show_Trunk & "--------  ---------------------------------------------------------------------" & vbCrLf
        Cat_Show_Trunk = Cat_Show_Trunk & " " & Left(Port & "     ", 5)
    End Function

    ''' <summary>
    ''' Produces the full configuration listing as a begin to End block of set commands grouped
    ''' under # section headers. Only a handful of values come from state: hostname, banner, the sc0
    ''' and sl0 addresses, interface_up, the VTP fields, the user VLAN list, and each interface's
    ''' trunk mode and allowed VLANs; every other line is fixed text. Interfaces 1 and 2 are always
    ''' written under the 1/1 and 1/2 labels, so at least two interfaces must exist, and interfaces
    ''' from index 3 on are labelled by their own pretty names.
    ''' </summary>
    Public Function Cat_Show_Config() As String
        Dim i, j As Integer
        'this is for the system commands
        Cat_Show_Config = vbCrLf
        Cat_Show_Config = Cat_Show_Config & "....." & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "..........." & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "..........." & vbCrLf
        Cat_Show_Config = Cat_Show_Config & ".." & vbCrLf & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "begin" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#version 4.5(5)" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        ' The password and enablepass lines are fixed strings that do not follow console_password
        ' or enable_password, so setting or clearing those fields does not change this listing.
        Cat_Show_Config = Cat_Show_Config & "set password $1$FMFQ$HfZR5DUszVHIRhrz4h6V70" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set enablepass $1$FMFQ$HfZR5DUszVHIRhrz4h6V70" & vbCrLf
        ' hostname feeds both set prompt, with a > appended, and set system name; after
        ' Clear_Cat_Config it is Console, giving set prompt Console>.
        Cat_Show_Config = Cat_Show_Config & "set prompt " & temp_router.hostname & ">" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set length 24 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logout 20" & vbCrLf
        ' The banner is wrapped in ^C delimiters as stored, so an empty banner prints as ^C^C.
        Cat_Show_Config = Cat_Show_Config & "set banner motd ^C" & temp_router.banner & "^C" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#system" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set system baud  9600" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set system modem disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set system name " & temp_router.hostname & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set system location" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set system contact" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp community read-only      public" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp community read-write     private" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp community read-write-all secret" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp rmon disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp trap disable module" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp trap disable chassis" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp trap disable bridge" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp trap disable repeater" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp trap disable vtp" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp trap disable auth" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp trap disable ippermit" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp trap disable vmps" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp trap disable entity" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp trap disable config" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp trap disable stpx" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp trap disable syslog" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp extendedrmon vlanmode disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp extendedrmon vlanagent disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set snmp extendedrmon enable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#ip" & vbCrLf
        ' The sc0 line carries a fixed VLAN 1 followed by address, mask and default gateway;
        ' Cat_Save_Config writes the same setting without the VLAN and gateway.
        Cat_Show_Config = Cat_Show_Config & "set interface sc0 1 " & temp_router.Switch.ip_Address & " " & temp_router.Switch.subnet_mask
        Cat_Show_Config = Cat_Show_Config & " " & temp_router.Switch.default_gateway & vbCrLf
        Cat_Show_Config = Cat_Show_Config & ""
        Cat_Show_Config = Cat_Show_Config & "set interface sc0 "
        ' interface_up alone picks up or down for sc0, while sl0 is always written as up.
        If temp_router.Switch.interface_up = True Then
            Cat_Show_Config = Cat_Show_Config & "up" & vbCrLf
        Else
            Cat_Show_Config = Cat_Show_Config & "down" & vbCrLf
        End If

        Cat_Show_Config = Cat_Show_Config & "set interface sl0 " & temp_router.Switch.slo_IP_Address & " "
        Cat_Show_Config = Cat_Show_Config & temp_router.Switch.SLO_Subnet_Mask & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set interface sl0 up" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set arp agingtime 1200" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set ip redirect   enable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set ip unreachable   enable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set ip fragmentation enable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set ip alias default         0.0.0.0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#Command alias" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#vmps" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set vmps server retry 3" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set vmps server reconfirminterval 60" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set vmps tftpserver 0.0.0.0 vmps-config-database.1" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set vmps state disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#dns" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set ip dns disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#tacacs+" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set tacacs attempts 3" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set tacacs directedrequest disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set tacacs timeout 5" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#authentication" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set authentication login tacacs disable console" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set authentication login tacacs disable telnet" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set authentication enable tacacs disable console" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set authentication enable tacacs disable telnet" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set authentication login local enable console" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set authentication login local enable telnet" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set authentication enable local enable console" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set authentication enable local enable telnet" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#bridge" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set bridge ipx snaptoether   8023raw" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set bridge ipx 8022toether   8023" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set bridge ipx 8023rawtofddi snap" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#vtp" & vbCrLf
        ' vtp_name and vtp_mode are printed exactly as stored, so a mode set through
        ' Set_Cat_VTP_Domain appears capitalised and one set through Set_Cat_VTP_Mode or
        ' Clear_Cat_Config appears lowercase.
        Cat_Show_Config = Cat_Show_Config & "set vtp domain " & temp_router.Switch.vtp_name & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set vtp mode " & temp_router.Switch.vtp_mode & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set vtp v2 "
        If temp_router.Switch.vtp_ver2_on Then
            Cat_Show_Config = Cat_Show_Config & "enable" & vbCrLf
        Else
            Cat_Show_Config = Cat_Show_Config & "disable" & vbCrLf
        End If
        Cat_Show_Config = Cat_Show_Config & "set vtp pruning "
        If temp_router.Switch.vtp_pruning_enabled = True Then
            Cat_Show_Config = Cat_Show_Config & "enabled" & vbCrLf
        Else
            Cat_Show_Config = Cat_Show_Config & "disable" & vbCrLf
        End If
        Cat_Show_Config = Cat_Show_Config & "set vtp pruneeligible 2-1000" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "clear vtp pruneeligible 1001-1005" & vbCrLf
        ' VLAN 1 is listed first as fixed text, then each stored user VLAN, then the fixed 1002 to
        ' 1005 entries. With Vlan_number_of at 0 the loop body is skipped and only the fixed VLANs
        ' appear.
        Cat_Show_Config = Cat_Show_Config & "set vlan 1 name default type ethernet mtu 1500 said 100001 state active" & vbCrLf
        For i = 1 To temp_router.Switch.Vlan_number_of
            Cat_Show_Config = Cat_Show_Config & "set vlan " & temp_router.Switch.vlans(i).vlan_number
            Cat_Show_Config = Cat_Show_Config & " name " & temp_router.Switch.vlans(i).vlan_name
            Cat_Show_Config = Cat_Show_Config & " type ethernet mtu 1500 said 1"
            ' The SAID is 1 followed by the VLAN number zero-padded to 5 digits: for VLAN 10,
            ' 00000 joined with 10 gives 0000010, the right 5 characters are 00010, and the line
            ' ends said 100010 state active. A number longer than 5 digits would be cut from the
            ' left.
            Cat_Show_Config = Cat_Show_Config & Right("00000" & temp_router.Switch.vlans(i).vlan_number, 5) & " state active" & vbCrLf
        Next

        Cat_Show_Config = Cat_Show_Config & "set vlan 1002 name fddi-default type fddi mtu 1500 said 101002 state active" & vbCrLf
        ' This entry and the two after it are each one 80-character output line broken across two
        ' strings, e.g. state activ followed by e bridge 0x0 stp ieee, so each pair of halves must
        ' stay adjacent and in order.
        Cat_Show_Config = Cat_Show_Config & "set vlan 1004 name fddinet-default type fddinet mtu 1500 said 101004 state activ" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "e bridge 0x0 stp ieee" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set vlan 1005 name trnet-default type trbrf mtu 1500 said 101005 state active br" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "idge 0x0 stp ibm" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set vlan 1003 name token-ring-default type trcrf mtu 1500 said 101003 state acti" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "ve parent 0 ring 0x0 mode srb aremaxhop 7 stemaxhop 7 backupcrf off" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#spantree" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#uplinkfast groups" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree uplinkfast disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#vlan 1" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree enable     1" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree fwddelay 15    1" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree hello    2     1" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree maxage   20    1" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree priority 32768 1" & vbCrLf
        ' Each user VLAN gets the same five spanning-tree lines as VLAN 1, with its vlan_number as
        ' j; the fwddelay, hello, maxage and priority values are fixed text and do not read the
        ' spanning-tree fields that Cat_Set_Spantree updates. VLANs 1003 and 1005 follow with
        ' fixed blocks.
        For i = 1 To temp_router.Switch.Vlan_number_of
            j = temp_router.Switch.vlans(i).vlan_number
            Cat_Show_Config = Cat_Show_Config & "#vlan " & j & "" & vbCrLf
            Cat_Show_Config = Cat_Show_Config & "set spantree enable     " & j & "" & vbCrLf
            Cat_Show_Config = Cat_Show_Config & "set spantree fwddelay 15    " & j & "" & vbCrLf
            Cat_Show_Config = Cat_Show_Config & "set spantree hello    2     " & j & "" & vbCrLf
            Cat_Show_Config = Cat_Show_Config & "set spantree maxage   20    " & j & "" & vbCrLf
            Cat_Show_Config = Cat_Show_Config & "set spantree priority 32768 " & j & "" & vbCrLf
        Next

        Cat_Show_Config = Cat_Show_Config & "#vlan 1003" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree enable     1003" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree fwddelay 15    1003" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree hello    2     1003" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree maxage   20    1003" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree priority 32768 1003" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portstate 1003 block 0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portcost 1003 62" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portpri  1003 4" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portfast 1003 disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#vlan 1005" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree enable     1005" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree fwddelay 15    1005" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree hello    2     1005" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree maxage   20    1005" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree priority 32768 1005" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree multicast-address 1005 ieee" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#cgmp" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set cgmp disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set cgmp leave disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#syslog" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging console enable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging server disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level cdp 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level mcast 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level dtp 5 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level dvlan 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level earl 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level fddi 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level ip 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level pruning 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level snmp 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level spantree 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level sys 5 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level tac 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level tcp 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level telnet 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level tftp 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level vtp 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level vmps 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level kernel 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level filesys 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level drip 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level pagp 5 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level mgmt 5 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level mls 5 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level protfilt 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging level security 2 default" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging server facility LOCAL7" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging server severity 4" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging buffer 500" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set logging timestamp enable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#ntp" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set ntp broadcastclient disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set ntp broadcastdelay 3000" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set ntp client disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "Clear timezone" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set summertime disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#permit list" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set ip permit disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#drip" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set tokenring reduction enable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set tokenring distrib-crf disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#igmp" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set igmp disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#standby ports" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set standbyports disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#module 1 : 2-port 100BaseTX Supervisor" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set module name    1" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set vlan 1    1/1-2" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port enable     1/1-2" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port level      1/1-2  normal" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port duplex     1/1-2  half" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port trap       1/1-2  disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port name       1/1-2" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port security   1/1-2  disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port membership 1/1-2  static" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set cdp enable   1/1-2" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set cdp interval 1/1-2 60" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "clear trunk 1/1  2-1000" & vbCrLf
        ' Interface 1 is always written as 1/1 with its trunk mode and the fixed list 1,1001-1005,
        ' and interface 2 as 1/2 with its own Trunked_Vlans; neither goes through the default-list
        ' test applied from index 3.
        Cat_Show_Config = Cat_Show_Config & "set trunk 1/1  " & temp_router.Interface(1).trunk & " isl 1,1001-1005" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set trunk 1/2  " & temp_router.Interface(2).trunk & " isl "
        Cat_Show_Config = Cat_Show_Config & temp_router.Interface(2).Trunked_Vlans & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portfast    1/1-2 disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portcost    1/1-2  19" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portpri     1/1-2  32" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 1/1  0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 1/2  0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 1/1  cost 18" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 1/2  cost 18" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#module 2 : 12-port 10/100BaseTX Ethernet" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set module name    2" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set module enable  2" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set vlan 1    2/1-12" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port enable     2/1-12" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port level      2/1-12  normal" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port speed      2/1-12  auto" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port trap       2/1-12  disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port name       2/1-12" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port security   2/1-12  disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port broadcast  2/1-12  0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set port membership 2/1-12  static" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set cdp enable   2/1-12" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set cdp interval 2/1-12 60" & vbCrLf

        ' From index 3 each interface gets its own trunk lines. A port whose list is exactly the
        ' text 1-1005, the value Clear_Cat_Config sets, is written as auto isl 1-1005 whatever its
        ' trunk field says. Any other list produces clear trunk 2-1005 and then set trunk with the
        ' port's mode and list and no isl word, e.g. mode on with list 1-10 gives set trunk 2/1
        ' on      1-10.
        For i = 3 To temp_router.number_of_interfaces
            If temp_router.Interface(i).Trunked_Vlans = "1-1005" Then
                Cat_Show_Config = Cat_Show_Config & "set trunk " & temp_router.Interface(i).interface_name_pretty _
                 & "  auto isl 1-1005" & vbCrLf
            Else
                Cat_Show_Config = Cat_Show_Config & "clear trunk " & temp_router.Interface(i).interface_name_pretty _
                 & " 2-1005" & vbCrLf
                Cat_Show_Config = Cat_Show_Config & "set trunk " & temp_router.Interface(i).interface_name_pretty _
                 & "  " & temp_router.Interface(i).trunk & "      " & _
                 temp_router.Interface(i).Trunked_Vlans & vbCrLf

            End If

        Next
        ' The module 2 port spanning-tree lines are fixed for ports 2/1 to 2/12 regardless of
        ' number_of_interfaces.
        Cat_Show_Config = Cat_Show_Config & "set spantree portfast    2/1-12 disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portcost    2/1-12  100" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portpri     2/1-12  32" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 2/1  0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 2/2  0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 2/3  0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 2/4  0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 2/5  0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 2/6  0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 2/7  0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 2/8  0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 2/9  0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 2/10 0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 2/11 0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlanpri 2/12 0" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 2/1  cost 99" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 2/2  cost 99" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 2/3  cost 99" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 2/4  cost 99" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 2/5  cost 99" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 2/6  cost 99" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 2/7  cost 99" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 2/8  cost 99" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 2/9  cost 99" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 2/10 cost 99" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 2/11 cost 99" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set spantree portvlancost 2/12 cost 99" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#switch port analyzer" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!set span 1 1/1 both inpkts disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set span disable" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "!" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "#cam" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "set cam agingtime 1,49,55,1003,1005 300" & vbCrLf
        Cat_Show_Config = Cat_Show_Config & "End" & vbCrLf

    End Function

    ''' <summary>
    ''' Builds the show port report for the single port typed in curr.cmds(3), e.g. 2/1. Status
    ''' comes from Is_Connected, the Shutdown column from shutdown_state, and name, VLAN membership
    ''' and duplex from the interface, while speed, type, error counters, broadcast figures and the
    ''' last-cleared time are fixed text. No As clause is given, so the String is returned as an
    ''' Object.
    ''' </summary>
    Public Function Build_Show_Port_Specific()
        Dim Temp_Int As Short
        Dim i As Integer
        Dim temp_String As String
        Temp_Int = 0
        ' The scan keeps the last match, and Temp_Int stays 0 when none does. The comparison trims
        ' curr.cmds(3), but the table rows below print it untrimmed.
        For i = 1 To temp_router.number_of_interfaces
            If temp_router.Interface(i).interface_name_pretty = Trim(curr.cmds(3)) Then
                Temp_Int = i
            End If
        Next
        ' On no match the usage text goes to show_output with the flag raised; the function does
        ' not return here and goes on to build and return the table from Interface(0).
        If Temp_Int = 0 Then
            temp_router.show_output = "Console> (enable) show port ddf" & vbCrLf & "Usage: show port" & vbCrLf & "show port <mod_num>" & vbCrLf & "show port <mod_num/port_num>" & vbCrLf
            temp_router.show_output_exist = True
        End If
        'show port 2/1
        temp_String = vbCrLf
        temp_String = temp_String & ""
        temp_String = temp_String & "Port  Name               Status     Vlan       Level  Duplex Speed Type" & vbCrLf
        temp_String = temp_String & "----- ------------------ ---------- ---------- ------ ------ ----- ------------" & vbCrLf
        ' The port text is padded with two spaces and cut to 4, so 2/1 gives 2/1 plus a space and
        ' 2/10 stays 2/10. The name is padded with 10 spaces and cut to 12, so names longer than
        ' 12 characters are truncated and an empty name yields only 10 spaces.
        temp_String = temp_String & " " & Left(curr.cmds(3) & "  ", 4) & "     "
        temp_String = temp_String & Left(temp_router.Interface(Temp_Int).name1 & "          ", 12) & "     "
        If temp_router.Interface(Temp_Int).Is_Connected Then
            temp_String = temp_String & "connect    "
        Else
            temp_String = temp_String & "notconnect "
        End If
        ' vlan_Membership is inserted as is after a single space, so its width is not fixed and a
        ' longer value shifts the Level and Duplex columns.
        temp_String = temp_String & " " & temp_router.Interface(Temp_Int).vlan_Membership
        temp_String = temp_String & "         normal " & temp_router.Interface(Temp_Int).Duplex & "  auto 10/100BaseTX" & vbCrLf & vbCrLf
        temp_String = temp_String & "Port  Security Secure-Src-Addr   Last-Src-Addr     Shutdown Trap     IfIndex" & vbCrLf
        temp_String = temp_String & "----- -------- ----------------- ----------------- -------- -------- -------" & vbCrLf
        temp_String = temp_String & " " & Left(curr.cmds(3) & " ", 4) & " disabled                                     "
        ' shutdown_state decides the Shutdown column; the Trap value disabled and IfIndex 10 are
        ' the same for every port.
        If temp_router.Interface(Temp_Int).shutdown_state Then
            temp_String = temp_String & "Yes      disabled 10" & vbCrLf & vbCrLf
        Else
            temp_String = temp_String & "No       disabled 10" & vbCrLf & vbCrLf
        End If
        temp_String = temp_String & "Port     Broadcast-Limit Broadcast-Drop" & vbCrLf
        temp_String = temp_String & "-------- --------------- --------------" & vbCrLf
        temp_String = temp_String & " " & Left(curr.cmds(3) & " ", 4) & "                  -              0" & vbCrLf & vbCrLf & vbCrLf
        temp_String = temp_String & "Port  Align-Err  FCS-Err    Xmit-Err   Rcv-Err    UnderSize" & vbCrLf
        temp_String = temp_String & "----- ---------- ---------- ---------- ---------- ---------" & vbCrLf
        temp_String = temp_String & " " & Left(curr.cmds(3) & " ", 4) & "          0          0          0          0         0" & vbCrLf & vbCrLf
        temp_String = temp_String & "Port  Single-Col Multi-Coll Late-Coll  Excess-Col Carri-Sen Runts     Giants" & vbCrLf
        temp_String = temp_String & "----- ---------- ---------- ---------- ---------- --------- --------- ---------" & vbCrLf
        temp_String = temp_String & " " & Left(curr.cmds(3) & " ", 4) & "          0          0          0          0         0         0         0" & vbCrLf & vbCrLf
        temp_String = temp_String & "Last -time - Cleared" & vbCrLf
        temp_String = temp_String & "--------------------------" & vbCrLf
        temp_String = temp_String & "Tue Jan 29 2002, 14:03:09" & vbCrLf & vbCrLf
        Return temp_String
    End Function

    ''' <summary>
    ''' Restores default settings on the device record. Every interface loses its description and
    ''' name, is unshut, gets duplex auto, trunk auto, allowed VLANs 1-1005 and VLAN 1, and has the
    ''' learned cost, MAC, priority and neighbour of its first spanning-tree slot cleared.
    ''' Device-wide, hostname returns to Console, passwords and addresses are emptied, the user VLAN
    ''' count goes to 0, and VTP mode becomes lowercase server with an empty domain and pruning off.
    ''' </summary>
    Public Sub Clear_Cat_Config()
        Dim i As Integer
        For i = 1 To temp_router.number_of_interfaces
            temp_router.Interface(i).Description = ""
            temp_router.Interface(i).Duplex = "auto"
            temp_router.Interface(i).name1 = ""
            temp_router.Interface(i).shutdown_state = False
            temp_router.Interface(i).STP_Int(0).Best_Learned_Cost = 0
            temp_router.Interface(i).STP_Int(0).Best_Learned_mac = ""
            temp_router.Interface(i).STP_Int(0).Best_Learned_Priority = 0
            temp_router.Interface(i).STP_Int(0).neighbor_mac = ""
            temp_router.Interface(i).trunk = "auto"
            ' 1-1005 is the exact text Cat_Show_Config and Cat_Save_Config test for, so after a
            ' clear every interface from index 3 is written as auto isl 1-1005.
            temp_router.Interface(i).Trunked_Vlans = "1-1005"
            temp_router.Interface(i).vlan = "1"
            temp_router.Interface(i).vlan_Membership = "1"
        Next
        temp_router.banner = ""
        temp_router.cdp_number_of_neighbors = 0
        temp_router.console_password = ""
        temp_router.enable_password = ""
        temp_router.hostname = "Console"
        temp_router.mac_table_number_of_entries = 0
        temp_router.PC.default_gateway = ""
        temp_router.PC.ip_Address = ""
        temp_router.PC.subnet_mask = ""
        ' secret_password is set to Nothing rather than an empty string like the other passwords
        ' here.
        temp_router.secret_password = Nothing
        ' Only the bridge priority at index 0 is reset, to the text 32768, along with the STP
        ' instance count; this sub does not touch vtp_revision, vtp_ver2_on, vtp_trap_enabled,
        ' interface_up or the designated-root fields, so they keep their current values.
        temp_router.stp_Priority(0) = "32768"
        temp_router.STP_Instance_Num_of = 0
        temp_router.Switch.default_gateway = ""
        temp_router.Switch.domain_name = ""
        temp_router.Switch.ip_Address = ""
        temp_router.Switch.management_vlan = "1"
        temp_router.Switch.name_server1 = ""
        temp_router.Switch.name_server2 = ""
        temp_router.Switch.slo_IP_Address = ""
        temp_router.Switch.SLO_Subnet_Mask = ""
        temp_router.Switch.subnet_mask = ""
        temp_router.Switch.vlan = ""
        ' With Vlan_number_of at 0 the VLAN loops in Cat_Show_Config and Cat_Save_Config emit
        ' nothing, and Cat_Show_VTP_Domain reports a count of 5.
        temp_router.Switch.Vlan_number_of = 0
        temp_router.Switch.vtp_mode = "server"
        temp_router.Switch.vtp_name = ""
        temp_router.Switch.vtp_passwd = ""
        temp_router.Switch.vtp_pruning_enabled = False
        temp_router.vty_password = ""
    End Sub

    ''' <summary>
    ''' Builds the show spantree report for VLAN 1. Root address, priority, cost and port come from
    ''' index 0 of the designated-root arrays, the bridge MAC from my_Lowest_Mac and the bridge
    ''' priority from stp_Priority(0); the timers are fixed at 20, 2 and 15 seconds. One row per
    ''' interface follows with its state, a cost and its learned priority.
    ''' </summary>
    Public Function Cat_Show_Spantree() As String
        Dim i As Integer
        'get the info for the spantree
        Cat_Show_Spantree = vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "vlan 1" & vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "Spanning tree enabled" & vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "Spanning tree type          ieee" & vbCrLf & vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "Designated Root             "
        Cat_Show_Spantree = Cat_Show_Spantree & temp_router.stp_designated_root_add(0) & vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "Designated Root Priority    "
        Cat_Show_Spantree = Cat_Show_Spantree & temp_router.stp_designated_root_priority(0) & vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "Designated Root Cost        "
        ' The stored root cost is shown less one, because - binds tighter than &: a stored 19
        ' prints 18 and 0 prints -1. Since Cat_Set_Spantree portvlancost stores the typed number
        ' directly, setting 20 shows 19 here.
        Cat_Show_Spantree = Cat_Show_Spantree & temp_router.stp_designated_root_cost(0) - 1 & vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "Designated Root Port        "
        Cat_Show_Spantree = Cat_Show_Spantree & temp_router.stp_designated_root_port(0) & vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "Root Max Age   20 sec    Hello Time 2 " & " sec" & "   Forward Delay 15 sec" & vbCrLf & vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "Bridge ID MAC ADDR          "
        Cat_Show_Spantree = Cat_Show_Spantree & temp_router.my_Lowest_Mac & vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "Bridge ID Priority          "
        Cat_Show_Spantree = Cat_Show_Spantree & temp_router.stp_Priority(0) & vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "Bridge Max Age 20 sec    Hello Time 2 " & " sec" & "   Forward Delay 15 sec" & vbCrLf & vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "Port      Vlan  Port-State     Cost   Priority  Fast-Start  Group-Method" & vbCrLf
        Cat_Show_Spantree = Cat_Show_Spantree & "--------- ----  -------------  -----  --------  ----------  ------------" & vbCrLf
        ' Names shorter than 4 characters get one extra space, so 2/1 and 2/10 start the VLAN
        ' column at the same place.
        For i = 1 To temp_router.number_of_interfaces
            Cat_Show_Spantree = Cat_Show_Spantree & " " & temp_router.Interface(i).interface_name_pretty
            If Len(temp_router.Interface(i).interface_name_pretty) < 4 Then
                Cat_Show_Spantree = Cat_Show_Spantree & " "
            End If
            Cat_Show_Spantree = Cat_Show_Spantree & "     1     "
            ' Shutdown takes precedence: a shut port is blocking even when connected; otherwise
            ' Is_Connected picks forwarding or not-connected.
            If temp_router.Interface(i).shutdown_state = False Then
                If temp_router.Interface(i).Is_Connected Then
                    Cat_Show_Spantree = Cat_Show_Spantree & "forwarding       "
                Else
                    Cat_Show_Spantree = Cat_Show_Spantree & "not-connected    "
                End If
            Else
                Cat_Show_Spantree = Cat_Show_Spantree & "blocking         "
            End If
            ' The cost column here depends only on connection, 100 for an unconnected port and 19
            ' for a connected one, and does not read the Best_Learned_Cost set by portcost; the
            ' priority column does print Best_Learned_Priority.
            If temp_router.Interface(i).Is_Connected = False Then
                Cat_Show_Spantree = Cat_Show_Spantree & "100"
            Else
                Cat_Show_Spantree = Cat_Show_Spantree & " 19"
            End If
            '111              8        32   disabled
            Cat_Show_Spantree = Cat_Show_Spantree & "        "
            Cat_Show_Spantree = Cat_Show_Spantree & temp_router.Interface(i).STP_Int(0).Best_Learned_Priority & "   disabled" & vbCrLf
        Next
    End Function

    ''' <summary>
    ''' Builds the single-port spanning-tree row for Interface_Name, with the same state rules as
    ''' Cat_Show_Spantree but the cost taken from Best_Learned_Cost and the priority fixed at 32.
    ''' </summary>
    Public Function Cat_Show_Spantree_Specific(ByRef Interface_Name As String) As String
        Dim i As Integer
        ' Exit For leaves i at the first matching index, so here the first match wins; when no
        ' name matches, the loop ends with i one past number_of_interfaces and that index is what
        ' the row reads.
        For i = 1 To temp_router.number_of_interfaces
            If temp_router.Interface(i).interface_name_pretty = Interface_Name Then
                Exit For
            End If
        Next
        Cat_Show_Spantree_Specific = vbCrLf
        Cat_Show_Spantree_Specific = Cat_Show_Spantree_Specific & "Port      Vlan  Port-State     Cost   Priority  Fast-Start  Group-Method" & vbCrLf
        Cat_Show_Spantree_Specific = Cat_Show_Spantree_Specific & "--------- ----  -------------  -----  --------  ----------  ------------" & vbCrLf
        Cat_Show_Spantree_Specific = Cat_Show_Spantree_Specific & " " & temp_router.Interface(i).interface_name_pretty
        If Len(temp_router.Interface(i).interface_name_pretty) < 4 Then
            Cat_Show_Spantree_Specific = Cat_Show_Spantree_Specific & " "
        End If
        Cat_Show_Spantree_Specific = Cat_Show_Spantree_Specific & "     1     "
        If temp_router.Interface(i).shutdown_state = False Then
            If temp_router.Interface(i).Is_Connected Then
                Cat_Show_Spantree_Specific = Cat_Show_Spantree_Specific & "forwarding       "
            Else
                Cat_Show_Spantree_Specific = Cat_Show_Spantree_Specific & "not-connected    "
            End If
        Else
            Cat_Show_Spantree_Specific = Cat_Show_Spantree_Specific & "blocking         "
        End If
        '111              8        32   disabled
        If temp_router.Interface(i).STP_Int(0).Best_Learned_Cost = 0 Then
            Cat_Show_Spantree_Specific = Cat_Show_Spantree_Specific & "100"
        Else
            Cat_Show_Spantree_Specific = Cat_Show_Spantree_Specific & " " & temp_router.Interface(i).STP_Int(0).Best_Learned_Cost
        End If
        Cat_Show_Spantree_Specific = Cat_Show_Spantree_Specific & "        32   disabled" & vbCrLf
    End Function

    ''' <summary>
    ''' Lists every shut-down interface as a trunk port on VLAN 1 and counts them; only
    ''' shutdown_state decides, whether the port is connected or not. With no shut ports the table
    ''' body is empty and the count line reads 0.
    ''' </summary>
    Public Function Cat_Show_Blocked_Ports() As String
        Dim i As Integer
        Dim temp As Short
        temp = 0
        Cat_Show_Blocked_Ports = vbCrLf
        Cat_Show_Blocked_Ports = Cat_Show_Blocked_Ports & "T = trunk" & vbCrLf
        Cat_Show_Blocked_Ports = Cat_Show_Blocked_Ports & "g = Group" & vbCrLf
        Cat_Show_Blocked_Ports = Cat_Show_Blocked_Ports & "Ports Vlans" & vbCrLf
        Cat_Show_Blocked_Ports = Cat_Show_Blocked_Ports & "-----       ----------" & vbCrLf
        For i = 1 To temp_router.number_of_interfaces
            If temp_router.Interface(i).shutdown_state Then
                ' Names shorter than 4 characters get one extra space so the (T) marker lines up
                ' for 2/1 and 2/10 alike.
                Cat_Show_Blocked_Ports = Cat_Show_Blocked_Ports & " " & temp_router.Interface(i).interface_name_pretty
                If Len(temp_router.Interface(i).interface_name_pretty) < 4 Then
                    Cat_Show_Blocked_Ports = Cat_Show_Blocked_Ports & " "
                End If
                Cat_Show_Blocked_Ports = Cat_Show_Blocked_Ports & "  (T)   1" & vbCrLf
                temp = temp + 1
            End If
        Next
        Cat_Show_Blocked_Ports = Cat_Show_Blocked_Ports & "Number of blocked ports (segments) in the system : " & temp & vbCrLf
    End Function

    ''' <summary>
    ''' Returns one line giving the port's allowed VLANs and path cost, or String.Empty when the
    ''' name matches no interface.
    ''' </summary>
    Public Function Cat_Show_Spantree_portvlancost(ByRef Interface_Name As String) As String
        Dim i As Short
        Dim good_int As Boolean
        good_int = False
        ' GoTo good jumps out of the loop with i still on the first matching index; falling out of
        ' the loop jumps to bad with good_int still False. The labels run in sequence, so after
        ' good sets the flag, control falls through into the check under bad.
        For i = 1 To temp_router.number_of_interfaces
            If temp_router.Interface(i).interface_name_pretty = Interface_Name Then
                GoTo good
            End If
        Next
        GoTo bad
good:
        good_int = True
bad:
        If good_int = False Then
            Cat_Show_Spantree_portvlancost = String.Empty
            Exit Function
        End If
        Cat_Show_Spantree_portvlancost = vbCrLf
        Cat_Show_Spantree_portvlancost = Cat_Show_Spantree_portvlancost & "Port " & temp_router.Interface(i).interface_name_pretty
        Cat_Show_Spantree_portvlancost = Cat_Show_Spantree_portvlancost & " VLANS " & temp_router.Interface(i).Trunked_Vlans
        Cat_Show_Spantree_portvlancost = Cat_Show_Spantree_portvlancost & " have path cost "
        ' Cost 0 prints 100, as in Cat_Show_Spantree_Specific; any other learned cost is printed
        ' as stored.
        If temp_router.Interface(i).STP_Int(0).Best_Learned_Cost = 0 Then
            Cat_Show_Spantree_portvlancost = Cat_Show_Spantree_portvlancost & "100" & vbCrLf
        Else
            Cat_Show_Spantree_portvlancost = Cat_Show_Spantree_portvlancost & temp_router.Interface(i).STP_Int(0).Best_Learned_Cost & vbCrLf
        End If
    End Function

    ''' <summary>
    ''' Counts spanning-tree states over all interfaces: a shut port counts as blocking, an unshut
    ''' connected port as forwarding, and an unshut unconnected port is not counted. The STP Active
    ''' column is their sum, e.g. 2 shut and 5 connected ports give blocking 2, forwarding 5, active
    ''' 7; listening and learning are always 0, and the VLAN 1 row and the Total row show the same
    ''' figures.
    ''' </summary>
    Public Function Cat_Show_Spantree_Summary() As String
        Dim i As Integer
        Dim blocking, forwarding As Short
        blocking = 0
        forwarding = 0
        For i = 1 To temp_router.number_of_interfaces
            If temp_router.Interface(i).shutdown_state Then
                blocking = blocking + 1
            Else
                If temp_router.Interface(i).Is_Connected Then
                    forwarding = forwarding + 1
                End If
            End If
        Next
        Cat_Show_Spantree_Summary = vbCrLf
        Cat_Show_Spantree_Summary = Cat_Show_Spantree_Summary & "Summary of connected spanning tree ports by vlan" & vbCrLf & vbCrLf
        Cat_Show_Spantree_Summary = Cat_Show_Spantree_Summary & "Uplinkfast disabled for bridge." & vbCrLf
        Cat_Show_Spantree_Summary = Cat_Show_Spantree_Summary & "Backbonefast disabled for bridge." & vbCrLf & vbCrLf
        Cat_Show_Spantree_Summary = Cat_Show_Spantree_Summary & "Vlan  Blocking Listening Learning Forwarding STP Active" & vbCrLf
        Cat_Show_Spantree_Summary = Cat_Show_Spantree_Summary & "----- -------- --------- -------- ---------- ----------" & vbCrLf
        Cat_Show_Spantree_Summary = Cat_Show_Spantree_Summary & "   1         " & blocking & "         0        0          " & forwarding & "         " & forwarding + blocking & vbCrLf & vbCrLf
        Cat_Show_Spantree_Summary = Cat_Show_Spantree_Summary & "      Blocking Listening Learning Forwarding STP Active" & vbCrLf
        Cat_Show_Spantree_Summary = Cat_Show_Spantree_Summary & "----- -------- --------- -------- ---------- ----------" & vbCrLf
        Cat_Show_Spantree_Summary = Cat_Show_Spantree_Summary & "Total        " & blocking & "         0        0          " & forwarding & "         " & forwarding + blocking & vbCrLf

    End Function

    ''' <summary>
    ''' Applies a set spantree subcommand named by Command_Renamed. For priority the new value
    ''' arrives in Port and number is unused; for the others Port is a port name and number the
    ''' value. Only portcost and portpri write to the matched port, in its first spanning-tree slot;
    ''' portvlancost and portvlanpri write device-wide index-0 root values, and an unknown
    ''' subcommand changes nothing.
    ''' </summary>
    Public Sub Cat_Set_Spantree(ByRef Command_Renamed As String, ByRef Port As String, ByRef number As String)
        Dim temp_b As Boolean
        Dim i As Short
        ' Except for priority the port must exist: GoTo good leaves i on the first matching
        ' interface and sets temp_b, while falling out of the loop reaches bad with temp_b at its
        ' default False, and the sub exits.
        If Command_Renamed <> "priority" Then
            For i = 1 To temp_router.number_of_interfaces
                If temp_router.Interface(i).interface_name_pretty = Port Then
                    GoTo good
                End If
            Next
            GoTo bad
good:
            temp_b = True
bad:
            If temp_b = False Then
                Exit Sub
            End If
        End If
        Select Case Command_Renamed
            Case "portcost"
                ' Conversion runs before the range test, so non-numeric text makes CInt raise an
                ' exception instead of being ignored. Only the upper limit is checked: 65535 is
                ' stored, 65536 is skipped.
                If CInt(number) < 65536 Then
                    temp_router.Interface(i).STP_Int(0).Best_Learned_Cost = CInt(number)
                End If
            Case "portpri"
                ' The test converts with CShort, so text outside the Short range raises an
                ' exception; a value below 64 is then stored through CInt, e.g. 32 is kept and 64
                ' is skipped.
                If CShort(number) < 64 Then
                    temp_router.Interface(i).STP_Int(0).Best_Learned_Priority = CInt(number)
                End If
            Case "portvlancost"
                ' portvlancost sets the device-wide root cost at index 0 rather than a field of
                ' port i; Cat_Show_Spantree prints it less one.
                If CInt(number) < 65536 Then
                    temp_router.stp_designated_root_cost(0) = CInt(number)
                End If
            Case "portvlanpri"
                If CShort(number) < 64 Then
                    ' portvlanpri and priority both write the root priority at index 0, so
                    ' whichever ran last is what Cat_Show_Spantree shows.
                    temp_router.stp_designated_root_priority(0) = CInt(number)
                End If
            Case "priority"
                ' For priority the value is read from Port, and this path accepts anything below
                ' 65536, while portvlanpri only accepts values below 64 for the same field.
                If CInt(Port) < 65536 Then
                    temp_router.stp_designated_root_priority(0) = CInt(Port)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Produces the shorter configuration used for saving: prompt, banner, system name, sc0 and
    ''' sl0, the VTP settings, the user VLANs and the trunk lines. Each shares the formatting of the
    ''' matching lines in Cat_Show_Config, but there is no begin or End, no section headers and none
    ''' of the fixed default settings, so keep the two in step when changing how any shared setting
    ''' is written.
    ''' </summary>
    Public Function Cat_Save_Config() As String
        Dim i As Integer
        Cat_Save_Config = vbCrLf
        Cat_Save_Config = Cat_Save_Config & "set prompt " & temp_router.hostname & ">" & vbCrLf
        Cat_Save_Config = Cat_Save_Config & "set banner motd ^C" & temp_router.banner & "^C" & vbCrLf
        Cat_Save_Config = Cat_Save_Config & "set system name " & temp_router.hostname & vbCrLf
        ' Unlike Cat_Show_Config, sc0 is written with address and mask only, without the VLAN
        ' number and default gateway.
        Cat_Save_Config = Cat_Save_Config & "set interface sc0 " & temp_router.Switch.ip_Address & " " & temp_router.Switch.subnet_mask & vbCrLf
        Cat_Save_Config = Cat_Save_Config & ""
        Cat_Save_Config = Cat_Save_Config & "set interface sc0 "
        If temp_router.Switch.interface_up = True Then
            Cat_Save_Config = Cat_Save_Config & "up" & vbCrLf
        Else
            Cat_Save_Config = Cat_Save_Config & "down" & vbCrLf
        End If
        Cat_Save_Config = Cat_Save_Config & "set interface sl0 " & temp_router.Switch.slo_IP_Address & " "
        Cat_Save_Config = Cat_Save_Config & temp_router.Switch.SLO_Subnet_Mask & vbCrLf
        Cat_Save_Config = Cat_Save_Config & "set vtp domain " & temp_router.Switch.vtp_name & vbCrLf
        Cat_Save_Config = Cat_Save_Config & "set vtp mode " & temp_router.Switch.vtp_mode & vbCrLf
        Cat_Save_Config = Cat_Save_Config & "set vtp v2 "
        If temp_router.Switch.vtp_ver2_on Then
            Cat_Save_Config = Cat_Save_Config & "enable" & vbCrLf
        Else
            Cat_Save_Config = Cat_Save_Config & "disable" & vbCrLf
        End If
        Cat_Save_Config = Cat_Save_Config & "set vtp pruning "
        If temp_router.Switch.vtp_pruning_enabled = True Then
            Cat_Save_Config = Cat_Save_Config & "enabled" & vbCrLf
        Else
            Cat_Save_Config = Cat_Save_Config & "disable" & vbCrLf
        End If
        ' Same SAID rule as Cat_Show_Config, e.g. VLAN 10 gives said 100010; VLAN 1 and the 1002
        ' to 1005 entries are not written here.
        For i = 1 To temp_router.Switch.Vlan_number_of
            Cat_Save_Config = Cat_Save_Config & "set vlan " & temp_router.Switch.vlans(i).vlan_number
            Cat_Save_Config = Cat_Save_Config & " name " & temp_router.Switch.vlans(i).vlan_name
            Cat_Save_Config = Cat_Save_Config & " type ethernet mtu 1500 said 1"
            Cat_Save_Config = Cat_Save_Config & Right("00000" & temp_router.Switch.vlans(i).vlan_number, 5) & " state active" & vbCrLf
        Next
        Cat_Save_Config = Cat_Save_Config & "set trunk 1/1  " & temp_router.Interface(1).trunk & " isl 1,1001-1005" & vbCrLf
        Cat_Save_Config = Cat_Save_Config & "set trunk 1/2  " & temp_router.Interface(2).trunk & " isl "
        Cat_Save_Config = Cat_Save_Config & temp_router.Interface(2).Trunked_Vlans & vbCrLf
        ' Same trunk rule as Cat_Show_Config: interfaces 1 and 2 use the 1/1 and 1/2 labels above,
        ' and from index 3 a port with the exact list 1-1005 is written as auto isl 1-1005, while
        ' any other list gets clear trunk 2-1005 followed by set trunk with the port's mode and
        ' list.
        For i = 3 To temp_router.number_of_interfaces
            If temp_router.Interface(i).Trunked_Vlans = "1-1005" Then
                Cat_Save_Config = Cat_Save_Config & "set trunk " & temp_router.Interface(i).interface_name_pretty _
                 & "  auto isl 1-1005" & vbCrLf
            Else
                Cat_Save_Config = Cat_Save_Config & "clear trunk " & temp_router.Interface(i).interface_name_pretty _
                 & " 2-1005" & vbCrLf
                Cat_Save_Config = Cat_Save_Config & "set trunk " & temp_router.Interface(i).interface_name_pretty _
                 & "  " & temp_router.Interface(i).trunk & "      " & _
                 temp_router.Interface(i).Trunked_Vlans & vbCrLf

            End If

        Next

    End Function

End Module
End Namespace
