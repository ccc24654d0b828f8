' Builds the text of simulated switch "show" output for a 2950-style switch. It reads interface
' and VLAN state from the shared temp_router and command tokens from curr.cmds, and appends each
' output line with vbCrLf. The two trunk builders first collect candidate interface indices with
' the same filter, then print column tables from them. The interface builders delegate each block
' to Show_Int_Specific_2950. On input that cannot be resolved, builders call invalid_input and
' return whatever temp_router.show_output holds afterwards.
Namespace nsEngine
Partial Module newswitch

#Region "Commands"

#Region "Show Commands"

#Region "Show Interfaces ..."
#Region "2950"
    ''' <summary>
    ''' Produces the switchport detail for one interface index; the parameter is copied into the
    ''' Short n and both are used as the same index below.
    ''' </summary>
    Public Function Build_Show_Int_Switchport_Specific(ByVal pInterfaceID As Integer) As String
        Dim tempString As String, n As Short, l As Integer
        tempString = vbCrLf
        ' Convert.ToInt16 throws OverflowException for values outside the Short range, for example
        ' 40000.
        n = System.Convert.ToInt16(pInterfaceID)
        ' Zero means no interface was resolved, so the result is whatever show_output holds after
        ' invalid_input runs.
        If n = 0 Then
            Call invalid_input()
            Build_Show_Int_Switchport_Specific = temp_router.show_output
            Exit Function
        End If
        ' A disabled switchport short-circuits to only the name and status lines; none of the
        ' trunk or VLAN fields are printed.
        If temp_router.Interface(pInterfaceID).Switchport_Disabled Then
            tempString += "Name: " & getInterfaceNameShort(temp_router.Interface(pInterfaceID).interface_name_pretty, 2) & vbCrLf
            tempString += "Switchport: Disabled" & vbCrLf
            Build_Show_Int_Switchport_Specific = tempString
        Else
            tempString += "Name: " & getInterfaceNameShort(temp_router.Interface(pInterfaceID).interface_name_pretty, 2) & vbCrLf
            tempString += "Switchport: Enabled" & vbCrLf
            tempString += "Administrative mode: "
            ' The mode "access" is reworded as "static access"; any other mode string is echoed
            ' verbatim.
            If temp_router.Interface(n).mode = "access" Then
                tempString += "static access" & vbCrLf
            Else
                tempString += temp_router.Interface(n).mode & vbCrLf
            End If
            tempString += "Operational mode: "
            ' Trunk "on" takes precedence over connection state; a connected non-trunk port reads
            ' "static access" and anything else reads "down".
            If temp_router.Interface(n).trunk = "on" Then
                tempString += "trunk" & vbCrLf
            ElseIf temp_router.Interface(n).Is_Connected Then
                tempString += "static access" & vbCrLf
            Else
                tempString += "down" & vbCrLf
            End If
            tempString += "Administrative Trunking Encapsulation: "
            ' "negotiate" is substituted only when the admin encapsulation is empty and the device
            ' is Switch3550 or its model contains "3750"; otherwise the stored value is printed as
            ' is, even when empty. VB And/Or evaluate every operand, so Model.Contains runs even
            ' when Device_Type already matches.
            If temp_router.Interface(n).trunk_encapsulation_Admin = "" And (temp_router.Device_Type = "Switch3550" Or temp_router.Model.Contains("3750")) Then
                tempString += "negotiate" & vbCrLf
            Else
                tempString += temp_router.Interface(n).trunk_encapsulation_Admin & vbCrLf
            End If
            tempString += "Operational Trunking Encapsulation: "
            If temp_router.Interface(n).trunk_encapsulation = "" Then
                tempString += "native" & vbCrLf
            Else
                tempString += temp_router.Interface(n).trunk_encapsulation & vbCrLf
            End If
            If temp_router.Interface(n).trunk_non_negotiate Then
                tempString += "Negotiation of Trunking: Off" & vbCrLf
            Else
                tempString += "Negotiation of Trunking: On" & vbCrLf
            End If
            tempString += "Access Mode VLAN: "
            ' VLAN "1" is tagged default. Otherwise its name is found by scanning the switch VLAN
            ' table and comparing numerically via CDbl, which throws if vlan is not numeric text.
            ' Each matching entry's name is appended, so with no match the line reads e.g. "10
            ' ()".
            If temp_router.Interface(n).vlan = "1" Then
                tempString += "1 (default)" & vbCrLf
            Else
                tempString += temp_router.Interface(n).vlan & " ("
                For l = 1 To temp_router.Switch.Vlan_Number_Of
                    If temp_router.Switch.vlans(l).vlan_number = CDbl(temp_router.Interface(n).vlan) Then
                        tempString += temp_router.Switch.vlans(l).vlan_name
                    End If
                Next l
                tempString += ")" & vbCrLf

            End If
            ' The native VLAN is always suffixed "(default)", whatever its number.
            tempString += String.Format("Trunking Native Mode VLAN: {0} (default)", temp_router.interface(n).operating_native_vlan) & vbCrLf
            If temp_router.Interface(n).voice_vlan = "" Then
                tempString += "Voice VLAN: none" & vbCrLf
            Else
                tempString += "Voice VLAN: " & temp_router.Interface(n).voice_vlan & vbCrLf
            End If
            ' An empty list and the full range "1-4094" are both shown as ALL.
            If temp_router.Interface(n).Trunked_Vlans = "" Or temp_router.Interface(n).Trunked_Vlans = "1-4094" Then
                tempString += "Trunking VLANs Enabled: ALL" & vbCrLf
            Else
                tempString += "Trunking VLANs Enabled: " & temp_router.Interface(n).Trunked_Vlans & vbCrLf
            End If
            ' The pruning, protected and trust lines are fixed text for every port.
            tempString += "Pruning VLANs Enabled: 2-1001" & vbCrLf & vbCrLf
            tempString += "Protected: false" & vbCrLf & vbCrLf
            tempString += "Appliance trust: none" & vbCrLf & vbCrLf
            Build_Show_Int_Switchport_Specific = tempString
        End If

    End Function
    ''' <summary>
    ''' Prints the four-section trunk table. Candidates are physical interfaces, or created
    ''' PORTCHANNEL interfaces, whose trunk is not "off", whose switchport is enabled and whose
    ''' line_state is "up". They must also not be active in a channel group. Their indices are kept
    ''' in holdint.
    ''' </summary>
    Public Function Build_Show_Trunk_2950() As String

        Dim tempstring As String, z2 As String, n As Integer, intcount As Integer, holdint() As Integer
        Dim inttop As Integer
        Dim contains As Boolean
        tempstring = vbCrLf
        ' Created interfaces sit after the physical ones in the Interface array, starting at
        ' Number_of_Interfaces + 1.
        For intcount = 1 To (temp_router.Number_of_Interfaces + temp_router.Number_of_Created_Interfaces)
            If (intcount <= temp_router.Number_of_Interfaces) Or (temp_router.Interface(intcount).interface_type = "PORTCHANNEL") Then
                If Not temp_router.Interface(intcount).trunk = "off" And Not temp_router.Interface(intcount).Switchport_Disabled Then
                    If temp_router.Interface(intcount).line_state = "up" Then
                        If Not IsInterfaceActiveInChannelGroup(temp_router, intcount, -1) Then
                            inttop = inttop + 1
                            ' The array grows by one slot per match and slot 0 stays unused, which
                            ' is why every loop below runs from 1 to inttop.
                            ReDim Preserve holdint(inttop)
                            holdint(inttop) = intcount
                        End If
                    End If
                End If
            End If
        Next intcount
        ' With no qualifying interface the result is an empty string, without even the header.
        If inttop < 1 Then
            Build_Show_Trunk_2950 = String.Empty
            Exit Function
        End If
        tempstring += "Port        Mode             Encapsulation  Status        Native vlan" & vbCrLf
        For intcount = 1 To inttop
            ' Precision is given width 12 so the short interface name fills the Port column.
            tempstring = tempstring + Precision(getInterfaceNameShort(temp_router.Interface(holdint(intcount)).interface_name_pretty, 2), 12, "Left", " ")
            ' Only these three modes write a Mode column; any other mode appends nothing, which
            ' shifts the following columns left.
            If temp_router.Interface(holdint(intcount)).mode = "trunk" Then
                tempstring += "on               "
            ElseIf temp_router.Interface(holdint(intcount)).mode = "dynamic desirable" Then
                tempstring += "desirable        "
            ElseIf temp_router.Interface(holdint(intcount)).mode = "dynamic auto" Then
                tempstring += "auto             "
            End If
            ' Status is "trunking" only when the port is connected and trunk is "on". The
            ' encapsulation column shows isl only for the exact value "isl"; anything else,
            ' including empty, prints 802.1q.
            If temp_router.Interface(holdint(intcount)).Is_Connected And temp_router.Interface(holdint(intcount)).trunk = "on" Then
                If temp_router.Interface(holdint(intcount)).trunk_encapsulation = "isl" Then
                    tempstring += ("isl            " + "trunking      ") & temp_router.Interface(holdint(intcount)).operating_native_vlan & vbCrLf
                Else
                    tempstring += ("802.1q         " + "trunking      ") & temp_router.Interface(holdint(intcount)).operating_native_vlan & vbCrLf
                End If
            Else
                If temp_router.Interface(holdint(intcount)).trunk_encapsulation = "isl" Then
                    tempstring += ("isl            " + "not-trunking  ") & temp_router.Interface(holdint(intcount)).operating_native_vlan & vbCrLf
                Else
                    tempstring += ("802.1q         " + "not-trunking  ") & temp_router.Interface(holdint(intcount)).operating_native_vlan & vbCrLf
                End If
            End If
        Next intcount
        tempstring += vbCrLf & "Port        " & "Vlans allowed on trunk" & vbCrLf
        For intcount = 1 To inttop
            tempstring += Precision(getInterfaceNameShort(temp_router.Interface(holdint(intcount)).interface_name_pretty, 2), 12, "Left", " ")
            ' Len is used as a Boolean here: any nonzero length is True, and an empty allowed list
            ' is shown as the full range 1-4094.
            If Len(temp_router.Interface(holdint(intcount)).Trunked_Vlans) Then
                tempstring += temp_router.Interface(holdint(intcount)).Trunked_Vlans & vbCrLf
            Else
                tempstring += "1-4094" & vbCrLf
            End If
        Next intcount
        ' For each port, builds a comma list of switch-table VLAN numbers that Is_Vlan_in_List
        ' places inside the allowed list (or inside 1-4094 when that list is empty). With an empty
        ' list, z2 is seeded with "1", so table VLANs 10 and 20 give "1,10,20". If the table also
        ' holds VLAN 1, the string carries 1 twice.
        tempstring += vbCrLf & "Port        " & "Vlans allowed and active in management domain" & vbCrLf
        For intcount = 1 To inttop
            z2 = ""
            tempstring += Precision(getInterfaceNameShort(temp_router.Interface(holdint(intcount)).interface_name_pretty, 2), 12, "Left", " ")
            If Len(temp_router.Interface(holdint(intcount)).Trunked_Vlans) < 1 Then
                z2 = "1"
            End If
            For n = 1 To temp_router.Switch.Vlan_Number_Of
                contains = False
                If Len(temp_router.Interface(holdint(intcount)).Trunked_Vlans) Then
                    contains = Is_Vlan_in_List(CStr(temp_router.Switch.vlans(n).vlan_number), temp_router.Interface(holdint(intcount)).Trunked_Vlans)
                Else
                    contains = Is_Vlan_in_List(CStr(temp_router.Switch.vlans(n).vlan_number), "1-4094")
                End If

                If contains Then
                    If Len(z2) Then
                        z2 += ","
                    End If
                    ' The VLAN number is converted to integer text before joining, so the list
                    ' holds plain numbers such as "10".
                    z2 += System.Convert.ToString(System.Convert.ToInt32(temp_router.Switch.vlans(n).vlan_number))
                End If

            Next n
            ' z2 can be empty only when the port has an allowed list and no table VLAN matched it;
            ' that case prints "none".
            If Len(z2) Then
                tempstring += Create_Pretty_Vlan_List(z2)
            Else
                tempstring += "none"
            End If

            tempstring += vbCrLf
        Next intcount
        ' This section repeats the previous computation exactly; no spanning-tree or pruning state
        ' is consulted, so both sections always show the same VLANs.
        tempstring += vbCrLf & "Port        " & "Vlans in spanning tree forwarding state and not pruned" & vbCrLf
        For intcount = 1 To inttop
            z2 = ""
            tempstring += Precision(getInterfaceNameShort(temp_router.Interface(holdint(intcount)).interface_name_pretty, 2), 12, "Left", " ")
            If Len(temp_router.Interface(holdint(intcount)).Trunked_Vlans) < 1 Then
                z2 = "1"
            End If
            For n = 1 To temp_router.Switch.Vlan_Number_Of
                contains = False
                If Len(temp_router.Interface(holdint(intcount)).Trunked_Vlans) Then
                    contains = Is_Vlan_in_List(CStr(temp_router.Switch.vlans(n).vlan_number), temp_router.Interface(holdint(intcount)).Trunked_Vlans)
                Else
                    contains = Is_Vlan_in_List(CStr(temp_router.Switch.vlans(n).vlan_number), "1-4094")
                End If

                If contains Then
                    If Len(z2) Then
                        z2 += ","
                    End If
                    z2 += System.Convert.ToString(System.Convert.ToInt32(temp_router.Switch.vlans(n).vlan_number))
                End If

            Next n
            If Len(z2) Then
                tempstring += Create_Pretty_Vlan_List(z2)
            Else
                tempstring += "none"
            End If
            tempstring += vbCrLf
        Next intcount
        Build_Show_Trunk_2950 = tempstring
    End Function
    ''' <summary>
    ''' Shows the trunk table for one interface named by command tokens 3 and 4. It gathers
    ''' candidates with the same filter as Build_Show_Trunk_2950, and they are used only for the
    ''' "allowed on trunk" row. Port labels are built as "Fa0/" plus the resolved index, not taken
    ''' from the interface name.
    ''' </summary>
    Public Function Build_Show_Trunk_Specific() As String
        '2950

        Dim tempstring As String, intcount As Integer, z2 As String, l As Integer, intinput As Integer
        Dim holdint() As Integer, inttop As Integer
        tempstring = vbCrLf
        For intcount = 1 To (temp_router.Number_of_Interfaces + temp_router.Number_of_Created_Interfaces)
            If (intcount <= temp_router.Number_of_Interfaces) Or (temp_router.Interface(intcount).interface_type = "PORTCHANNEL") Then
                If Not temp_router.Interface(intcount).trunk = "off" And Not temp_router.Interface(intcount).Switchport_Disabled Then
                    If temp_router.Interface(intcount).line_state = "up" Then
                        If Not IsInterfaceActiveInChannelGroup(temp_router, intcount, -1) Then
                            inttop = inttop + 1
                            ReDim Preserve holdint(inttop)
                            holdint(inttop) = intcount
                        End If
                    End If
                End If
            End If
        Next intcount

        ' A return of 0 means the tokens did not resolve to an interface.
        intinput = Return_Routers_Interface_number(curr.cmds(3), curr.cmds(4))
        If intinput = 0 Then
            Call invalid_input()
            Build_Show_Trunk_Specific = temp_router.show_output
            Exit Function
        End If
        ' A disabled switchport yields an empty string with no header.
        If temp_router.Interface(intinput).Switchport_Disabled Then
            Return String.Empty
        End If
        tempstring += "Port      Mode         Encapsulation  Status        Native vlan" & vbCrLf
        ' The label assumes the interface number equals its index; index 5 prints "Fa0/5". This
        ' table uses width 10 rather than 12.
        tempstring += Precision("Fa0/" & intinput, 10, "Left", " ")
        ' Any trunk value other than "on" is shown as "desirable", regardless of the configured
        ' mode.
        If temp_router.Interface(intinput).trunk = "on" Then
            tempstring += "on           "
        Else
            tempstring += "desirable    "
        End If
        If temp_router.Interface(intinput).Is_Connected And temp_router.Interface(intinput).trunk = "on" Then
            If temp_router.Interface(intinput).trunk_encapsulation = "isl" Then
                tempstring += ("isl             " + "trunking      ") & temp_router.Interface(intinput).operating_native_vlan & vbCrLf & vbCrLf
            Else
                tempstring += ("802.1q          " + "trunking      ") & temp_router.Interface(intinput).operating_native_vlan & vbCrLf & vbCrLf
            End If
        Else
            If temp_router.Interface(intinput).trunk_encapsulation = "isl" Then
                tempstring += ("isl            " + "not-trunking  ") & temp_router.Interface(intinput).operating_native_vlan & vbCrLf & vbCrLf
            Else
                tempstring += ("802.1q         " + "not-trunking  ") & temp_router.Interface(intinput).operating_native_vlan & vbCrLf & vbCrLf
            End If
        End If
        ' VLAN 1 is always put first, then every table VLAN is added comma-separated, so table
        ' VLANs 10 and 20 give "1,10,20". The port's allowed list is not consulted for the last
        ' two sections.
        z2 = "1,"
        ' With an empty VLAN table every section, including "allowed on trunk", prints "none" and
        ' the function returns early.
        If Not temp_router.Switch.Vlan_Number_Of > 0 Then
            tempstring += "Port      " & "Vlans allowed on trunk" & vbCrLf
            tempstring += Precision("Fa0/" & intinput, 10, "Left", " ") & "none" & vbCrLf & vbCrLf
            tempstring += "Port      " & "Vlans allowed and active in management domain" & vbCrLf
            tempstring += Precision("Fa0/" & intinput, 10, "Left", " ") & "none" & vbCrLf & vbCrLf
            tempstring += "Port      " & "Vlans in spanning tree forwarding state and not pruned" & vbCrLf

            tempstring += Precision("Fa0/" & intinput, 10, "Left", " ") & "none" & vbCrLf & vbCrLf
            Build_Show_Trunk_Specific = tempstring
            Exit Function
        End If
        For l = 1 To temp_router.Switch.Vlan_Number_Of
            z2 += System.Convert.ToString(System.Convert.ToInt32(temp_router.Switch.vlans(l).vlan_number))
            If l <> temp_router.Switch.Vlan_Number_Of Then
                z2 += ","
            End If
        Next l
        tempstring += "Port      " & "Vlans allowed on trunk" & vbCrLf
        ' The row appears only when the requested interface passed the candidate filter and its
        ' short name equals "Fa0/" plus the index; otherwise the header is followed by no row.
        For intcount = 1 To inttop
            If getInterfaceNameShort(temp_router.Interface(holdint(intcount)).interface_name_pretty, 2) = "Fa0/" & intinput Then
                tempstring += Precision(getInterfaceNameShort(temp_router.Interface(holdint(intcount)).interface_name_pretty, 2), 10, "Left", " ")
                If Len(temp_router.Interface(holdint(intcount)).Trunked_Vlans) Then
                    tempstring += temp_router.Interface(holdint(intcount)).Trunked_Vlans & vbCrLf
                Else
                    tempstring += "1-4094" & vbCrLf
                End If
            End If
        Next intcount
        tempstring += vbCrLf
        tempstring += "Port      " & "Vlans allowed and active in management domain" & vbCrLf
        tempstring += Precision("Fa0/" & intinput, 10, "Left", " ") & Create_Pretty_Vlan_List(z2) & vbCrLf & vbCrLf
        tempstring += "Port      " & "Vlans in spanning tree forwarding state and not pruned" & vbCrLf
        tempstring += Precision("Fa0/" & intinput, 10, "Left", " ") & Create_Pretty_Vlan_List(z2) & vbCrLf & vbCrLf
        Build_Show_Trunk_Specific = tempstring
    End Function

    ''' <summary>
    ''' Resolves one interface from command tokens 3 and 4 and returns its detail block. The word
    ''' "status" in token 4 is rejected before any lookup.
    ''' </summary>
    Public Function Build_Int_2950_Specific() As String
        Dim n As Short, tempstring As String
        If curr.cmds(4) = "status" Then
            Call invalid_input()
            Build_Int_2950_Specific = temp_router.show_output
            Exit Function
        End If
        ' The Integer result is stored in a Short, and 0 signals an unresolved interface.
        n = Return_Routers_Interface_number(curr.cmds(3), curr.cmds(4))
        If n = 0 Then
            Call invalid_input()
            Build_Int_2950_Specific = temp_router.show_output
            Exit Function
        End If
        tempstring = Show_Int_Specific_2950(n)
        Build_Int_2950_Specific = tempstring

    End Function
    ''' <summary>
    ''' Lists created interfaces first (indices after the physical ones), then physical interfaces 1
    ''' to Number_of_interfaces. Each block begins with its own blank line from
    ''' Show_Int_Specific_2950.
    ''' </summary>
    Public Function Build_Show_Int_2950() As String
        Dim tempstring As String, loopvar As Short
        tempstring = vbCrLf
        For loopvar = 1 To temp_router.Number_of_Created_Interfaces
            tempstring = tempstring + Show_Int_Specific_2950(temp_router.Number_of_interfaces + loopvar)
        Next loopvar

        For loopvar = 1 To temp_router.Number_of_interfaces
            tempstring = tempstring + Show_Int_Specific_2950(loopvar)
        Next loopvar
        Build_Show_Int_2950 = tempstring
    End Function
    ''' <summary>
    ''' Builds one interface's detail block. The status line comes from shutdown_state, the STP
    ''' check, protocol_state and the err-disabled flags; hardware and bandwidth depend on the name
    ''' and type, and the counters are fixed text.
    ''' </summary>
    Public Function Show_Int_Specific_2950(ByRef i As Short) As String
        '2950
        Dim tempstring As String
        tempstring = vbCrLf
        tempstring += temp_router.Interface(i).interface_name_pretty & " is "
        If temp_router.Interface(i).shutdown_state Then
            ' A shutdown caused by STP is reported as up/up. Any other shutdown reads
            ' administratively down, with err-disabled appended when the BPDU guard or port
            ' security flag is set.
            If IsStpShuttingDownInterface(temp_router, i) Then
                tempstring += "up, line protocol is up" & vbCrLf
            Else
                tempstring += "administratively down, line protocol is down"
                If temp_router.Interface(i).BPDU_Guard_Shutdown Or temp_router.Interface(i).port_security_shutdown Then
                    tempstring += " (err-disabled)"
                End If
                tempstring += vbCrLf
            End If
        ElseIf temp_router.Interface(i).protocol_state = "up" Then
            tempstring += "up, line protocol is up" & vbCrLf
        Else
            tempstring += "down, line protocol is down"
            If temp_router.Interface(i).BPDU_Guard_Shutdown Or temp_router.Interface(i).port_security_shutdown Then
                tempstring += " (err-disabled)"
            End If
            tempstring += vbCrLf
        End If
        ' Names starting "Vlan" are CPU interfaces, and PORTCHANNEL types are EtherChannel;
        ' everything else reads Fast Ethernet. The MAC is printed both as the address and as the
        ' bia.
        If Left(temp_router.Interface(i).interface_name_pretty, 4) = "Vlan" Then
            tempstring += "  Hardware is CPU Interface,"
        ElseIf temp_router.Interface(i).interface_type = "PORTCHANNEL" Then
            tempstring += "  Hardware is EtherChannel,"
        Else
            tempstring += "  Hardware is Fast Ethernet,"
        End If
        tempstring += " address is " & temp_router.Interface(i).mac_address & " (bia " &
            temp_router.Interface(i).mac_address & ")" & vbCrLf
        If temp_router.Interface(i).Description <> "" Then
            tempstring += "  Description: " & temp_router.Interface(i).Description & vbCrLf
        End If
        If temp_router.Interface(i).ip_Address <> "" Then
            tempstring += "  Internet address is " & temp_router.Interface(i).ip_Address & " /" & temp_router.Interface(i).ip_address_slash & vbCrLf
        End If
        ' Vlan interfaces get a fixed 1000000 Kbit, and port channels ask
        ' GetPortChannelInterfaceBandwidth. Up interfaces ask GetDefaultBandwidthByInterface,
        ' whose parenthesised (i) is passed as a value copy. Down interfaces get 10000 Kbit with a
        ' larger delay.
        If Left(temp_router.Interface(i).interface_name_pretty, 4) = "Vlan" Then
            tempstring += "  MTU 1500 bytes, BW 1000000 Kbit, DLY 10 usec," & vbCrLf
        ElseIf temp_router.Interface(i).interface_type = "PORTCHANNEL" Then
            tempstring += "  MTU 1500 bytes, BW " & GetPortChannelInterfaceBandwidth(temp_router, i) & " Kbit, DLY 100 usec," & vbCrLf
        ElseIf temp_router.Interface(i).protocol_state = "up" Then
            tempstring += "  MTU 1500 bytes, BW " & GetDefaultBandwidthByInterface(temp_router, (i)) & " Kbit, DLY 100 usec," & vbCrLf
        Else
            tempstring += "  MTU 1500 bytes, BW 10000 Kbit, DLY 1000 usec," & vbCrLf
        End If
        tempstring += "     reliability 255/255, txload 1/255, rxload 1/255" & vbCrLf
        ' Any duplex or speed value other than those listed is printed as Auto.
        If temp_router.Interface(i).Duplex = "full" Then
            tempstring += "  Full-duplex, "
        ElseIf temp_router.Interface(i).Duplex = "half" Then
            tempstring += "  Half-duplex, "
        Else
            tempstring += "  Auto-duplex, "
        End If
        If temp_router.Interface(i).Speed = "100" Then
            tempstring += "100Mb/s" & vbCrLf
        ElseIf temp_router.Interface(i).Speed = "10" Then
            tempstring += "10Mb/s" & vbCrLf
        Else
            tempstring += "Auto-speed" & vbCrLf
        End If
        ' These counter and queue lines are identical for every interface.
        tempstring += "  Encapsulation ARPA, loopback not set" & vbCrLf
        tempstring += "  ARP type: ARPA, ARP Timeout 04:00:00" & vbCrLf
        tempstring += "  Last input 02:29:44, output never, output hang never" & vbCrLf
        tempstring += "  Last clearing of ""show interface"" counters never" & vbCrLf
        tempstring += "  Input queue: 0/75/0/0 (size/max/drops/flushes); Total output drops: 0" & vbCrLf
        tempstring += "  Queuing strategy: fifo" & vbCrLf
        tempstring += "  Output queue :0/40 (size/max)" & vbCrLf
        tempstring += "  5 minute input rate 0 bits/sec, 0 packets/sec" & vbCrLf
        tempstring += "  5 minute output rate 0 bits/sec, 0 packets/sec" & vbCrLf
        tempstring += "     269 packets input, 71059 bytes, 0 no buffer" & vbCrLf
        tempstring += "     Received 6 broadcasts, 0 runts, 0 giants, 0 throttles" & vbCrLf
        tempstring += "     0 input errors, 0 CRC, 0 frame, 0 overrun, 0 ignored" & vbCrLf
        tempstring += "     7290 packets output, 429075 bytes, 0 underruns" & vbCrLf
        tempstring += "     0 output errors, 3 interface resets" & vbCrLf
        tempstring += "     0 output buffer failures, 0 output buffers swapped out" & vbCrLf
        Show_Int_Specific_2950 = tempstring
    End Function
