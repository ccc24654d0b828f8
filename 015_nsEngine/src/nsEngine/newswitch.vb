' Runs one parsed switch command, taken from curr, against the device held in temp_router, and
' writes the result into that device's interface, VLAN, spanning-tree, EtherChannel, VTP,
' port-security and MAC access-list state. Exec_2950_Cmd picks a branch from the first matched
' keyword. Many branches apply a change to every interface in CurrentInterfaceToConfigure and then
' repeat it for the entries in port_channel_interface_range. Text for the user goes into
' show_output, and show_output_exist says whether it should be shown; some branches instead set
' temp_router.Function to a tag such as MAC-PERMANENT, MAC-TABLE or SENDVTP. MST region mode keeps
' a backup of the instance array so that abort and spanning-tree mode changes can restore it.
Imports NetSim.Parser

Namespace nsEngine
Partial Module newswitch

    ''' <summary>
    ''' The result is set to True before the branch is chosen. It becomes False only where a branch
    ''' meets a keyword or mode it does not handle. Branches that have already printed an error
    ''' often leave with Return True, which skips the rest of the work for that command while still
    ''' counting it as handled.
    ''' </summary>
    Public Function Exec_2950_Cmd() As Boolean
        ' x is the For Each variable for the interface loops, and it keeps its value after a loop
        ' ends. The range-failure messages after the channel-group and channel-protocol loops read
        ' it to name the interface where the loop stopped. The show branches reuse x to hold a
        ' looked-up interface number.
        Dim i, x, portchannel_int As Integer
        Dim l As Short
        ' ah holds the PortChannelInterface of an existing channel group. It is set only inside
        ' the channel-group loop and is never reset to Nothing there, so later iterations in the
        ' same call still see the value found by an earlier one.
        Dim ah As PortChannelInterface
        Dim W, temp_str As String
        ' r and q are reused as loop counters and indexes in many branches. In the VLAN-list
        ' spanning-tree path, q holds the index of the matched instance. Because locals start at
        ' zero, q stays 0 when no instance matches, and instance 0 is then used.
        Dim r, q As Short
        ' Both flags start False on every call. match records a hit in either the MAC access-list
        ' name search or the access/voice VLAN lookup; only one of those branches runs per call,
        ' so they never share a value.
        Dim match, vlan_match As Boolean
        ' by, cb, do_double and gc are passed to parse_interface and parse_PortChannel_interface,
        ' which fill them. In the default-interface branch, by decides whether anything happens
        ' and gc is then used as the interface number.
        Dim by As Boolean
        Dim cb As String
        Dim do_double As Double
        Dim gc As Integer
        ' instance_max and instance_found drive the VLAN-list spanning-tree loop. instance_found
        ' is cleared at the end of each pass, so every instance has to match on its own.
        Dim instance_max As Short
        Dim instance_found As Boolean

        ' With Resume Next, a runtime error makes execution continue at the following statement
        ' instead of leaving the function. A failed conversion such as CInt or CShort on a
        ' non-numeric word therefore leaves its target unchanged, and the rest of the branch still
        ' runs.
        On Error Resume Next

        'THIS PREVENTS THE USER FROM ALTERING INTERFACE SETTINGS AFTER THEY 
        'EXIT INTERFACE CONFIG MODE (suppose to remain in interface config mode)
        If temp_router.CurrentInterfaceToConfigure.Count > 0 And temp_router.mode < 22 And curr.IsDoCommand = False Then
            ' This runs only while a range is still recorded, the mode number is below 22 and the
            ' command is not a do-command. The first member of the range becomes
            ' current_interface_number, which the ip address, spanning-tree cost and recalculation
            ' steps below read.
            temp_router.SetCurrentInterfaceNumber(temp_router.CurrentInterfaceToConfigure.First())
        End If

        ' Only this keyword is trimmed and lower-cased before the Select. The later tests on
        ' foundcmds(2) to foundcmds(5) compare the words as they are, against lower-case literals.
        W = Trim(LCase(curr.foundcmds(1)))
        ' Setting True here means a branch that does nothing for an unexpected mode, such as
        ' instance or revision outside MST mode, still reports the command as handled.
        Exec_2950_Cmd = True
        Select Case W
            Case "abort"

                ' abort throws away the region edits made since entering MST configuration mode
                ' and returns to global configuration mode.
                temp_router.show_output = vbCrLf & "Aborting and exiting region configuration mode" & vbCrLf
                temp_router.show_output_exist = True

                ' The VLAN strings are copied back only when the instance count changed since
                ' entry. The count at entry is recorded when spanning-tree mst configuration
                ' enters this mode. For example, entering with 2 instances and adding a third
                ' gives 3 against 2: entries 0 to 2 get their saved VLAN strings back and the
                ' count returns to 2.
                If temp_router.STP_Instance_Num_of <> temp_router.STP_Instance_Num_of_Previously Then
                    ' The loop runs over indices 0 through the saved count inclusive. Instance 0
                    ' is restored as well.
                    For r = 0 To temp_router.STP_Instance_Num_of_Previously
                        temp_router.Switch.STP_MST_Inst(r).vlans = temp_router.Switch.STP_STP_Backup_Inst(r).vlans
                    Next

                    temp_router.STP_Instance_Num_of = temp_router.STP_Instance_Num_of_Previously

                End If

                ' Mode and prompt are changed together so that the prompt always matches the
                ' active mode.
                temp_router.mode = GlobMode          'EXIT MODE
                temp_router.curr_prompt = prompts(GlobMode)


            Case "apply"
                ' apply writes only a confirmation line; no instance data is copied or changed.
                temp_router.show_output = vbCrLf & "APPLY completed." & vbCrLf

            ' Each range member goes through these steps: look up the group, check its protocol
            ' against the requested mode, check the member limit, store protocol and mode, check
            ' L2/L3 and protocol agreement with the port channel, then join. Any rejection writes
            ' a message and leaves the loop, so the members after it are not changed.
            Case "channel-group"

                ' Each pass works on one interface index from the configured range. cmds(2)
                ' carries the channel-group number for every member.
                For Each x In temp_router.CurrentInterfaceToConfigure

                    ' This part handles the positive form of channel-group; the no form below
                    ' takes the interface out of its group.
                    If curr.a_NO_command = False Then
                        'THIS CHECKS FOR THE EXISTENCE OF A PORT-CHANNEL NUMBER

                        portchannel_int = Etherchannel.PortChannelExists(temp_router, curr.cmds(2))

                        ' PortChannelExists returns the interface index of the port channel when
                        ' it exists. ah is picked up only when that interface also has a
                        ' portChannel object.
                        If portchannel_int > 0 Then
                            If temp_router.interface(portchannel_int).portChannel IsNot Nothing Then
                                ah = temp_router.interface(portchannel_int).portChannel
                            End If
                        End If

                        ' active and passive set up an LACP member. An interface whose protocol is
                        ' already pagp is refused before any limit check.
                        If curr.foundcmds(4) = "active" Or curr.foundcmds(4) = "passive" Then
                            If temp_router.interface(x).Etherchannel.channel_protocol = "pagp" Then
                                temp_router.show_output = vbCrLf & "Command rejected (Channel protocol mismatch for interface " & _
                                getInterfaceNameShort(temp_router.interface(x).interface_name_pretty, 2) & _
                                " in group " & curr.cmds(2) & _
                                ": the interface can not be added to the channel group" & vbCrLf
                                temp_router.show_output_exist = True
                                Exit For
                            End If
                            ' LACP allows up to 16 members. For example, with ah.NumberofPorts at
                            ' 16, a new interface is refused. An interface already in this group
                            ' passes, because of the group-number comparison.
                            If ah IsNot Nothing Then
                                If ah.NumberofPorts >= 16 Then
                                    ' Comparing the member's current group with the channel's
                                    ' number lets an existing member repeat the command even when
                                    ' the channel is full.
                                    If temp_router.interface(x).Etherchannel.channel_group_number <> ah.PortChannelNumber Then
                                        temp_router.show_output = vbCrLf & "Command rejected (" & _
                                                temp_router.interface(portchannel_int).interface_name_pretty & ", " & _
                                                getInterfaceNameShort(temp_router.interface(x).interface_name_pretty, 2) & _
                                        "): Channel group limit reached" & vbCrLf
                                        temp_router.show_output_exist = True
                                        Exit For
                                    End If
                                End If
                            End If
                            ' The protocol and mode are stored before PortChannelCalculateGCValue
                            ' is called for this interface, and its result is kept in the
                            ' interface's gc field.
                            temp_router.interface(x).Etherchannel.channel_protocol = "lacp"
                            temp_router.interface(x).Etherchannel.mode = curr.foundcmds(4)
                            temp_router.interface(x).Etherchannel.gc = Etherchannel.PortChannelCalculateGCValue(temp_router, x)
                        ElseIf curr.foundcmds(4) = "auto" Or curr.foundcmds(4) = "desirable" Then
                            If temp_router.interface(x).Etherchannel.channel_protocol = "lacp" Then
                                temp_router.show_output = vbCrLf & "Command rejected (Channel protocol mismatch for interface " & _
                                temp_router.interface(x).interface_name_pretty & _
                                " in group " & curr.cmds(2) & _
                                ": the interface can not be added to the channel group" & vbCrLf
                                temp_router.show_output_exist = True
                                Exit For
                            End If

                            ' The PAgP limit is 8 members, half of the LACP limit above. The same
                            ' exception applies to an interface already in the group.
                            If ah IsNot Nothing Then
                                If ah.NumberofPorts >= 8 Then
                                    If temp_router.interface(x).Etherchannel.channel_group_number <> ah.PortChannelNumber Then
                                        temp_router.show_output = vbCrLf & "Command rejected (" & _
                                                    temp_router.interface(portchannel_int).interface_name_pretty & ", " & _
                                                    getInterfaceNameShort(temp_router.interface(x).interface_name_pretty, 2) & _
                                        "): Channel group limit reached" & vbCrLf
                                        temp_router.show_output_exist = True
                                        Exit For
                                    End If
                                End If
                            End If
                            ' As in the LACP path, the protocol and mode are stored before gc is
                            ' recalculated for the interface.
                            temp_router.interface(x).Etherchannel.channel_protocol = "pagp"
                            temp_router.interface(x).Etherchannel.mode = curr.foundcmds(4)
                            temp_router.interface(x).Etherchannel.gc = Etherchannel.PortChannelCalculateGCValue(temp_router, x)
                        ElseIf curr.foundcmds(4) = "on" Then

                            If ah IsNot Nothing Then
                                If ah.NumberofPorts >= 8 Then
                                    If temp_router.interface(x).Etherchannel.channel_group_number <> ah.PortChannelNumber Then
                                        temp_router.show_output = vbCrLf & "Command rejected (" & _
                                                temp_router.interface(portchannel_int).interface_name_pretty & ", " & _
                                                getInterfaceNameShort(temp_router.interface(x).interface_name_pretty, 2) & _
                                        "): Channel group limit reached" & vbCrLf
                                        temp_router.show_output_exist = True
                                        Exit For
                                    End If
                                End If
                            End If
                            temp_router.interface(x).Etherchannel.mode = "on"
                            ' The protocol is set to an empty string, so the mismatch test below
                            ' passes only if the port channel's ProtocolString is empty too.
                            temp_router.interface(x).Etherchannel.channel_protocol = ""
                        End If

                        ' When the port channel exists, the member must match it. Otherwise
                        ' parse_PortChannel_interface is called with port-channel and the group
                        ' number before the member is added.
                        If portchannel_int >= 0 Then
                            ' The member and the port channel must agree on Switchport_Disabled.
                            ' For example, a port channel with switchport disabled refuses a
                            ' member that still runs as a switchport.
                            If temp_router.interface(portchannel_int).Switchport_Disabled <> temp_router.interface(x).Switchport_Disabled Then
                                temp_router.show_output = vbCrLf & "Command rejected (Port-channel" & CInt(curr.cmds(2)) & ", " & _
                                getInterfaceNameShort(temp_router.interface(x).interface_name_pretty, 2) & _
                                "): Either port is L2 and port-channel is L3, or vice-versa" & vbCrLf
                                temp_router.show_output_exist = True
                                Exit For
                            End If
                            ' The protocol check applies only when the channel already has
                            ' members. Both sides are lower-cased, so LACP and lacp count as the
                            ' same protocol.
                            If temp_router.interface(portchannel_int).portChannel.NumberofPorts > 0 And Not LCase(temp_router.interface(portchannel_int).portChannel.ProtocolString) = LCase(temp_router.interface(x).Etherchannel.channel_protocol) Then
                                temp_router.show_output = vbCrLf & "Command rejected (Channel protocol mismatch for interface " & _
                                getInterfaceNameShort(temp_router.interface(x).interface_name_pretty, 2) & _
                                " in group " & CInt(curr.cmds(2)) & _
                                "): the interface can not be added to the channel group" & vbCrLf
                                temp_router.show_output_exist = True
                                Exit For
                            End If
                        Else
                            parse_PortChannel_interface("port-channel", curr.cmds(2), by, cb, do_double, gc)
                        End If

                        ' The group number is stored on the interface before
                        ' AddInterfaceToPortChannel runs, so that routine sees the interface
                        ' already tagged with its group.
                        temp_router.interface(x).Etherchannel.channel_group_number = CInt(curr.cmds(2))
                        Etherchannel.AddInterfaceToPortChannel(temp_router, CInt(curr.cmds(2)), x)

                    Else    'If NO Command
                        ' The no form clears group and mode first, then removes the interface from
                        ' the channel named in cmds(2).
                        temp_router.interface(x).Etherchannel.channel_group_number = 0
                        temp_router.interface(x).Etherchannel.mode = ""

                        Call Etherchannel.DeleteInterfaceFromPortChannel(temp_router, curr.cmds(2), x)

                        'CHECK TO SEE IF WE HAVE A PROTOCOL ENABLED
                        If temp_router.interface(x).Etherchannel.channel_protocol_show_run = False Then
                            temp_router.interface(x).Etherchannel.channel_protocol = ""
                        End If

                    End If

                Next x

                ' If a rejection ended the loop early, x is not the last member of the range. The
                ' range-terminated note is then appended after the rejection text. For example, a
                ' three-port range that fails on the second port reports that second port.
                If temp_router.CurrentInterfaceToConfigure.Last() <> x Then
                    temp_router.show_output = temp_router.show_output & vbCrLf & "% Range command terminated because it failed on " & temp_router.interface(x).interface_name_pretty & vbCrLf
                End If


            ' channel-protocol is accepted only while the interface is in no channel group, in
            ' both the positive and the no forms. A rejection stops the range at that interface.
            Case "channel-protocol"

                For Each x In temp_router.CurrentInterfaceToConfigure

                    If curr.a_NO_command = False Then
                        If temp_router.interface(x).Etherchannel.channel_group_number > 0 Then
                            temp_router.show_output = vbCrLf & "Command rejected (the interface " & getInterfaceNameShort(temp_router.interface(x).interface_name_pretty, 2) & " is already part of a channel with a different type of protocol enabled)" & vbCrLf
                            temp_router.show_output_exist = True
                            Exit For
                        Else
                            ' The show_run flag marks the protocol as explicitly configured.
                            ' Leaving a channel group later keeps that protocol instead of
                            ' clearing it.
                            temp_router.interface(x).Etherchannel.channel_protocol = curr.foundcmds(2)
                            temp_router.interface(x).Etherchannel.channel_protocol_show_run = True
                        End If
                    Else
                        If temp_router.interface(x).Etherchannel.channel_group_number = 0 Then
                            temp_router.interface(x).Etherchannel.channel_protocol = ""
                            temp_router.interface(x).Etherchannel.channel_protocol_show_run = False
                        Else
                            ' The no form gives a log-style rejection text, which differs from the
                            ' text used by the positive form.
                            temp_router.show_output = vbCrLf & "4w1d: %EC-5-ERRPROT3: Command rejected: the interface " & getInterfaceNameShort(temp_router.interface(x).interface_name_pretty, 2) & " is already part of a channel" & vbCrLf
                            temp_router.show_output_exist = True
                            Exit For
                        End If
                    End If
                Next

                ' This uses the same early-exit test as channel-group: x names the interface where
                ' the range stopped.
                If temp_router.CurrentInterfaceToConfigure.Last() <> x Then
                    temp_router.show_output = temp_router.show_output & vbCrLf & "% Range command terminated because it failed on " & temp_router.interface(x).interface_name_pretty & vbCrLf
                End If


            ' Only the spanning-tree state of the named interface is reset here. Other interface
            ' settings are not changed in this branch.
            Case "default"

                If curr.foundcmds(2) = "interface" Then

                    ' parse_interface reads the interface type from cmds(3) and its number from
                    ' cmds(4). When by comes back True, gc is used as the interface number.
                    parse_interface(curr.cmds(3), curr.cmds(4), by, cb, do_double, gc)

                    If by Then
                        temp_router.SetCurrentInterfaceNumber(gc)

                        ' Every instance from 0 to STP_Instance_Num_of is checked, and the
                        ' interface is reset only in the instances that contain it.
                        For r = 0 To temp_router.STP_Instance_Num_of
                            If Int_In_STP_Instance(temp_router, r, CShort(gc)) Then
                                Reset_STP_on_Single_Interface(temp_router, gc, r, True)
                            End If
                        Next
                    End If

                End If


            ' Duplex may be set only after speed holds a value other than auto or empty. The first
            ' range member that fails this writes the message and stops the loop.
            Case "duplex"

                For Each x In temp_router.CurrentInterfaceToConfigure
                    If Not temp_router.interface(x).Speed = "auto" And Not temp_router.interface(x).Speed = "" Then
                        temp_router.interface(x).Duplex = curr.foundcmds(2)
                    Else
                        temp_router.show_output = vbCrLf & "Duplex will not be set until speed is set to non-auto value" & vbCrLf
                        temp_router.show_output_exist = True
                        Exit For

                    End If
                Next x

                ' port_channel_interface_range is 1-based and holds
                ' port_channel_interface_range_count entries. This loop does not stop on failure:
                ' each failing member writes the same message again, and the remaining members
                ' still get the new duplex.
                For r = 1 To temp_router.Switch.port_channel_interface_range_count

                    If Not temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).Speed = "auto" And Not temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).Speed = "" Then
                        temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).Duplex = curr.foundcmds(2)
                    Else
                        temp_router.show_output = vbCrLf & "Duplex will not be set until speed is set to non-auto value" & vbCrLf
                        temp_router.show_output_exist = True
                    End If
                Next r


            ' In MAC ACL mode the entry is passed to Parse_MAC_Extended_Access_List, but only when
            ' DemoMode is off or the Book_Mode and Book_Publisher test passes. When that test
            ' blocks it, the command still counts as handled. In any other mode the keyword is
            ' reported as not handled.
            Case "deny"
                If temp_router.mode = MACACLmode Then
                    If DemoMode = False Or (Book_Mode = True And Not Book_Publisher = 2) Then

                        Parse_MAC_Extended_Access_List(curr)

                    End If
                Else
                    Exec_2950_Cmd = False
                End If


            Case "help"

                ' The help text comes from Return_Help_Output, and show_output_exist is set so it
                ' is displayed.
                temp_router.show_output = Return_Help_Output()
                temp_router.show_output_exist = True


            Case "ip"
                If curr.foundcmds(2) = "default-gateway" Then
                    ' show_output_exist is cleared first, so nothing is shown for a
                    ' default-gateway command unless a called routine sets it again.
                    temp_router.show_output_exist = False

                    ' The gateway is cleared or added only when Is_Command_Allowed accepts the
                    ' keyword and the address word in cmds(3).
                    If Is_Command_Allowed(curr.foundcmds(2), curr.cmds(3), "") Then
                        If curr.a_NO_command = True Then
                            temp_router.Switch.default_gateway = ""
                        Else
                            add_default_gateway(curr.cmds(3))
                        End If
                    End If

                ElseIf curr.foundcmds(2) = "address" Then

                    ' The extra checks apply only to Switch3550 devices or 3750 models, and only
                    ' below global mode. In that case switchport interfaces that are not Vlan
                    ' interfaces refuse addresses. Other models always go straight to
                    ' Setup_Switch_IP_Address.
                    If (temp_router.Device_Type = "Switch3550" Or temp_router.Model.Contains("3750")) And temp_router.mode > GlobMode Then

                        ' Left(...,4) tests the start of the display name, so any interface whose
                        ' name begins with Vlan counts as an SVI.
                        If temp_router.interface(temp_router.current_interface_number).Switchport_Disabled = False And Not Left(temp_router.interface(temp_router.current_interface_number).interface_name_pretty, 4) = "Vlan" Then

                            temp_router.show_output = vbCrLf & vbCrLf & "% IP addresses may not be configured on L2 links."
                            temp_router.show_output_exist = True
                            Return True

                        End If

                        ' The empty Then part lets Vlan interfaces go on to address setup. Any
                        ' other interface on these models makes the command unhandled and ends the
                        ' function at once.
                        If Left(temp_router.interface(temp_router.current_interface_number).interface_name_pretty, 4) = "Vlan" Then
                        Else
                            Exec_2950_Cmd = False
                            Exit Function
                        End If
                    End If

                    ' The address and mask words are passed as cmds(3) and cmds(4), with the no
                    ' flag, for the current interface chosen at the top of the function.
                    Setup_Switch_IP_Address(temp_router, temp_router.current_interface_number, curr.a_NO_command, curr.cmds(3), curr.cmds(4))

                ElseIf curr.foundcmds(2) = "routing" Then
                    ' With the no form, routing is disabled; without it, routing is enabled.
                    If curr.a_NO_command = False Then
                        temp_router.Switch.ip_Routing_Enabled = True
                    Else
                        temp_router.Switch.ip_Routing_Enabled = False
                    End If
                ElseIf curr.foundcmds(2) = "name-server" Then
                    ' Up to six server words, cmds(3) to cmds(8), are read; empty slots are
                    ' skipped. Every word is validated before any server is added or removed. One
                    ' bad word therefore calls Invalid_Input and nothing in the command is
                    ' applied.
                    Dim nameservers As New List(Of String)

                    For r = 3 To 8
                        If Not String.IsNullOrEmpty(curr.cmds(r)) Then
                            If IPv4Address.IsValidAddress(curr.cmds(r)) Then
                                nameservers.Add(curr.cmds(r))
                            Else
                                'Invalid name server added, exit execution entirely
                                Invalid_Input()
                                ' Return True ends the command as handled, after the error has
                                ' been reported, without touching the name-server list.
                                Return True
                            End If
                        End If
                    Next

                    ' Each validated string becomes a new IPv4Address. The no form removes it and
                    ' the positive form adds it, one server at a time in the order given.
                    For Each ns As String In nameservers
                        If curr.a_NO_command Then
                            RemoveIPNameServer(temp_router, New IPv4Address(ns))
                        Else
                            AddIPNameServer(temp_router, New IPv4Address(ns))
                        End If
                    Next
                Else
                    Exec_2950_Cmd = False
                End If


            Case "instance"
                ' instance works only in MST configuration mode; in any other mode the command
                ' does nothing and still returns True.
                If temp_router.mode = MSTMode Then
                    If curr.a_NO_command = True Then

                        ' The no form needs a numeric instance id. A non-numeric id goes to
                        ' Invalid_Input and no instance is removed.
                        If IsNumeric(curr.cmds(2)) Then
                            Remove_STP_Instance(temp_router, CShort(curr.cmds(2)), "")
                        Else
                            Invalid_Input()
                        End If

                    Else

                        ' The VLAN words cmds(4) to cmds(9) are joined with no separator into one
                        ' list string for Create_MST_Instance, together with the instance id in
                        ' cmds(2).
                        Create_MST_Instance(temp_router, curr.cmds(2), curr.cmds(4) & curr.cmds(5) & curr.cmds(6) & curr.cmds(7) & curr.cmds(8) & curr.cmds(9))

                    End If
                End If


            Case "lacp"

                ' The system priority is switch-wide and the port priority is set per interface.
                ' In both, the no form restores 32768, and a value that fails CLng leaves the old
                ' priority in place.
                If curr.foundcmds(2) = "system-priority" Then
                    If curr.a_NO_command = False Then
                        temp_router.Switch.lacp_priority = CLng(curr.cmds(3))
                    Else
                        temp_router.Switch.lacp_priority = 32768
                    End If
                ElseIf curr.foundcmds(2) = "port-priority" Then
                    For Each x In temp_router.CurrentInterfaceToConfigure
                        If curr.a_NO_command = False Then
                            temp_router.interface(x).Etherchannel.lacp.priority = CLng(curr.cmds(3))
                        Else
                            temp_router.interface(x).Etherchannel.lacp.priority = 32768
                        End If
                    Next x
                End If


            Case "mac"

                ' The list name in cmds(4) is compared as typed after the parser. The no form
                ' removes the list by that name and does not enter ACL mode.
                If curr.foundcmds(2) = "access-list" And curr.foundcmds(3) = "extended" Then
                    If curr.a_NO_command = True Then
                        Remove_MAC_Access_List(curr.cmds(4))
                    Else
                        ' Lists are searched by index from 0. With no lists, the loop range 0 To
                        ' -1 runs no passes and match stays False.
                        For r = 0 To temp_router.Switch.mac_access_lists.Count - 1
                            If temp_router.Switch.mac_access_lists.Item(r).AclName = curr.cmds(4) Then
                                match = True
                                Exit For
                            End If
                        Next
                        If match = True Then
                            ' On a match, r still holds the index where Exit For stopped, so that
                            ' index becomes the current list.
                            temp_router.Switch.Current_Mac_AcL_Number = r
                        Else
                            ' For a new name, a new AccessList is appended and its last index
                            ' becomes current. For example, with two lists the new one is index 2
                            ' and gets the name.
                            temp_router.Switch.mac_access_lists.Add(New AccessList)
                            temp_router.Switch.Current_Mac_AcL_Number = temp_router.Switch.mac_access_lists.Count - 1
                            temp_router.Switch.mac_access_lists.Item(temp_router.Switch.Current_Mac_AcL_Number).AclName = curr.cmds(4)
                        End If

                        ' Both prompt and mode move to MAC ACL configuration, where the permit and
                        ' deny branches take over.
                        temp_router.curr_prompt = prompts(MACACLmode)
                        temp_router.mode = MACACLmode
                    End If
                End If


            Case "mac-address-table"

                ' Both permanent and static only prepare TopText and set Function to
                ' MAC-PERMANENT. This function does not change the MAC table itself for them.
                If curr.foundcmds(2) = "permanent" Then


                    ' permanent takes three consecutive words, cmds(3) to cmds(5). static below
                    ' skips the keyword positions and takes cmds(3), cmds(5) and cmds(7).
                    curr.TopText = curr.cmds(3) & " " & curr.cmds(4) & " " & curr.cmds(5)
                    temp_router.Function = "MAC-PERMANENT"


                ElseIf curr.foundcmds(2) = "static" Then

                    If curr.a_NO_command Then 'use the "cmds" array not "foundcmds" array
                        ' The no static form removes the entry at once through RemoveMac, passing
                        ' temp_rlocal, cmds(3), cmds(5) and 0.
                        RemoveMac(temp_rlocal, curr.cmds(3), curr.cmds(5), 0)
                    Else

                        curr.TopText = curr.cmds(3) & " " & curr.cmds(5) & " " & curr.cmds(7)
                        temp_router.Function = "MAC-PERMANENT"

                    End If

                End If


            Case "name"


                If temp_router.mode = VlanConfigMode Then   'VLAN data base mode
                    'GO FIND THE VLAN NUMBER

                    For r = 1 To temp_router.Switch.Vlan_number_of
                        ' The VLAN record is found by matching current_vlan, which is set when the
                        ' vlan command enters VLAN configuration mode.
                        If temp_router.Switch.vlans(r).vlan_number = temp_router.Switch.current_vlan Then

                            If curr.a_NO_command = True Then
                                ' The no form rebuilds the default name by padding the number to
                                ' four digits. For example, 5 becomes VLAN0005, and 1234 stays
                                ' VLAN1234 with no padding.
                                temp_str = CStr(temp_router.Switch.vlans(r).vlan_number)
                                Do Until Len(temp_str) >= 4
                                    temp_str = "0" & temp_str
                                Loop
                                temp_router.Switch.vlans(r).vlan_name = "VLAN" & temp_str
                            Else
                                ' cmds_with_case keeps the letter case the user typed for the
                                ' name.
                                temp_router.Switch.vlans(r).vlan_name = curr.cmds_with_case(2)
                            End If

                            ' Each rename adds 1 to the VTP revision. Because of Exit For, only
                            ' the first matching VLAN is renamed.
                            temp_router.Switch.vtp_revision = temp_router.Switch.vtp_revision + 1

                            Exit For
                        End If
                    Next

                ElseIf temp_router.mode = MSTMode Then
                    ' In MST mode the no form clears the region name and leaves the Select at
                    ' once.
                    If curr.a_NO_command = True Then
                        temp_router.Switch.STP_MST_Inst_name = ""
                        Exit Select
                    End If

                    ' The region name also comes from cmds_with_case, so its case is kept.
                    temp_router.Switch.STP_MST_Inst_name = (curr.cmds_with_case(2))
                End If


            ' permit works exactly like deny: it is parsed only in MAC ACL mode and under the same
            ' demo/book condition.
            Case "permit"
                'LAYER 2 MAC ADDRESS ACCESS LIST
                If temp_router.mode = MACACLmode Then
                    If DemoMode = False Or (Book_Mode = True And Not Book_Publisher = 2) Then

                        Parse_MAC_Extended_Access_List(curr)

                    End If
                Else
                    Exec_2950_Cmd = False
                End If


            Case "port-channel"

                ' The no form always restores src_mac, whatever the following words are. A
                ' positive form without load-balance changes nothing.
                If curr.a_NO_command = True Then
                    temp_router.Switch.port_channel_load_balance = port_channel_load_balance_enum.src_mac
                Else
                    If curr.foundcmds(2) = "load-balance" Then
                        ' ReturnLoadBalanceEnumFromString turns the keyword in foundcmds(3) into
                        ' the stored enum value.
                        temp_router.Switch.port_channel_load_balance = Etherchannel.ReturnLoadBalanceEnumFromString(curr.foundcmds(3))
                    End If
                End If


            Case "revision"

                ' revision works only in MST mode. The value is stored as a string, and a
                ' non-numeric value is ignored without any message.
                If temp_router.mode = MSTMode Then       'MST Mode

                    If curr.a_NO_command = True Then
                        temp_router.Switch.STP_MST_revision = ""
                    Else
                        If IsNumeric(curr.cmds(2)) Then
                            temp_router.Switch.STP_MST_revision = (curr.cmds(2))
                        End If
                    End If
                End If


            Case "show"
                ' Output is marked present up front. The mac-address-table sub-branch below turns
                ' it off again, and an unknown sub-word makes the command unhandled.
                temp_router.show_output_exist = True

                If curr.foundcmds(2) = "running-config" Then
                    ' The interface is looked up from cmds(4), with cmds(5) as a second word when
                    ' there is one. A return of 0 means no match, and show_output is not written.
                    If curr.foundcmds(3) = "interface" Then
                        If IsStringEmpty(curr.cmds(5)) Then
                            x = Return_Routers_Interface_number(curr.cmds(4), "")
                        Else
                            x = Return_Routers_Interface_number(curr.cmds(4), curr.cmds(5))
                        End If
                        If x <> 0 Then
                            Dim temp = Build_Running_Config_Interfaces_Specific(temp_router, x, 0, 0, 0, False)
                            ' The reported size counts the built text plus the closing word. For
                            ' example, a 200-character interface block is shown as 203 bytes.
                            temp_router.show_output = vbCrLf & "Building configuration..." & vbCrLf & vbCrLf & "Current configuration : " & Len(temp + "end") & " bytes" & vbCrLf & "!" & vbCrLf & temp + "end"
                        End If
                    ElseIf curr.foundcmds(3) = "|" Then
                        ' When a pipe follows running-config, the built configuration is returned
                        ' without the header lines.
                        temp_router.show_output = Build_Running_Config()
                    Else
                        Dim temp = Build_Running_Config()
                        ' The size shown is the character length of the built configuration text.
                        temp_router.show_output = vbCrLf & "Building configuration..." & vbCrLf & vbCrLf & "Current configuration : " & Len(temp) & " bytes" & temp
                    End If
                ElseIf curr.foundcmds(2) = "pending" Then
                    ' pending, and mst configuration further down, call the MST configuration
                    ' builder with False; current calls it with True.
                    temp_router.show_output = Build_2950_Show_MST_Configuration(False)
                ElseIf curr.foundcmds(2) = "current" Then
                    temp_router.show_output = Build_2950_Show_MST_Configuration(True)
                ElseIf curr.foundcmds(2) = "startup-config" Then
                    ' An empty startup_config gives the no-NVRAM message. Otherwise the byte count
                    ' comes from startup_config, while the text shown comes from
                    ' startup_config_for_display.
                    If temp_router.startup_config = "" Then
                        temp_router.show_output = vbCrLf & "%% Non-volatile configuration memory is not present" & vbCrLf
                    Else
                        temp_router.show_output = vbCrLf & "Current configuration : " & Len(temp_router.startup_config) & " bytes" & vbCrLf & temp_router.startup_config_for_display
                    End If
                ElseIf curr.foundcmds(2) = "spanning-tree" Then

                    ' root is checked at position 3 or 5 before the other options. A form such as
                    ' show spanning-tree vlan 10 root therefore goes to the root builder and not
                    ' to the VLAN builder. blockedports gets the same treatment further down.
                    If curr.foundcmds(3) = "root" Or curr.foundcmds(5) = "root" Then
                        temp_router.show_output = Build_Show_Spantree_Root()
                    ElseIf curr.foundcmds(3) = "mst" And curr.foundcmds(4) = "configuration" Then
                        temp_router.show_output = Build_2950_Show_MST_Configuration(False)
                    ElseIf curr.foundcmds(3) = "mst" And IsNumeric(curr.cmds(4)) Then
                        ' For a numeric MST instance, 0 is passed in place of a VLAN and the
                        ' instance number is passed as a string.
                        temp_router.show_output = Build_2950_Show_Spantree_Specific(0, curr.cmds(4))
                    ElseIf curr.foundcmds(3) = "vlan" Then
                        If curr.foundcmds(5) = "detail" Then
                            ' The VLAN word is converted with CShort before the detailed or plain
                            ' per-VLAN builder is called.
                            temp_router.show_output = Build_2950_Show_Spantree_Specific_Detail(CShort(curr.cmds(4)))
                        Else
                            temp_router.show_output = Build_2950_Show_Spantree_Specific(CShort(curr.cmds(4)), "")
                        End If
                    ElseIf curr.foundcmds(3) = "summary" Then
                        temp_router.show_output = Build_2950_Show_Spantree_Summary()
                    ElseIf curr.foundcmds(3) = "interface" And Not curr.cmds(4) = "" Then
                        ' Per-interface spanning-tree output is produced only when an interface
                        ' word follows the interface keyword.
                        temp_router.show_output = Build_2950_Show_Spantree_Interface_Specific()
                    ElseIf curr.foundcmds(3) = "blockedports" Or curr.foundcmds(5) = "blockedports" Then
                        temp_router.show_output = Build_Show_Spantree_Blocked()
                    ElseIf curr.foundcmds(3) = "detail" Then
                        temp_router.show_output = Build_2950_Show_Spantree_Detail()
                    Else
                        temp_router.show_output = Build_2950_Show_Spantree()
                    End If


                ElseIf curr.foundcmds(2) = "mac-address-table" Then
                    ' The table output is left to the MAC-TABLE function tag, so the text and its
                    ' flag are cleared here.
                    temp_router.Function = "MAC-TABLE"
                    temp_router.show_output = ""
                    temp_router.show_output_exist = False

                ElseIf curr.foundcmds(2) = "vlan" Then
                    ' With no argument the full VLAN table is shown. The keywords brief, id,
                    ' access-map and filter come next. Any other word is treated as a VLAN number.
                    If curr.cmds(3) = "" Then
                        temp_router.show_output = Build_2950_Show_Vlan()
                    ElseIf curr.foundcmds(3) = "brief" Then
                        temp_router.show_output = Build_2950_Show_Vlan_Brief()
                    ElseIf curr.foundcmds(3) = "id" Then
                        temp_router.show_output = Build_2950_Show_Vlan_ID(curr.cmds(4))
                    ElseIf curr.foundcmds(3) = "access-map" Then
                        temp_router.show_output = ""
                        temp_router.show_output = Build_Show_Vlan_Access_Map()
                    ElseIf curr.foundcmds(3) = "filter" Then
                        temp_router.show_output = Build_Show_Vlan_Filter()
                    Else
                        ' The number is converted with CDbl and compared with every configured
                        ' VLAN. A match builds that VLAN's output and sets vlan_match.
                        For r = 1 To temp_router.Switch.Vlan_number_of
                            If CDbl(curr.cmds(3)) = temp_router.Switch.vlans(r).vlan_number Then
                                temp_router.show_output = Build_2950_Show_Vlan_ID(curr.cmds(3))
                                vlan_match = True
                            End If
                        Next
                        ' VLAN 1 is always accepted, even when it is missing from the configured
                        ' list.
                        If curr.cmds(3) = "1" Then
                            temp_router.show_output = Build_2950_Show_Vlan_ID(curr.cmds(3))
                            vlan_match = True
                        End If
                        ' When neither the list nor the VLAN 1 rule matched, the input is reported
                        ' as invalid.
                        If vlan_match = False Then
                            Invalid_Input()
                        End If
                    End If

                ElseIf curr.foundcmds(2) = "port-security" Then
                    If curr.foundcmds(3) = "interface" Then
                        ' The interface comes from cmds(4) and cmds(5). An unknown interface gives
                        ' 0, and no output is built.
                        x = Return_Routers_Interface_number(curr.cmds(4), curr.cmds(5))
                        If x <> 0 Then
                            temp_router.show_output = vbCrLf + Build_Show_Port_Security_Interface(temp_router, x, "")
                        End If
                    Else
                        temp_router.show_output = Build_Show_Port_Security()
                    End If
                ElseIf curr.foundcmds(2) = "flash" Then
                    ' flash shows whatever text curr.TopText already holds, after a leading line
                    ' break.
                    temp_router.show_output = vbCrLf + curr.TopText
                ElseIf curr.foundcmds(2) = "power" Then
                    If curr.foundcmds(3) = "inline" Then
                        temp_router.show_output = Show_Power_Inline()
                    End If
                ElseIf curr.foundcmds(2) = "vtp" And curr.foundcmds(3) = "status" Then
                    temp_router.show_output = Build_2950_Show_Vtp_Status()
                ElseIf curr.foundcmds(2) = "standby" And curr.foundcmds(3) = "brief" Then
                    temp_router.show_output = Build_Show_Standby_Brief()
                ElseIf curr.foundcmds(2) = "standby" Then
                    temp_router.show_output = Build_Show_Standby()
                ElseIf curr.foundcmds(2) = "track" Then
                    temp_router.show_output = Build_Show_Track()
                    temp_router.show_output_exist = True
                ElseIf curr.foundcmds(2) = "interfaces" Then
                    ' The order of tests matters. The fixed keywords switchport and status come
                    ' first. Then an argument containing swit in cmds(4) or cmds(5) picks the
                    ' per-interface switchport view for the interface named in cmds(3) and
                    ' cmds(4).
                    If curr.foundcmds(3) = "switchport" Then
                        temp_router.show_output = Build_Show_Int_Switchport()
                    ElseIf curr.foundcmds(3) = "status" Then
                        temp_router.show_output = Build_Show_Interface_Status()
                    ElseIf InStr(1, curr.cmds(4), "swit") <> 0 Or InStr(1, curr.cmds(5), "swit") <> 0 Then
                        temp_router.show_output = Build_Show_Int_Switchport_Specific(Return_Routers_Interface_number(curr.cmds(3), curr.cmds(4)))
                    ElseIf curr.foundcmds(2) = "interfaces" And curr.foundcmds(3) = "trunk" And curr.cmds(4) = "" Then
                        temp_router.show_output = Build_Show_Trunk_2950()
                        temp_router.show_output_exist = True
                    ElseIf InStr(1, curr.cmds(4), "tru") <> 0 Or InStr(1, curr.cmds(5), "tru") <> 0 Then
                        temp_router.show_output = Build_Show_Trunk_Specific()
                        temp_router.show_output_exist = True
                    ElseIf curr.foundcmds(3) = "description" Then
                        temp_router.show_output = build_Show_Int_Description()
                        temp_router.show_output_exist = True
                    ElseIf curr.foundcmds(3) = "etherchannel" Then
                        temp_router.show_output = Etherchannel.ShowInterfacesEtherchannel(temp_router)
                        temp_router.show_output_exist = True
                    ElseIf curr.cmds(3) <> "" Or curr.cmds(4) <> "" Then
                        temp_router.show_output = Build_Int_2950_Specific()
                    ElseIf curr.cmds(3) = "" Then
                        temp_router.show_output = Build_Show_Int_2950()
                    End If
                ElseIf curr.foundcmds(2) = "vrrp" Then
                    temp_router.show_output = Build_Show_VRRP()
                Else
                    Exec_2950_Cmd = False
                End If


            Case "shutdown"

                ' shutdown is handled only in VLAN configuration mode. In every other mode the
                ' command is reported as unhandled.
                If temp_router.mode = VlanConfigMode Then   'VLAN data base mode

                    ' VLAN 1 is refused before any search is made.
                    If temp_router.Switch.current_vlan = 1 Then
                        temp_router.show_output = vbCrLf & "%Command is only allowed on VLAN 2..1001."
                        temp_router.show_output_exist = True
                        Return True
                    End If
                    'GO FIND THE VLAN NUMBER
                    For r = 1 To temp_router.Switch.Vlan_number_of
                        If temp_router.Switch.vlans(r).vlan_number = temp_router.Switch.current_vlan Then
                            ' Only VLANs 2 to 1001 can be shut down. For example, a current VLAN
                            ' of 1005 gets the message and keeps its state, while VLAN 20 has
                            ' shutdown set to the inverse of the no flag.
                            If temp_router.Switch.vlans(r).vlan_number >= 2 And temp_router.Switch.vlans(r).vlan_number <= 1001 Then
                                temp_router.Switch.vlans(r).shutdown = Not curr.a_NO_command
                            Else
                                temp_router.show_output = vbCrLf & "%Command is only allowed on VLAN 2..1001."
                                temp_router.show_output_exist = True
                            End If
                        End If
                    Next r
                    Return True
                End If

                Exec_2950_Cmd = False


            Case "speed"

                'CONFIG IF SPEED COMMAND

                For Each x In temp_router.CurrentInterfaceToConfigure
                    ' The speed keyword is stored on every range member without any check. The
                    ' duplex branch later reads this value.
                    temp_router.interface(x).Speed = curr.foundcmds(2)
                Next x

                For r = 1 To temp_router.Switch.port_channel_interface_range_count
                    ' Members listed in port_channel_interface_range get the same speed word.
                    temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).Speed = curr.foundcmds(2)
                Next r


            ' The sub-forms are tried in this order: portfast, uplinkfast or backbonefast; mst
            ' configuration; mst with a list; mode; guard root; bpduguard; cost; port-priority. An
            ' empty option word is then accepted as handled, and any other form falls through to
            ' the VLAN-list handling further down.
            Case "spanning-tree"


                'See What Type
                If curr.foundcmds(2) = "portfast" Or curr.foundcmds(2) = "uplinkfast" Or curr.foundcmds(2) = "backbonefast" Then
                    ' In global mode the keyword is stored as Spanning_Tree_Mode, or cleared by
                    ' no, and interface settings are left alone unless bpduguard follows portfast.
                    If temp_router.mode = GlobMode Then
                        'globalcommand, must set global variables so if interfaces are not identically defined when it matters, the
                        'defaults will be right
                        If curr.a_NO_command = True Then
                            temp_router.Switch.Spanning_Tree_Mode = ""
                        Else
                            temp_router.Switch.Spanning_Tree_Mode = (curr.foundcmds(2))
                        End If
                        If curr.foundcmds(2) = "portfast" Then
                            'GLOBAL COMMANDS SETTING BPDUGUARD DEFAULT CONFIGURATIONS TO ALL NON-MODIFIED INTERFACES
                            If curr.foundcmds(3) = "bpduguard" Then
                                Dim portfast_bpduguard_default As Boolean
                                If curr.a_NO_command = True Then
                                    portfast_bpduguard_default = False
                                Else
                                    portfast_bpduguard_default = True
                                End If
                                ' The default is stored first so that interfaces later switched to
                                ' portfast can inherit it.
                                temp_router.Switch.portfast_bpduguard_default = portfast_bpduguard_default
                                ' The loop covers built-in and created interfaces. Created ones
                                ' are included only when their lower-cased display name contains
                                ' portchannel.
                                For r = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
                                    'IF ITS NOT PORTFAST AND ITS NOT A CREATED NORMAL PORT, THEN CONTINUE, IF A CREATED NORMAL PORT
                                    'EXIT THE IF DECISION STRUCTURE
                                    If r <= temp_router.number_of_interfaces Or temp_router.interface(r).interface_name_pretty.ToLower.Contains("portchannel") Then
                                        ' Only portfast interfaces without an explicit BPDU guard
                                        ' setting take the new default. For example, after the
                                        ' global default turns on, an untouched portfast port gets
                                        ' BPDU guard enabled.
                                        If temp_router.interface(r).Spanning_tree_State = "portfast" Then
                                            If temp_router.interface(r).BPDU_Guard_Configured = False Then
                                                temp_router.interface(r).BPDU_Guard_Enabled = temp_router.Switch.portfast_bpduguard_default
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        ' The global form ends here, so the interface-level code below runs only
                        ' in interface modes.
                        Exit Select
                    End If
                    ' The no form clears Spanning_tree_State for every range member, whichever of
                    ' the three keywords was given.
                    If curr.a_NO_command = True Then

                        For Each x In temp_router.CurrentInterfaceToConfigure
                            temp_router.interface(x).Spanning_tree_State = ""
                            If curr.foundcmds(2) = "portfast" Then
                                'IF BPDU GUARD IS ISNT BEING CONFIGURED
                                If temp_router.interface(x).BPDU_Guard_Configured = False Then
                                    ' Removing portfast also turns BPDU guard off, unless that
                                    ' guard was set explicitly on the interface.
                                    temp_router.interface(x).BPDU_Guard_Enabled = False
                                End If
                            End If
                        Next

                        Exec_2950_Cmd = True
                        Exit Select
                    End If


                    For Each x In temp_router.CurrentInterfaceToConfigure
                        ' The keyword itself becomes the interface's Spanning_tree_State.
                        temp_router.interface(x).Spanning_tree_State = curr.foundcmds(2)
                        If curr.foundcmds(2) = "portfast" Then
                            If temp_router.interface(x).BPDU_Guard_Configured = False Then
                                ' A portfast interface without its own BPDU guard setting takes
                                ' the switch-wide default stored by the global bpduguard form.
                                temp_router.interface(x).BPDU_Guard_Enabled = temp_router.Switch.portfast_bpduguard_default
                            End If
                        End If
                    Next x
                    Exec_2950_Cmd = True
                    Exit Select
                End If

                If curr.foundcmds(2) = "mst" And curr.foundcmds(3) = "configuration" Then

                    ' no spanning-tree mst configuration drops the backup count. It zeroes the
                    ' instance count only when PVST is not running.
                    If curr.a_NO_command = True Then

                        If temp_router.STP_Instance_Backup_Num_of > 0 Then
                            temp_router.STP_Instance_Backup_Num_of = 0
                        End If

                        If temp_router.Switch.Running_PVST = False Then
                            temp_router.STP_Instance_Num_of = 0
                        End If


                        Exec_2950_Cmd = True
                        Exit Select

                    Else

                        ' While MST is running, the current instances are cloned into the backup
                        ' before region mode is entered, so abort and mode changes have a copy to
                        ' restore.
                        If temp_router.Switch.Running_MST = True And temp_router.Switch.Running_PVST = False Then
                            ReDim temp_router.Switch.STP_STP_Backup_Inst(temp_router.STP_Instance_Num_of)
                            temp_router.Switch.STP_STP_Backup_Inst = temp_router.Switch.STP_MST_Inst.Clone

                            temp_router.STP_Instance_Backup_Num_of = temp_router.STP_Instance_Num_of
                        End If

                        ' Under PVST, instance 0 is reset to cover 1-4094. Any MST instances saved
                        ' earlier are then cloned back from the backup together with their count.
                        If temp_router.Switch.Running_PVST = True Then
                            temp_router.STP_Instance_Num_of = 0
                            temp_router.Switch.STP_MST_Inst(0).vlans = "1-4094"

                            If temp_router.STP_Instance_Backup_Num_of > 0 Then
                                ReDim temp_router.Switch.STP_MST_Inst(temp_router.STP_Instance_Backup_Num_of)
                                temp_router.Switch.STP_MST_Inst = temp_router.Switch.STP_STP_Backup_Inst.Clone
                                temp_router.STP_Instance_Num_of = temp_router.STP_Instance_Backup_Num_of

                            End If


                        End If


                        ' The count at entry is recorded here; abort compares against it to decide
                        ' whether to restore VLAN strings.
                        temp_router.STP_Instance_Num_of_Previously = temp_router.STP_Instance_Num_of


                        ' Mode and prompt move to MST configuration mode, where the abort, name,
                        ' revision and instance branches apply.
                        temp_router.curr_prompt = prompts(MSTMode)
                        temp_router.mode = MSTMode          'MST Config Mode
                        Exec_2950_Cmd = True
                        Exit Select

                    End If

                ElseIf curr.foundcmds(2) = "mst" And Not curr.cmds(3) = "" Then

                    ' Create_STP_Instances_if_Dont_Exist is called with the list word in cmds(3)
                    ' before the instances are searched.
                    If Not curr.foundcmds(2) = "cost" And Not curr.foundcmds(2) = "port-priority" Then
                        'make sure that specified mst instance already exists, if not then create it
                        Create_STP_Instances_if_Dont_Exist(temp_router, curr.cmds(3))
                    End If

                    'find what instance we are dealing with

                    For r = 0 To temp_router.STP_Instance_Num_of
                        'If Switching from PVST, STP_MST_Inst(0).vlan was changed to 1-4094 making it look like all vlans are in STP_MST_Inst(0).

                        If (temp_router.Switch.Running_PVST = True And IS_Vlan_List_in_List(temp_router.Switch.STP_MST_Inst(r).vlans, curr.cmds(3))) Or Is_Vlan_in_List(CStr(r), curr.cmds(3)) Then


                            'is vlan in list
                            If curr.foundcmds(4) = "port-priority" Then
                                ' cmds(5) is checked against 16, 0 and 240 before the no form is
                                ' looked at. A value that fails gives the increments-of-16 message
                                ' and ends the whole command, even for no.
                                If Is_Valid_Number_In_Range(curr.cmds(5), 16, 0, 240) = False Then
                                    temp_router.show_output_exist = True
                                    temp_router.show_output = vbCrLf & "% Port Priority in increments of 16 is required" & vbCrLf & vbCrLf
                                    Exit Select
                                End If
                                If curr.a_NO_command = True Then
                                    For Each x In temp_router.CurrentInterfaceToConfigure
                                        ' The no form restores the default port priority of 128 on
                                        ' every range member for this instance.
                                        temp_router.interface(x).STP_Int(r).MyPortPriority = 128
                                    Next

                                Else
                                    For Each x In temp_router.CurrentInterfaceToConfigure
                                        temp_router.interface(x).STP_Int(r).MyPortPriority = CInt(curr.cmds(5))
                                    Next
                                End If

                                ' Recalculation runs for instance r, starting from the current
                                ' interface.
                                Call Set_STP_Recalculation(temp_router, r, temp_router.current_interface_number, False)

                            ElseIf curr.foundcmds(4) = "cost" Then

                                If curr.a_NO_command = True Then
                                    For Each x In temp_router.CurrentInterfaceToConfigure
                                        ' The no form asks Return_Int_STP_Default_Cost for each
                                        ' interface's own default, so members of different types
                                        ' can get different costs.
                                        temp_router.interface(x).STP_Int(r).cost = Return_Int_STP_Default_Cost(temp_router, x)
                                    Next
                                Else
                                    For Each x In temp_router.CurrentInterfaceToConfigure
                                        temp_router.interface(x).STP_Int(r).cost = curr.cmds(5)
                                    Next
                                End If
                                Call Set_STP_Recalculation(temp_router, r, temp_router.current_interface_number, False)

                            ElseIf curr.foundcmds(4) = "root" Or curr.foundcmds(4) = "priority" Then
                                ' The primary value is based on the current designated root
                                ' priority. For example, 32768 or 28672 gives 24576; 24576 gives
                                ' 20480; 8192 gives 4096. Values 0 to 4999, such as 4096, give
                                ' 24576.
                                If curr.foundcmds(5) = "primary" Then
                                    If temp_router.stp_designated_root_priority(r) > 24576 Then
                                        i = 24576
                                    ElseIf temp_router.stp_designated_root_priority(r) = 0 Or temp_router.stp_designated_root_priority(r) < 5000 Then
                                        i = 24576
                                    Else
                                        i = temp_router.stp_designated_root_priority(r) - 4096
                                    End If
                                ElseIf curr.foundcmds(5) = "secondary" Then
                                    ' secondary always uses 28672, whatever the current root is.
                                    i = 28672
                                Else
                                    ' Any other word must pass the 4096-step check with bounds 0
                                    ' and 61440. Otherwise the allowed-values table is shown and
                                    ' the command stops.
                                    If Is_Valid_Number_In_Range(curr.cmds(5), 4096, 0, 61440) = False Then
                                        temp_router.show_output_exist = True
                                        temp_router.show_output = vbCrLf & "% Bridge Priority must be in increments of 4096." & vbCrLf & "% Allowed values are:" & vbCrLf & "  0     4096  8192  12288 16384 20480 24576 28672" & vbCrLf & "  32768 36864 40960 45056 49152 53248 57344 61440" & vbCrLf
                                        Exit Select
                                    End If
                                    i = CInt(curr.cmds(5))
                                End If

                                ' A topology change for the list in cmds(3) is requested on no, or
                                ' when the stored priority is below the new value.
                                If curr.a_NO_command = True Or temp_router.stp_Priority(r) < i Then
                                    temp_router.Switch.Send_STP_TCN = (curr.cmds(3))
                                End If
                                If curr.a_NO_command = True Then
                                    ' The no form goes back to the 32768 default, clears root
                                    ' status and recalculates with -1 in place of an interface.
                                    temp_router.stp_Priority(r) = "32768"
                                    i = 32768
                                    temp_router.stp_designated_root_priority(r) = 32768
                                    temp_router.stp_is_root_bridge(r) = False

                                    Call Set_STP_Recalculation(temp_router, r, -1, False)
                                Else

                                    ' The new value is stored both as the configured string and as
                                    ' the designated root priority. Root status is cleared here.
                                    temp_router.stp_Priority(r) = CStr(i)
                                    temp_router.stp_designated_root_priority(r) = i
                                    temp_router.stp_is_root_bridge(r) = False

                                    ' Recalculation runs only when the recorded root address is
                                    ' not this switch's lowest MAC.
                                    If temp_router.stp_designated_root_add(r) <> (temp_router.my_Lowest_Mac) Then

                                        Call Set_STP_Recalculation(temp_router, r, -1, False)

                                    End If

                                End If

                            End If      'CommandTypes: PortPriority, Cost, ROOT PRIMARY or SECONDARY


                        End If  'VLAN IS IN LIST

                    Next r

                    Exit Select


                ElseIf curr.foundcmds(2) = "mode" Then          'SPANNING TREE MODES
                    If curr.foundcmds(3) = "mst" Then 'MST mode selected
                        ' no spanning-tree mode mst returns to PVST. If MST instances beyond 0
                        ' exist, they are cloned into the backup first, so that a later switch
                        ' back to MST can restore them.
                        If curr.a_NO_command = True Then            'disabling...
                            'IF PVST IS BEING SWITCHED TO MST, THEN COPY THE PVST DATA
                            'TO A BACKUP SINCE ALL PVST VLANS BECOME INSTANCE 0 FOR MST
                            'WHEN CHANGING BETWEEN PVST AND MST MODE.  SAVE ALL CUSTOM
                            'DATA FOR PVST AND ERASE ALL DATA FOR MST AND LOAD PVST DATA
                            If temp_router.Switch.Running_MST = True And temp_router.STP_Instance_Num_of > 0 Then
                                ReDim temp_router.Switch.STP_STP_Backup_Inst(temp_router.STP_Instance_Num_of)
                                temp_router.Switch.STP_STP_Backup_Inst = temp_router.Switch.STP_MST_Inst.Clone

                                temp_router.STP_Instance_Backup_Num_of = temp_router.STP_Instance_Num_of
                            End If

                            ' PVST rebuilds the instances from the VLAN table. Each call passes
                            ' STP_Instance_Num_of + 1 as the id and the VLAN number, so the
                            ' numbering advances only as Create_MST_Instance raises the count.
                            temp_router.Switch.Running_PVST = True
                            temp_router.STP_Instance_Num_of = 0
                            For r = 1 To temp_router.Switch.Vlan_number_of
                                Create_MST_Instance(temp_router, temp_router.STP_Instance_Num_of + 1, temp_router.Switch.vlans(r).vlan_number)

                            Next
                            Exec_2950_Cmd = True
                            Exit Select
                        End If

                        'SINCE WE'RE IN MST MODE, NOW SWITCHING: PVST -> MST
                        If temp_router.Switch.Running_PVST = True Then

                            'COMPARES ROOT OF INSTANCE 0 TO THE ROOT OF ALL PVST VLANS AND IF THEY ARENT AT DEFAULT, 
                            'THEN CREATE SPANNING TREE RECALCULATION AFTER MST IS RUNNING.
                            If temp_router.stp_designated_root_priority(r) < 32768 Then
                                ' Here Send_STP_TCN gets the word ALL, while the other branches
                                ' store the command's VLAN list string.
                                temp_router.Switch.Send_STP_TCN = "ALL"
                            End If

                            ' The flags flip to MST, and instance 0 covers every VLAN until the
                            ' backup is restored below.
                            temp_router.Switch.Running_MST = True
                            temp_router.Switch.Running_PVST = False

                            temp_router.STP_Instance_Num_of = 0
                            temp_router.Switch.STP_MST_Inst(0).vlans = "1-4094"

                            '*** NOTE!  native vlan does not go away with MST like it does for PVST... it should be possible to
                            '    have overlapping vlans defined on two different trunk links when MST is used for STP

                            'RE-INITIALIZE THE INTERFACE DEFAULT VALUES (SINCE SEPARATE INSTANCES MAKE THIS PART INTERFACE SPECIFIC)
                            Initialize_STP_Interfaces_To_Defaults(temp_router, 0, False)


                            ' A saved MST backup replaces the instance array and count. Without
                            ' one, only instance 0 with 1-4094 remains.
                            If temp_router.STP_Instance_Backup_Num_of > 0 Then
                                ReDim temp_router.Switch.STP_MST_Inst(temp_router.STP_Instance_Backup_Num_of)
                                temp_router.Switch.STP_MST_Inst = temp_router.Switch.STP_STP_Backup_Inst.Clone
                                temp_router.STP_Instance_Num_of = temp_router.STP_Instance_Backup_Num_of

                            Else
                                temp_router.STP_Instance_Num_of = 0
                                temp_router.Switch.STP_MST_Inst(0).vlans = "1-4094"
                            End If
                        End If
                        Exec_2950_Cmd = True

                    ElseIf curr.foundcmds(3) = "rapid-pvst" Or curr.foundcmds(3) = "pvst" Then
                        ' pvst and rapid-pvst are handled the same way. The no form turns PVST off
                        ' and restores any saved MST instances.
                        If curr.a_NO_command = True Then            'disabling...
                            temp_router.Switch.Running_PVST = False


                            temp_router.STP_Instance_Num_of = 0
                            'IS BACKUP EXISTS, COPY IT TO CONFIGUED INSTANCES, SAVE CUSTOM PVST CONFIGURATIONS 
                            'AND ERASE MST CONFIG
                            If temp_router.STP_Instance_Backup_Num_of > 0 Then
                                ReDim temp_router.Switch.STP_MST_Inst(temp_router.STP_Instance_Backup_Num_of)
                                temp_router.Switch.STP_MST_Inst = temp_router.Switch.STP_STP_Backup_Inst.Clone
                                temp_router.STP_Instance_Num_of = temp_router.STP_Instance_Backup_Num_of
                            End If
                        Else
                            ' Going into PVST while MST is running with extra instances saves them
                            ' first, the same way the no-mst path does.
                            If temp_router.Switch.Running_MST = True And temp_router.STP_Instance_Num_of > 0 Then
                                ReDim temp_router.Switch.STP_STP_Backup_Inst(temp_router.STP_Instance_Num_of)
                                temp_router.Switch.STP_STP_Backup_Inst = temp_router.Switch.STP_MST_Inst.Clone
                                temp_router.STP_Instance_Backup_Num_of = temp_router.STP_Instance_Num_of
                            End If
                            temp_router.Switch.Running_PVST = True
                            temp_router.STP_Instance_Num_of = 0
                            ' As in the no-mst path, one instance is created per VLAN in the VLAN
                            ' table.
                            For r = 1 To temp_router.Switch.Vlan_number_of
                                Create_MST_Instance(temp_router, temp_router.STP_Instance_Num_of + 1, temp_router.Switch.vlans(r).vlan_number)

                            Next

                        End If
                        Exec_2950_Cmd = True
                    End If
                    Exit Select


                ElseIf curr.foundcmds(2) = "guard" And curr.foundcmds(3) = "root" Then
                    ' Root guard is a plain on/off flag for each range member; no turns it off.
                    For Each x In temp_router.CurrentInterfaceToConfigure
                        If curr.a_NO_command = True Then
                            temp_router.interface(x).Root_Guard_Enabled = False
                        Else
                            temp_router.interface(x).Root_Guard_Enabled = True
                        End If
                    Next
                    Exit Select

                ElseIf curr.foundcmds(2) = "bpduguard" Then

                    ' The result follows the keyword and the no flag. bpduguard disable gives
                    ' False, and no with disable gives True. Any other bpduguard form gives True,
                    ' and its no form gives False.
                    Dim bpduguard_value As Boolean
                    If curr.foundcmds(3) = "disable" Then
                        If curr.a_NO_command = True Then
                            bpduguard_value = True
                        Else
                            bpduguard_value = False
                        End If
                    Else
                        If curr.a_NO_command = True Then
                            bpduguard_value = False
                        Else
                            bpduguard_value = True
                        End If
                    End If
                    For Each x In temp_router.CurrentInterfaceToConfigure
                        temp_router.interface(x).BPDU_Guard_Enabled = bpduguard_value
                        ' The positive form marks the interface as explicitly configured. The no
                        ' form clears that mark, so the interface follows the global portfast
                        ' default again.
                        temp_router.interface(x).BPDU_Guard_Configured = Not curr.a_NO_command
                    Next
                    Exec_2950_Cmd = True
                    Exit Select


                ElseIf curr.foundcmds(2) = "cost" Then
                    'This is a global command because the STP_Int.cost var is an array that can be adjusted for every Int type

                    l = temp_router.current_interface_number

                    ' The same cost is written into every instance from 0 to STP_Instance_Num_of
                    ' on each range member. The no form uses each interface's own default cost.
                    For Each x In temp_router.CurrentInterfaceToConfigure
                        For r = 0 To temp_router.STP_Instance_Num_of
                            If curr.a_NO_command = True Then
                                temp_router.interface(x).STP_Int(r).cost = Return_Int_STP_Default_Cost(temp_router, x)
                            Else
                                temp_router.interface(x).STP_Int(r).cost = curr.cmds(3)
                            End If
                        Next
                    Next

                    Exec_2950_Cmd = True
                    Exit Select


                ElseIf curr.foundcmds(2) = "port-priority" Then
                    ' Port priority is also written for every instance. The 16-step check runs
                    ' only for the positive form, and no restores 128.
                    l = temp_router.current_interface_number
                    If curr.a_NO_command Then
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            For r = 0 To temp_router.STP_Instance_Num_of
                                temp_router.interface(x).STP_Int(r).MyPortPriority = 128
                            Next
                        Next
                        Exec_2950_Cmd = True
                    Else
                        If Is_Valid_Number_In_Range(curr.cmds(3), 16, 0, 240) = False Then
                            temp_router.show_output_exist = True
                            temp_router.show_output = vbCrLf & "% Port Priority in increments of 16 is required" & vbCrLf & vbCrLf
                            Exit Select
                        End If
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            For r = 0 To temp_router.STP_Instance_Num_of
                                temp_router.interface(x).STP_Int(r).MyPortPriority = CShort(curr.cmds(3))
                            Next
                        Next

                        Exec_2950_Cmd = True
                    End If

                    Exit Select ' thjis must be last so global port priority doesnt effect other parts of this sub
                ElseIf curr.foundcmds(4) = "" Then
                    Exec_2950_Cmd = True
                    Exit Select
                End If

                ' The forms left carry a VLAN list in cmds(3) and an option in foundcmds(4).
                ' Missing instances for that list are created before the search.
                Create_STP_Instances_if_Dont_Exist(temp_router, curr.cmds(3))

                ' With no extra instances, instance_max is 0 and the loop runs once with
                ' instance_found forced True, so instance 0 (q = 0) takes the setting.
                If (temp_router.STP_Instance_Num_of > 0) Then
                    instance_max = temp_router.STP_Instance_Num_of
                Else
                    instance_max = 0
                End If
                l = temp_router.current_interface_number

                For r = 0 To instance_max

                    If instance_max = 0 Then
                        instance_found = True
                    Else
                        ' With extra instances, the typed list must be contained in an instance's
                        ' VLAN string. q then records which instance matched.
                        If IS_Vlan_List_in_List(curr.cmds(3), temp_router.Switch.STP_MST_Inst(r).vlans) Then
                            q = r
                            instance_found = True
                        End If
                    End If

                    If instance_found Then
                        ' In global mode the option sets the bridge priority. In interface modes
                        ' it sets per-port cost, priority or timers for instance q.
                        If temp_router.mode = GlobMode Then
                            'There are two global commands basically, 
                            'switching commands:   ROOT... and PRIORITY
                            'The global command is VLAN based, therefore work with 0000 format instance

                            If curr.foundcmds(4) = "priority" Then

                                ' This uses the same 4096-step check and allowed-values table as
                                ' the per-instance mst form.
                                If Is_Valid_Number_In_Range(curr.cmds(5), 4096, 0, 61440) = False Then
                                    temp_router.show_output_exist = True
                                    temp_router.show_output = vbCrLf & "% Bridge Priority must be in increments of 4096." & vbCrLf & "% Allowed values are:" & vbCrLf & "  0     4096  8192  12288 16384 20480 24576 28672" & vbCrLf & "  32768 36864 40960 45056 49152 53248 57344 61440" & vbCrLf
                                    Exit Select
                                End If
                                i = CInt(curr.cmds(5))


                            ElseIf curr.foundcmds(4) = "root" Then

                                ' When the instance's VLAN string is a single number, that number
                                ' is added. For example, VLAN string 10 with a root at 32768 gives
                                ' 24586. A non-numeric string such as 1-4094 gives plain 24576.
                                ' The configured string records the base value only.
                                If curr.foundcmds(5) = "primary" Then

                                    If temp_router.stp_designated_root_priority(q) > 24576 Then
                                        If IsNumeric(temp_router.Switch.STP_MST_Inst(r).vlans) Then
                                            i = 24576 + CInt(temp_router.Switch.STP_MST_Inst(r).vlans)
                                        Else
                                            i = 24576
                                        End If
                                        temp_router.stp_priority_configured(q) = "24576"
                                    ElseIf temp_router.stp_designated_root_priority(q) = 0 Or temp_router.stp_designated_root_priority(q) < 5000 Then
                                        If IsNumeric(temp_router.Switch.STP_MST_Inst(r).vlans) Then
                                            i = 24576 + CInt(temp_router.Switch.STP_MST_Inst(r).vlans)
                                        Else
                                            i = 24576
                                        End If
                                        temp_router.stp_priority_configured(q) = "24576"
                                    Else
                                        ' When the root is already between 5000 and 24576, the
                                        ' value is the root minus 4096, for example 24586 becomes
                                        ' 20490. stp_priority_configured is left as it was.
                                        i = temp_router.stp_designated_root_priority(q) - 4096
                                    End If

                                ElseIf curr.foundcmds(5) = "secondary" Then

                                    If IsNumeric(temp_router.Switch.STP_MST_Inst(r).vlans) Then
                                        ' secondary adds a numeric VLAN string to 28672 in the
                                        ' same way, for example VLAN 10 gives 28682, and records
                                        ' 28672 as the configured value.
                                        i = 28672 + CInt(temp_router.Switch.STP_MST_Inst(r).vlans)
                                    Else
                                        i = 28672
                                    End If
                                    temp_router.stp_priority_configured(q) = "28672"
                                End If


                            End If

                            If curr.a_NO_command = True Or temp_router.stp_Priority(r) < i Then
                                temp_router.Switch.Send_STP_TCN = (curr.cmds(3))
                                ' Besides requesting the topology change, the neighbor MAC of
                                ' interface 1 for instance q is cleared.
                                temp_router.interface(1).STP_Int(q).neighbor_mac = ""

                            End If


                            If curr.a_NO_command = True Then
                                ' The no form goes back to 32768 with no configured value and
                                ' recalculates instance q, passing -1 in place of an interface.
                                temp_router.stp_Priority(q) = "32768"
                                temp_router.stp_priority_configured(q) = ""
                                i = 32768

                                Call Set_STP_Recalculation(temp_router, q, -1, False)

                            End If

                            ' A result of exactly 32768 counts as the default, so the configured
                            ' value is cleared even when 32768 was typed explicitly.
                            If i = 32768 Then
                                temp_router.stp_priority_configured(q) = ""
                            End If

                            ' The new value is stored, and the switch is recorded as the root for
                            ' instance q, with its own lowest MAC as the root address.
                            temp_router.stp_Priority(q) = CStr(i)
                            temp_router.stp_designated_root_priority(q) = i
                            'FORCE ROOT BRIDGE MAC TO SELF
                            temp_router.stp_designated_root_add(q) = temp_router.my_Lowest_Mac
                            'Force root bridge value
                            temp_router.stp_is_root_bridge(q) = True

                            If temp_router.stp_designated_root_add(q) <> (temp_router.my_Lowest_Mac) Then
                                Call Set_STP_Recalculation(temp_router, q, -1, False)
                            End If

                        Else

                            l = temp_router.current_interface_number

                            ' cost and port-priority apply to instance q only, unlike the
                            ' instance-wide cost and port-priority forms above.
                            If curr.foundcmds(4) = "cost" Then
                                'LOOP THROUGH SELECTED INTERFACES
                                For Each x In temp_router.CurrentInterfaceToConfigure
                                    If curr.a_NO_command = True Then
                                        temp_router.interface(x).STP_Int(q).cost = Return_Int_STP_Default_Cost(temp_router, x)
                                    Else
                                        ' The cost word is converted with CShort before it is
                                        ' stored on each range member.
                                        temp_router.interface(x).STP_Int(q).cost = CShort(curr.cmds(5))
                                    End If
                                Next

                            ElseIf curr.foundcmds(4) = "port-priority" Then
                                If curr.a_NO_command Then
                                    For Each x In temp_router.CurrentInterfaceToConfigure
                                        temp_router.interface(x).STP_Int(q).MyPortPriority = 128
                                    Next
                                Else
                                    ' A port priority that fails the 16-step check gives the
                                    ' message and ends the whole command.
                                    If Is_Valid_Number_In_Range(curr.cmds(5), 16, 0, 240) = False Then
                                        temp_router.show_output_exist = True
                                        temp_router.show_output = vbCrLf & "% Port Priority in increments of 16 is required" & vbCrLf & vbCrLf
                                        Exit Select
                                    End If
                                    For Each x In temp_router.CurrentInterfaceToConfigure
                                        temp_router.interface(x).STP_Int(q).MyPortPriority = CInt(curr.cmds(5))
                                    Next
                                End If

                            ElseIf curr.foundcmds(4) = "hello-time" Then
                                ' The no forms of hello-time and forward-time jump to the shared
                                ' recalculation step. Their positive forms, and maxage, store
                                ' nothing in this function.
                                If curr.a_NO_command Then
                                    GoTo x_over
                                End If
                            ElseIf curr.foundcmds(4) = "forward-time" Then
                                If curr.a_NO_command Then
                                    GoTo x_over
                                End If

                            ElseIf curr.foundcmds(4) = "maxage" Then

                                If curr.a_NO_command Then

                                End If
                            End If


