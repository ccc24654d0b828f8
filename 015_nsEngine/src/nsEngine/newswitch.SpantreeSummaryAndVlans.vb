' Builds the text of switch show commands (spanning-tree summary and blocked ports, VLAN tables,
' brief and per-ID VLAN listings, VTP status, switchport details) and handles VLAN creation. The
' builders read the shared temp_router device state and return a string. The creation routines
' change temp_router.Switch (VLAN list, VTP revision, MST instances), and Create_Vlan writes its
' result into temp_router.show_output. Build_2950_Show_Vlan embeds the Build_2950_Show_Vlan_Brief
' output. Configured VLANs sit in vlans(1) to vlans(Vlan_number_of), while VLAN 1 and VLANs 1002
' to 1005 are printed as fixed rows.
Namespace nsEngine
Partial Module newswitch

    ''' <summary>
    ''' Returns an empty string unless Running_MST is set and at least one interface is switching.
    ''' Otherwise it builds a mode header, a root-bridge line, fixed feature flags, a per-instance
    ''' table of port states and a totals row.
    ''' </summary>
    Public Function Build_2950_Show_Spantree_Summary() As String
        If temp_router.Switch.Running_MST = False Then Return String.Empty
        If GetInterfacesSwitchingCount(temp_router) = 0 Then Return String.Empty

        Dim Temp_Show_String As String = "" & vbCrLf

        Temp_Show_String &= "Switch is in "
        If temp_router.Switch.Running_PVST = False Then
            Temp_Show_String &= "mst mode (IEEE Standard)" & vbCrLf
        Else
            Temp_Show_String &= "pvst mode (IEEE Standard)" & vbCrLf
        End If

        ' STP_Instance_Num_of is the highest instance index, so arrays sized with it hold one slot
        ' per instance from 0 up to it inclusive. The names built here are reused by the table
        ' rows below.
        Dim Name_Array(temp_router.STP_Instance_Num_of) As String

        Dim X As Short

        Dim Vlan_Root As Boolean = False
        Dim Temp_Name As String

        For X = 0 To temp_router.STP_Instance_Num_of
            If temp_router.Switch.Running_PVST = True Then
                ' Under PVST the name is VLAN plus the last four characters of the zero-padded
                ' vlans value, e.g. 20 gives "000020" and then VLAN0020. instance_id 0 is always
                ' shown as VLAN0001.
                Temp_Name = "VLAN" & Right$("0000" & temp_router.Switch.STP_MST_Inst(X).vlans, 4)
                If temp_router.Switch.STP_MST_Inst(X).instance_id = 0 Then
                    Temp_Name = "VLAN0001"
                End If
            Else
                ' Under MST the id is appended unpadded, so instance_id 2 gives MST2.
                Temp_Name = "MST" & temp_router.Switch.STP_MST_Inst(X).instance_id
            End If
            Name_Array(X) = Temp_Name
            ' The first root instance writes the Root bridge for: prefix and later ones are
            ' appended after a comma, so two root instances give Root bridge for: VLAN0001,
            ' VLAN0020. With none, only the line break below is written.
            If temp_router.stp_is_root_bridge(X) = True Then
                If Vlan_Root = False Then
                    Temp_Show_String &= "Root bridge for: " & Name_Array(X)
                    Vlan_Root = True
                Else
                    Temp_Show_String &= ", " & Name_Array(X)
                End If
            End If
        Next X

        Temp_Show_String &= vbCrLf

        ' These feature lines are fixed text except BPDU Guard, which follows
        ' portfast_bpduguard_default, and UplinkFast, which is enabled only when
        ' Spanning_Tree_Mode is exactly uplinkfast.
        Temp_Show_String &= "Extended system ID           is enabled" & vbCrLf
        Temp_Show_String &= "Portfast Default             is disabled" & vbCrLf

        Temp_Show_String &= "PortFast BPDU Guard Default  is " & IIf(temp_router.Switch.portfast_bpduguard_default = True, "enabled", "disabled") & vbCrLf

        Temp_Show_String &= "Portfast BPDU Filter Default is disabled" & vbCrLf
        Temp_Show_String &= "Loopguard Default            is disabled" & vbCrLf
        Temp_Show_String &= "EtherChannel misconfig guard is enabled" & vbCrLf
        If temp_router.Switch.Spanning_Tree_Mode = "uplinkfast" Then
            Temp_Show_String &= "UplinkFast                   is enabled" & vbCrLf
        Else
            Temp_Show_String &= "UplinkFast                   is disabled" & vbCrLf
        End If

        Temp_Show_String &= "BackboneFast                 is disabled" & vbCrLf
        Temp_Show_String &= "Configured Pathcost method used is short " &
                       "(Operational value is long)" & vbCrLf
        Temp_Show_String &= vbCrLf

        Temp_Show_String &= "Name                   Blocking Listening Learning Forwarding STP Active" & vbCrLf
        Temp_Show_String &= "---------------------- -------- --------- -------- ---------- ----------" & vbCrLf

        ' Per-instance counters start at zero as VB initialises them, and the Total_ variables
        ' below start at zero too.
        Dim Port_Total(temp_router.STP_Instance_Num_of) As Short
        Dim Port_Blocked(temp_router.STP_Instance_Num_of) As Short
        Dim Port_Learning(temp_router.STP_Instance_Num_of) As Short

        Dim Y As Short

        Dim Total_Blocked As Short
        Dim Total_Port_Total As Short
        Dim Total_Port_Learning As Short

        For X = 0 To temp_router.STP_Instance_Num_of
            ' Physical interfaces occupy indices 1 to number_of_interfaces and created ones
            ' follow. Of the created ones, only PORTCHANNEL entries are counted.
            For Y = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
                If Y <= temp_router.number_of_interfaces _
                Or (temp_router.interface(Y).interface_type = "PORTCHANNEL") Then
                    ' A port counts toward STP Active only when it is switching, connected, not
                    ' shut down, protocol up and a member of instance X.
                    If (IsDeviceSwitchingOnInterface(temp_router, Y)) And
                (temp_router.interface(Y).Is_Connected = True) And
                (temp_router.interface(Y).shutdown_state = False) And
                (Int_In_STP_Instance(temp_router, X, Y) = True) And
                (temp_router.interface(Y).protocol_state = "up") Then
                        Port_Total(X) = Port_Total(X) + 1
                        ' A port is learning while its delay timer is still later than Krang_Time
                        ' and it is recalculating. Otherwise it is blocked if STP_Shutdown is set,
                        ' and anything left over is counted as forwarding in the row below.
                        If temp_router.interface(Y).STP_Int(X).STP_Delayed_Timer > Krang_Time And
                            temp_router.interface(Y).STP_Int(X).STP_Recalculating Then
                            Port_Learning(X) = Port_Learning(X) + 1
                        ElseIf temp_router.interface(Y).STP_Int(X).STP_Shutdown Then
                            Port_Blocked(X) = Port_Blocked(X) + 1
                        End If
                    End If
                End If
            Next Y
        Next X

        For X = 0 To temp_router.STP_Instance_Num_of
            ' Each row pads the name to 30 columns, and Listening is always 0. Forwarding is
            ' derived as total minus blocked minus learning, e.g. 5 active with 1 blocked and 1
            ' learning shows 3 forwarding.
            Temp_Show_String &= Left$(Name_Array(X) & "                                 ", 30)
            Temp_Show_String &= Port_Blocked(X) & "         0       " &
                                    Right$("  " & Port_Learning(X), 2) & "         " &
                                    Right$("  " & (Port_Total(X) - Port_Blocked(X) - Port_Learning(X)), 2) &
                                    Right$("          " & Port_Total(X), 11) & vbCrLf
            Total_Blocked = Total_Blocked + Port_Blocked(X)
            Total_Port_Total = Total_Port_Total + Port_Total(X)
            Total_Port_Learning = Total_Port_Learning + Port_Learning(X)
        Next X
        Temp_Show_String &= "---------------------- -------- --------- -------- ---------- ----------" & vbCrLf
        ' The totals label counts instances as STP_Instance_Num_of + 1, e.g. 3 for indices 0 to 2.
        ' The totals derive forwarding the same way as the rows.
        If temp_router.Switch.Running_PVST = True Then
            Temp_Show_String &= CStr(temp_router.STP_Instance_Num_of + 1) & " vlans                      "
        Else
            Temp_Show_String &= CStr(temp_router.STP_Instance_Num_of + 1) & " msts                       "
        End If
        Temp_Show_String &= Right$(" " & Total_Blocked, 2) & "         0       " _
                            & Right$(" " & Total_Port_Learning, 2) & "         " _
                            & Right$(" " & Total_Port_Total - Total_Blocked - Total_Port_Learning, 2) & "         " _
                            & Right$(" " & Total_Port_Total, 2) & vbCrLf


        Return Temp_Show_String
    End Function

    ''' <summary>
    ''' For each spanning-tree instance, lists the switching interfaces whose STP_Shutdown flag is
    ''' set for that instance, then the total number of such entries across all instances.
    ''' </summary>
    Public Function Build_Show_Spantree_Blocked() As String
        Dim Blocked_Array(temp_router.STP_Instance_Num_of) As Object
        Dim Look_By_Vlan As Boolean = False
        Dim temp_name As String
        Dim X As Short
        Dim Y As Short
        Dim Temp_Show_String As String = ""
        Dim Total_Blocked As Short

        Temp_Show_String &= vbCrLf & vbCrLf
        Temp_Show_String &= "Name                 Blocked Interfaces List" & vbCrLf
        Temp_Show_String &= "-------------------- ------------------------------------"

        For X = 0 To temp_router.STP_Instance_Num_of
            ' Every instance starts a new line. The instance name waits in temp_name until its
            ' first blocked port is printed.
            temp_name = Return_STP_Instance_Name(temp_router, X)
            Temp_Show_String &= vbCrLf

            ' Covers the same interfaces as the summary: physical ones plus created PORTCHANNEL
            ' ones. Unlike the summary, connection and line state are not checked here.
            For Y = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
                If Y <= temp_router.number_of_interfaces _
                Or (temp_router.interface(Y).interface_type = "PORTCHANNEL") Then
                    If IsDeviceSwitchingOnInterface(temp_router, Y) Then

                        ' Look_By_Vlan marks that interface Y belongs to instance X. It is cleared
                        ' after use so the next interface is tested afresh.
                        If Int_In_STP_Instance(temp_router, X, Y) Then
                            Look_By_Vlan = True
                        End If


                        If Look_By_Vlan Then

                            Blocked_Array(X) = Blocked_Array(X) + 1
                            If (temp_router.interface(Y).STP_Int(X).STP_Shutdown) Then
                                Total_Blocked = Total_Blocked + 1
                                ' The first blocked port prints the instance name and clears
                                ' temp_name, so later ports of the same instance are appended
                                ' after a comma. An instance with no blocked ports leaves an empty
                                ' line.
                                If temp_name = "" Then
                                    Temp_Show_String &= ", " & getInterfaceNameShort(temp_router.interface(Y).interface_name_pretty, 2)
                                Else
                                    Temp_Show_String &= temp_name & "             " & getInterfaceNameShort(temp_router.interface(Y).interface_name_pretty, 2)
                                    temp_name = ""

                                End If

                            End If

                            Look_By_Vlan = False

                        End If
                    End If
                End If

            Next Y

        Next X

        ' Total_Blocked counts a port once for each instance in which it is blocked.
        Temp_Show_String &= vbCrLf & vbCrLf & "Number of blocked ports (segments) in the system : " &
                                Total_Blocked & vbCrLf
        Return Temp_Show_String

    End Function
    ''' <summary>
    ''' Builds the full VLAN listing: the brief table from Build_2950_Show_Vlan_Brief, then a type
    ''' table. That table has a fixed VLAN 1 row, one row per configured VLAN, and fixed rows for
    ''' VLANs 1002 to 1005.
    ''' </summary>
    Public Function Build_2950_Show_Vlan() As String
        Dim X As Integer

        Dim Temp_Show_String As String

        Temp_Show_String = Build_2950_Show_Vlan_Brief() & vbCrLf

        Temp_Show_String &= "VLAN Type  SAID       MTU   Parent RingNo BridgeNo Stp  BrdgMode Trans1 Trans2" & vbCrLf
        Temp_Show_String &= "---- ----- ---------- ----- ------ ------ -------- ---- -------- ------ ------" & vbCrLf
        Temp_Show_String &= "1    enet  100001     1500  -      -      -        -    -        0      0" & vbCrLf

        ' The number column is padded to 5 characters. The SAID is 1 followed by the number padded
        ' to five digits, e.g. VLAN 20 gives "20   " and SAID 100020.
        For X = 1 To temp_router.Switch.Vlan_number_of
            Temp_Show_String = Temp_Show_String &
                        Left$(temp_router.Switch.vlans(X).vlan_number & "    ", 5) &
                          "enet  1" &
                          Right$("0000" & temp_router.Switch.vlans(X).vlan_number, 5) &
                          "     1500  -      -      -        -    -        0      0" & vbCrLf
        Next X
        Temp_Show_String &= "1002 fddi  101002     1500  -      -      -        -    -        0      0" & vbCrLf
        Temp_Show_String &= "1003 tr    101003     1500  -      -      -        -    -        0      0" & vbCrLf
        Temp_Show_String &= "1004 fdnet 101004     1500  -      -      -        ieee -        0      0" & vbCrLf
        Temp_Show_String &= "1005 trnet 101005     1500  -      -      -        ibm  -        0      0" & vbCrLf & vbCrLf

        Return Temp_Show_String
    End Function
    ''' <summary>
    ''' Builds the VLAN name, status and ports table: VLAN 1 first, then each configured VLAN in
    ''' stored order, then fixed rows for 1002 to 1005. Only physical interfaces 1 to
    ''' number_of_interfaces are listed as ports.
    ''' </summary>
    Public Function Build_2950_Show_Vlan_Brief() As String
        Dim X As Short
        Dim Y As Short
        Dim Temp_Show_String As String
        Dim Int_Found As Boolean
        Dim Vlan_Count As Short
        Dim Break_Line As Boolean = False

        Temp_Show_String = vbCrLf & vbCrLf
        Temp_Show_String &= "VLAN Name                             Status    Ports" & vbCrLf
        Temp_Show_String &= "---- -------------------------------- --------- -------------------------------" & vbCrLf
        Temp_Show_String &= "1    default                          active    "

        ' An access port is listed under VLAN 1 when its vlan field is "1". It is left out when it
        ' is an up trunk (trunk "on", line and protocol up) or when Switchport_Disabled is set.
        For X = 1 To temp_router.number_of_interfaces
            Int_Found = True
            If temp_router.interface(X).vlan = "1" Then
                If LCase$(temp_router.interface(X).trunk) = "on" _
                    AndAlso temp_router.interface(X).line_state = "up" _
                    AndAlso temp_router.interface(X).protocol_state = "up" Then

                    Int_Found = False
                End If
                If Int_Found = True And temp_router.interface(X).Switchport_Disabled = False Then
                    ' Four ports fit on a line. When a fifth arrives, a line break and 48 spaces
                    ' of indent are written and the count restarts, so that port has no leading
                    ' comma. If the arriving port is the last interface, no wrap is made and it
                    ' joins the current line as a fifth entry.
                    If (Vlan_Count = 4) And Not X = temp_router.number_of_interfaces Then
                        Break_Line = True
                        Vlan_Count = 0
                        Temp_Show_String = Temp_Show_String & vbCrLf & "                                                "
                    End If
                    If Vlan_Count > 0 Then
                        Temp_Show_String &= ", " & Return_Short_Int_Name(X)
                    Else
                        Temp_Show_String &= Return_Short_Int_Name(X)
                    End If
                    Vlan_Count = Vlan_Count + 1
                End If
            End If
        Next X
        ' Ends the VLAN 1 row. The counters are reset so the same logic serves each configured
        ' VLAN.
        If Not (Vlan_Count = 0 And Break_Line = True) Then
            Temp_Show_String = Temp_Show_String & vbCrLf
        End If
        Break_Line = False
        Vlan_Count = 0

        For X = 1 To temp_router.Switch.Vlan_number_of

            ' Pads the number to 5 and the name to 33 columns. Status is act/lshut when the VLAN
            ' is shut down, otherwise active.
            Temp_Show_String = Temp_Show_String & Left$(temp_router.Switch.vlans(X).vlan_number & "    ", 5) & Left$(temp_router.Switch.vlans(X).vlan_name & "                                 ", 33) & IIf(temp_router.Switch.vlans(X).shutdown = True, "act/lshut ", "active    ")

            For Y = 1 To temp_router.number_of_interfaces
                ' A port belongs to this VLAN when either its data VLAN or its voice VLAN matches
                ' the number as a string, so a port can be listed under two VLANs.
                If temp_router.interface(Y).vlan = CStr(temp_router.Switch.vlans(X).vlan_number) _
                                    OrElse temp_router.interface(Y).voice_vlan = CStr(temp_router.Switch.vlans(X).vlan_number) Then

                    Int_Found = True
                    If LCase$(temp_router.interface(Y).trunk) = "on" _
                    AndAlso temp_router.interface(Y).line_state = "up" _
                    AndAlso temp_router.interface(Y).protocol_state = "up" Then

                        Int_Found = False
                    End If
                    If Int_Found = True And temp_router.interface(Y).Switchport_Disabled = False Then
                        If (Vlan_Count = 4) And Not Y = temp_router.number_of_interfaces Then
                            Break_Line = True
                            Vlan_Count = 0
                            Temp_Show_String = Temp_Show_String & vbCrLf & "                                                "
                        End If
                        If Vlan_Count > 0 Then
                            Temp_Show_String &= ", " & Return_Short_Int_Name(Y)
                        Else
                            Temp_Show_String &= Return_Short_Int_Name(Y)
                        End If

                        Vlan_Count = Vlan_Count + 1
                    End If
                End If

            Next Y
            If Not (Vlan_Count = 0 And Break_Line = True) Then
                Temp_Show_String = Temp_Show_String & vbCrLf
            End If
            Vlan_Count = 0
            Break_Line = False
        Next X
        ' With no configured VLANs, one more blank line is added before the fixed rows.
        If temp_router.Switch.Vlan_number_of = 0 Then Temp_Show_String &= vbCrLf
        Temp_Show_String &= vbCrLf & "1002 fddi-default                     active" & vbCrLf
        Temp_Show_String &= "1003 token-ring-default               active" & vbCrLf
        Temp_Show_String &= "1004 fddinet-default                  active" & vbCrLf
        Temp_Show_String &= "1005 trnet-default                    active" & vbCrLf

        Return Temp_Show_String
    End Function
    ''' <summary>
    ''' Shows the brief row and the type row for the configured VLAN whose number equals id. If none
    ''' matches, only the column headers are returned, which is also what VLAN 1 gives, as
    ''' Create_Vlan never stores it.
    ''' </summary>
    Public Function Build_2950_Show_Vlan_ID(ByRef id As String) As String
        Dim Ports_On_Line As String
        Dim X As Integer
        Dim Y As Integer
        Dim Temp_String As String

        Temp_String = vbCrLf & vbCrLf
        Temp_String &= "VLAN Name                             Status    Ports" & vbCrLf
        Temp_String &= "---- -------------------------------- --------- -------------------------------" & vbCrLf

        Ports_On_Line = 0

        For X = 1 To temp_router.Switch.Vlan_number_of
            If temp_router.Switch.vlans(X).vlan_number = id Then
                Temp_String = Temp_String & Left$(temp_router.Switch.vlans(X).vlan_number & "    ", 5) &
                                Left$(temp_router.Switch.vlans(X).vlan_name & "                                 ", 33) &
                                "active    "

                For Y = 1 To temp_router.number_of_interfaces
                    ' Only data-VLAN membership is checked here. Every port is named Fa0/ plus its
                    ' interface index, e.g. index 3 gives Fa0/3.
                    If temp_router.interface(Y).vlan = CStr(temp_router.Switch.vlans(X).vlan_number) Then
                        ' Ports are comma-separated, four per line. After the fourth comes a break
                        ' and a 48-space indent unless that port was the last interface, so ports
                        ' 1 to 5 give Fa0/1, Fa0/2, Fa0/3, Fa0/4, then Fa0/5 on the next line.
                        If Ports_On_Line < 4 And Ports_On_Line > 0 Then
                            Temp_String &= ", Fa0/" & Y
                        Else
                            Temp_String &= "Fa0/" & Y
                        End If

                        Ports_On_Line = Ports_On_Line + 1
                        If Ports_On_Line = 4 And Not Y = temp_router.number_of_interfaces Then
                            Ports_On_Line = 0
                            Temp_String = Temp_String & vbCrLf & "                                                "
                        End If

                    End If
                Next Y
                Ports_On_Line = 0
                Temp_String = Temp_String & vbCrLf

                Temp_String = Temp_String & vbCrLf & "VLAN Type  SAID       MTU   Parent RingNo BridgeNo Stp  " &
                        "BrdgMode Trans1 Trans2" & vbCrLf
                Temp_String = Temp_String & "---- ----- ---------- ----- ------ ------ -------- " &
                    "---- -------- ------ ------" & vbCrLf

                ' Uses the same padded number column and 1-prefixed five-digit SAID as
                ' Build_2950_Show_Vlan.
                Temp_String &= Left$(temp_router.Switch.vlans(X).vlan_number & "    ", 5) &
                                "enet  1" & Right$("0000" & temp_router.Switch.vlans(X).vlan_number, 5) &
                                "     1500  -      -      -        -    -        0      0" & vbCrLf
            End If

        Next X
        Return Temp_String
    End Function
    ''' <summary>
    ''' Builds the VTP status report from the switch's VTP fields. The remaining lines are fixed
    ''' text.
    ''' </summary>
    Public Function Build_2950_Show_Vtp_Status() As String
        Dim Temp_String As String = vbCrLf

        Temp_String &= "VTP Version                     : 2" & vbCrLf
        ' A Transparent switch reports revision 0 whatever vtp_revision holds. Other modes report
        ' the stored counter, which the VLAN creation routines increment.
        If temp_router.Switch.vtp_mode = "Transparent" Then
            Temp_String &= "Configuration Revision          : 0" & vbCrLf
        Else
            Temp_String &= "Configuration Revision          : " & temp_router.Switch.vtp_revision & vbCrLf
        End If
        Temp_String &= "Maximum VLANs supported locally : 64" & vbCrLf
        ' Counts the configured VLANs plus five built-in ones (VLAN 1 and 1002 to 1005), e.g. 3
        ' configured gives 8.
        Temp_String &= "Number of existing VLANs        : " & 5 + temp_router.Switch.Vlan_number_of & vbCrLf & vbCrLf
        Temp_String &= "VTP Operating Mode              : " & temp_router.Switch.vtp_mode & vbCrLf
        Temp_String &= "VTP Domain Name                 : " & temp_router.Switch.vtp_name & vbCrLf

        Temp_String &= "VTP Pruning Mode                : "
        If temp_router.Switch.vtp_pruning_enabled Then
            Temp_String &= "Enabled" & vbCrLf
        Else
            Temp_String &= "Disabled" & vbCrLf
        End If

        Temp_String &= "VTP V2 Mode                     : "
        If temp_router.Switch.vtp_ver2_on Then
            Temp_String &= "Enabled" & vbCrLf
        Else
            Temp_String &= "Disabled" & vbCrLf
        End If

        Temp_String &= "VTP Traps Generation            : "
        If temp_router.Switch.vtp_trap_enabled Then
            Temp_String &= "Enabled" & vbCrLf
        Else
            Temp_String &= "Disabled" & vbCrLf
        End If
        Temp_String &= "MD5 digest                      : 0xEE 0xB3 0xDC 0x9F 0xE2 0xE0 0x25 0xDF" & vbCrLf
        Temp_String &= "Configuration last modified by 0.0.0.0 at 3-1-2012 04:55:57" & vbCrLf
        Temp_String &= "Local updater ID is 0.0.0.0 (no valid interface found)" & vbCrLf
        Return Temp_String
    End Function
    ''' <summary>
    ''' Creates VLANs from a list in curr.full_cmd, such as vlan 10,20-22, passing each number to
    ''' add_vlan with an empty name. It then bumps the VTP revision once for the whole command
    ''' unless the mode is Transparent. Any exception, such as a non-numeric range bound failing
    ''' CShort, is logged and reported through Invalid_Input.
    ''' </summary>
    Public Sub Create_Multiple_Vlans()
        Dim X As Integer
        Dim Y As Integer
        Dim StartValue As String
        Dim Endvalue As String
        Dim Dash As Integer
        Dim vlans() As String
        Dim Vlan_Num As String
        Dim Vlan_Name As String

        Try
            ' Removes every occurrence of vlan from the command text in place, leaving only the
            ' list.
            curr.full_cmd = Replace(curr.full_cmd, "vlan", "")

            ' Without a comma the whole remainder is one entry. Otherwise Split gives one entry
            ' per comma-separated item.
            If InStr(1, curr.full_cmd, ",") = 0 Then
                ReDim vlans(1)
                vlans(0) = curr.full_cmd
            Else
                vlans = Split(curr.full_cmd, ",")
            End If
            For X = 0 To UBound(vlans)

                If InStr(1, vlans(X), "-") <> 0 Then
                    vlans(X) = Trim$(vlans(X))
                    ' A range is split at its first dash, and each number from start to end
                    ' inclusive goes to add_vlan, e.g. 20-22 gives 20, 21 and 22. If the start
                    ' exceeds the end, the loop passes none.
                    Dash = InStr(1, vlans(X), "-")
                    StartValue = Left$(vlans(X), Dash - 1)
                    Endvalue = Right$(vlans(X), Len(vlans(X)) - Dash)
                    For Y = CShort(StartValue) To CShort(Endvalue)
                        Vlan_Num = Y
                        Vlan_Name = ""
                        add_vlan(Vlan_Num, Vlan_Name)
                    Next Y
                Else
                    ' A single entry is trimmed and passed as the first argument, the same
                    ' position the range branch uses for the number, with an empty second
                    ' argument.
                    Vlan_Name = Trim$(vlans(X))
                    Vlan_Num = ""
                    add_vlan(Vlan_Name, Vlan_Num)

                End If
            Next X
            If temp_router.Switch.vtp_mode <> "Transparent" Then
                temp_router.Switch.vtp_revision = temp_router.Switch.vtp_revision + 1
            End If
        Catch ex As Exception
            NetSimLogError("newswitch::Create_Multiple_Vlans()", ex.ToString)
            Invalid_Input()
        End Try
    End Sub
    ''' <summary>
    ''' Adds a numeric VLAN to the switch's list, or renames an existing one when a different
    ''' non-empty Name is given. Non-numeric input and VLAN 1 change nothing. Only a new VLAN bumps
    ''' the VTP revision (except in Transparent mode), may create a spanning-tree instance, re-sorts
    ''' the list and sets show_output.
    ''' </summary>
    Public Sub Create_Vlan(ByRef number As String, ByRef Name As String, _
                  Optional ByRef voice_vlan As Boolean = False)
        Dim X As Integer
        Dim temp_name As String = Nothing

        If IsNumeric(number) Then
            ' Searches linearly by number. On a match, X keeps the index of the existing VLAN for
            ' the rename at next_step.
            For X = 1 To temp_router.Switch.Vlan_number_of
                If number = CStr(temp_router.Switch.vlans(X).vlan_number) Then
                    GoTo next_step
                End If
            Next X
            If number = "1" Then GoTo last_step

            ' The new VLAN is appended after the current last entry and sorted into place later at
            ' step2.
            temp_router.Switch.Vlan_number_of = temp_router.Switch.Vlan_number_of + 1
            temp_router.Switch.vlans(temp_router.Switch.Vlan_number_of).vlan_number = CShort(number)
            If Name = "" Then
                ' Default names are VLAN plus the number padded to four digits, e.g. 7 gives
                ' VLAN0007 and 150 gives VLAN0150.
                X = CShort(number)
                temp_name = "VLAN"
                If X < 1000 Then temp_name = temp_name & "0"
                If X < 100 Then temp_name = temp_name & "0"
                If X < 10 Then temp_name = temp_name & "0"
                temp_name = temp_name & X
                temp_router.Switch.vlans(temp_router.Switch.Vlan_number_of).vlan_name = temp_name
            Else
                temp_router.Switch.vlans(temp_router.Switch.Vlan_number_of).vlan_name = Name
                temp_name = Name
            End If
            If temp_router.Switch.vtp_mode = "Transparent" Then GoTo step2
            temp_router.Switch.vtp_revision = temp_router.Switch.vtp_revision + 1
            GoTo step2
