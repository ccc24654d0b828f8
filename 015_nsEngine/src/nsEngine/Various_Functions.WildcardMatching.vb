' Parses and evaluates access-list address operands and resolves interface names against the
' router being configured, temp_router. Find_Network_And_Wildcard turns command tokens into a
' network and wildcard pair while advancing a shared token index. The coverage checks then test a
' packet address against such a pair. Is_IP_Covered_In_subnet inverts a subnet mask and sends IPv4
' to Is_IP_Covered_In_Access_List and IPv6 through Is_IPv6_Covered_In_subnet. The remaining
' routines edit temp_router's user, ACL, remark and MAC-ACL tables, name a packet's protocol, and
' map a typed interface name to its 1-based slot in temp_router.interface.
Imports System.Net.Sockets, System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.XPath
Imports System.Windows.Forms
Imports System.Security
Imports System.Net
Imports System.Reflection

Namespace nsEngine
Partial Module Various_Functions

    ''' <summary>
    ''' Reads one address operand starting at allcommands(parsing_cmd), with temp_router.mode
    ''' choosing IPv4 or IPv6 syntax. On success it writes network and Wildcard and moves
    ''' parsing_cmd past the tokens it used. On failure it returns False and leaves all three ByRef
    ''' values unchanged. IPv4 operands yield a dotted wildcard, while IPv6 operands yield a prefix
    ''' length as text. Branches read up to two tokens past parsing_cmd, so the array must have
    ''' those slots.
    ''' </summary>
    Public Function Find_Network_And_Wildcard(ByRef allcommands() As String, ByRef network As String, ByRef Wildcard As String, ByRef parsing_cmd As Short) As Boolean

        Dim error_returned As Boolean
        Dim ip_Renamed As String
        Dim wcard As String
        Dim inc As Integer

        If InStr(1, allcommands(parsing_cmd), ".") <> 0 AndAlso temp_router.mode <> IPv6AclMode Then
            If Is_Ip_Valid(allcommands(parsing_cmd)) = False Then
                error_returned = True
            ElseIf Is_Wildcard_Valid((allcommands(parsing_cmd + 1))) = False Then
                If allcommands(parsing_cmd + 1) = "" Or allcommands(parsing_cmd + 1) = "log" Then
                    ip_Renamed = allcommands(parsing_cmd)
                    wcard = "0.0.0.0"
                    parsing_cmd = parsing_cmd + 1S
                Else
                    error_returned = True
                End If
            Else
                ip_Renamed = allcommands(parsing_cmd)
                wcard = allcommands(parsing_cmd + 1)
                parsing_cmd = parsing_cmd + 2S
            End If

        ElseIf allcommands(parsing_cmd).Contains(":") AndAlso temp_router.mode = IPv6AclMode Then
            ' A token without a "/" is rejected before splittedAddress(1) is read.
            Dim splittedAddress() As String = allcommands(parsing_cmd).Split("/")

            'Get Address and set wildcard
            If splittedAddress.Length < 2 OrElse IPv6Address.IsValidAddress(splittedAddress(0)) = False Then
                error_returned = True
            ElseIf Common.IsNumericRange(splittedAddress(1), 0, 128) = False Then
                error_returned = True
            Else
                'Set return variables
                ip_Renamed = splittedAddress(0).ToUpper
                ' The prefix length, e.g. '64' from '2001:DB8::/64', is carried as the wildcard.
                ' Only one token is consumed because address and length share it.
                wcard = splittedAddress(1).ToUpper

                'Set parsing variable for future processing
                parsing_cmd = parsing_cmd + 1S
            End If

        ElseIf allcommands(parsing_cmd) = "any" Then
            'a wcard of 255.255.255.255 insures all of the ip is covered
            If temp_router.mode = IPv6AclMode Then
                ' In IPv6 mode 'any' is the unspecified address with prefix length 0, so no bits
                ' are fixed.
                ip_Renamed = "::"
                wcard = "0"
                parsing_cmd = parsing_cmd + 1S
            Else
                ' The network value does not matter here, because every bit is wildcarded.
                ip_Renamed = "0.0.0.0"
                wcard = "255.255.255.255"
                parsing_cmd = parsing_cmd + 1S
            End If

        ElseIf allcommands(parsing_cmd) = "host" AndAlso temp_router.mode <> IPv6AclMode Then
            ' 'host NAME': a token that is not an address is looked up in temp_router.host_table
            ' by exact hostname, and the first match supplies the address.
            If Is_Ip_Valid(allcommands(parsing_cmd + 1)) = False Then
                For inc = 0 To temp_router.host_table.Count - 1
                    If allcommands(parsing_cmd + 1) = temp_router.host_table(inc).hostname Then GoTo lblfoundit
                Next

                ' No hostname matched, so jump to the error check with ip_Renamed still unset.
                GoTo lblNOTfoundit