x_over:
                            ' Every interface-mode option ends by recalculating instance q from l,
                            ' the current interface chosen at the top of the function.
                            Call Set_STP_Recalculation(temp_router, q, l, False)

                        End If

                    End If

                    ' Resetting here makes each later instance match on its own instead of
                    ' inheriting the previous match.
                    instance_found = False

                Next r

                Exit Select


            Case "switchport"


                ' This applies only to the bare switchport keyword with nothing after it. The no
                ' form turns members into routed ports, and the positive form turns routed ports
                ' back into switchports.
                If curr.foundcmds(1) = "switchport" And curr.cmds(2) = "" Then

                    If curr.a_NO_command = True Then
                        For Each x In temp_router.CurrentInterfaceToConfigure

                            ' A port channel that still has members cannot be converted. The first
                            ' such interface stops the range with a message.
                            If temp_router.interface(x).interface_type = "PORTCHANNEL" Then
                                If temp_router.interface(x).portChannel.NumberofPorts > 0 Then
                                    temp_router.show_output = (vbCrLf & "Command rejected: Not a convertible port.")
                                    temp_router.show_output_exist = True
                                    Exit For
                                End If
                            End If
                            ' Interfaces that are already routed are skipped, so their channel and
                            ' spanning-tree state is left as it is.
                            If temp_router.interface(x).Switchport_Disabled = True Then
                                Continue For
                            End If
                            If temp_router.interface(x).interface_type = "PORTCHANNEL" Then
                                If temp_router.interface(x).portChannel.NumberofPorts > 0 Then
                                    temp_router.show_output = (vbCrLf & "Command rejected: Not a convertible port.")
                                    temp_router.show_output_exist = True
                                    Exit For
                                End If
                            End If

                            ' On conversion, trunk encapsulation is cleared and the mode is set to
                            ' dynamic desirable.
                            temp_router.interface(x).Switchport_Disabled = True
                            temp_router.interface(x).trunk_encapsulation = ""
                            temp_router.interface(x).mode = "dynamic desirable"
                            temp_router.interface(x).trunk_encapsulation_Admin = ""
                            'TAKE AWAY FROM CHANNEL GROUP
                            If temp_router.interface(x).Etherchannel.channel_group_number > 0 Then

                                Call Etherchannel.DeleteInterfaceFromPortChannel(temp_router, temp_router.interface(x).Etherchannel.channel_group_number, x)

                                temp_router.interface(x).Etherchannel.channel_group_number = 0
                                temp_router.interface(x).Etherchannel.channel_protocol = ""
                                temp_router.interface(x).Etherchannel.channel_protocol_show_run = False
                            End If

                            ' Spanning-tree state is reset on every instance from 0 to
                            ' STP_Instance_Num_of for the converted interface.
                            For q = 0 To temp_router.STP_Instance_Num_of
                                Call Reset_STP_on_Single_Interface(temp_router, x, q, False)
                            Next q

                        Next
                    Else
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            ' Only routed interfaces are converted back. The same member check for
                            ' port channels applies, then group membership is dropped and spanning
                            ' tree is reset, as in the no path.
                            If temp_router.interface(x).Switchport_Disabled = True Then
                                If temp_router.interface(x).interface_type = "PORTCHANNEL" Then
                                    If temp_router.interface(x).portChannel.NumberofPorts > 0 Then
                                        temp_router.show_output = (vbCrLf & "Command rejected: Not a convertible port.")
                                        temp_router.show_output_exist = True
                                        Exit For
                                    End If
                                End If
                                temp_router.interface(x).Switchport_Disabled = False
                                If temp_router.interface(x).Etherchannel.channel_group_number > 0 Then
                                    Call Etherchannel.DeleteInterfaceFromPortChannel(temp_router, temp_router.interface(x).Etherchannel.channel_group_number, x)

                                    temp_router.interface(x).Etherchannel.channel_group_number = 0
                                    temp_router.interface(x).Etherchannel.channel_protocol = ""
                                    temp_router.interface(x).Etherchannel.channel_protocol_show_run = False

                                End If
                                For q = 0 To temp_router.STP_Instance_Num_of
                                    Call Reset_STP_on_Single_Interface(temp_router, x, q, False)
                                Next q
                            End If
                        Next
                    End If

                ElseIf curr.foundcmds(2) = "port-security" And curr.cmds(3) = "" Then
                    ' The no form turns port security off and the positive form turns it on, for
                    ' every range member.
                    If curr.a_NO_command = True Then
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            temp_router.interface(x).port_security_enabled = False
                        Next
                    Else
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            temp_router.interface(x).port_security_enabled = True
                        Next
                    End If


                ElseIf curr.foundcmds(2) = "port-security" And curr.foundcmds(3) = "maximum" Then
                    ' The no form restores a maximum of 1. A missing value gives the
                    ' incomplete-command message. A value of 0 or a non-numeric word is ignored
                    ' without any message.
                    If curr.a_NO_command = True Then
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            temp_router.interface(x).port_secure_max_mac_count = 1

                        Next
                    Else
                        If curr.cmds(4) = "" Then
                            temp_router.show_output = (vbCrLf & "% Incomplete Command.")
                            temp_router.show_output_exist = True
                        ElseIf IsNumeric(curr.cmds(4)) = True And Not curr.cmds(4) = "0" Then
                            For Each x In temp_router.CurrentInterfaceToConfigure
                                temp_router.interface(x).port_secure_max_mac_count = CShort(curr.cmds(4))
                            Next
                        End If

                    End If


                ElseIf curr.foundcmds(2) = "port-security" And curr.foundcmds(3) = "violation" Then
                    If curr.a_NO_command = True Then
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            ' The no form resets the violation mode to Shutdown. An unlisted
                            ' keyword in the positive form leaves the mode unchanged.
                            temp_router.interface(x).port_security_violation_mode = PortSecurityViolationEnum.Shutdown
                        Next
                    Else
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            Select Case curr.foundcmds(4)
                                Case "shutdown"
                                    temp_router.interface(x).port_security_violation_mode = PortSecurityViolationEnum.Shutdown
                                Case "protect"
                                    temp_router.interface(x).port_security_violation_mode = PortSecurityViolationEnum.Protect
                                Case "restrict"
                                    temp_router.interface(x).port_security_violation_mode = PortSecurityViolationEnum.Restrict
                            End Select
                        Next
                    End If

                ElseIf curr.foundcmds(2) = "port-security" And curr.foundcmds(3) = "mac-address" Then
                    ' sticky turns learning of sticky addresses on or off. Other words are treated
                    ' as a MAC address to add or, with no, to remove.
                    If curr.foundcmds(4) = "sticky" Then
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            temp_router.interface(x).port_secure_mac_add_sticky = Not curr.a_NO_command
                        Next
                    ElseIf curr.a_NO_command Then
                        If IsMacAddressValid(curr.cmds(4)) Then
                            For Each x In temp_router.CurrentInterfaceToConfigure
                                match = False
                                ' The address array is 1-based with port_secure_mac_add_count
                                ' entries; index 0 is not used. The search stops at the first
                                ' exact string match.
                                For r = 1 To temp_router.interface(x).port_secure_mac_add_count
                                    If temp_router.interface(x).port_secure_Mac_Addresses(r) = curr.cmds(4) Then
                                        match = True
                                        Exit For
                                    End If
                                Next
                                If match = True Then
                                    ' Later entries are shifted down over the removed one, then
                                    ' the array and count shrink by one. For example, removing B
                                    ' from A,B,C (match at r = 2) leaves A,C with a count of 2.
                                    For r = r To temp_router.interface(x).port_secure_mac_add_count - 1
                                        temp_router.interface(x).port_secure_Mac_Addresses(r) = temp_router.interface(x).port_secure_Mac_Addresses(r + 1)
                                    Next
                                    ReDim Preserve temp_router.interface(x).port_secure_Mac_Addresses(temp_router.interface(x).port_secure_mac_add_count - 1)
                                    temp_router.interface(x).port_secure_mac_add_count = temp_router.interface(x).port_secure_mac_add_count - 1
                                End If
                            Next
                        Else
                            Invalid_Input()
                        End If
                    Else
                        If IsMacAddressValid(curr.cmds(4)) = False Then
                            Invalid_Input()
                        Else
                            For Each x In temp_router.CurrentInterfaceToConfigure
                                ' When an interface is already at its maximum, the message is
                                ' written and the rest of the range is not processed. For example,
                                ' a maximum of 1 with one stored address refuses a second.
                                If temp_router.interface(x).port_secure_mac_add_count >= temp_router.interface(x).port_secure_max_mac_count Then
                                    temp_router.show_output = vbCrLf & "Total secure mac-addresses on interface " & temp_router.interface(x).interface_name_pretty & " has reached maximum limit." & vbCrLf
                                    temp_router.show_output_exist = True
                                    Exit For
                                End If
                                ' The count is raised first, the array is resized to the new count
                                ' with ReDim Preserve, and the address goes into that last slot.
                                temp_router.interface(x).port_secure_mac_add_count = temp_router.interface(x).port_secure_mac_add_count + 1
                                ReDim Preserve temp_router.interface(x).port_secure_Mac_Addresses(temp_router.interface(x).port_secure_mac_add_count)
                                temp_router.interface(x).port_secure_Mac_Addresses(temp_router.interface(x).port_secure_mac_add_count) = curr.cmds(4)
                            Next
                        End If
                    End If

                ElseIf (curr.foundcmds(2) = "access" Or curr.foundcmds(2) = "voice") And curr.foundcmds(3) = "vlan" Then
                    For r = 1 To temp_router.Switch.Vlan_number_of
                        ' The number in cmds(4) is converted with CShort and compared with each
                        ' configured VLAN; match stays True once any VLAN equals it.
                        If temp_router.Switch.vlans(r).vlan_number = CShort(curr.cmds(4)) Then
                            match = True

                        End If
                    Next
                    ' The empty Then part means no VLAN is created when the switch is a VTP
                    ' client, the VLAN exists, the VLAN is 1 or the command is a no form.
                    If temp_router.Switch.vtp_mode = "Client" Or match = True Or curr.cmds(4) = "1" Or curr.a_NO_command = True Then
                    Else
                        ' cmds(2) is overwritten with the VLAN number and then passed to
                        ' Create_Vlan. The voice flag is True only for voice VLANs. Later code in
                        ' this branch reads cmds(4), so it is not affected.
                        curr.cmds(2) = curr.cmds(4)
                        If curr.foundcmds(2) = "voice" Then
                            Create_Vlan(curr.cmds(2), "", True)
                        Else
                            Create_Vlan(curr.cmds(2), "", False)
                        End If

                        If curr.foundcmds(2) = "voice" Then
                            temp_router.show_output = vbCrLf & "% Voice VLAN does not exist. Creating vlan " & curr.cmds(4) & vbCrLf
                        Else
                            temp_router.show_output = vbCrLf & "% Access VLAN does not exist. Creating vlan " & curr.cmds(4) & vbCrLf

                        End If
                        temp_router.show_output_exist = True
                    End If

                    If curr.foundcmds(2) = "voice" Then
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            If curr.a_NO_command = True Then
                                ' The no form clears a voice VLAN and recalculates only when one
                                ' was set.
                                If Not String.IsNullOrEmpty(temp_router.interface(x).voice_vlan) Then
                                    temp_router.interface(x).voice_vlan = String.Empty
                                    Call Set_STP_Recalculation(temp_router, -1, x, False)
                                End If
                            Else
                                ' Setting a new voice VLAN also forces portfast on that interface
                                ' and recalculates. Repeating the same VLAN does nothing.
                                If temp_router.interface(x).voice_vlan <> curr.cmds(4) Then
                                    temp_router.interface(x).voice_vlan = curr.cmds(4)
                                    temp_router.interface(x).Spanning_tree_State = "portfast"
                                    Call Set_STP_Recalculation(temp_router, -1, x, False)
                                End If
                            End If
                        Next
                    Else
                        If curr.a_NO_command = True Then
                            For Each x In temp_router.CurrentInterfaceToConfigure
                                ' The no form puts an interface back on VLAN 1 only when it has a
                                ' VLAN stored. Port-channel range entries are set to 1 without a
                                ' recalculation.
                                If Not String.IsNullOrEmpty(temp_router.interface(x).vlan) Then
                                    temp_router.interface(x).vlan = "1"
                                    Call Set_STP_Recalculation(temp_router, -1, x, False)
                                End If
                            Next
                            For r = 1 To temp_router.Switch.port_channel_interface_range_count
                                temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).vlan = "1"
                            Next r
                        Else
                            For Each x In temp_router.CurrentInterfaceToConfigure
                                ' A range member is recalculated only when its access VLAN
                                ' changes. Every port-channel range entry is assigned and
                                ' recalculated, even when its value is unchanged.
                                If temp_router.interface(x).vlan <> curr.cmds(4) Then
                                    temp_router.interface(x).vlan = curr.cmds(4)
                                    Call Set_STP_Recalculation(temp_router, -1, x, False)
                                End If
                            Next
                            For r = 1 To temp_router.Switch.port_channel_interface_range_count
                                temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).vlan = curr.cmds(4)

                                Call Set_STP_Recalculation(temp_router, -1, temp_router.Switch.port_channel_interface_range(r), False)
                            Next r

                        End If
                    End If
                    ' Either form ends by setting the SENDVTP tag, after any VLAN was created.
                    temp_router.Function = "SENDVTP"

                ElseIf curr.foundcmds(2) = "mode" Then

                    ' For the no form, Switch2900 devices and model 3550 get dynamic desirable,
                    ' and other models get an empty mode. The port-channel loop also puts 3750
                    ' models in the dynamic desirable group. Trunk encapsulation is cleared only
                    ' on Switch3550 devices or 3750 models.
                    If curr.a_NO_command = True Then
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            'Try moving it to uninitialized state
                            If temp_router.Device_Type = "Switch2900" Or temp_router.Model = "3550" Then
                                temp_router.interface(x).mode = "dynamic desirable"
                            Else
                                temp_router.interface(x).mode = String.Empty
                            End If
                            If temp_router.Device_Type = "Switch3550" Or temp_router.Model.Contains("3750") Then
                                temp_router.interface(x).trunk_encapsulation = String.Empty
                            End If
                            temp_router.interface(x).trunk = String.Empty
                        Next

                        For r = 1 To temp_router.Switch.port_channel_interface_range_count
                            If temp_router.Device_Type = "Switch2900" Or temp_router.Model = "3550" Or temp_router.Model.Contains("3750") Then
                                temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).mode = "dynamic desirable"
                            Else
                                temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).mode = ""
                            End If
                            If temp_router.Device_Type = "Switch3550" Or temp_router.Model.Contains("3750") Then
                                temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk_encapsulation = ""
                            End If
                            temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk = ""
                        Next

                    ElseIf curr.foundcmds(3) = "trunk" Then

                        For Each x In temp_router.CurrentInterfaceToConfigure
                            ' trunk mode needs an explicit encapsulation, except while a
                            ' configuration is being loaded. A failure returns at once: earlier
                            ' range members keep their new mode, and later members and
                            ' port-channel entries are not touched.
                            If String.IsNullOrEmpty(temp_router.interface(x).trunk_encapsulation_Admin) AndAlso Not Loading_config = True Then
                                temp_router.show_output = vbCrLf & "Command rejected: An interface whose trunk encapsulation is ""Auto"" can not be configured to ""trunk"" mode."
                                temp_router.show_output_exist = True
                                Return True
                            Else
                                temp_router.interface(x).trunk = "on"
                            End If
                            temp_router.interface(x).mode = curr.foundcmds(3)
                        Next x

                        For r = 1 To temp_router.Switch.port_channel_interface_range_count
                            temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk = "on"
                            temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).mode = curr.foundcmds(3)
                        Next r

                    ElseIf curr.foundcmds(3) = "access" Then
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            temp_router.interface(x).trunk = "off"
                            ' Trim drops the trailing space when no fourth word follows, so the
                            ' stored mode is just access.
                            temp_router.interface(x).mode = Trim(curr.foundcmds(3) & " " & curr.foundcmds(4))
                            ' The operational encapsulation is cleared only when no administrative
                            ' encapsulation was configured.
                            If String.IsNullOrEmpty(temp_router.interface(x).trunk_encapsulation_Admin) Then
                                temp_router.interface(x).trunk_encapsulation = String.Empty
                            End If
                        Next

                        For r = 1 To temp_router.Switch.port_channel_interface_range_count
                            temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk = "off"
                            'VALUE IS PRETYPED TO SHOW "ACCESS" ONLY NO MATTER WHAT
                            temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).mode = curr.foundcmds(3)

                            If temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk_encapsulation_Admin = "" Then
                                temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk_encapsulation = ""
                            End If
                        Next r

                    ElseIf curr.foundcmds(3) = "dynamic" Then

                        For Each x In temp_router.CurrentInterfaceToConfigure
                            ' Dynamic modes store the two words together, such as dynamic auto.
                            ' The trunk field is left as it was.
                            temp_router.interface(x).mode = Trim(curr.foundcmds(3) & " " & curr.foundcmds(4))
                            If String.IsNullOrEmpty(temp_router.interface(x).trunk_encapsulation_Admin) Then
                                temp_router.interface(x).trunk_encapsulation = String.Empty
                            End If
                        Next

                        For r = 1 To temp_router.Switch.port_channel_interface_range_count
                            temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).mode = Trim(curr.foundcmds(3) & " " & curr.foundcmds(4))

                            If temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk_encapsulation_Admin = "" Then
                                temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk_encapsulation = ""
                            End If
                        Next r
                    End If

                ElseIf curr.foundcmds(2) = "nonegotiate" Then
                    Dim nn As Boolean
                    If curr.a_NO_command = True Then
                        nn = False
                    Else
                        nn = True
                    End If
                    ' The same nonegotiate flag goes to range members and port-channel entries; no
                    ' clears it.
                    For Each x In temp_router.CurrentInterfaceToConfigure
                        temp_router.interface(x).trunk_non_negotiate = nn
                    Next

                    For r = 1 To temp_router.Switch.port_channel_interface_range_count
                        temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk_non_negotiate = nn
                    Next r

                ElseIf curr.foundcmds(2) = "priority" Then

                    If curr.foundcmds(3) = "extend" Then

                        If curr.foundcmds(4) = "trust" Then

                            ' Trusting extended priority resets its CoS to 0; no trust turns trust
                            ' off and leaves CoS as it was.
                            If curr.a_NO_command = False Then
                                For Each x In temp_router.CurrentInterfaceToConfigure
                                    temp_router.interface(x).switchport_priority_extend.trust = True
                                    temp_router.interface(x).switchport_priority_extend.cos = 0
                                Next
                            Else
                                For Each x In temp_router.CurrentInterfaceToConfigure
                                    temp_router.interface(x).switchport_priority_extend.trust = False
                                Next
                            End If

                        ElseIf curr.foundcmds(4) = "cos" Then

                            ' Setting a CoS value turns trust off. The no form sets CoS back to 0
                            ' and leaves trust alone.
                            If curr.a_NO_command = False Then
                                For Each x In temp_router.CurrentInterfaceToConfigure
                                    temp_router.interface(x).switchport_priority_extend.trust = False
                                    temp_router.interface(x).switchport_priority_extend.cos = CShort(curr.cmds(5))
                                Next
                            Else
                                For Each x In temp_router.CurrentInterfaceToConfigure
                                    temp_router.interface(x).switchport_priority_extend.cos = 0
                                Next
                            End If

                        End If

                    End If

                ElseIf curr.foundcmds(2) = "trunk" Then
                    If curr.foundcmds(3) = "encapsulation" And curr.foundcmds(4) = "dot1q" Then

                        ' The no form clears the administrative encapsulation, except on model
                        ' 2950, where dot1q is put back. Return True then skips the positive
                        ' assignments below.
                        If curr.a_NO_command = True Then
                            For Each x In temp_router.CurrentInterfaceToConfigure
                                temp_router.interface(x).trunk_encapsulation_Admin = String.Empty
                                If temp_router.Model = "2950" Then
                                    temp_router.interface(x).trunk_encapsulation_Admin = "dot1q"
                                End If
                            Next

                            For r = 1 To temp_router.Switch.port_channel_interface_range_count
                                temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk_encapsulation_Admin = ""
                                If temp_router.Model = "2950" Then
                                    temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk_encapsulation_Admin = "dot1q"
                                End If
                            Next r
                            Return True
                        End If
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            ' Choosing dot1q empties the operational encapsulation, so only the
                            ' administrative value stays set.
                            temp_router.interface(x).trunk_encapsulation_Admin = "dot1q"
                            temp_router.interface(x).trunk_encapsulation = String.Empty
                        Next
                        For r = 1 To temp_router.Switch.port_channel_interface_range_count
                            temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk_encapsulation_Admin = "dot1q"
                            temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk_encapsulation = ""
                        Next r

                    ElseIf curr.foundcmds(3) = "encapsulation" And curr.foundcmds(4) = "isl" Then

                        ' isl follows the same pattern as dot1q and has no special no handling.
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            temp_router.interface(x).trunk_encapsulation_Admin = "isl"
                            temp_router.interface(x).trunk_encapsulation = String.Empty
                        Next

                        For r = 1 To temp_router.Switch.port_channel_interface_range_count
                            temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk_encapsulation_Admin = "isl"
                            temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).trunk_encapsulation = ""
                        Next r

                    ElseIf curr.foundcmds(3) = "allowed" And curr.foundcmds(4) = "vlan" Then
                        Dim allowed_vlans As String

                        ' none stores an empty list, and all stores 1-4094; any other word is
                        ' stored as typed. The no form overrides all of these with 1-4094.
                        If curr.foundcmds(5) = "none" Then
                            allowed_vlans = ""
                        ElseIf curr.foundcmds(5) = "all" Or curr.cmds(5) = "all" Then
                            allowed_vlans = "1-4094"
                        Else
                            allowed_vlans = curr.cmds(5)
                        End If
                        If curr.a_NO_command = True Then
                            allowed_vlans = "1-4094"
                        End If

                        ' Each range member gets the list and a recalculation. Port-channel range
                        ' entries are not updated in this branch.
                        For Each x In temp_router.CurrentInterfaceToConfigure
                            temp_router.interface(x).Trunked_Vlans = allowed_vlans
                            Call Set_STP_Recalculation(temp_router, -1, x, False)
                        Next

                    ElseIf curr.foundcmds(3) = "native" And curr.foundcmds(4) = "vlan" Then
                        If curr.a_NO_command = True Then

                            For Each x In temp_router.CurrentInterfaceToConfigure
                                ' The no form assigns Nothing to the configured native VLAN on
                                ' range members and port-channel entries.
                                temp_router.interface(x).configured_native_vlan = Nothing
                            Next

                            For r = 1 To temp_router.Switch.port_channel_interface_range_count
                                temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).configured_native_vlan = Nothing
                            Next r

                        Else
                            For Each x In temp_router.CurrentInterfaceToConfigure
                                ' The VLAN word in cmds(5) is converted with CInt for both range
                                ' members and port-channel entries.
                                temp_router.interface(x).configured_native_vlan = CInt(curr.cmds(5))
                            Next

                            For r = 1 To temp_router.Switch.port_channel_interface_range_count
                                temp_router.interface(temp_router.Switch.port_channel_interface_range(r)).configured_native_vlan = CInt(curr.cmds(5))
                            Next r

                        End If

                    Else
                        Exec_2950_Cmd = False
                    End If
                Else
                    Exec_2950_Cmd = False
                End If


            Case "vlan"

                ' A VTP client refuses all VLAN configuration. Exit Function leaves with the True
                ' result set before the Select.
                If temp_router.Switch.vtp_mode = "Client" Then
                    temp_router.show_output = (vbCrLf & "VTP VLAN configuration not allowed when device is in CLIENT mode." & vbCrLf)
                    temp_router.show_output_exist = True
                    Exit Function
                End If

                If curr.a_NO_command = False Then

                    ' vlan database enters VlanMode, a different mode number from the per-VLAN
                    ' VlanConfigMode used below.
                    If curr.foundcmds(2) = "database" Then
                        temp_router.mode = VlanMode
                        temp_router.curr_prompt = prompts(VlanMode)

                    ElseIf IsNumeric(curr.cmds(2)) = True Then
                        ' A hyphen or comma anywhere in the full command text makes the number
                        ' word count as a list or range, which goes to Create_Multiple_Vlans.
                        If InStr(1, curr.full_cmd, "-") <> 0 Or InStr(1, curr.full_cmd, ",") <> 0 Then
                            Create_Multiple_Vlans()

                        Else

                            ' A single VLAN is created with the name from cmds_with_case(4). VLAN
                            ' configuration mode is entered, and current_vlan set, only when the
                            ' command comes from global mode.
                            Create_Vlan(curr.cmds(2), curr.cmds_with_case(4), False)
                            If temp_router.mode = GlobMode Then
                                temp_router.mode = VlanConfigMode       'VLAN data base mode
                                temp_router.curr_prompt = prompts(VlanConfigMode)
                                temp_router.Switch.current_vlan = (curr.cmds(2))
                            End If
                        End If
                        ' The SENDVTP tag is set for both single and multiple VLAN creation.
                        temp_router.Function = "SENDVTP"

                        'ACCESS MAP OR FILTER in VLAN
                    ElseIf curr.foundcmds(2) = "access-map" Then
                        Call Config_Vlan_Access_Map(False)
                    ElseIf curr.foundcmds(2) = "filter" Then
                        Call Apply_Vlan_Filter(False)

                    Else
                        Exec_2950_Cmd = False
                    End If


                Else    'command has an "NO command"

                    If curr.foundcmds(2) = "access-map" Then
                        Call Config_Vlan_Access_Map(True)
                    ElseIf curr.foundcmds(2) = "filter" Then
                        Call Apply_Vlan_Filter(True)
                    Else

                        ' The no form removes the VLANs. Under PVST it also removes the matching
                        ' spanning-tree instance, passing -1 and the VLAN word in place of an
                        ' instance number.
                        Remove_VLANS()

                        If temp_router.Switch.Running_PVST = True Then
                            Remove_STP_Instance(temp_router, -1, curr.cmds(2))
                        End If

                    End If
                End If

            Case "vtp"
                ' For vtp mode X, the mode word is copied into foundcmds(2), so vtp mode client
                ' and vtp client go through the same tests below.
                If curr.foundcmds(2) = "mode" Then
                    curr.foundcmds(2) = curr.foundcmds(3)
                End If

                If curr.foundcmds(2) = "client" Then
                    ' Modes are stored in capitalised form. The vlan branch compares against
                    ' Client, so these spellings must not change.
                    temp_router.Switch.vtp_mode = "Client"
                    If curr.foundcmds(3) = "pruning" Then
                        Set_VTP_Pruning(curr.cmds(4))
                    ElseIf curr.foundcmds(3) = "trap" Then
                        Set_VTP_Trap(curr.cmds(4))
                    End If
                ElseIf curr.foundcmds(2) = "server" Then
                    temp_router.Switch.vtp_mode = "Server"
                    If curr.foundcmds(3) = "pruning" Then
                        Set_VTP_Pruning(curr.cmds(4))
                    ElseIf curr.foundcmds(3) = "trap" Then
                        Set_VTP_Trap(curr.cmds(4))
                    End If
                ElseIf curr.foundcmds(2) = "transparent" Then
                    temp_router.Switch.vtp_mode = "Transparent"
                    If curr.foundcmds(3) = "pruning" Then
                        Set_VTP_Pruning(curr.cmds(4))
                    ElseIf curr.foundcmds(3) = "trap" Then
                        Set_VTP_Trap(curr.cmds(4))
                    End If
                ElseIf curr.foundcmds(2) = "password" Then
                    temp_router.Switch.vtp_passwd = curr.cmds(3)
                ElseIf curr.foundcmds(2) = "domain" Then
                    ' The domain name keeps its case through cmds_with_case, and cmds(4) is passed
                    ' along with it.
                    Set_Cat_VTP_Domain(curr.cmds_with_case(3), curr.cmds(4))
                ElseIf curr.foundcmds(2) = "trap" Then
                    Set_VTP_Trap(curr.cmds(3))
                ElseIf curr.foundcmds(2) = "pruning" Then
                    Set_VTP_Pruning(curr.cmds(3))
                Else
                    ' An unknown VTP word makes the command unhandled, but SENDVTP is still set
                    ' after the If block.
                    Exec_2950_Cmd = False
                End If
                'CHECK CABLES HAVE TO NOTIFY OUR NEIGHBOR
                temp_router.Function = "SENDVTP"

            Case Else
                ' Any first keyword not listed above is reported as unhandled.
                Exec_2950_Cmd = False
        End Select

    End Function


End Module


End Namespace
