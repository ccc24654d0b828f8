' Handles the IPv6 autoconfiguration and DHCPv6 side of a simulated device, which is always passed
' ByRef so that changes land in the caller's record. Created interfaces sit in the interface array
' after the physical ones and point to their physical parent through Parent_int_number.
' SendRouterAdvertisements fills a router-advertisement packet with prefix, prefix length, DNS
' server and domain name, and ApplyRouterAdvertisement reads those same fields on the receiving
' device. ApplyRouterAdvertisement uses BuildEui64Address to form the address, and then updates
' OSPFv3 state, name servers and the domain list. The remaining routines parse DHCPv6 replies and
' format DHCPv6 show output.
#Region "Imports"
Imports System.Text
Imports nsEngine
#End Region

Namespace Api
    Module Ipv6Helpers

#Region "IPv6 Routines"

        ''' <summary>
        ''' Sends one advertisement for each created IPV6 interface that has a valid address and
        ''' whose parent reports protocol_state "up". The packet goes out on the parent, using the
        ''' parent's MAC and link-local address.
        ''' </summary>
        Public Sub SendRouterAdvertisements(ByRef device As [global].router_type)
            Dim st As Integer
            st = device.number_of_interfaces + 1
            Dim i As Integer
            ' Created interfaces occupy indices number_of_interfaces+1 through
            ' number_of_interfaces+number_of_Created_Interfaces, so physical interfaces are never
            ' advertised from directly.
            For i = st To (device.number_of_interfaces + device.number_of_Created_Interfaces)
                If device.interface(i).interface_type = "IPV6" Then
                    If device.interface(device.interface(i).Parent_int_number).protocol_state = "up" Then
                        If ip_routines.Is_Valid_IPV6_Address(device.interface(i).ip_Address) Then
                            Dim p As New [global].packet_type
                            p.Initialize()
                            ' A hop count of 1 keeps the advertisement on the local link.
                            p.hop_count = 1
                            p.layer2_protocol = device.interface(i).layer2_protocol
                            p.layer2_address = device.interface(device.interface(i).Parent_int_number).mac_address

                            p.layer2_keepalive = False
                            p.layer2_cdp.is_cdp_packet = False

                            p.ip_dest_address = "255.255.255.255"
                            p.ip_source_address = device.interface(device.interface(i).Parent_int_number).ipv6_link_local

                            ' The prefix carries the sending interface's full address, not a
                            ' network number. The receiver reduces it with Return_IPv6_Subnet and
                            ' the prefix length.
                            p.ipv6_router_advertisement.prefix = device.interface(i).ip_Address
                            p.ipv6_router_advertisement.prefix_length = device.interface(i).subnet_mask
                            ' A DHCPv6 helper on the parent takes precedence over the O flag. When
                            ' neither is set, DNS and domain are not filled in here.
                            If Not String.IsNullOrEmpty(device.interface(device.interface(i).Parent_int_number).dhcpv6_helper_Address) Then
                                Dim timestamp = Krang_Time
                                ' The timestamp is the key used to find the rows that this request
                                ' produced. Every matching row overwrites the fields, so the last
                                ' match wins, and no match leaves them unset.
                                frmrouter(device.my_router_number).Send_DHCPv6_Stateless_Request(i, timestamp)

                                For i3 = 1 To device.dhcpv6_stateless_table_count
                                    If device.dhcpv6_stateless_table(i3).Request_Timestamp = timestamp Then
                                        p.ipv6_router_advertisement.dns_server = device.dhcpv6_stateless_table(i3).dns_server
                                        p.ipv6_router_advertisement.domain_name = device.dhcpv6_stateless_table(i3).domain_name
                                    End If
                                Next
                            ElseIf device.interface(device.interface(i).Parent_int_number).ipv6_O_flag = True Then
                                ' The first IPv6 pool whose name equals the parent's configured
                                ' pool supplies DNS and domain, and the GoTo ends the search
                                ' there.
                                For i2 = 1 To device.dhcp_number_of
                                    If device.Dhcp_Pool(i2).ipv6 Then
                                        If device.Dhcp_Pool(i2).pool_name = device.interface(device.interface(i).Parent_int_number).ipv6_dhcp_server_pool Then
                                            p.ipv6_router_advertisement.dns_server = device.Dhcp_Pool(i2).dns_server
                                            p.ipv6_router_advertisement.domain_name = device.Dhcp_Pool(i2).domain_name
                                            GoTo bye
                                        End If
                                    End If
                                Next i2
                            End If
' Both option branches rejoin here before the protocol fields are set.
bye:

                            p.layer3_protocol = "IP"
                            p.layer4_protocol = "IPV6RA"

                            p.source_interface = device.interface(device.interface(i).Parent_int_number).interface_name_pretty

                            ' The parent's pretty name is tested on its first four characters
                            ' after LCase, so "Vlan10" and "VLAN10" both take the VLAN path. That
                            ' path also needs the explicit broadcast destination MAC.
                            If LCase(Left(device.interface(device.interface(i).Parent_int_number).interface_name_pretty, 4)) = "vlan" Then
                                p.layer2_dest_mac = "FFFF.FFFF.FFFF"
                                frmrouter(device.my_router_number).Forward_Packet_from_Vlan_Int(device.interface(i).Parent_int_number, p, "")
                            Else
                                frmrouter(device.my_router_number).Send_Packet_Out_Interface_To_Network(p, device.interface(i).Parent_int_number)
                            End If

                        End If
                    End If
                End If
            Next i

        End Sub

        Public Sub NoOpStubOne()

        End Sub

        Public Sub NoOpStubTwo()

        End Sub

        ''' <summary>
        ''' Autoconfigures every created IPV6 interface under the receiving interface that has
        ''' autoconfig enabled and no valid address yet. It also merges the advertised DNS server
        ''' and domain.
        ''' </summary>
        Public Sub ApplyRouterAdvertisement(ByRef device As [global].router_type, ByVal packet As [global].packet_type, ByVal interfaceNumber As Integer)

            ' An advertisement without a valid prefix is ignored entirely.
            If ip_routines.Is_Valid_IPV6_Address(packet.ipv6_router_advertisement.prefix) Then
                Dim st As Integer

                If device.number_of_Created_Interfaces < 1 Then Exit Sub

                st = device.number_of_interfaces + 1
                Dim i As Integer
                For i = st To (device.number_of_interfaces + device.number_of_Created_Interfaces)
                    If device.interface(i).interface_type = "IPV6" Then
                        ' Only sub-interfaces of the interface the packet arrived on are
                        ' considered.
                        If device.interface(i).Parent_int_number = interfaceNumber Then
                            If device.interface(i).ipv6_autoconfig Then
                                Dim flag As Boolean
                                flag = False
                                If ip_routines.Is_Valid_IPV6_Address(device.interface(i).ip_Address) Then
                                    flag = True
                                End If
                                ' An interface that already holds a valid address keeps it. The
                                ' DNS and domain merge below also runs only in this no-address
                                ' case.
                                If flag = False Then
                                    Dim network_portion As String
                                    network_portion = ip_routines.Return_IPv6_Subnet(packet.ipv6_router_advertisement.prefix, packet.ipv6_router_advertisement.prefix_length)
                                    Dim mac As String
                                    ' The MAC comes from interfaceNumber, the parent, so every
                                    ' autoconfigured sub-interface on one parent gets the same
                                    ' host part.
                                    mac = ip_routines.MacToLinkLocalEui64(device.interface(interfaceNumber).mac_address)
                                    Dim new_address As String
                                    ' For example, prefix 2001:DB8:1:2:: with length 64 and
                                    ' link-local FE80::21A:2BFF:FE3C:4D5E combine into the first
                                    ' 64 bits of the network followed by 021A2BFFFE3C4D5E.
                                    new_address = BuildEui64Address(network_portion, packet.ipv6_router_advertisement.prefix_length, mac)
                                    Dim short_address As String
                                    ' If the built address is invalid, no address is assigned, but
                                    ' the DNS and domain options are still applied.
                                    If ip_routines.Is_Valid_IPV6_Address(new_address) Then
                                        If device.Device_Type = "pc" Then
                                            If device.interface(i).dhcpv6_ip_address Then
                                                If ip_routines.Is_Valid_IPV6_Address(device.interface(i).ip_Address) Then
                                                    Continue For
                                                End If
                                            End If
                                        End If
                                        short_address = ip_routines.Create_Short_IPv6_Address(new_address)
                                        device.interface(i).ip_Address = short_address
                                        device.interface(i).subnet_mask = packet.ipv6_router_advertisement.prefix_length
                                        ' The network portion is recomputed from the stored short
                                        ' form of the new address.
                                        device.interface(i).ip_address_network_portion = ip_routines.Return_IPv6_Subnet(device.interface(i).ip_Address, packet.ipv6_router_advertisement.prefix_length)
                                        ' prefix_length must convert to a Short, or CShort throws.
                                        device.interface(i).ip_address_network_portion_int = CShort(packet.ipv6_router_advertisement.prefix_length)
                                        device.interface(i).ip_address_slash = CShort(packet.ipv6_router_advertisement.prefix_length)
                                        device.interface(i).ipv6_timestamp = Krang_Time
                                        If device.Device_Type = "pc" Then
                                            IP_Functions.Set_PC_IPV6_Address(device, device.interface(i).ip_Address, device.interface(i).subnet_mask)
                                        End If
                                        ' The parent gets a link-local address only if it has
                                        ' none. The device's lowest MAC is used when the parent
                                        ' has no MAC, and the result is copied into the parent's
                                        ' OSPF interface.
                                        If String.IsNullOrEmpty(device.interface(device.interface(i).Parent_int_number).ipv6_link_local) Then
                                            If String.IsNullOrEmpty(device.interface(device.interface(i).Parent_int_number).mac_address) Then
                                                device.interface(device.interface(i).Parent_int_number).ipv6_link_local = ip_routines.MacToLinkLocalEui64(newswitch.Return_lowest_mac(device, "", 0))
                                            Else
                                                device.interface(device.interface(i).Parent_int_number).ipv6_link_local = ip_routines.MacToLinkLocalEui64(device.interface(device.interface(i).Parent_int_number).mac_address)
                                            End If
                                            device.interface(device.interface(i).Parent_int_number).OspfInterface.LinkLocal = device.interface(device.interface(i).Parent_int_number).ipv6_link_local
                                        End If
                                        ' The OSPF interface object is created on demand before
                                        ' its LinkLocal is read.
                                        If device.interface(i).OspfInterface Is Nothing Then
                                            device.interface(i).OspfInterface = Various_Functions.GetIOspfInterfaceObject(device, device.rtr.OspfV3, i, frmrouter(device.my_router_number))
                                        End If
                                        ' The sub-interface's own MAC, or the lowest device MAC,
                                        ' supplies its link-local address when the OSPF object has
                                        ' none yet.
                                        If String.IsNullOrEmpty(device.interface(i).OspfInterface.LinkLocal) Then
                                            If String.IsNullOrEmpty(device.interface(i).mac_address) Then
                                                device.interface(i).ipv6_link_local = ip_routines.MacToLinkLocalEui64(newswitch.Return_lowest_mac(device, "", 0))
                                            Else
                                                device.interface(i).ipv6_link_local = ip_routines.MacToLinkLocalEui64(device.interface(i).mac_address)
                                            End If
                                            device.interface(i).OspfInterface.LinkLocal = device.interface(i).ipv6_link_local
                                        End If
                                        ' The OSPF interface is only brought up when the parent is
                                        ' neither shut down nor protocol-down. The address-change
                                        ' notification after it runs in every case.
                                        If device.interface(device.interface(i).Parent_int_number).shutdown_state = False Then
                                            If device.interface(device.interface(i).Parent_int_number).protocol_state = "up" Then
                                                Call OspfCommandHandler.OspfInterfaceUp(device, device.rtr.OspfV3, i)
                                            End If
                                        End If
                                        Call OspfCommandHandler.OspfAddressChanged(device, device.rtr.OspfV3, i, "")
                                    End If
                                    If Not String.IsNullOrEmpty(packet.ipv6_router_advertisement.dns_server) Then
                                        IP_Functions.AddIPNameServer(device, New IPv6Address(packet.ipv6_router_advertisement.dns_server))
                                    End If

                                    If Not String.IsNullOrEmpty(packet.ipv6_router_advertisement.domain_name) Then
                                        Dim domain_name_in_table As Boolean
                                        domain_name_in_table = False
                                        ' ReDim (1) followed by ReDim (0) leaves a one-element
                                        ' array, so the first domain goes into index 0.
                                        If device.ip_domain_list Is Nothing Then
                                            ReDim device.ip_domain_list(1)
                                            ReDim device.ip_domain_list(0)
                                            device.ip_domain_list(device.ip_domain_list.Length - 1) = packet.ipv6_router_advertisement.domain_name
                                        Else
                                            ' An exact string match against any existing entry
                                            ' prevents duplicate domains.
                                            For i3 = 0 To device.ip_domain_list.Length - 1
                                                If device.ip_domain_list(i3) = packet.ipv6_router_advertisement.domain_name Then
                                                    domain_name_in_table = True
                                                    Exit For
                                                End If
                                            Next
                                            If domain_name_in_table = False Then
                                                ' ReDim Preserve to the current Length adds exactly
                                                ' one slot. For example, a length of 2 gives indices
                                                ' 0 to 2, and the new domain lands at index 2.
                                                ReDim Preserve device.ip_domain_list(device.ip_domain_list.Length)
                                                device.ip_domain_list(device.ip_domain_list.Length - 1) = packet.ipv6_router_advertisement.domain_name
                                            End If
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    End If
                Next i
            End If
        End Sub

        ''' <summary>
        ''' Builds an address from the first 64 bits of the network followed by the hex digits after
        ''' "FE80::" in linkLocal. prefixLength is parsed, but the split point is always 64 bits.
        ''' </summary>
        Public Function BuildEui64Address(ByVal network As String, ByVal prefixLength As String, ByVal linkLocal As String) As String
            Dim p As New StringBuilder
            Dim network_bits As Integer
            ' CInt throws if prefixLength is not numeric.
            network_bits = CInt(prefixLength)
            network = ip_routines.Return_Full_ipv6_Address(network)

            ' Replace compares binary by default, so only an uppercase "FE80::" prefix is removed.
            linkLocal = Replace(linkLocal, "FE80::", "")


            Dim octets() As String

            ' Each colon group is left-padded to four hex digits so that compressed groups keep
            ' their width. For example, "21A" becomes "021A".
            octets = Split(linkLocal, ":")
            Dim i3 As Integer
            If octets.Length > 0 Then
                For i3 = 0 To octets.Length - 1
                    p.Append(octets(i3).PadLeft(4, "0"c))
                Next
            End If

            linkLocal = p.ToString
            p.Clear()

            ' The colons are stripped so that only hex digits reach the bit conversion.
            network = Replace(network, ":", "")
            linkLocal = Replace(linkLocal, ":", "")

            ' Each hex digit is converted on its own by hex_to_bin, and the results are
            ' concatenated into one bit string.
            For Each c As Char In network
                p.Append(CommonMath.hex_to_bin(CStr(c)))
            Next

            Dim network_binary As String

            network_binary = p.ToString

            p.Clear()
            For Each c As Char In linkLocal
                p.Append(CommonMath.hex_to_bin(CStr(c)))
            Next

            Dim host_binary As String

            host_binary = p.ToString
            p.Clear()

            ' Left takes the first 64 characters of the network bit string, so any bits of a
            ' longer prefix are replaced by host bits.
            p.Append(Left(network_binary, 64))
            p.Append(host_binary)

            Dim new_address As String
            ' The concatenated bit string is turned back into hex address notation.
            new_address = IPv6Address.Ipv6_Binary_To_Hex(p.ToString)

            Return new_address
        End Function

        Public Sub NoOpStubThree()


        End Sub

        Public Sub NoOpStubFour()


        End Sub

        Public Sub NoOpStubFive()


        End Sub

        ''' <summary>
        ''' Returns an empty string when the device has no pools. For each IPv6 pool, the active
        ''' count is the number of dhcpv6_table entries whose pool_member_list_number equals the
        ''' pool's index.
        ''' </summary>
        Public Function BuildDhcpv6PoolSummary(ByRef device As [global].router_type) As String
            Dim ret As String = ""
            Dim i As Integer
            If device.dhcp_number_of > 0 Then
                For i2 = 1 To device.dhcp_number_of
                    If device.Dhcp_Pool(i2).ipv6 = True Then
                        ' The client counter is reset for each IPv6 pool.
                        i = 0
                        ret = ret & vbCrLf & "DHCPv6 pool: " & device.Dhcp_Pool(i2).pool_name & vbCrLf
                        ret = ret & "  DNS server: " & device.Dhcp_Pool(i2).dns_server & vbCrLf
                        ret = ret & "  Domain name: " & device.Dhcp_Pool(i2).domain_name & vbCrLf
                        ' The scan runs from index 0 through dhcpv6_num_of_entries inclusive.
                        For i3 = 0 To device.dhcpv6_num_of_entries
                            Try
                                If device.dhcpv6_table(i3).pool_member_list_number = i2 Then
                                    i = i + 1
                                End If
                            Catch ex As Exception
                                ' A failing entry is logged and skipped, and counting continues
                                ' with the next index.
                                LogError(ex.ToString, "Build_Show_DHCPv6_Pool")
                            End Try
                        Next
                        ' The count line has no trailing newline; the next pool's leading vbCrLf
                        ' separates the blocks.
                        ret = ret & "  Active clients: " & CStr(i)
                    End If
                Next
                ' The extra blank line is added only when the device has pools.
                ret = ret & vbCrLf
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Builds the DUID text from the device's lowest MAC as hex pairs joined by hyphens.
        ''' </summary>
        Public Function BuildDhcpv6Duid(ByRef device As [global].router_type) As String
            Dim output_string As String
            Dim temp_string As String
            Dim s As New StringBuilder
            Dim i As Integer
            Dim c As Char

            Try
                ' The dots are stripped both before and after the hex conversion, so only digits
                ' remain to be grouped.
                output_string = DhcpCommands.DHCP_Client_ID_To_Hex(newswitch.Return_lowest_mac(device, "", 0).Replace(".", ""))
                output_string = output_string.Replace(".", "")
                For Each c In output_string
                    ' The counter starts at 0, and a hyphen is inserted before every third
                    ' character. For example, "000100AB" becomes "00-01-00-AB".
                    If i = 2 Then
                        s.Append("-")
                        i = 0
                    End If
                    s.Append(c)
                    i = i + 1
                Next
            Catch ex As Exception
                ' On an exception the error message is logged, and whatever pairs were built so
                ' far are returned, possibly an empty string.
                temp_string = ex.Message
                LogError(temp_string, "Return_Ipv6_DUID")
            End Try
            Dim duid As String
            duid = s.ToString
            Return duid
        End Function

        ''' <summary>
        ''' Converts an interface MAC, read as one hexadecimal number, to its decimal text.
        ''' </summary>
        Public Function ConvertMacToDecimal(ByRef device As [global].router_type, ByVal interfaceNumber As Integer) As String
            Dim output_string As String
            Dim temp_string As String
            Dim s As New StringBuilder

            Try
                ' For example, "0001.0002.0003" becomes hex 000100020003, which is 4295098371. An
                ' empty or Nothing MAC leaves output_string unassigned, so Nothing is returned.
                If String.IsNullOrEmpty(device.interface(interfaceNumber).mac_address) = False Then
                    temp_string = device.interface(interfaceNumber).mac_address.Replace(".", "")
                    output_string = CStr(CLng("&H" & temp_string))
                End If

            Catch
                ' A MAC that CLng cannot parse yields an empty string.
                output_string = String.Empty
            End Try
            Return output_string
        End Function

        ''' <summary>
        ''' Expects reply to hold at least eight "$"-separated fields: address, mask, then six
        ''' option fields, where field 3 is a DNS server and field 4 a domain name. Fewer fields
        ''' throw on indexing.
        ''' </summary>
        Public Sub ProcessDhcpv6Reply(ByRef device As [global].router_type, ByVal interfaceNumber As Integer, ByVal reply As String)
            Dim line() As String = Split(reply, "$")
            Dim ipv6_address As String = line(0)
            Dim subnet_mask As String = line(1)

            ' The raw reply is stored on the interface unchanged.
            device.interface(interfaceNumber).dhcp_info = reply
            show_ipv6_module.Return_IPv6_Interface_Number(device, interfaceNumber)
            ' An empty address field leaves the existing PC address untouched.
            If Not String.IsNullOrEmpty(ipv6_address) Then
                device.PC.ipv6_address = ip_routines.Create_Short_IPv6_Address(ipv6_address)
                device.PC.ipv6_subnet_mask = subnet_mask
            End If

            ' Fields 2 through 7 are rejoined with ":" into DHCPv6_Info.
            device.PC.DHCPv6_Info = line(2) & ":" & line(3) & ":" & line(4) & ":" & line(5) & ":" & line(6) & ":" & line(7)
            ' A non-empty field 3 is added as an IPv6 name server.
            If line(3) <> "" Then
                IP_Functions.AddIPNameServer(device, New IPv6Address(line(3)))
            End If

            ' Applying the address, merging the domain and marking the reply processed happen only
            ' for devices of type "pc".
            If device.Device_Type = "pc" Then
                If Not String.IsNullOrEmpty(ipv6_address) Then
                    IP_Functions.Set_PC_IPV6_Address(device, ip_routines.Create_Short_IPv6_Address(ipv6_address), subnet_mask)
                End If

                ' The current interface number is set to 1 before the domain list is touched.
                device.SetCurrentInterfaceNumber(1)
                If line(4) <> "" Then
                    Dim domain_name_in_table As Boolean
                    domain_name_in_table = False
                    ' The domain list is merged the same way as in ApplyRouterAdvertisement: it is
                    ' created with one element, or extended by one slot when the domain is not
                    ' already present.
                    If device.ip_domain_list Is Nothing Then
                        ReDim device.ip_domain_list(1)
                        ReDim device.ip_domain_list(0)
                        device.ip_domain_list(device.ip_domain_list.Length - 1) = line(4)
                    Else
                        For i3 = 0 To device.ip_domain_list.Length - 1
                            If device.ip_domain_list(i3) = line(4) Then
                                domain_name_in_table = True
                                Exit For
                            End If
                        Next
                        If domain_name_in_table = False Then
                            ReDim Preserve device.ip_domain_list(device.ip_domain_list.Length)
                            device.ip_domain_list(device.ip_domain_list.Length - 1) = line(4)
                        End If
                    End If
                End If


                ' The processed flag is set only on the pc path, even when the address field was
                ' empty.
                device.interface(interfaceNumber).dhcp_reply_processed = True

            End If

            ' The assignment message is printed for every device type, but only when an address
            ' was received.
            If Not String.IsNullOrEmpty(ipv6_address) Then
                frmrouter(device.my_router_number).output_text("" & vbCrLf & vbCrLf & "%DHCPv6-6-ADDRESS_ASSIGN: Interface " & device.interface(interfaceNumber).interface_name_pretty & " assigned DHCPv6 address " & ipv6_address & ", mask " & subnet_mask & ", hostname " & device.hostname & vbCrLf)
            End If


        End Sub

#End Region

    End Module
End Namespace