lblfoundit:
                ip_Renamed = temp_router.host_table(inc).ip

                If Is_Wildcard_Valid((allcommands(parsing_cmd + 2))) = True Then
                    wcard = allcommands(parsing_cmd + 2)
                    parsing_cmd = parsing_cmd + 3S
                Else
                    wcard = "0.0.0.0"
                    parsing_cmd = parsing_cmd + 2S
                End If
lblNOTfoundit:
                ' An unset String compares equal to "" in Visual Basic, so an unresolved hostname
                ' raises the error flag.
                If ip_Renamed = "" Then error_returned = True

            Else
                ip_Renamed = allcommands(parsing_cmd + 1)
                If Is_Wildcard_Valid((allcommands(parsing_cmd + 2))) = False Then
                    ' "host" with a literal address takes the exact-match wildcard 0.0.0.0.
                    wcard = "0.0.0.0"
                Else
                    ' A dotted token after "host <address>" is the next address (the two tokens are
                    ' skipped below), not this host's wildcard.
                    wcard = "0.0.0.0"
                End If
                parsing_cmd = parsing_cmd + 2S
            End If

        ElseIf allcommands(parsing_cmd) = "host" AndAlso temp_router.mode = IPv6AclMode Then
            'Verify an IPv6 address has been passed in
            If IPv6Address.IsValidAddress(allcommands(parsing_cmd + 1)) = False Then
                error_returned = True
            Else
                'Set return variables and host IP address
                ip_Renamed = allcommands(parsing_cmd + 1).ToUpper
                ' A host is a full-length /128 prefix. The keyword and the address consume two
                ' tokens.
                wcard = "128"

                'Ensure parse position is set so + 2 takes in to account the full address and keyword
                parsing_cmd = parsing_cmd + 2S
            End If

        ElseIf Is_Ip_Valid(allcommands(parsing_cmd)) = False Then
            For inc = 0 To temp_router.host_table.Count - 1
                If allcommands(parsing_cmd) = temp_router.host_table(inc).hostname Then GoTo lblfoundit2
            Next
            GoTo lblNOTfoundit2

lblfoundit2:
            ip_Renamed = temp_router.host_table(inc).ip
            If Is_Wildcard_Valid((allcommands(parsing_cmd + 1))) = True Then
                wcard = allcommands(parsing_cmd + 1)
                parsing_cmd = parsing_cmd + 2S
            Else
                wcard = "0.0.0.0"
                parsing_cmd = parsing_cmd + 1S
            End If
