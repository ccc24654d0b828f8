' Handles part of a simulated router: sending a packet out a frame relay interface, finishing a
' telnet or SSH login from the reply packet, resuming an open telnet session, and testing whether
' an access list entry's protocol field covers a given protocol. Send_Frame_Relay_Packet picks the
' interface and DLCI from the frame map or from a gateway route, runs the outbound IPv4 and IPv6
' lists, then hands the packet to frmPatchPanel. Finish_Ssh and Finish_Telnet copy the remote
' side's details into Router.telnet, set Router.Function and Router.telnet_login_state for the
' prompt, and append an entry to Router.telnet_sessions_active. Both check Successfull_Ping, and
' login data is kept between calls in the private fields below.
Option Strict Off
Option Explicit On

Namespace nsEngine
Partial Public Class clsDocument
    Implements Api.IPacketSink
    Implements Api.IInterfaceEvents
    Implements Routing.OutputStream
    Implements AddressPools.IAddressPoolSource
    Implements Api.IInterfaceEvents2
    Implements IOspfProtocolEventHandler
    Implements Logging.ILogEventHandler
    Implements Api.IAccessListEvents
    Implements Api.ICommandEvents
    Implements Notifications.IAaaEvents
    Implements ISetupWizardEventHandler
    Implements App.IpsecProfiles.ICommandHost
    Implements App.IpsecProfiles.ICommandEventSource

    ''' <summary>
    ''' Index of this router's form in frmrouter; it is also stored as router_num in each session
    ''' record this class creates.
    ''' </summary>
    Public MyRouterNum As Integer

    ''' <summary>
    ''' Keeps the TACACS database and authorization settings copied from a telnet or SSH reply, for
    ''' the login that follows.
    ''' </summary>
    Private temp_telnet As telnet_type
    ''' <summary>
    ''' Cleared at the start of each Finish_Ssh and Finish_Telnet; only Finish_Telnet sets it True,
    ''' and only when the reply asks for TACACS.
    ''' </summary>
    Private tacacs_telnet As Boolean
    Private telnet_username As String
    ''' <summary>
    ''' Finish_Telnet writes indexes 1 through 5, so this array must already hold at least six
    ''' elements before a TACACS reply with local users arrives.
    ''' </summary>
    Private telnet_local_user_db() As local_user_db_type
    Private telnet_local_user_count As Short

    ''' <summary>
    ''' The ip argument may end in ":n", where n is an index into Router.ip_routes used when no
    ''' frame map entry matches the address.
    ''' </summary>
    Friend Sub Send_Frame_Relay_Packet(ByRef pPacket As packet_type, ByRef ip As String)

        Dim map_num As Integer
        Dim interface_number As Short
        Dim gateway As Short
        Dim dlci As String
        Dim interface_name_pretty As String
        Dim packet As packet_type
        Dim i As Integer

        packet = pPacket

        If InStr(1, ip, ":") Then
            Dim count = ip.Length - ip.Replace(":", "").Length
            If count = 1 Then
                gateway = CShort(Right(ip, Len(ip) - InStr(1, ip, ":")))
                ip = Left(ip, InStr(1, ip, ":") - 1)
            Else
                Dim Strings As String() = ip.Split(New Char() {":"})
                ' Option Strict Off lets the string convert to Short implicitly; a non-numeric
                ' last piece throws here.
                gateway = Strings(Strings.Length - 1)
                ip = String.Empty
            End If
        End If

        ' The returned value is used as an interface index, with 0 meaning no interface's frame
        ' map holds the address.
        interface_number = Is_Ip_in_Frame_Map(ip)

        If interface_number = 0 Then
            interface_number = Is_Ip_in_Frame_Map(ip)
        End If

        ' Takes the first map entry on that interface whose address matches; map_num stays 0 when
        ' none does.
        For i = 1 To Router.interface(interface_number).framerelay_map_num_of
            If Router.interface(interface_number).framerelay_map(i).ip = ip Then
                map_num = i
                Exit For
            End If
        Next i

        ' With no map entry but a gateway, the route's outgoing interface and that interface's
        ' first DLCI are used; otherwise the matched map entry supplies the DLCI.
        If (map_num = 0 And Not gateway = 0) Then
            dlci = Router.interface(Router.ip_routes(gateway).outgoing_interface_number).DLCI(1)
            interface_number = Router.ip_routes(gateway).outgoing_interface_number
        Else
            dlci = Router.interface(interface_number).framerelay_map(map_num).DLCI

        End If

        interface_name_pretty = Router.interface(interface_number).interface_name_pretty

        packet.source_interface = interface_name_pretty
        ' A source address already on the packet is kept. An empty one takes the interface
        ' address, and if that is empty too, the route's outgoing_interface_ip.
        If packet.ip_source_address = "" Then
            packet.ip_source_address = Router.interface(interface_number).ip_Address
            If packet.ip_source_address = "" Then
                packet.ip_source_address = Router.ip_routes(gateway).outgoing_interface_ip
            End If
        End If

        ' Frame relay framing always carries these fixed layer 2 values; only the LMI type and
        ' DLCI vary by interface.
        packet.layer2_protocol = "FRAME-RELAY"
        packet.lmi_type = Router.interface(interface_number).lmi_type
        packet.Destination_DLCI = dlci
        packet.destination_dlci = dlci
        packet.layer2_address = "AAA.AAA.AAA.AAA"
        packet.layer2_keepalive = False

        ' TTL drops by one on each send through here.
        packet.ttl = packet.ttl - 1

        ' The packet is dropped if either outbound list denies it. The IPv6 list is checked only
        ' when the IPv4 list has not already denied it.
        Dim FilterOutOut = False
        If Router.interface(interface_number).access_list_ip_outbound <> "" Then
            FilterOutOut = Not Access_List_Allows_Packet_To_Be_Sent(packet, Router.interface(interface_number).access_list_ip_outbound, AddressOf Is_IP_Covered_In_Access_List)
        End If
        If Router.interface(interface_number).access_list_ipv6_outbound <> "" Then
            If Not FilterOutOut Then FilterOutOut = Not Access_List_Allows_Packet_To_Be_Sent(packet, Router.interface(interface_number).access_list_ipv6_outbound, AddressOf Is_IPv6_Covered_In_Access_List)
        End If
        If FilterOutOut = False Then
            ' Str puts a leading space before a positive number and Trim removes it, so router 3
            ' becomes "Router3".
            frmPatchPanel.packet_into_panel("Router" + Trim(Str(Router.my_router_number)), Router.interface(interface_number).interface_name_pretty, packet)
        End If

    End Sub
    ''' <summary>
    ''' Two reply states stop the login with a message, but only when Successfull_Ping is True. When
    ''' it is False, the session is set up whatever those flags say. A hostname of "NO" ends the
    ''' call with nothing printed.
    ''' </summary>
    Friend Sub Finish_Ssh(ByRef packet As packet_type)
        If packet.telnet.hostname = "NO" Then
            Exit Sub
        End If
        If Successfull_Ping = True And packet.telnet.AclRefusedConnection Then
            output_text(vbCrLf + "% Connection refused by remote host")
            ' Clearing the flag on the ByRef packet also resets it in the caller's copy.
            packet.telnet.AclRefusedConnection = False
        Else
            If Successfull_Ping = True And packet.telnet.Password = "NOPASS" Then
                output_text(vbCrLf + vbCrLf + "Password required, but none set")
            Else
                ' An SSH reply carries the remote details in ssh_data; for any other packet
                ' Router.telnet keeps its earlier values.
                If packet.ssh Then
                    Router.telnet.hostname = packet.ssh_data.hostname
                    Router.telnet.Password = packet.ssh_data.Password
                    Router.telnet.telnet_router_number = packet.ssh_data.telnet_router_number
                    Router.telnet.banner = packet.ssh_data.banner
                    Router.telnet.remote_address = packet.telnet.remote_address
                End If
                Router.Function = "SSH-PASSWORD"
                tacacs_telnet = False

                If String.IsNullOrEmpty(packet.telnet.ssh_username) Then
                    txtin.Text = "login as: "
                    Router.telnet_login_state = "username"
                Else
                    telnet_username = packet.telnet.ssh_username
                    Router.telnet_login_state = "password"
                    txtin.Text = telnet_username & "@" & packet.ip_source_address & "'s password: "
                End If
                ' The TACACS database is taken only when the reply holds entries; the assignment
                ' after ReDim replaces the resized array with the packet's.
                If packet.aaa.tacacs_db_count > 0 Then
                    temp_telnet.tacacs_db_count = packet.aaa.tacacs_db_count
                    ReDim temp_telnet.tacacs_db(temp_telnet.tacacs_db_count)
                    temp_telnet.tacacs_db = packet.aaa.tacacs_db
                End If
                ' The new session goes at index count+1, and the count grows only after every
                ' field is filled, so all these writes land on the same slot.
                Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of + 1).number = Router.Telnet_Sessions_Num_Of + 1
                ' An SSH reply names the session by its source address; otherwise the address
                ' comes from the current command's word at index 2.
                Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of + 1).ip = IIf(packet.telnet.is_ssh, packet.ip_source_address, curr.cmds(2))
                Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of + 1).hostname = Router.telnet.hostname
                ' The session's source is the reply's destination address, replaced by the NAT
                ' address when one is set.
                Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of + 1).source_ip = packet.ip_dest_address

                If packet.nat_ip <> "" Then
                    Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of + 1).source_ip = packet.nat_ip
                End If

                Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of + 1).router_num = MyRouterNum
                Router.Telnet_Sessions_Num_Of = Router.Telnet_Sessions_Num_Of + 1

                ' After the increment, Telnet_Sessions_Num_Of indexes the session just added.
                frmrouter(MyRouterNum).Add_Telnet_Session(Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of).ip, Router.telnet.hostname, Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of).source_ip, Router.my_router_number)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Follows the same guards as Finish_Ssh, but always copies the telnet fields, prints the
    ''' banner after fourteen blank lines, and chooses between a TACACS username prompt, a password
    ''' prompt or no prompt.
    ''' </summary>
    Friend Sub Finish_Telnet(ByRef packet As packet_type)
        Dim j As Integer
        If packet.telnet.hostname = "NO" Then
            Exit Sub
        End If
        If Successfull_Ping = True And packet.telnet.AclRefusedConnection Then
            output_text(vbCrLf + "% Connection refused by remote host")
            packet.telnet.AclRefusedConnection = False
        Else
            If Successfull_Ping = True And packet.telnet.Password = "NOPASS" Then
                output_text(vbCrLf + vbCrLf + "Password required, but none set")
            Else
                Router.telnet.hostname = packet.telnet.hostname
                Router.telnet.Password = packet.telnet.Password
                Router.telnet.telnet_router_number = packet.telnet.telnet_router_number
                Router.telnet.banner = packet.telnet.banner
                output_text(vbCrLf + vbCrLf + vbCrLf + vbCrLf + vbCrLf + vbCrLf + vbCrLf + vbCrLf + vbCrLf + vbCrLf + vbCrLf + vbCrLf + vbCrLf + vbCrLf + packet.telnet.banner + vbCrLf)
                Router.Function = "TELNET-PASSWORD"
                tacacs_telnet = False
                ' Authorization settings replace the stored ones only when the reply names an
                ' authorization list.
                If packet.telnet.aaa_authorization.auth_list <> "" Then
                    temp_telnet.aaa_authorization = packet.telnet.aaa_authorization
                End If
                ' On the TACACS path the username prompt is shown first. The database is cloned,
                ' so the stored copy does not share the packet's array.
                If packet.aaa.tacacs_telnet Then
                    UpdateInText("Username:", False)
                    Router.telnet_login_state = "username"
                    temp_telnet.tacacs_db_count = packet.aaa.tacacs_db_count
                    ReDim temp_telnet.tacacs_db(temp_telnet.tacacs_db_count)

                    If Not packet.aaa.tacacs_db Is Nothing Then
                        temp_telnet.tacacs_db = packet.aaa.tacacs_db.Clone
                    End If
                    tacacs_telnet = True

                    telnet_local_user_count = 0
                    ' When the reply has local users, exactly entries 1 to 5 are copied whatever
                    ' the count, and the count is stored separately.
                    If packet.telnet_local_user_count > 0 Then
                        For j = 1 To 5
                            telnet_local_user_db(j).userName = packet.telnet_local_user_db(j).userName
                            telnet_local_user_db(j).Password = packet.telnet_local_user_db(j).Password
                            telnet_local_user_db(j).privilege_level = packet.telnet_local_user_db(j).privilege_level
                        Next
                        telnet_local_user_count = packet.telnet_local_user_count

                        UpdateInText("Username:", False)
                        Router.telnet_login_state = "username"
                        tacacs_telnet = True
                    End If

                Else
                    ' "NOPASSREQUIRED" skips the password prompt and leaves the login state
                    ' unchanged.
                    If Not packet.telnet.Password = "NOPASSREQUIRED" Then
                        UpdateInText("Password:", False)
                        Router.telnet_login_state = "password"
                    End If
                End If
                ' The "Trying ... Open" line is queued in show_output, with its flag set, rather
                ' than printed directly.
                Router.show_output = "" & vbCrLf & "Trying " & packet.ip_source_address & " ... Open" + vbCrLf
                Router.show_output_exist = True
                Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of + 1).number = Router.Telnet_Sessions_Num_Of + 1
                ' Telnet sessions always take their address from the current command's word at
                ' index 2, unlike SSH sessions.
                Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of + 1).ip = curr.cmds(2)
                Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of + 1).hostname = Router.telnet.hostname
                Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of + 1).source_ip = packet.ip_dest_address

                If packet.nat_ip <> "" Then
                    Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of + 1).source_ip = packet.nat_ip
                End If

                Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of + 1).router_num = MyRouterNum
                Router.Telnet_Sessions_Num_Of = Router.Telnet_Sessions_Num_Of + 1

                frmrouter(MyRouterNum).Add_Telnet_Session(curr.cmds(2), Router.telnet.hostname, Router.telnet_sessions_active(Router.Telnet_Sessions_Num_Of).source_ip, Router.my_router_number)
            End If
        End If

    End Sub

    Sub Return_To_Telnet_Session(ByRef number As String)
        Dim j As Short
        ' Only a one-character number from 1 up to the session count
        ' passes, e.g. "2" with three sessions.
        If Not IsNumeric(number) OrElse Len(number) > 1 OrElse CShort(number) < 1 OrElse CShort(number) > Router.Telnet_Sessions_Num_Of Then
            temp_router.show_output = "sorry there is not a telnet session " & number
            temp_router.show_output_exist = True
            Exit Sub
        Else
            ' Option Strict Off lets the string number index the session array directly.
            output_text(vbCrLf + "Resuming connection " + number + " to " + Router.telnet_sessions_active(number).ip + vbCrLf)

            j = number
            UpdateInText(Router.telnet_sessions_active(j).hostname & "#", False)
            ' The local hostname is saved in hostname_good on both Router and temp_router before
            ' both switch to the remote session's hostname.
            Router.hostname_good = Router.hostname
            temp_router.hostname_good = Router.hostname
            Router.hostname = Router.telnet_sessions_active(j).hostname
            temp_router.hostname = Router.telnet_sessions_active(j).hostname

            ' Both router copies record the session's router as the telnet destination before that
            ' router's form starts the session back toward this router.
            Router.Telnet_Destination = Router.telnet_sessions_active(j).router_num
            temp_router.Telnet_Destination = Router.telnet_sessions_active(j).router_num

            frmrouter(Router.telnet_sessions_active(j).router_num).Start_Telnet_Session(Router.my_router_number, 0)
            ' Clears any queued output so nothing prints after resuming.
            Router.show_output = ""
            Router.show_output_exist = False
        End If
    End Sub

    ''' <summary>
    ''' Checks the access list entry at line_num. A named port keyword (EqProtocol) takes precedence
    ''' over the entry's Protocol, and IP or IPV6 covers everything.
    ''' </summary>
    Public Function Is_Protocol_Covered_In_Access_List(ByRef acc_num As Short, ByRef line_num As Short, ByRef Protocol As String) As Boolean
        Dim protocol_type As String

        Is_Protocol_Covered_In_Access_List = False

        If Router.access_lists(acc_num).Entries.ElementAtOrDefault(line_num).EqProtocol <> "" Then
            protocol_type = Router.access_lists(acc_num).Entries.ElementAtOrDefault(line_num).EqProtocol
        Else
            protocol_type = Router.access_lists(acc_num).Entries.ElementAtOrDefault(line_num).Protocol
        End If

        If protocol_type = "IP" Or protocol_type = "IPV6" Then
            Is_Protocol_Covered_In_Access_List = True
            Exit Function
        End If

        ' For a port range, only a numeric protocol inside the inclusive range matches, e.g. "25"
        ' against 20–30; a name such as "smtp" never does.
        If Router.access_lists(acc_num).Entries.ElementAtOrDefault(line_num).IsPortRange Then
            If IsNumeric(Protocol) Then
                If CInt(Protocol) >= Router.access_lists(acc_num).Entries.ElementAtOrDefault(line_num).RangeBeginProtocol And CInt(Protocol) <= Router.access_lists(acc_num).Entries.ElementAtOrDefault(line_num).RangeEndProtocol Then
                    Is_Protocol_Covered_In_Access_List = True
                Else
                    Is_Protocol_Covered_In_Access_List = False
                End If
            Else
                Is_Protocol_Covered_In_Access_List = False
            End If
            Exit Function
        End If

        ' Protocol is ByRef, so the caller's variable is lowercased too. Entry types are compared
        ' in upper case, and queried protocols in lower case.
        Protocol = LCase(Protocol)

        Select Case protocol_type
            Case "TCP"
                ' A TCP entry covers only these named services and port numbers; anything else,
                ' such as "22", is not covered.
                If Protocol = "telnet" Or Protocol = "23" Or Protocol = "21" Or Protocol = "ftp" Or Protocol = "80" Or Protocol = "www" Or Protocol = "bgp" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "UDP"
                If Protocol = "ntp" Or Protocol = "123" Or Protocol = "rip" Or Protocol = "tftp" Or Protocol = "69" Or Protocol = "dns" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "ICMP"
                If Protocol = "echo" Or Protocol = "echo-reply" Or Protocol = "ping" Or Protocol = "ping-reply" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "PING"
                If Protocol = "echo" Or Protocol = "ping" Or Protocol = "ping-reply" Or Protocol = "echo-reply" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "ECHO"
                If Protocol = "echo" Or Protocol = "ping" Or Protocol = "ping-reply" Or Protocol = "echo-reply" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "PING-REPLY"
                If Protocol = "ping-reply" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "BGP"
                If Protocol = "bgp" Or Protocol = "179" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "OSPF"
                If Protocol = "ospf" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "IGRP"
                If Protocol = "igrp" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "EIGRP"
                If Protocol = "eigrp" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            ' Unlike PING and ECHO entries, this one does not cover "ping-reply".
            Case "7"
                If Protocol = "echo" Or Protocol = "echo-reply" Or Protocol = "ping" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "TELNET"
                If Protocol = "telnet" Or Protocol = "23" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "23"
                If Protocol = "telnet" Or Protocol = "23" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            ' Service names and their port numbers are treated as the same thing in both
            ' directions, e.g. an "FTP" entry covers "ftp" and "21".
            Case "21"
                If Protocol = "ftp" Or Protocol = "21" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "FTP"
                If Protocol = "ftp" Or Protocol = "21" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "80"
                If Protocol = "www" Or Protocol = "80" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "179"
                If Protocol = "bgp" Or Protocol = "179" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "WWW"
                If Protocol = "www" Or Protocol = "80" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "TFTP"
                If Protocol = "tftp" Or Protocol = "69" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "69"
                If Protocol = "tftp" Or Protocol = "69" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "RIP"
                If Protocol = "rip" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "NTP"
                If Protocol = "ntp" Or Protocol = "123" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            Case "123"
                If Protocol = "ntp" Or Protocol = "123" Then
                    Is_Protocol_Covered_In_Access_List = True
                End If
            ' Any other type matches only an identical lowercased protocol, so "443" covers "443".
            ' A type containing upper-case letters can never match here.
            Case Else
                If protocol_type <> "" Then
                    If Protocol = protocol_type Then
                        Is_Protocol_Covered_In_Access_List = True
                    End If
                Else
                    Is_Protocol_Covered_In_Access_List = False
                End If
        End Select
    End Function
End Class
End Namespace