#End Region

#End Region

#End Region

#End Region


#Region "Gui Functions"
    ''' <summary>
    ''' Returns fixed help text, starting with a blank line like the show builders.
    ''' </summary>
    Public Function Return_Help_Output() As String
        Dim tempstring As String
        tempstring = vbCrLf
        tempstring += "Help may be requested at any point in a command by entering" & vbCrLf
        tempstring += "a question mark '?'.  If nothing matches, the help list will" & vbCrLf
        tempstring += "be empty and you must backup until entering a '?' shows the" & vbCrLf
        tempstring += "available options." & vbCrLf
        tempstring += "Two styles of help are provided:" & vbCrLf
        tempstring += "1. Full help is available when you are ready to enter a" & vbCrLf
        tempstring += "   command argument (e.g. 'show ?') and describes each possible" & vbCrLf
        tempstring += "   argument." & vbCrLf
        tempstring += "2. Partial help is provided when an abbreviated argument is entered" & vbCrLf
        tempstring += "   and you want to know what arguments match the input" & vbCrLf
        tempstring += "   (e.g. 'show pr?'.)" & vbCrLf
        Return_Help_Output = tempstring
    End Function

    ''' <summary>
    ''' Maps interface flags to a one-word status, and the order of checks sets precedence. The
    ''' err-disabled flags win even over a shutdown. A shutdown not driven by STP reads "disabled".
    ''' A connected port with line up but protocol down reads "notconnect", and an unconnected port
    ''' also reads "notconnect".
    ''' </summary>
    Public Function GetInterfaceHardwareStatus(ByRef pRouter As router_type, ByVal pInterfaceID As Integer) As String

        If pRouter.Interface(pInterfaceID).BPDU_Guard_Shutdown Or pRouter.Interface(pInterfaceID).port_security_shutdown Then
            GetInterfaceHardwareStatus = "err-disabled"
        ElseIf pRouter.Interface(pInterfaceID).shutdown_state And Not IsStpShuttingDownInterface(pRouter, pInterfaceID) Then
            GetInterfaceHardwareStatus = "disabled"
        ElseIf pRouter.Interface(pInterfaceID).Is_Connected Then
            If pRouter.Interface(pInterfaceID).line_state = "up" And pRouter.Interface(pInterfaceID).protocol_state = "down" Then
                GetInterfaceHardwareStatus = "notconnect"
            Else
                GetInterfaceHardwareStatus = "connected"
            End If
        Else
            GetInterfaceHardwareStatus = "notconnect"
        End If


    End Function

#End Region

End Module
End Namespace