lblNOTfoundit2:

            If ip_Renamed = "" Then error_returned = True
        End If

        ' Outputs are written only here, so a failed parse never overwrites the caller's earlier
        ' network and wildcard.
        If error_returned = True Then
            Return False
        Else
            network = ip_Renamed
            Wildcard = wcard
            Return True
        End If
    End Function

    Public Function Is_IP_Covered_In_Access_List(ByVal ip As String, ByVal wcardip As String, ByVal wcard As String) As Boolean
        'WCARD            - WILDCARD MASK I.E AREA THAT WILDCARD COVERS
        'WCARDIP          - WILDCARD IP ADREESS I.E AREA THAT MAY BE DIFFERENT NUMBERS AS LONG AS THEY ARE ONLY IN THE WILDCARD MASK
        'IP               - THE ACTUAL IP ADDRESS BEING LOOKED AT

        Dim startip As IPv4Address
        If Not String.IsNullOrEmpty(ip) Then
            startip = New IPv4Address(ip)
        Else
            startip = New IPv4Address("0.0.0.0")
        End If

        Dim netmask As New IPv4Address(wcard)
        Dim wcardipaddress As New IPv4Address(wcardip)

        ' Values are converted to Long for the bitwise Or; the Double only holds the resulting
        ' 32-bit value for the equality test.
        Dim address1 As Double = CType(startip.ToDecimal, Long) Or CType(netmask.ToDecimal, Long)
        Dim address3 As Double = CType(wcardipaddress.ToDecimal, Long) Or CType(netmask.ToDecimal, Long)

        Dim result As Boolean = (address1 = address3)

        Return result

    End Function

    ''' <summary>
    ''' Covered when Mac is the literal 'any' or equals wcardmac as a whole string. The If block
    ''' below decides the result from these two values alone.
    ''' </summary>
    Public Function Is_MAC_Covered_In_Access_List(ByRef Mac As String, ByRef wcardmac As String, ByRef wcard As String) As Boolean
        If Is_Mac_Address_Valid(Mac) = False Then Is_MAC_Covered_In_Access_List = False

        If Mac = "any" Then
            Is_MAC_Covered_In_Access_List = True
        ElseIf Mac = wcardmac Then
            Is_MAC_Covered_In_Access_List = True
        Else
            Is_MAC_Covered_In_Access_List = False
        End If

    End Function
    ''' <summary>
    ''' Both addresses are expanded into 16 dot-separated octets and the prefix mask into a 16-octet
    ''' wildcard, and each octet is tested on its own. The address is covered only when all 16
    ''' octets are. Within an octet the fixed bits are 255 minus the wildcard octet, and the ip
    ''' octet must share them with the network octet.
    ''' </summary>
    Public Function Is_IPv6_Covered_In_Access_List(ByVal ip As String, ByVal wcardnet As String, ByVal wcardMask As String) As Boolean
        'wcard - wildcard mask
        Dim bits_to_be_checked(0 To 16) As Boolean
        Dim not_covered As Boolean

        Dim ip_temp As String = ip
        Dim wcardnet_temp As String = wcardnet
        Dim wcardMask_temp As String = wcardMask

        ip_temp = Create_ipv4_addtype_from_ipV6_add(ip)
        wcardnet_temp = Create_ipv4_addtype_from_ipV6_add(wcardnet)
        wcardMask_temp = Create_wildcard_mask_from_ipv6_submask(wcardMask)

        Dim ip_parts() As String = Split(ip_temp, ".")
        Dim inverted_mask As Double
        Dim ipInDecimal As Double
        Dim wcnetInDecimal As Double
        Dim wcapart() As String = Split(wcardnet_temp, ".")
        Dim wcmpart() As String = Split(wcardMask_temp, ".")
        Dim tempdouble As Double
        Dim tempcard As Double
        Dim lastsetbit As Integer
        Dim firstsetbit As Integer
        Dim k, count As Integer

        For k = 0 To 16 - 1
            bits_to_be_checked(k) = False
        Next

        For count = 0 To 16 - 1
            ' Despite their names, ipInDecimal holds the network octet and wcnetInDecimal the
            ' wildcard octet. A zero network octet with a fully wildcarded octet is accepted at
            ' once.
            ipInDecimal = Val(wcapart(count))
            wcnetInDecimal = Val(wcmpart(count))
            If ipInDecimal = 0 And wcnetInDecimal = 255 Then bits_to_be_checked(count) = True

            inverted_mask = 255 - wcnetInDecimal
            lastsetbit = 0
            firstsetbit = -1

            ' tempcard is the network octet's fixed bits. The inner loop groups every k from 0 to
            ' 255 whose fixed bits equal it into contiguous runs firstsetbit..lastsetbit. It marks
            ' the octet covered when the ip octet falls in a run. Example: wildcard octet 3 and
            ' network octet 4 give fixed bits 252 and tempcard 4, so k 4 to 7 are accepted. An ip
            ' octet of 6 is covered and 8 is not.
            tempcard = CType(ipInDecimal, Long) And CType(inverted_mask, Long)
            For k = 0 To 256
                tempdouble = k And CType(inverted_mask, Long)
                If tempdouble = tempcard Or k = 256 Then
                    ' k = 256 is a sentinel that always enters. Setting k to 999 makes k - 1
                    ' differ from lastsetbit so the final run is tested, and the larger k also
                    ' ends the For loop.
                    If k = 256 Then k = 999