next_step:

            If (Name <> "") And (Name <> temp_router.Switch.vlans(X).vlan_name) Then

                temp_router.Switch.vlans(X).vlan_name = Name
            End If
            GoTo last_step
        End If
        GoTo last_step
step2:
        ' Under PVST each new VLAN gets its own spanning-tree instance with the next instance
        ' index, STP_Instance_Num_of + 1.
        If temp_router.Switch.Running_PVST Then
            Create_MST_Instance(temp_router, CStr(temp_router.STP_Instance_Num_of + 1), number)
        End If

        Sort_Vlans(temp_router.Switch.vlans, temp_router.Switch.Vlan_number_of)
        ' The confirmation takes the VLAN number from curr.cmds(2) of the current command rather
        ' than from number.
        temp_router.show_output = vbCrLf & "VLAN " & curr.cmds(2) & " added:" & vbCrLf & _
            "    Name:" & temp_name
        temp_router.show_output_exist = True
last_step:
    End Sub

    ''' <summary>
    ''' For each physical interface whose switchport is not disabled, in index order, concatenates
    ''' the report from Build_Show_Int_Switchport_Specific. With no such interface, the result is an
    ''' empty string.
    ''' </summary>
    Public Function Build_Show_Int_Switchport() As String
        Dim Y As Short
        Dim Temp_Show_String As String

        Temp_Show_String = vbCrLf
        Temp_Show_String = ""

        For Y = 1 To temp_router.number_of_interfaces
            If Not temp_router.interface(Y).Switchport_Disabled Then

                Temp_Show_String &= Build_Show_Int_Switchport_Specific(Y)
            End If
        Next Y

        Return Temp_Show_String

    End Function

End Module
End Namespace
