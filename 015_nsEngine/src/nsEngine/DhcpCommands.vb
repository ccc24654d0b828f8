' Simulates a DHCP server and client over shared router records. It applies a colon-separated
' lease string to a PC, router or switch. Pools, excluded ranges and the binding table are kept as
' 1-based arrays, each with its own counter, and the next free pool address is found by skipping
' excluded and already bound addresses. Several subs act on the global temp_router and the parsed
' command in curr, so those must be loaded before they are called. Removing an entry shifts later
' slots down by one and then decrements the counter, and the Build_Show functions read the same
' arrays to produce show-command text.
Imports System.Text
Imports NetSim.Common.MACAddress
Namespace nsEngine
Module DhcpCommands

    ''' <summary>
    ''' Applies one DHCP reply to interface int_num. Fields 0 and 1 are the address and mask, field
    ''' 2 is a comma-separated gateway list of which only the first entry is used, and field 3 is a
    ''' name server. config must hold at least nine colon-separated fields, because Split replaces
    ''' the nine-slot array with one sized to the input and indexes up to 8 are read.
    ''' </summary>
    Public Sub Process_DHCP_Reply(ByRef pRouter As router_type, ByVal int_num As Integer, ByVal config As String)
        Dim temp_ip_address, temp_subnet_mask As String
        Dim dhcp_info(8) As String
        Dim dhcp_gateway() As String
        Dim i As Integer
        dhcp_info = Split(config, ":")
        temp_ip_address = dhcp_info(0)
        temp_subnet_mask = dhcp_info(1)
        pRouter.interface(int_num).dhcp_info = config

        pRouter.PC.ip_Address = temp_ip_address
        pRouter.PC.subnet_mask = temp_subnet_mask
        dhcp_gateway = Split(dhcp_info(2), ",")
        ' Fields 2 to 4 are joined with colons, while fields 5 to 8 are appended with no separator
        ' between them.
        pRouter.PC.DHCP_Info = dhcp_info(2) & ":" & dhcp_info(3) & ":" & dhcp_info(4) & ":" & dhcp_info(5) & dhcp_info(6) & dhcp_info(7) & dhcp_info(8)
        'First this is the default gateway
        Dim old_gateway As String = pRouter.PC.default_gateway
        ' old_gateway is read before this overwrite so that the PC branch can still remove the
        ' default route that pointed at the previous gateway.
        pRouter.PC.default_gateway = dhcp_gateway(0)
        ' The name server is added only when field 3 is non-empty, since an IPv4Address is built
        ' from it.
        If dhcp_info(3) <> "" Then
            Dim ip As New IPv4Address(dhcp_info(3))

            IP_Functions.AddIPNameServer(pRouter, ip)
        End If

        ' The device type decides how the address is applied: "pc" is an exact match, while
        ' switches are matched by a case-insensitive "SWITCH" prefix.
        If pRouter.Device_Type = "pc" Then
            Set_PC_IP_Address(pRouter, dhcp_info(0), dhcp_info(1), dhcp_gateway(0))
            'Remove default route, it made due to the IP address being 0.0.0.0
            Remove_IP_Route(pRouter, "0.0.0.0", "0.0.0.0", old_gateway, 1, "")

            ' The DHCP gateway is written again after Set_PC_IP_Address and the route removal, so
            ' it is the value left on the PC.
            pRouter.PC.default_gateway = dhcp_gateway(0)
            pRouter.SetCurrentInterfaceNumber(1)

        ElseIf pRouter.Device_Type = "router" Then
            'Remove the 254 ip route - else if we issue the set int cmd below, command nzero somehow will run
            'even though it should only be run by user command
            'Safe to assume that all interfaces have the same next hop.
            For i = 1 To pRouter.ip_routes_number_of
                ' Distance 254 is the value this sub gives the DHCP default route at its end.
                ' Removing such routes here clears the route from an earlier reply before the
                ' interface address is set again.
                If pRouter.ip_routes(i).admin_distance = "254" Then
                    Remove_IP_Route(pRouter, "0.0.0.0", "0.0.0.0", pRouter.ip_routes(i).next_hop, 1, "")
                End If
            Next i

            ' Puts the leased address and mask on the router interface itself.
            ip_address_set_interface(pRouter, int_num, temp_ip_address, temp_subnet_mask)

        ElseIf UCase(Left(pRouter.Device_Type, 6)) = "SWITCH" Then
            newswitch.Setup_Switch_IP_Address(pRouter, int_num, False, temp_ip_address, temp_subnet_mask)
            pRouter.Switch.default_gateway = dhcp_gateway(0)
        End If

        ' Prints the address-assignment log line on the console of the router that took the lease.
        With frmrouter(pRouter.my_router_number)
            .output_text("" & vbNewLine & vbNewLine & "%DHCP-6-ADDRESS_ASSIGN: Interface " & pRouter.interface(int_num).interface_name_pretty & " assigned DHCP address " & temp_ip_address & ", mask " & temp_subnet_mask & ", hostname " & pRouter.hostname & "" & vbNewLine & "")
        End With
        ' When a gateway is present, a default route with distance 254 is installed. Both the
        ' router branch above and Build_Show_DHCP_Lease look routes up by that distance.
        If dhcp_gateway(0) <> "" Then
            'Make sure the dhcp gateway itself is reachable
            frmrouter(pRouter.my_router_number).set_ip_route("0.0.0.0", "0.0.0.0", dhcp_gateway(0), "254", False, False)
        End If
        'The next part is done automatically in ip_address_set_interface()
        'Add an IP route for the default gateway
        'Done in ip_address_set_intreface

    End Sub

    ''' <summary>
    ''' Handles the "no" form of the pool command for IPv4 and IPv6 using curr and temp_router. A
    ''' pool matches only on the case-preserved name together with the same IPv6 flag. From the
    ''' match onward, each slot is overwritten by its successor, which moves the later pools down
    ''' one place.
    ''' </summary>
    Public Sub Remove_DHCP_Pool()
        ' --ip dhcp pool no mypool
        ' --no ipv6 dhcp pool mypool
        Dim IPv6 As Boolean
        Dim exist_flag As Boolean = False
        Dim i As Integer
        ' The IPv6 flag is set only when the second parsed token is "ipv6".
        If curr.foundcmds(1) = "ipv6" Then IPv6 = True
        Dim newname As String = curr.cmds(4)
        newname = get_classful_network(newname)
        For i = 1 To temp_router.dhcp_current_num
            ' Once a match has been found, the last index is not copied, so nothing is read from
            ' the slot after dhcp_current_num.
            If exist_flag And i = temp_router.dhcp_current_num Then
                Exit For
            End If
            If temp_router.Dhcp_Pool(i).pool_name = curr.cmds_with_case(4) And temp_router.Dhcp_Pool(i).ipv6 = IPv6 Then
                exist_flag = True
            End If
            If exist_flag Then
                'If found, delete it
                temp_router.Dhcp_Pool(i) = temp_router.Dhcp_Pool(i + 1)
            End If
        Next i
        ' After the shift, the pool at index dhcp_number_of gets its name blanked and the pool
        ' count drops by one.
        If exist_flag Then
            'if found, decrement pool number
            temp_router.Dhcp_Pool(temp_router.dhcp_number_of).pool_name = ""
            temp_router.dhcp_number_of = temp_router.dhcp_number_of - 1
        End If
    End Sub

    ''' <summary>
    ''' Deletes one DHCPv6 entry by shifting entries entrynum+1 through the count down by one. The
    ''' loop reads the slot one past the count, so the table needs that spare slot.
    ''' </summary>
    Public Sub Remove_DHCPv6_Entry(ByRef pRouter As router_type, ByVal entrynum As Integer)
        Dim i As Integer
        For i = entrynum To pRouter.dhcpv6_num_of_entries
            pRouter.dhcpv6_table(i) = pRouter.dhcpv6_table(i + 1)
        Next
        ' After the loop, i is the count plus one, so i-1 is the old last slot, now a duplicate;
        ' its address is blanked to mark it empty.
        pRouter.dhcpv6_table(i - 1).ipv6_address = ""
        pRouter.dhcpv6_num_of_entries = pRouter.dhcpv6_num_of_entries - 1
    End Sub

    ''' <summary>
    ''' Same shift-and-decrement removal for the IPv4 binding table. After the loop, the old last
    ''' slot loses its ip_add, and Remove_Static_DHCP_Binding relies on this removal.
    ''' </summary>
    Public Sub Remove_DHCP_Entry(ByRef pRouter As router_type, ByVal entrynum As Integer)
        Dim i As Integer
        For i = entrynum To pRouter.dhcp_num_of_entries
            pRouter.dhcp_table(i) = pRouter.dhcp_table(i + 1)
        Next
        pRouter.dhcp_table(i - 1).ip_add = ""
        pRouter.dhcp_num_of_entries = pRouter.dhcp_num_of_entries - 1
    End Sub

    ''' <summary>
    ''' Parses the pool "network" subcommand into the start address and mask of the pool indexed by
    ''' dhcp_current_num. It accepts an address alone, an address followed by "/prefix", or an
    ''' address followed by a dotted mask.
    ''' </summary>
    Public Sub Add_DHCP_Network()
        'ip dhcp pool mypool
        '"172.16.1.1 255.255.255.0" <----works fine
        '"172.16.1.2" . removed the mask
        '"172.16.1.3 1"             <-----works fine
        '"172.16.1.4/24" <works fine
        Dim startip, mask As String
        ' With no third token, the address must be a plain dotted address and its mask is taken
        ' from Return_Subnet_Mask.
        If String.IsNullOrEmpty(curr.cmds(3)) Then
            'There is no mask, so an IP Like 123.123.123.123 is invalid here.
            If Ip_Routines.Is_Ip_Valid(curr.cmds(2)) = True AndAlso curr.cmds(2).Contains("/") = False Then
                startip = curr.cmds(2)
                mask = Ip_Routines.Return_Subnet_Mask(curr.cmds(2))
            Else
                'wrong syntax
                Invalid_Input()
            End If
        ElseIf curr.cmds(3).Contains("/") = True Then
            If Ip_Routines.Is_Ip_Valid(curr.cmds(2)) = False Then
                Invalid_Input()
            Else
                startip = curr.cmds(2)
                Dim temp1 As String = curr.cmds(3)
                temp1 = Replace(temp1, "/", "")
                If Common.IsNumericRange(temp1, 1, 32) Then
                    Dim tmask As New IPv4Mask(CInt(temp1))
                    mask = tmask.ToString_Renamed
                Else
                    Invalid_Input()
                End If
            End If
        Else
            ' Dotted-mask form: both tokens must validate, and the address may not carry its own
            ' slash.
            If Ip_Routines.Is_Ip_Valid(curr.cmds(2)) = True AndAlso Ip_Routines.Is_Mask_Valid(curr.cmds(3)) = True AndAlso curr.cmds(2).Contains("/") = False Then
                startip = curr.cmds(2)
                mask = curr.cmds(3)
            Else
                'wrong syntax
                Invalid_Input()
            End If
        End If

        ' Each Invalid_Input path leaves startip or mask unset, so this line stops the pool from
        ' being changed after a syntax error.
        If String.IsNullOrEmpty(startip) OrElse String.IsNullOrEmpty(mask) Then Exit Sub

        ' The "no" form clears the network only when both the address and the mask equal the
        ' stored ones. Any other pair leaves the pool as it was.
        If curr.a_NO_command Then
            'IP is correct
            If temp_router.Dhcp_Pool(temp_router.dhcp_current_num).network_start_add = startip And temp_router.Dhcp_Pool(temp_router.dhcp_current_num).network_submask = mask Then
                temp_router.Dhcp_Pool(temp_router.dhcp_current_num).network_start_add = ""
                temp_router.Dhcp_Pool(temp_router.dhcp_current_num).network_submask = ""
            End If
        Else
            temp_router.Dhcp_Pool(temp_router.dhcp_current_num).network_start_add = startip
            temp_router.Dhcp_Pool(temp_router.dhcp_current_num).network_submask = mask
        End If

    End Sub

    ''' <summary>
    ''' Removes an excluded range whose low and high bounds both match exactly. Afterwards the array
    ''' is shrunk so that its upper bound stays equal to the count, with slot 0 unused.
    ''' CalculateStartEndIP relies on this and uses UBound as the number of ranges.
    ''' </summary>
    Public Sub Remove_DHCP_Excluded_Address(ByRef low_address As String, ByRef high_address As String)
        Dim found_flag As Boolean
        Dim i As Integer
        Dim target As Short
        For i = 1 To temp_router.dhcp_excluded_num_of
            If low_address = temp_router.dhcp_excluded_address(i).low And high_address = temp_router.dhcp_excluded_address(i).high Then
                target = i
                found_flag = True
                Exit For
            End If
        Next
        'if found
        If found_flag Then
            'Delete the entry
            For i = target To temp_router.dhcp_excluded_num_of - 1
                ' Shifts the later ranges down one slot over the removed one.
                temp_router.dhcp_excluded_address(i) = temp_router.dhcp_excluded_address(i + 1)
            Next i
            temp_router.dhcp_excluded_num_of = temp_router.dhcp_excluded_num_of - 1
            ReDim Preserve temp_router.dhcp_excluded_address(temp_router.dhcp_excluded_num_of)
        Else
            ' An unmatched range produces the "not in the database" message instead of an error.
            temp_router.show_output = vbNewLine & "% Range [" & low_address & ", " & high_address & "] is not in the database."
            temp_router.show_output_exist = True
        End If
    End Sub

    ''' <summary>
    ''' Adds an excluded range unless an identical low/high pair already exists, in which case the
    ''' call does nothing. The array grows by one, so its upper bound keeps matching
    ''' dhcp_excluded_num_of.
    ''' </summary>
    Public Sub Add_DHCP_Excluded_Address(ByRef low_address As String, ByRef high_address As String)
        Dim found_flag As Boolean = False
        Dim i As Integer
        For i = 1 To temp_router.dhcp_excluded_num_of
            If low_address = temp_router.dhcp_excluded_address(i).low And high_address = temp_router.dhcp_excluded_address(i).high Then
                found_flag = True
                Exit For
            End If
        Next i

        If Not found_flag Then
            'First check to see if the low number is actually greater than the hight number
            Dim low_number As Double
            Dim high_number As Double

            high_number = Convert_Dotted_Decimal_Integer(high_address)
            low_number = Convert_Dotted_Decimal_Integer(low_address)
            If low_number > high_number Then
                temp_router.show_output = vbNewLine & "% [" & low_address & ", " & high_address & "] is an illegal address range."
                temp_router.show_output_exist = True
            Else
                temp_router.dhcp_excluded_num_of += 1

                ReDim Preserve temp_router.dhcp_excluded_address(temp_router.dhcp_excluded_num_of)
                temp_router.dhcp_excluded_address(temp_router.dhcp_excluded_num_of).high = high_address
                temp_router.dhcp_excluded_address(temp_router.dhcp_excluded_num_of).low = low_address
            End If
        End If
    End Sub

    Public Function Is_DHCP_IP_Excluded(ByRef router As router_type, ByRef ip As String) As Boolean
        Try
            Dim i As Integer
            Dim ip_num As Double
            Dim poolhigh As Double
            Dim poollow As Double

            ip_num = Convert_Dotted_Decimal_Integer(ip)
            For i = 1 To router.dhcp_excluded_num_of
                poolhigh = Convert_Dotted_Decimal_Integer(router.dhcp_excluded_address(i).high)
                poollow = Convert_Dotted_Decimal_Integer(router.dhcp_excluded_address(i).low)
                If ip_num >= poollow And (ip_num <= poolhigh) Then
                    Return True
                End If
            Next i
        Catch e As Exception
            LogError(e.ToString, "dhcp::Is_DHCP_IP_Excluded()")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Works out the first and last usable addresses of a pool, taking only the first one or two
    ''' excluded ranges into account. The number of ranges comes from UBound, which equals the count
    ''' because the add and remove subs ReDim the array to the count with slot 0 unused.
    ''' </summary>
    Public Sub CalculateStartEndIP(ByRef pPool As Dhcp_Pool, ByRef pExcludes() As dhcp_excluded_address, ByRef rStartIP As String, ByRef rEndIP As String)
        Try
            Dim subnetNW, subnetBC As Double
            Dim excludesCount As Integer
            If pExcludes Is Nothing Then
                excludesCount = 0
            Else
                excludesCount = UBound(pExcludes)
            End If
            subnetNW = IPv4ToDecimal(Return_IP_Subnet(pPool.network_start_add, pPool.network_submask))
            subnetBC = IPv4ToDecimal(GetBroadCastAddress(pPool.network_start_add, pPool.network_submask))

            If excludesCount = 0 Then
                'Simple init
                rStartIP = dec_to_ipv4(subnetNW + 1)
                rEndIP = dec_to_ipv4(subnetBC - 1)
                Return
            ElseIf excludesCount = 1 Then
                'we know there is just one and no more
                'in case high excl = subnet + 1 and low excl >= subnet + 1 -> start = high + 1, end = subBC -1
                Dim thishighExcl As Double = IPv4ToDecimal(pExcludes(1).low)
                ' As named here, thishighExcl holds the range's low bound and thislowExcl holds
                ' its high bound.
                Dim thislowExcl As Double = IPv4ToDecimal(pExcludes(1).high)
                ' An exclusion that starts at the network or first host address pushes the start
                ' past its high bound, so .1 to .10 gives .11 to .254. Otherwise the pool ends
                ' just before the exclusion, so .200 to .254 gives .1 to .199.
                If thishighExcl = subnetNW Or thishighExcl = subnetNW + 1 Then
                    rStartIP = dec_to_ipv4(thislowExcl + 1)
                    rEndIP = dec_to_ipv4(subnetBC - 1)
                Else
                    'incase the pool starts before the exclude
                    rStartIP = dec_to_ipv4(subnetNW + 1)
                    rEndIP = dec_to_ipv4(thishighExcl - 1)
                End If
            ElseIf IPv4ToDecimal(pExcludes(1).high) < IPv4ToDecimal(pExcludes(2).low) Then
                'look to just the very first two entries and roll with whatever ranges we find
                rStartIP = dec_to_ipv4(IPv4ToDecimal(pExcludes(1).high) + 1)
                rEndIP = dec_to_ipv4(IPv4ToDecimal(pExcludes(2).low) - 1)
            Else
                rStartIP = dec_to_ipv4(IPv4ToDecimal(pExcludes(2).high) + 1)
                rEndIP = dec_to_ipv4(IPv4ToDecimal(pExcludes(1).low) - 1)
            End If
        Catch ex As Exception
            ' On an exception the output addresses keep whatever values they had before the
            ' failing step.
            NetSimLogError("dhcp::CalculateStartEndIP()", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' pAddress "*" clears every dynamic binding but keeps the static ones. Any other address
    ''' removes only a dynamic binding with that address, and if several match, the last one wins.
    ''' Static entries are never removed by this sub.
    ''' </summary>
    Public Sub Clear_DHCP_Binding(ByRef pRouter As router_type, ByVal pAddress As String)
        ' The holding array gets Length+1 slots, which is enough to keep every static entry at
        ' 1-based indexes.
        Dim dhcp_table(pRouter.dhcp_table.Length) As dhcp_table_type
        Dim manIdx As Integer
        Dim foundIdx As Integer
        Dim cidIdx As Integer
        For cidIdx = 1 To pRouter.dhcp_num_of_entries
            If pAddress = "*" Then
                If pRouter.dhcp_table(cidIdx).isStaticBinding = True Then
                    manIdx += 1
                    dhcp_table(manIdx) = pRouter.dhcp_table(cidIdx)
                End If
                pRouter.dhcp_table(cidIdx) = Nothing
                ' Zeroing the count inside the loop does not shorten it, because a VB For bound is
                ' evaluated once, so every original entry is still visited.
                pRouter.dhcp_num_of_entries = 0
            Else
                'This case, "clear ip dhcp bind <ip-address>"; remember the matching dynamic binding
                If pRouter.dhcp_table(cidIdx).ip_add = pAddress AndAlso Not String.IsNullOrEmpty(pAddress) AndAlso pRouter.dhcp_table(cidIdx).isStaticBinding = False Then
                    foundIdx = cidIdx
                End If
            End If
        Next
        If foundIdx > 0 Then
            If foundIdx < pRouter.dhcp_num_of_entries Then
                ' A match that is not the last entry is closed up by shifting the later entries
                ' down, and the duplicated old last slot is then cleared.
                Array.Copy(pRouter.dhcp_table, foundIdx + 1, pRouter.dhcp_table, foundIdx, pRouter.dhcp_num_of_entries - foundIdx)
                'there is one extra 'ghost' item which needs to get cleaned up, as it will muddly the return of non-static DHCP bindings
                pRouter.dhcp_table(pRouter.dhcp_num_of_entries) = Nothing
            End If
            pRouter.dhcp_num_of_entries -= 1
        Else
            'Last step is to restore back the static binding
            For j As Integer = 1 To manIdx
                pRouter.dhcp_table(j) = dhcp_table(j)
                pRouter.dhcp_num_of_entries += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the first candidate in the pool that is neither excluded nor already bound. The
    ''' result is also written to ipadd and submask through ByRef. If no candidate is free, ipadd is
    ''' returned unchanged, so callers get back whatever they passed in.
    ''' </summary>
    Public Function Return_DHCP_Pool_Next_Add(ByRef pRouter As router_type, ByRef ipadd As String, ByRef submask As String, ByVal poolnum As Integer) As String
        'This function finds out the next unused IP address.
        Dim num_possible_ip_addr, i, j As Integer
        Dim found_no_one_using_it_yet As Boolean
        num_possible_ip_addr = pRouter.dhcp_num_of_entries
        Dim num_addresses As Integer = Return_Num_Addresses_in_Subnet(pRouter.Dhcp_Pool(poolnum).network_start_add, pRouter.Dhcp_Pool(poolnum).network_submask)
        Dim temp_ip_add As String

        'Go through every possible ip address except the address which is equal to the network start add.
        temp_ip_add = pRouter.Dhcp_Pool(poolnum).network_start_add

        For i = 1 To num_addresses
            ' Find_Next_IP_Add is called before the first test, so the pool's network_start_add is
            ' never itself a candidate.
            temp_ip_add = Find_Next_IP_Add(temp_ip_add, _
             pRouter.Dhcp_Pool(poolnum).network_submask)

            found_no_one_using_it_yet = True
            'When it checks the current ip address namely, temp_ip_add
            'against every other ip address.

            If Is_DHCP_IP_Excluded(pRouter, temp_ip_add) Then
                'If it is in the excluded range
                found_no_one_using_it_yet = False
            End If
            ' Every binding, static or dynamic, is scanned for each candidate, so the cost grows
            ' with addresses times bindings.
            For j = 1 To num_possible_ip_addr
                If pRouter.dhcp_table(j).ip_add = temp_ip_add Then
                    found_no_one_using_it_yet = False
                End If
            Next
            If found_no_one_using_it_yet = True Then Exit For
        Next i
        If found_no_one_using_it_yet = True Then
            'Has to find an ip address which isn't the network start add.
            ipadd = temp_ip_add
            submask = pRouter.Dhcp_Pool(poolnum).network_submask
        End If

        Return ipadd
    End Function

    ''' <summary>
    ''' Parses "lease days [hours [minutes]]". In the "client" form the tokens sit three positions
    ''' later, at 5 to 7 instead of 2 to 4. Days must be 0 to 365 and hours 0 to 23, while minutes,
    ''' 0 to 59, are read only when hours are present. For example, "1 12" gives 1 day 12 hours
    ''' valid, and "1 24" is invalid. On failure, fields parsed earlier keep their values, so
    ''' callers must check leasevalid first.
    ''' </summary>
    Friend Sub return_DHCP_Lease_Time(ByRef leasevalid As Boolean, ByRef leasedays As Short, ByRef leasehours As Short, ByRef leaseminutes As Short, ByVal curr As curr_type)
        leasevalid = True
        leasedays = 0
        leasehours = 0
        leaseminutes = 0

        Dim leaseDaysStr, leaseHoursStr, leaseMinutesStr As String
        If curr.foundcmds(3) = "client" Then
            leaseDaysStr = curr.cmds(5)
            leaseHoursStr = curr.cmds(6)
            leaseMinutesStr = curr.cmds(7)
        Else
            leaseDaysStr = curr.cmds(2)
            leaseHoursStr = curr.cmds(3)
            leaseMinutesStr = curr.cmds(4)
        End If

        If Common.IsNumericRange(leaseDaysStr, 0, 365) Then
            leasedays = CShort(leaseDaysStr)
            If Not Various_Functions.IsStringEmpty(leaseHoursStr) Then
                If Common.IsNumericRange(leaseHoursStr, 0, 23) Then
                    leasehours = CShort(leaseHoursStr)
                    If Not Various_Functions.IsStringEmpty(leaseMinutesStr) Then
                        If Common.IsNumericRange(leaseMinutesStr, 0, 59) Then
                            leaseminutes = CShort(leaseMinutesStr)
                        Else
                            leasevalid = False
                        End If
                    End If
                Else
                    leasevalid = False
                End If
            End If
        Else
            leasevalid = False
        End If
    End Sub

    ''' <summary>
    ''' Builds server statistics. Manual bindings counts pools that have a host address, and
    ''' automatic bindings counts the non-static table entries, so static table bindings appear in
    ''' neither count. The message counters come from dhcp_server_stats, and the other figures are
    ''' fixed text.
    ''' </summary>
    Public Function Build_Show_DHCP_serv_stats(ByRef prouter As router_type) As String
        ' Memory usage         13236
        ' Address pools        1
        Dim BuildString As String
        Dim DHCP_Client_Ip_Binding_Has_Not_Expired, DHCP_Manual_Ip_Binding, i As Integer
        'Automatic bindings   0
        'Manual bindings      1
        For i = 1 To prouter.dhcp_number_of
            If Not String.IsNullOrEmpty(prouter.Dhcp_Pool(i).host_add) Then DHCP_Manual_Ip_Binding += 1
        Next i
        For i = 1 To prouter.dhcp_num_of_entries
            If Not prouter.dhcp_table(i).isStaticBinding Then
                DHCP_Client_Ip_Binding_Has_Not_Expired += 1
            End If
        Next
        BuildString = vbNewLine
        BuildString = BuildString & ("Memory usage         13236") & vbNewLine
        BuildString = BuildString & ("Address pools        ") & prouter.dhcp_number_of & vbNewLine
        BuildString = BuildString & ("Database agents      0") & vbNewLine
        BuildString = BuildString & ("Automatic bindings   ") & CStr(DHCP_Client_Ip_Binding_Has_Not_Expired) & vbNewLine
        BuildString = BuildString & ("Manual bindings      ") & CStr(DHCP_Manual_Ip_Binding) & vbNewLine
        BuildString = BuildString & ("Expired bindings     0") & vbNewLine
        BuildString = BuildString & ("Malformed messages   0") & vbNewLine & vbNewLine
        BuildString = BuildString & ("Message              Received") & vbNewLine
        BuildString = BuildString & ("BOOTREQUEST          0") & vbNewLine
        BuildString = BuildString & ("DHCPDISCOVER         " & prouter.dhcp_server_stats.Discovers_Received.ToString) & vbNewLine
        BuildString = BuildString & ("DHCPREQUEST          " & prouter.dhcp_server_stats.Requests_Received.ToString) & vbNewLine
        BuildString = BuildString & ("DHCPDECLINE          0") & vbNewLine
        BuildString = BuildString & ("DHCPRELEASE          " & prouter.dhcp_server_stats.Releases.ToString) & vbNewLine
        'has to be consistent
        BuildString = BuildString & ("DHCPINFORM           0") & vbNewLine & vbNewLine
        BuildString = BuildString & ("Message              Sent") & vbNewLine
        BuildString = BuildString & ("BOOTREPLY            0") & vbNewLine
        BuildString = BuildString & ("DHCPOFFER            " & prouter.dhcp_server_stats.Real_Offered.ToString) & vbNewLine
        BuildString = BuildString & ("DHCPACK              " & prouter.dhcp_server_stats.Acks_Sent.ToString) & vbNewLine
        BuildString = BuildString & ("DHCPNAK              0") & vbNewLine
        Return BuildString
    End Function

    ''' <summary>
    ''' Builds one block per pool. The current index comes back through the ByRef nextaddblast, and
    ''' if no free address is found it keeps the previous pool's value. Leased addresses are the
    ''' table entries whose list_num equals the pool index.
    ''' </summary>
    Public Function Build_Show_DHCP_Pool(ByRef pRouter As router_type) As String
        ' --ip dhcp pool #
        'Pool mypool :
        ' Utilization mark (high/low)    : 100 / 0
        ' Subnet size (first/next)       : 0 / 0
        ' Total addresses                : 17
        ' Leased addresses               : 13
        ' Pending event                  : none
        ' 1 subnet is currently in the pool :
        ' Current index        IP address range                    Leased addresses
        ' 1.1.1.11             1.1.1.1         - 1.1.1.16                13

        Dim BuildString As String
        Dim num_addresses, i, leasedaddrs, subnet_count As Integer
        Dim startadd, endadd As String
        Dim nextaddblast As String = String.Empty
        Dim subnumstring As String = String.Empty
        BuildString = vbNewLine

        For i = 1 To pRouter.dhcp_number_of
            leasedaddrs = 0
            Return_DHCP_Pool_Next_Add(pRouter, nextaddblast, subnumstring, i)
            num_addresses = Return_Num_Addresses_in_Subnet(pRouter.Dhcp_Pool(i).network_start_add, pRouter.Dhcp_Pool(i).network_submask)
            'find out the amount of leased ip addresses.
            For j As Integer = 1 To pRouter.dhcp_num_of_entries
                If CDbl(pRouter.dhcp_table(j).list_num) = i Then
                    leasedaddrs += 1
                End If
            Next

            'this way reports manual pool if user create a host address under the pool
            If Not String.IsNullOrEmpty(pRouter.Dhcp_Pool(i).host_add) Then
                ' A pool with a host address is reported as a single leased address that is also
                ' its whole range.
                startadd = pRouter.Dhcp_Pool(i).host_add
                endadd = startadd
                subnet_count = 0
                num_addresses = 1
                leasedaddrs = 1
                nextaddblast = startadd
            Else
                ''If no host address then create a network address
                startadd = CStr(IPv4ToDecimal(Return_IP_Subnet(pRouter.Dhcp_Pool(i).network_start_add, pRouter.Dhcp_Pool(i).network_submask)))
                endadd = CStr(IPv4ToDecimal(GetBroadCastAddress(pRouter.Dhcp_Pool(i).network_start_add, pRouter.Dhcp_Pool(i).network_submask)))

                startadd = dec_to_ipv4(CDbl(startadd) + 1)
                endadd = dec_to_ipv4(CDbl(endadd) - 1)

                subnet_count = 1
            End If

            BuildString = BuildString & ("Pool " & pRouter.Dhcp_Pool(i).pool_name & " :") & vbNewLine
            BuildString = BuildString & (" Utilization mark (high/low)    : 100 / 0") & vbNewLine
            BuildString = BuildString & (" Subnet size (first/next)       : 0 / 0") & vbNewLine
            BuildString = BuildString & (" Total addresses                : " & num_addresses & vbNewLine)
            BuildString = BuildString & (" Leased addresses               : " & leasedaddrs & vbNewLine)
            BuildString = BuildString & (" Pending event                  : none") & vbNewLine
            BuildString = BuildString & (" " & CStr(subnet_count) & " subnet is currently in the pool :") & vbNewLine
            BuildString = BuildString & (" Current index        IP address range                    Leased addresses") & vbNewLine

            ' Fixed-width columns: the index is padded or cut to 21 characters and the range to
            ' 36, followed by the leased count.
            BuildString = BuildString & " " & Left(nextaddblast & Space(22), 21) & Left(startadd & " - " & endadd & Space(36), 36) & leasedaddrs & vbNewLine & vbNewLine
        Next i

        Return BuildString
    End Function

    ''' <summary>
    ''' Formats one binding row. The pool's infinite flag is found through list_num, and a list_num
    ''' that is empty or not numeric leaves the lease finite. The columns are the address at 17
    ''' characters, the first 20 characters of the client id, a 27-character lease column and the
    ''' type.
    ''' </summary>
    Public Function Build_Show_DHCP_Binding_Specific(ByRef pRouter As router_type, ByVal dhcp_table_entry As dhcp_table_type) As String
        Dim BuildString As String
        Dim isInfinite As Boolean
        Try
            Dim intNum As Integer
            If Not String.IsNullOrEmpty(dhcp_table_entry.list_num) AndAlso Integer.TryParse(dhcp_table_entry.list_num, intNum) Then
                isInfinite = pRouter.Dhcp_Pool(intNum).is_infinite
            End If
        Catch ex As Exception
            LogError(ex.Message, "Build_Show_DHCP_Binding_Specific")
        End Try

        BuildString += Left($"{dhcp_table_entry.ip_add}{Space(17)}", 17)
        If dhcp_table_entry.client_id.Length > 20 Then
            BuildString += $"   {dhcp_table_entry.client_id.Substring(0, 20)}    "
        Else
            BuildString += $"   {dhcp_table_entry.client_id}    "
        End If
        If dhcp_table_entry.isStaticBinding Then
            BuildString += Left($"Infinite{Space(27)}", 27)
            BuildString += "Manual" & vbNewLine

        Else
            'Non static binding code

            If isInfinite Then
                BuildString += Left($"Infinite{Space(27)}", 27)
                'Say for a 60 minute lease that would be 1 = "00:59:ss" Days = 0 Hours = 0 Mins = 59
            Else
                Dim TimeUntilExpired As TimeSpan
                ' The remaining lease is expiration minus Krang_Time in seconds, shown as days and
                ' hours only. For example, 90000 seconds prints "1d1h", and minutes are dropped.
                TimeUntilExpired = TimeSpan.FromSeconds(dhcp_table_entry.expiration - Krang_Time)
                BuildString += Left($"{TimeUntilExpired.Days.ToString()}d{TimeUntilExpired.Hours.ToString()}h{Space(27)}", 27)
            End If
            BuildString += "Automatic" & vbNewLine
        End If

        'idea is to skip the first line that will be written above, index macAddress as if it is only 18 char long
        If dhcp_table_entry.client_id.Length > 40 Then
            BuildString = BuildString & "                    " & Left($"{dhcp_table_entry.client_id.Substring(20, 20)}{Space(24)}", 24) & vbNewLine
        ElseIf dhcp_table_entry.client_id.Length > 20 Then
            BuildString = BuildString & "                    " & Left($"{dhcp_table_entry.client_id.Substring(20, dhcp_table_entry.client_id.Length - 20)}{Space(24)}", 24) & vbNewLine
        End If

        If dhcp_table_entry.client_id.Length > 60 Then
            BuildString = BuildString & "                    " & Left($"{dhcp_table_entry.client_id.Substring(40, 20)}{Space(24)}", 24) & vbNewLine
        ElseIf dhcp_table_entry.client_id.Length > 40 Then
            BuildString = BuildString & "                    " & Left($"{dhcp_table_entry.client_id.Substring(40, dhcp_table_entry.client_id.Length - 40)}{Space(24)}", 24) & vbNewLine
        End If

        If dhcp_table_entry.client_id.Length > 80 Then
            BuildString = BuildString & "                    " & Left($"{dhcp_table_entry.client_id.Substring(60, 20)}{Space(24)}", 24) & vbNewLine
        ElseIf dhcp_table_entry.client_id.Length > 60 Then
            BuildString = BuildString & "                    " & Left($"{dhcp_table_entry.client_id.Substring(60, dhcp_table_entry.client_id.Length - 60)}{Space(24)}", 24) & vbNewLine
        End If

        Return BuildString
    End Function

    ''' <summary>
    ''' A three-line header followed by one row per table entry, covering both static and dynamic
    ''' bindings.
    ''' </summary>
    Public Function Build_Show_DHCP_Bindings(ByRef pRouter As router_type) As String
        Dim BuildString As String
        Dim j As Integer
        BuildString = vbNewLine

        BuildString = BuildString & ("IP address          Client-ID/              Lease expiration           Type") & vbNewLine
        BuildString = BuildString & ("                    Hardware address/") & vbNewLine
        BuildString = BuildString & ("                    User name") & vbNewLine
        For j = 1 To pRouter.dhcp_num_of_entries
            BuildString += Build_Show_DHCP_Binding_Specific(pRouter, pRouter.dhcp_table(j))
        Next j
        Return BuildString
    End Function

    ''' <summary>
    ''' Appends a static binding unless any entry, static or dynamic, already uses the address, in
    ''' which case the call does nothing. The table must have a free slot at count+1.
    ''' </summary>
    Public Sub Add_Static_DHCP_Binding(ByRef pRouter As router_type, ByVal pIpAddress As String, ByVal bClientId As String)
        Dim exist_flag As Boolean
        For i As Integer = 1 To pRouter.dhcp_num_of_entries
            If pRouter.dhcp_table(i).ip_add = pIpAddress Then
                exist_flag = True
                Exit For
            End If
        Next
        If exist_flag Then Exit Sub

        pRouter.dhcp_num_of_entries = pRouter.dhcp_num_of_entries + 1
        With pRouter.dhcp_table(pRouter.dhcp_num_of_entries)
            .ip_add = pIpAddress
            .client_id = bClientId
            .isStaticBinding = True
        End With
    End Sub

    Public Sub Remove_Static_DHCP_Binding(ByRef pRouter As router_type, ByVal pIpAddress As String)
        Dim exist_flag As Boolean
        Dim dhcpTableNum As Integer
        ' Exit For leaves dhcpTableNum at the matching index. The first entry with the address is
        ' removed whether it is static or not.
        For dhcpTableNum = 1 To pRouter.dhcp_num_of_entries
            If pRouter.dhcp_table(dhcpTableNum).ip_add = pIpAddress Then
                exist_flag = True
                Exit For
            End If
        Next
        If exist_flag Then
            Remove_DHCP_Entry(pRouter, dhcpTableNum)
        End If
    End Sub

    ''' <summary>
    ''' Builds the client lease view. The gateway shown is the next hop of the last route with
    ''' distance 254, which is the route Process_DHCP_Reply installs.
    ''' </summary>
    Public Function Build_Show_DHCP_Lease() As String
        Dim nexthop As String
        Dim i As Integer
        Dim r1() As String
        For i = 1 To temp_router.ip_routes_number_of
            If temp_router.ip_routes(i).admin_distance = 254 Then
                nexthop = temp_router.ip_routes(i).next_hop
            End If
        Next i
        Dim BuildString As String
        BuildString = vbNewLine

        For i = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            If temp_router.interface(i).dhcp_ip_address = True Then
                ' Fields 7 and 9 of the stored reply are read as the server and the lease in
                ' seconds, so dhcp_info needs at least ten fields.
                r1 = Split(temp_router.interface(i).dhcp_info, ":")
                BuildString = BuildString & "Temp IP addr: " & temp_router.interface(i).ip_Address & "  for peer on Interface: " & temp_router.interface(i).interface_name_pretty & vbNewLine
                BuildString = BuildString & "Temp  sub net mask: " & temp_router.interface(i).subnet_mask & vbNewLine
                BuildString = BuildString & "   DHCP Lease server: " & r1(7) & ", state: 5 Bound" & vbNewLine
                ' The transaction id is a fresh random number on every call.
                BuildString = BuildString & "   DHCP transaction id: " & Rand(9999, 1000) & vbNewLine
                ' Renewal is half the lease and rebind is seven eighths, so an 86400-second lease
                ' shows 43200 and 75600.
                BuildString = BuildString & "   Lease: " & r1(9) & " secs,  Renewal: " & RoundUp(CDbl(r1(9)) / 2, 1) & " secs,  Rebind: " & RoundUp(CDbl(r1(9)) - (CDbl(r1(9)) / 8), 1) & " secs" & vbNewLine
                BuildString = BuildString & "Temp default-gateway addr: " & nexthop & vbNewLine
                BuildString = BuildString & "   Next timer fires after: 00:01:39" & vbNewLine
                BuildString = BuildString & "   Retry count: 0   Client-ID: cisco-" & temp_router.interface(i).mac_address & "-" & Return_Short_Int_Name(i) & vbNewLine
                ' The hex dump is built from the same client-id text as the line above, with the
                ' grouping dots removed.
                BuildString = BuildString & "   Client-ID hex dump: " & DHCP_Client_ID_To_Hex("cisco-" & temp_router.interface(i).mac_address & "-" & Return_Short_Int_Name(i)).Replace(".", "") & vbNewLine
                BuildString = BuildString & "   Hostname: " & temp_router.hostname & vbNewLine & vbNewLine
            End If
        Next i

        Return BuildString
    End Function

    Public Function Build_Show_DHCP_Server() As String

        Dim t() As String
        Dim i As Integer
        Dim BuildString As String = String.Empty
        For i = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            If temp_router.interface(i).dhcp_ip_address = True Then
                t = Split(temp_router.interface(i).dhcp_info, ":")
                If t(3) = "" Then t(3) = "0.0.0.0"
                BuildString = BuildString & vbNewLine
                BuildString = BuildString & ("DHCP server: ANY (255.255.255.255)") & vbNewLine
                BuildString = BuildString & (" Leases:   1") & vbNewLine
                BuildString = BuildString & (" Offers:   1      Requests: 2     Acks : 1     Naks: 0") & vbNewLine
                BuildString = BuildString & (" Declines: 0      Releases: 0     Query: 0     Bad: 0") & vbNewLine
                BuildString = BuildString & ("DNS0:   " & t(3) & ",   DNS1:  0.0.0.0") & vbNewLine
                BuildString = BuildString & ("Subnet: " & temp_router.interface(i).subnet_mask & "   DNS Domain: " & t(4) & vbNewLine & vbNewLine)

            End If
        Next i

        Return BuildString

    End Function

    ''' <summary>
    ''' Encodes the text as ASCII bytes in uppercase hex, where non-ASCII characters become 3F. It
    ''' prefixes "00" and then puts a dot before every fourth hex digit, so "ab" gives "006162" and
    ''' then "0061.62".
    ''' </summary>
    Public Function DHCP_Client_ID_To_Hex(ByVal asciiInput As String) As String
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(asciiInput)
        Dim hex As StringBuilder = New StringBuilder(bytes.Length * 2)
        For Each b As Byte In bytes
            hex.AppendFormat("{0:X2}", b)
        Next

        Dim toOutput As String = hex.ToString()
        toOutput = New String("0"c, 2) & toOutput

        Dim toReturn As StringBuilder = New StringBuilder()
        For c = 0 To (toOutput.Length) - 1
            If c > 0 AndAlso c Mod 4 = 0 Then toReturn.Append("."c)
            toReturn.Append(toOutput(c))
        Next

        Return toReturn.ToString()
    End Function

End Module
End Namespace