lbl_check_range:
                    ' Start a run at k. Setting lastsetbit to k - 1 lets the extension check at
                    ' the end turn it into k.
                    If firstsetbit = -1 Then
                        firstsetbit = k
                        lastsetbit = k - 1
                    End If

                    ' A gap after the previous accepted value closes the current run. A
                    ' multi-value run gets a range test and a single value an equality test, then
                    ' the jump starts a new run at k.
                    If k - 1 <> lastsetbit Then
                        If firstsetbit <> lastsetbit Then
                            If CShort(ip_parts(count)) >= firstsetbit And CShort(ip_parts(count)) <= lastsetbit Then bits_to_be_checked(count) = True
                            firstsetbit = -1
                            GoTo lbl_check_range
                        ElseIf firstsetbit = lastsetbit Then
                            If ip_parts(count) = firstsetbit Then bits_to_be_checked(count) = True
                            firstsetbit = -1
                            GoTo lbl_check_range
                        End If
                    End If

                    If k - 1 = lastsetbit Then lastsetbit = k
                End If
            Next k
        Next count

        ' Any uncovered octet makes the whole address uncovered.
        For k = 0 To 16 - 1
            If bits_to_be_checked(k) = False Then not_covered = True
        Next

        If not_covered Then
            Is_IPv6_Covered_In_Access_List = False
        Else
            Is_IPv6_Covered_In_Access_List = True
        End If

    End Function
    Public Function InvertMask(ByRef wcardMask As String) As String

        'Using wildcard mask MUST swap all Ones and Zeros
        '1 must be changed with 0
        '0 must be changed to 1

        Dim wctemp As String
        Dim k As Integer
        Dim destination As String
        Dim karacter As String
        Dim item As String

        For k = 1 To Len(wcardMask)
            karacter = Mid((wcardMask), k, 1)
            If karacter <> "." Then
                destination = destination & karacter
            Else
                destination = CStr(255 - CShort(destination))
                wctemp = wctemp & destination & "."
                destination = ""
            End If
        Next k
        destination = CStr(255 - CShort(destination))

        wctemp = wctemp & destination
        item = wctemp

        InvertMask = item
    End Function
    Public Function Is_IP_Covered_In_subnet(ByVal ip As String, ByVal wcardip As String, ByVal wcardMask As String) As Boolean
        Dim wcard As String

        Try
            '**********************************************
            '* CHECK FOR WCARD MASK IN DOT DECIMAL FORMAT *
            '**********************************************
            If wcardMask.Contains(".") = False Then wcardMask = Return_Dotted_Subnet(wcardMask)

            '*****************************
            '* CHECK FOR IPv4 - IPv6 MATCH*
            '*****************************
            'ARE WE MIXING IPv4 AND IPv6?
            If InStr(1, ip, ":") = 0 AndAlso InStr(1, wcardip, ":") Then
                Is_IP_Covered_In_subnet = False
                Exit Function

            ElseIf InStr(1, ip, ":") AndAlso InStr(1, wcardip, ":") = 0 Then
                Is_IP_Covered_In_subnet = False
                Exit Function

            ElseIf InStr(1, ip, ":") Then
                ' Both ip and wcardip contain ':' here. InStr's nonzero position serves as True in
                ' these tests.
                If Is_IPv6_Covered_In_subnet(ip, wcardip, wcardMask) Then
                    Is_IP_Covered_In_subnet = True
                Else
                    Is_IP_Covered_In_subnet = False
                End If

                Exit Function

            End If

            '*********************
            '* DO CHECK FOR IPv4 *
            '*********************
            wcard = InvertMask(wcardMask)

            If Is_IP_Covered_In_Access_List(ip, wcardip, wcard) Then
                Is_IP_Covered_In_subnet = True
            Else
                Is_IP_Covered_In_subnet = False
            End If
        Catch e As Exception
            LogError(e.ToString(), "Various_Functions::Is_IP_Covered_In_subnet()")
            ' The handler jumps to lblexit so the caller gets 'not covered' instead of the
            ' exception.
            GoTo lblexit
        End Try

        Exit Function

lblexit:
        Is_IP_Covered_In_subnet = False
        Exit Function

    End Function
    ''' <summary>
    ''' Passes the subnet as the network and the mask as the prefix mask to
    ''' Is_IPv6_Covered_In_Access_List. The local copies, not the ByRef parameters, are handed on.
    ''' </summary>
    Public Function Is_IPv6_Covered_In_subnet(ByRef ip As String, ByRef Subnet As String, ByRef subnetmask As String) As Boolean

        Dim ip_temp As String = ip
        Dim subnet_temp As String = Subnet
        Dim subnetmask_temp As String = subnetmask

        Return Is_IPv6_Covered_In_Access_List(ip_temp, subnet_temp, subnetmask_temp)

    End Function
    ''' <summary>
    ''' Names the packet's protocol by the first test that matches, so order sets priority. A
    ''' non-empty router_config means TFTP before anything else, and telnet beats the port checks.
    ''' Port 21 or 80 maps to FTP or WWW whatever layer4_protocol holds. Routing protocols match by
    ''' prefix, so a value such as 'OSPF-HELLO' gives 'OSPF'. Failing all tests, the port number
    ''' text is returned, or an empty string.
    ''' </summary>
    Function ReturnProtocol(ByRef packet As packet_type) As String
        If packet.router_config <> "" Then
            ReturnProtocol = "TFTP"
        ElseIf packet.telnet.is_telnet = True Then
            ReturnProtocol = "TELNET"
        ElseIf packet.port_num = "21" OrElse packet.layer4_protocol = "ftp" Then
            ReturnProtocol = "FTP"
        ElseIf packet.port_num = "80" OrElse packet.layer4_protocol = "www" Then
            ReturnProtocol = "WWW"

        ElseIf packet.layer4_protocol = "PING-REQUEST" Then
            ReturnProtocol = "PING"
        ElseIf packet.layer4_protocol = "PING-REPLY" Then
            ReturnProtocol = "PING-REPLY"

        ElseIf Left(packet.layer4_protocol, 3) = "RIP" Then
            ReturnProtocol = "RIP"
        ElseIf Left(packet.layer4_protocol, 3) = "NTP" Then
            ReturnProtocol = "NTP"
        ElseIf Left(packet.layer4_protocol, 4) = "IGRP" Then
            ReturnProtocol = "IGRP"
        ElseIf Left(packet.layer4_protocol, 5) = "EIGRP" Then
            ReturnProtocol = "EIGRP"
        ElseIf Left(packet.layer4_protocol, 4) = "OSPF" Then
            ReturnProtocol = "OSPF"
        ElseIf Left(packet.layer4_protocol, 3) = "BGP" Then
            ReturnProtocol = "BGP"
        ElseIf packet.layer4_protocol = "DNS" Then
            ReturnProtocol = "DNS"
        ElseIf packet.port_num <> "" Then
            ReturnProtocol = packet.port_num
        Else
            ReturnProtocol = ""
        End If

    End Function
    '********************************************************************************
    ' REMOVE USERNAME
    '********************************************************************************
    Public Sub Remove_Username()


        Dim match As Boolean
        match = False


        Dim j, i As Integer

        ' user_database is 1-based with user_database_count entries. The first entry whose
        ' userName equals curr.cmds_with_case(2) is removed. When none matches, i ends at count +
        ' 1 but match stays False, so nothing changes.
        For i = 1 To temp_router.user_database_count
            If temp_router.user_database(i).userName = curr.cmds_with_case(2) Then
                GoTo lbl_it_is
            End If
        Next i

        GoTo lbl_not_found

lbl_it_is:
        match = True

lbl_not_found:
        If match = True Then

            ' Later entries shift down one slot over the removed one. With count 3 and a match at
            ' 2, j = 2 copies entry 3 into 2 and j = 3 exits. The old last slot keeps its data but
            ' falls outside the new count.
            For j = i To temp_router.user_database_count
                If j = temp_router.user_database_count Then Exit For
                temp_router.user_database(j).userName = temp_router.user_database(j + 1).userName
                temp_router.user_database(j).Password = temp_router.user_database(j + 1).Password
                temp_router.user_database(j).privilege_level = temp_router.user_database(j + 1).privilege_level
            Next

            ' A single entry is never shifted, so slot 1 is blanked directly.
            If temp_router.user_database_count = 1 Then
                temp_router.user_database(1).userName = ""
                temp_router.user_database(1).Password = ""
                temp_router.user_database(1).privilege_level = ""
            End If

            temp_router.user_database_count = temp_router.user_database_count - 1S

        End If

    End Sub
    '********************************************************************************
    ' REMOVE ACCESS LIST
    '********************************************************************************
    Public Sub Remove_Access_List(ByRef number As String)

        ' Removes the entry that Utilities.EntryQueries.FindIndexByName finds for number in
        ' temp_router.access_lists. A result of -1 means no such list, and nothing is changed.
        Dim entry_position As Integer

        'see if the entry exists or not
        entry_position = Utilities.EntryQueries.FindIndexByName(temp_router.access_lists, number)

        'if it does exist then remove it
        If entry_position = -1 Then Exit Sub

        temp_router.access_lists.RemoveAt(entry_position)

    End Sub
    '********************************************************************************
    ' REMOVE ACCESS LIST REMARKS
    '********************************************************************************
    Public Sub Remove_ACL_Remark(ByRef acl_number As Short, ByRef remark_text As String)
        ' Rebuilds the 1-based remark array, keeping every remark whose acl_number differs. All
        ' remarks of that list go at once, and the rest keep their order. Slot 0 of the new array
        ' stays unused, matching Add_ACL_Remark's layout.
        Dim i As Integer
        Dim new_db() As access_list_remark_type
        Dim Remark_count As Short

        'search the list
        For i = 1 To temp_router.access_list_remarks_num_of
            If temp_router.access_list_remarks(i).acl_number <> acl_number Then
                'copy evething BUT that element
                Remark_count = Remark_count + 1S
                ReDim Preserve new_db(Remark_count)
                new_db(Remark_count) = temp_router.access_list_remarks(i)
            End If
        Next i

        'set the new count
        temp_router.access_list_remarks_num_of = Remark_count
        ' When nothing was kept, new_db was never allocated. An array holding only the unused slot
        ' 0 is stored instead, with the count at 0.
        If new_db Is Nothing Then ReDim new_db(0)

        'copy the new one into the old
        temp_router.access_list_remarks = CType(new_db.Clone, access_list_remark_type())

    End Sub
    '********************************************************************************
    ' ADD ACCESS LIST REMARK
    '********************************************************************************
    Public Sub Add_ACL_Remark(ByRef acl_number As Short, ByRef remark_text As String)

        'remove the access-list # portion of statement
        remark_text = Replace(remark_text, curr.foundcmds(1), "", 1, 1, vbTextCompare)
        ' remark_text is ByRef, so the caller's string is edited too. Each Replace removes only
        ' the first case-insensitive occurrence, so a later repeat of that token inside the remark
        ' survives.
        remark_text = Replace(remark_text, curr.cmds(2), "", 1, 1, vbTextCompare)
        'remove the "remark" portion of statement    
        remark_text = Replace(remark_text, curr.foundcmds(3), "", 1, 1, vbTextCompare)

        remark_text = Trim(remark_text)

        'Add the remark to the database
        temp_router.access_list_remarks_num_of = temp_router.access_list_remarks_num_of + 1S
        ' The count is raised first, then ReDim Preserve grows the array so its last index equals
        ' the count; with 2 remarks the new one goes into slot 3.
        ReDim Preserve temp_router.access_list_remarks(temp_router.access_list_remarks_num_of)
        temp_router.access_list_remarks(temp_router.access_list_remarks_num_of).acl_number = acl_number
        temp_router.access_list_remarks(temp_router.access_list_remarks_num_of).Text = remark_text

    End Sub
    ''' <summary>
    ''' Same removal as Remove_Access_List, applied to temp_router.Switch.mac_access_lists.
    ''' </summary>
    Public Sub Remove_MAC_Access_List(ByRef number As String)

        Dim list_entry As Integer

        'see if the entry exists or not
        list_entry = Utilities.EntryQueries.FindIndexByName(temp_router.Switch.mac_access_lists, number)

        'if it does exist then remove it
        If list_entry = -1 Then Exit Sub

        temp_router.Switch.mac_access_lists.RemoveAt(list_entry)

    End Sub

    '********************************************************************************
    ' WORK OUT INTERFACE NUMBER
    '********************************************************************************
    Public Function Return_Routers_Interface_number(ByVal interface_Renamed As String, ByVal number As String) As Short

        'Created for VB.NET port of NetSim
        'Return_Routers_Interface_number is designed to return
        '* the interface number within the temp_router.interface structure *
        Dim interface_integer As Short

        ' Builds a canonical name from the first letter of interface_Renamed and a number taken
        ' from the number argument or from the name's tail. It returns the name's 1-based index in
        ' temp_router.interface, matched case-insensitively against interface_name_pretty, or 0
        ' when absent. An unknown first letter writes the invalid-input message to show_output and
        ' returns 0.
        interface_Renamed = UCase(interface_Renamed)

        Dim interface_type As String = Left(interface_Renamed, 1)
        Dim router_interface As String

        'Determin type of Interface.
        Select Case interface_type
            Case "E"
                router_interface = "ETHERNET"
            Case "S"
                router_interface = "SERIAL"
            Case "B"
                router_interface = "BRI"
            Case "F"
                ' This prefix already ends in '0/'. The slash check further down collapses the
                ' doubled slot, e.g. 'FA0/1' first builds 'FastEthernet0/0/1'.
                router_interface = "FastEthernet0/"
            Case "L"
                router_interface = "LOOPBACK"
            Case "V"
                router_interface = "VLAN "
            Case "D"
                router_interface = "DIALER"
            Case "T"
                router_interface = "TUNNEL"
            Case "M"
                router_interface = "MULTILINK"
            Case "G"
                router_interface = "GigabitEthernet"
            Case "P"
                router_interface = "Port-channel"
            Case Else
                GoTo lbl_invalid_input
        End Select


        'Get Int Number.
        If router_interface = "LOOPBACK" Then
            ' For loopback, every digit anywhere in the name is appended after whatever number
            ' already holds, e.g. 'LO12' gives 'LOOPBACK12'.
            For interface_integer = 1 To Len(interface_Renamed)
                If IsNumeric(Mid(interface_Renamed, interface_integer, 1)) Then
                    number = number & Mid(interface_Renamed, interface_integer, 1)
                End If
            Next
            router_interface &= number

        ElseIf number <> "" And IsNumeric(Right((number), 1)) Then
            ' With no '/' InStr gives 0, so both branches append the whole number text, e.g. 'S'
            ' with '0/1' gives 'SERIAL0/1'.
            If InStr(1, (number), ".") <> 0 And InStr(1, (number), "/") = 0 Then
                router_interface &= Right(number, Len(number) - InStr(1, number, "/"))
            Else
                router_interface &= number
            End If
        Else
            ' Without a usable number argument, the digits come from the name's tail: the last
            ' character, plus the one before it when that is a digit, ':' or '/'. 'E0' gives
            ' 'ETHERNET0', 'V10' gives 'VLAN 10' and 'BRI0:1' gives 'BRI0:1'.
            Dim interfacenumber As String = Right(interface_Renamed, 1)
            Dim numbertype As String = Mid(interface_Renamed, Len(interface_Renamed) - 1, 1)
            Dim interface_sub_int As String
            Dim charpos As Integer

            'IS IT A SUB-INTERFACE(SUB-INTERFACES CONTAIN A .)
            If InStr(1, interface_Renamed, ".") Then
                ' For a sub-interface the digits are read just before the dot, and the text after
                ' the dot is kept as the sub-interface suffix.
                charpos = InStr(1, interface_Renamed, ".")
                interfacenumber = Mid(interface_Renamed, charpos - 1, 1)
                numbertype = Mid(interface_Renamed, charpos - 2, 1)
                interface_sub_int = Right(interface_Renamed, Len(interface_Renamed) - charpos)
            End If
            If IsNumeric(numbertype) Then
                router_interface &= numbertype & interfacenumber

            ElseIf numbertype = ":" Then
                router_interface &= Mid((interface_Renamed), Len(interface_Renamed) - 2, 1) & numbertype & interfacenumber

            ElseIf numbertype = "/" Then
                'COULD BE VDSL
                Dim interface_parts() As String = Split(interface_Renamed, "/")
                ' Three-part names take the characters four and two places from the end, so
                ' 'S0/0/0' builds 'SERIAL0/0/0'.
                If UBound(interface_parts) > 1 Then
                    router_interface &= Mid((interface_Renamed), Len(interface_Renamed) - 4, 1) & "/" & Mid((interface_Renamed), Len(interface_Renamed) - 2, 1) & numbertype & interfacenumber
                ElseIf interface_sub_int <> "" Then
                    router_interface &= Mid((interface_Renamed), Len(interface_Renamed) - (Len(interface_sub_int) + 1), 1) & numbertype & interfacenumber
                Else
                    router_interface &= Mid((interface_Renamed), Len(interface_Renamed) - 2, 1) & numbertype & interfacenumber
                End If
            Else
                router_interface &= interfacenumber
            End If

            If interface_sub_int <> "" Then
                router_interface &= "." & interface_sub_int
            End If

        End If

        'temp check for 1841 image
        If temp_router.Model <> "2811" Or interface_type = "F" Then
            ' Two slashes mean a doubled slot, so the character before the first slash and the
            ' slash itself are cut. 'FastEthernet0/0/1' becomes 'FastEthernet0/1', and on models
            ' other than '2811' 'SERIAL0/0/0' becomes 'SERIAL0/0'.
            If InStr(1, router_interface, "/") <> InStrRev(router_interface, "/", Len(router_interface)) Then
                'f0/0/0 sub int has 2 /'s. remove the last one
                'so we have control f0/0 with 3 related f0/0/0 to maintain uniqueness of serial numbers
                'f0/0/24
                'f0/0/0.x
                Dim location As Integer = InStr(1, router_interface, "/")
                router_interface = Left(router_interface, location - 2) & Right(router_interface, Len(router_interface) - location)
            End If
        End If


        'If router_interface contains a 5 digit VLAN number make it a 4 digit vlan number
        'VLAN00600 becomes VLAN0600
        If (Left(router_interface, 4) = "VLAN") Then
            If (router_interface = "VLAN 1") Then
                'leave vlan 1 alone
            Else
                ' The text after the space is left-padded or cut to four digits: 'VLAN 10' becomes
                ' 'VLAN0010'.
                router_interface = "VLAN" & Right("0000" & Right(router_interface, Len(router_interface) - InStr(1, router_interface, " ")), 4)
            End If


        End If

        'CHECK TO SEE IF IT IS A REAL INTERFACE THAT AREADY EXISTS
        Dim found As Boolean
        ' The search covers built-in and created interfaces. The GoTo leaves interface_integer on
        ' the matching index.
        For interface_integer = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            If LCase(temp_router.interface(interface_integer).interface_name_pretty) = LCase((router_interface)) Then GoTo lbl_got_it
        Next

        GoTo lbl_keep_looking
lbl_got_it:
        found = True

lbl_keep_looking:

        ' Created VLAN entries are compared with the uppercased name as typed, not the canonical
        ' one. The first loop left interface_integer one past the table, so it is reset to 0 below
        ' when still not found.
        If router_interface.StartsWith("VLAN") And found = False Then
            'SO DOES NOT EXIST, CHECK VLANS THAT ARE BEING CREATED
            For interface_integer = temp_router.number_of_interfaces + 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
                If LCase(temp_router.interface(interface_integer).interface_name_pretty) = LCase(interface_Renamed) Then GoTo lbl_got_it2
            Next

            GoTo lbl_keep_looking2
lbl_got_it2:
            found = True
lbl_keep_looking2:

        End If

        If found = False Then interface_integer = 0

        Return_Routers_Interface_number = interface_integer
        Exit Function


lbl_invalid_input:
        ' The message is queued in show_output, and the function returns its default value 0.
        temp_router.show_output = vbCrLf & vbCrLf & "% Invalid input detected at '^' marker." & vbCrLf
        temp_router.show_output_exist = True

    End Function
End Module
End Namespace
