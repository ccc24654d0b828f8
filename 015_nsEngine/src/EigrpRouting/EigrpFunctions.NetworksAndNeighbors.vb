' Filters and dispatches received EIGRP packets, and keeps a router's EIGRP configuration in step
' with its interfaces: network statements, router IDs, process start and stop, per-interface
' enablement and neighbor ageing. Per-AS state lives in router.rtr arrays keyed by the AS index,
' which is the position in eigrp_AS found by GetIndexOfEigrpAs. Each interface's eigrp_running and
' eigrp_enabled arrays use the same index. Configuration changes bring interfaces up with
' InterfaceUpAS or down with InterfaceDownAS, then broadcast UPDATE, plus QUERY when routes may
' have been lost. The loops treat interfaces as indices 1 through number_of_interfaces +
' number_of_Created_Interfaces, with created interfaces after the physical ones. Interfaces are
' only activated once the AS has a running router ID.
Imports nsEngine

Namespace EigrpRouting
Partial Friend Module EigrpFunctions

    ''' <summary>
    ''' Runs a received packet through a chain of gates: its own echoes, the receiving interface's
    ''' address, the AS lookup, the IPv6 process state, authentication and the interface's running
    ''' or passive state. Only then is it handed to the handler for its opcode. Any failed gate
    ''' returns silently, apart from the optional authentication debug line. interfaceIndex is
    ''' ByVal, so redirecting it to an SVI affects only this call and the handler it dispatches to.
    ''' </summary>
    Public Sub ProcessIncomingPacket(ByRef router As nsEngine.global.router_type, _
                   ByVal interfaceIndex As Integer, _
                   ByVal packet As nsEngine.global.EigrpPacket)

        Dim debugAll As Boolean = False

        ' A packet whose source is this interface's own address is the router's own transmission
        ' coming back and is dropped.
        If router.interface(interfaceIndex).ip_Address = packet.mSourceIP Then
            Exit Sub
        End If

        ' IPv6 packets skip the address check, because an IPv4 address on the interface is not
        ' required for them.
        If packet.mEigrpIPVersion <> Common.ChecksumMode.IPV6 Then
            ' The empty Then branch means an interface with its own IPv4 address is used as is.
            ' Only address-less interfaces go through the VLAN lookup below.
            If Not IsStringEmpty(router.interface(interfaceIndex).ip_Address) Then
            Else
                'find the SVI interface that corresponds to the vlan.
                If LCase(Left(router.Device_Type, 6)) = "switch" Then
                Else
                    ' A non-switch device cannot borrow an SVI address, so an address-less port on
                    ' it drops the packet.
                    Exit Sub
                End If

                ' On a switch port that is not switching, or one with no VLAN, nothing is
                ' redirected. The empty-address check further down then drops the packet.
                If LCase(Left(router.Device_Type, 6)) = "switch" And IsDeviceSwitchingOnInterface(router, interfaceIndex) = False Then
                Else
                    If IsStringEmpty(router.interface(interfaceIndex).vlan) Then
                    Else
                        Dim h As Integer
                        ' Scans from index number_of_interfaces upward for an interface whose
                        ' pretty name starts with "v" and whose VLAN matches the port's. For
                        ' example, a packet on a port in VLAN 10 is handled as if it arrived on
                        ' the Vlan interface carrying VLAN 10.
                        For h = router.number_of_interfaces To router.number_of_Created_Interfaces + router.number_of_interfaces
                            If LCase(Left(router.interface(h).interface_name_pretty, 1)) = "v" And router.interface(h).vlan = router.interface(interfaceIndex).vlan Then
                                GoTo ContinueIpProcess
                            End If
                        Next h
                        ' Reached only when no matching VLAN interface exists, so the packet has
                        ' nowhere to land.
                        Exit Sub
ContinueIpProcess:
                        ' From here on, every check and handler uses the SVI's index, address and
                        ' EIGRP flags rather than the physical port's.
                        interfaceIndex = h
                    End If
                End If
                ' Also catches an SVI that exists but has no IPv4 address yet.
                If IsStringEmpty(router.interface(interfaceIndex).ip_Address) Then
                    Exit Sub
                End If
            End If
        End If

        Dim eigrpAS As Integer = packet.mAS
        ' The AS is matched on both AS number and IP version, so IPv4 AS 1 and IPv6 AS 1 are
        ' separate processes.
        Dim indexOfEigrpAS As Integer = GetIndexOfEigrpAs(router, eigrpAS, packet.mEigrpIPVersion)

        If indexOfEigrpAS = -1 Then
            Exit Sub
        End If

        ' IPv4 processes pass straight through. IPv6 processes must have a running router ID and
        ' must be enabled, because StopEigrpProcess and a missing router ID leave an IPv6 AS
        ' present but inactive.
        If indexOfEigrpAS <> -1 AndAlso router.rtr.eigrp_AS(indexOfEigrpAS).ip_version <> Common.ChecksumMode.IPV6 Then
        Else
            If router.rtr.eigrp_running_router_id(indexOfEigrpAS) Is Nothing Then
                Exit Sub
            End If
            If router.rtr.eigrp_AS(indexOfEigrpAS).enabled Then
            Else
                Exit Sub
            End If
        End If

        'authentication
        If IsInterfaceAuthenticatingEigrp(router.interface(interfaceIndex), eigrpAS, packet.mEigrpIPVersion) = True OrElse _
            Not String.IsNullOrEmpty(packet.mIP_authentication_keychain.keychainName) Then

            ' Authentication is checked when the interface requires it for this AS, or when the
            ' packet carries a keychain name even though the interface does not. A packet that
            ' fails is always dropped; the opcode-specific lines only decide whether a debug
            ' message is written first.
            If Not EigrpAuthenticatePacket(router, interfaceIndex, packet.mIP_authentication_keychain, eigrpAS, packet.mEigrpIPVersion) Then
                If (router.DebugEigrp.mPacketAck Or debugAll) And packet.mOpcode = "ACK" Then
                    LogMessage(router, "EIGRP: " & router.interface(interfaceIndex).interface_name_pretty & ": ignored packet from " & packet.mSourceIP & ", opcode = 1 (missing authentication)")
                    Exit Sub
                End If
                If (router.DebugEigrp.mPacketHello Or debugAll) And packet.mOpcode = "HELLO" Then
                    LogMessage(router, "EIGRP: " & router.interface(interfaceIndex).interface_name_pretty & ": ignored packet from " & packet.mSourceIP & ", opcode = 5 (missing authentication)")
                    Exit Sub
                End If
                If (router.DebugEigrp.mPacketQuery Or debugAll) And packet.mOpcode = "QUERY" Then
                    LogMessage(router, "EIGRP: " & router.interface(interfaceIndex).interface_name_pretty & ": ignored packet from " & packet.mSourceIP & ", opcode = 3 (missing authentication)")
                    Exit Sub
                End If
                If (router.DebugEigrp.mPacketReply Or debugAll) And packet.mOpcode = "REPLY" Then
                    LogMessage(router, "EIGRP: " & router.interface(interfaceIndex).interface_name_pretty & ": ignored packet from " & packet.mSourceIP & ", opcode = 4 (missing authentication)")
                    Exit Sub
                End If
                If (router.DebugEigrp.mPacketUpdate Or debugAll) And packet.mOpcode = "UPDATE" Then
                    LogMessage(router, "EIGRP: " & router.interface(interfaceIndex).interface_name_pretty & ": ignored packet from " & packet.mSourceIP & ", opcode = 5 (missing authentication)")
                    Exit Sub
                End If
                ' Reached for a failed packet when no debug flag matched its opcode, so it is
                ' still dropped, just without logging.
                Exit Sub
            Else
                If router.DebugEigrp.mPacketAck Or router.DebugEigrp.mPacketHello Or router.DebugEigrp.mPacketQuery Or router.DebugEigrp.mPacketReply Or router.DebugEigrp.mPacketUpdate Or debugAll Then
                    ' Reports the key ID from Keys(1) of the packet's keychain, so that entry must
                    ' exist whenever a packet passes authentication.
                    LogMessage(router, "EIGRP: received packet with MD5 authentication, key id = " & packet.mIP_authentication_keychain.Keys(1).keyID)
                End If
            End If
        End If

        ' Packets are only processed on interfaces already attached to this AS and not passive. A
        ' passive interface therefore never forms adjacencies from received hellos.
        If router.interface(interfaceIndex).eigrp_running(indexOfEigrpAS) = True AndAlso Not IsEigrpInterfacePassive(router, interfaceIndex, indexOfEigrpAS) Then
        Else
            Exit Sub
        End If

        ' Opcodes other than these five are ignored without logging.
        If packet.mOpcode = "HELLO" Then
            ProcessHelloPacket(router, interfaceIndex, packet, packet.mSourceIP, indexOfEigrpAS)

        ElseIf packet.mOpcode = "UPDATE" Then
            ProcessUpdatePacket(router, interfaceIndex, packet, packet.mSourceIP, indexOfEigrpAS)

        ElseIf packet.mOpcode = "ACK" Then
            ProcessAckPacket(router, interfaceIndex, packet, packet.mSourceIP, indexOfEigrpAS)

        ElseIf packet.mOpcode = "QUERY" Then
            ProcessQueryPacket(router, interfaceIndex, packet, packet.mSourceIP, indexOfEigrpAS)

        ElseIf packet.mOpcode = "REPLY" Then
            ProcessReplyPacket(router, interfaceIndex, packet, packet.mSourceIP, indexOfEigrpAS)

        End If

    End Sub


    ''' <summary>
    ''' Adds a network statement to the AS at asIndex, then attaches every newly covered interface.
    ''' A network given without a wildcard is stored in classful form with an empty wildcard. A
    ''' repeat of an existing network and wildcard pair changes nothing. Errors are logged with
    ''' NetSimLogError rather than raised.
    ''' </summary>
    Public Sub AddEigrpNetwork(ByRef router As nsEngine.global.router_type, _
                   ByVal asIndex As Integer, _
                   ByVal ip As String, _
                   Optional ByVal wildcard As String = "")

        Dim indexOfEigrpAS As Integer
        Dim network As String

        Dim InverseMask As String = String.Empty


        Try
            If asIndex < 0 Then
                Exit Sub
            End If

            ' Invalid addresses set the router's pending CLI output to the invalid-input message
            ' rather than raising an error.
            If Is_Ip_Valid(ip) = False Then
                router.show_output_exist = True
                router.show_output = vbNewLine & "% Invalid input detected at '^' marker."

                Exit Sub
            End If


            indexOfEigrpAS = asIndex
            network = get_classful_network(ip)

            ' The last argument may be a wildcard, or a subnet mask that gets inverted into one.
            ' Either way the network is reduced to the subnet address under that wildcard, so
            ' different host addresses in one subnet store the same entry.
            If wildcard <> "" Then
                If Is_Wildcard_Valid(wildcard) = False Then
                    If Is_Mask_Valid(wildcard) = True Then
                        InverseMask = InvertMask(wildcard)
                    Else
                        Invalid_Input()
                        Exit Sub
                    End If
                Else
                    InverseMask = wildcard
                End If
                network = Return_IP_Subnet_string(ip, InverseMask)
            Else
                InverseMask = ""
            End If

            Dim c As Integer
            ' Duplicate check: an entry counts as the same only if both network and wildcard
            ' match. The same network with a different wildcard is added as a new entry.
            For c = 0 To router.rtr.eigrp_number_of_routes(indexOfEigrpAS) - 1
                If network = router.rtr.eigrp_networks(indexOfEigrpAS, c) And InverseMask = router.rtr.eigrp_network_wcards(indexOfEigrpAS, c) Then
                    ' Jumps to the label at the end of the Try, so a duplicate neither adds
                    ' anything nor activates interfaces.
                    GoTo NextStep
                End If
            Next

            ' eigrp_networks and eigrp_network_wcards are parallel arrays. Incrementing the count
            ' first means count - 1 is the new slot.
            router.rtr.eigrp_number_of_routes(indexOfEigrpAS) = router.rtr.eigrp_number_of_routes(indexOfEigrpAS) + 1

            router.rtr.eigrp_networks(indexOfEigrpAS, router.rtr.eigrp_number_of_routes(indexOfEigrpAS) - 1) = network
            router.rtr.eigrp_network_wcards(indexOfEigrpAS, router.rtr.eigrp_number_of_routes(indexOfEigrpAS) - 1) = InverseMask
            router.rtr.eigrp_all_configured_networks(indexOfEigrpAS) = LTrim(router.rtr.eigrp_all_configured_networks(indexOfEigrpAS) & " " & Trim(network) & "_" & Trim(InverseMask))
            router.rtr.eigrp_enabled = True

            'foreach interface
            'if interface is one that is covered by a network statement
            'then start transmitting hellos
            Dim activated As Boolean = False

            ' Only interfaces with an IPv4 address that are not yet running this AS and are now
            ' covered are brought up. Interfaces already running are left alone.
            For h As Integer = 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
                If Not IsStringEmpty(router.interface(h).ip_Address) _
                    AndAlso router.interface(h).eigrp_running(indexOfEigrpAS) = False AndAlso eigrp_interface_should_be_attached_to_AS(router, h, indexOfEigrpAS) Then
                    activated = True
                    InterfaceUpAS(router, h, indexOfEigrpAS, False)
                End If
            Next

            If activated Then
                ' A single UPDATE is broadcast after all new interfaces are up, and only if at
                ' least one was attached.
                BroadcastEigrpPacketAS(router, indexOfEigrpAS, "UPDATE", True, "")
            End If

            Exit Sub
NextStep:

        Catch ex As Exception
            NetSimLogError("add_eigrp_network(...)", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Removes one network statement and detaches the interfaces it no longer covers. Each detached
    ''' interface first sends a hello, then leaves the AS. Afterwards a QUERY and an UPDATE go out
    ''' over the whole AS. Input is normalised exactly as in AddEigrpNetwork, so the same arguments
    ''' that added an entry remove it.
    ''' </summary>
    Public Sub RemoveEigrpNetwork(ByRef router As nsEngine.global.router_type, _
                   ByVal asIndex As Integer, _
                   ByVal ip As String, _
                   Optional ByVal wildcard As String = "")

        Dim packetBuilt As Boolean = False
        Dim found As Boolean

        Dim c As Integer
        Dim k As Integer

        Dim pkt As nsEngine.global.EigrpPacket

        Dim debugAll As Boolean = False

        Dim wCard As String = String.Empty

        Try
            Dim eth As New nsEngine.global.packet_type
            eth.Initialize()

            found = False

            If Not IsStringEmpty(wildcard) Then
                If Is_Wildcard_Valid(wildcard) = False Then
                    If Is_Mask_Valid(wildcard) = True Then
                        wCard = InvertMask(wildcard)
                    Else
                        Invalid_Input()
                        Exit Sub
                    End If
                Else
                    wCard = wildcard
                End If
                ip = Return_IP_Subnet_string(ip, wCard)
            Else
                ip = get_classful_network(ip)
                wCard = ""
            End If

            ' With no wildcard given, the first stored entry with the same network matches
            ' whatever its stored wildcard is. With a wildcard, both fields must match. A
            ' statement not found is a silent no-op.
            For c = 0 To router.rtr.eigrp_number_of_routes(asIndex) - 1
                If IsStringEmpty(wildcard) Then
                    If router.rtr.eigrp_networks(asIndex, c) = ip Then
                        found = True
                    End If
                Else
                    If router.rtr.eigrp_networks(asIndex, c) = ip And router.rtr.eigrp_network_wcards(asIndex, c) = wCard Then
                        found = True
                    End If
                End If


                If found = True Then GoTo NextStep
            Next

            Exit Sub
NextStep:

            ' Takes the stored wildcard of the matched entry before clearing it, so the token
            ' removed from the configured-networks string is the one actually stored. This matters
            ' when the caller gave no wildcard but the entry has one.
            wCard = router.rtr.eigrp_network_wcards(asIndex, c)
            router.rtr.eigrp_networks(asIndex, c) = ""
            router.rtr.eigrp_network_wcards(asIndex, c) = ""

            ' Shifts later entries down one place to close the gap, keeping the parallel arrays
            ' aligned. Removing index 1 of [A, B, C] gives [A, C] with count 2.
            For k = c To router.rtr.eigrp_number_of_routes(asIndex) - 2
                router.rtr.eigrp_networks(asIndex, k) = router.rtr.eigrp_networks(asIndex, k + 1)
                router.rtr.eigrp_network_wcards(asIndex, k) = router.rtr.eigrp_network_wcards(asIndex, k + 1)
            Next
            router.rtr.eigrp_number_of_routes(asIndex) = router.rtr.eigrp_number_of_routes(asIndex) - 1
            ' Removes the network_wildcard token with Replace, so any other token containing that
            ' exact text would also be affected. LTrim only strips leading spaces.
            router.rtr.eigrp_all_configured_networks(asIndex) = LTrim(Replace(router.rtr.eigrp_all_configured_networks(asIndex), Trim(ip) & "_" & Trim(wCard), ""))

            'foreach interface
            'if interface is one that was covered by the removed network statement
            'then stop transmitting goodbye connection-close hellos

            For f As Integer = 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
                ' packetBuilt is reset on every pass, so the hello packet is rebuilt for each
                ' interface rather than shared.
                packetBuilt = False

                If router.interface(f).eigrp_running(asIndex) = True Then
                    ' The coverage check runs against the already shortened list, so an interface
                    ' also covered by another remaining statement stays attached.
                    If Not eigrp_interface_should_be_attached_to_AS(router, f, asIndex) Then
                        If packetBuilt = False Then
                            eth.layer2_keepalive = False
                            eth.layer2_cdp.is_cdp_packet = False
                            eth.ip_dest_address = "224.0.0.10"
                            eth.layer3_protocol = "IP"
                            eth.layer4_protocol = "EIGRP"
                            pkt = eigrp_create_hello_ack_packet(router, asIndex)
                            eth.Eigrp = pkt
                            packetBuilt = True
                        End If
                        eth.layer2_protocol = router.interface(f).layer2_protocol
                        eth.layer2_address = router.interface(f).mac_address
                        eth.ip_source_address = router.interface(f).ip_Address
                        eth.source_interface = router.interface(f).interface_name_pretty
                        ' The checksum is a random value from Rand formatted as hex with a 0x
                        ' prefix, not a computed checksum.
                        eth.Eigrp.mChecksum = "0x" & Hex(Rand(65536, 0))
                        eth.Eigrp.mSourceIP = router.interface(f).ip_Address

                        If router.DebugEigrp.mPacketHello Or debugAll Then
                            LogMessages(router, GetSentHelloDebugLines(router, f, eth.Eigrp))
                        End If

                        If IsInterfaceAuthenticatingEigrp(router.interface(f), router.rtr.eigrp_AS(asIndex).as_num, router.rtr.eigrp_AS(asIndex).ip_version) = True Then
                            ' Uses the keychain named in the interface's EIGRP authentication
                            ' entry for this AS and IP version. If the lookup gives no keychain
                            ' name, the name NOSENDKEY is put in its place, so the packet still
                            ' carries an authentication marker.
                            eth.Eigrp.mIP_authentication_keychain = GetKeychainByName(router.key_chains, router.interface(f).eigrp_authentication(GetIndexOfEigrpAuthenticationByAS(router.interface(f).eigrp_authentication, router.rtr.eigrp_AS(asIndex).as_num, router.rtr.eigrp_AS(asIndex).ip_version)).keychainName)
                            If String.IsNullOrEmpty(eth.Eigrp.mIP_authentication_keychain.keychainName) Then
                                eth.Eigrp.mIP_authentication_keychain.keychainName = "NOSENDKEY"
                            End If
                        End If
                        SendPacketOutOfDevice(router, f, eth)
                        ' The hello is sent before InterfaceDownAS, while the interface is still
                        ' attached to the AS.
                        InterfaceDownAS(router, f, asIndex, False, "interface")
                    End If
                End If
            Next

            ' QUERY is broadcast before UPDATE, in the same order as DisableInterfaceEigrp and
            ' MaintainEigrpNeighbors.
            BroadcastEigrpPacketAS(router, asIndex, "QUERY", True, "")
            BroadcastEigrpPacketAS(router, asIndex, "UPDATE", True, "")

        Catch ex As Exception
            NetSimLogError("remove_eigrp_network(...)", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Attaches every interface not yet running this AS that
    ''' eigrp_interface_should_be_attached_to_AS accepts, then sends one UPDATE if anything changed.
    ''' Unlike AddEigrpNetwork, it does not require an IPv4 address, so IPv6-only interfaces can be
    ''' attached.
    ''' </summary>
    Private Sub ActivateMatchingInterfaces(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer)
        Dim activated As Boolean = False

        For k As Integer = 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
            If Not router.interface(k).eigrp_running(asIndex) = True Then
                If eigrp_interface_should_be_attached_to_AS(router, k, asIndex) Then
                    activated = True
                    InterfaceUpAS(router, k, asIndex, False)
                End If
            End If
        Next

        If activated Then
            BroadcastEigrpPacketAS(router, asIndex, "UPDATE", True, "")
        End If

    End Sub


    Public Sub SetRouterId(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer, ByVal routerId As String)
        ' The configured and running IDs get separate IPv4Address objects built from the same
        ' string. A later change to one therefore does not alter the other.
        router.rtr.eigrp_configured_router_id(asIndex) = New IPv4Address(routerId)
        router.rtr.eigrp_running_router_id(asIndex) = New IPv4Address(routerId)

        ' Setting an ID can be what enables a waiting process, so covered interfaces are brought
        ' up straight away.
        ActivateMatchingInterfaces(router, asIndex)

    End Sub

    Public Sub ClearRouterId(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer)
        ' Only the configured ID is cleared. The running ID stays, so the process keeps its
        ' current identity and the packet gates in ProcessIncomingPacket still pass.
        router.rtr.eigrp_configured_router_id(asIndex) = Nothing
    End Sub

    Public Sub StartEigrpProcess(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer)
        ' The enabled flag is set even without a router ID, so a later SetRouterId is what brings
        ' the interfaces up.
        router.rtr.eigrp_AS(asIndex).enabled = True
        If Not router.rtr.eigrp_running_router_id(asIndex) Is Nothing Then
            ActivateMatchingInterfaces(router, asIndex)
        Else
            'don't act on the command
        End If

    End Sub

    ''' <summary>
    ''' GOODBYE is broadcast before the process is disabled. Its interfaces then leave the AS
    ''' (InterfaceDownAS logs each neighbor down and drops it with its routes), so that a disabled
    ''' process takes no packets and StartEigrpProcess brings the interfaces up again.
    ''' </summary>
    Public Sub StopEigrpProcess(ByRef router As nsEngine.global.router_type, ByVal asIndex As Integer)
        BroadcastEigrpPacketAS(router, asIndex, "GOODBYE", False, "")

        For k As Integer = 1 To router.number_of_Created_Interfaces + router.number_of_interfaces
            If router.interface(k).eigrp_running(asIndex) Then InterfaceDownAS(router, k, asIndex, False)
        Next

        router.rtr.eigrp_AS(asIndex).enabled = False

    End Sub
    ''' <summary>
    ''' Marks the interface as enabled for this AS. It is attached immediately, with an UPDATE
    ''' broadcast, only if the AS has a running router ID and is enabled. Repeating the call on an
    ''' already enabled interface does nothing.
    ''' </summary>
    Public Sub EnableInterfaceEigrp(ByRef router As nsEngine.global.router_type, _
                   ByVal interfaceIndex As Integer, _
                   ByVal asIndex As Integer)
        If IsAsIndexValid(router, asIndex) Then
            If router.interface(interfaceIndex).eigrp_enabled(asIndex) = False Then
                router.interface(interfaceIndex).eigrp_enabled(asIndex) = True

                If router.rtr.eigrp_running_router_id(asIndex) IsNot Nothing AndAlso router.rtr.eigrp_AS(asIndex).enabled Then
                    InterfaceUpAS(router, interfaceIndex, asIndex, False)
                    BroadcastEigrpPacketAS(router, asIndex, "UPDATE", True, "")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Searches only the created interfaces for one of type IPV6 whose Parent_int_number equals
    ''' parentIndex. It returns the first match, or -1 if there is none.
    ''' </summary>
    Public Function FindIpv6InterfaceIndex(ByVal router As nsEngine.global.router_type, ByVal parentIndex As Integer) As Integer
        Dim result As Integer = -1
        For k As Integer = router.number_of_interfaces + 1 To router.number_of_interfaces + router.number_of_Created_Interfaces
            If router.interface(k).interface_type = "IPV6" Then
                If router.interface(k).Parent_int_number = parentIndex Then
                    result = k
                    Exit For
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' The reverse of EnableInterfaceEigrp: clears the flag, sends one hello, detaches the
    ''' interface, then broadcasts QUERY and UPDATE. Nothing happens if the interface was not
    ''' enabled for this AS or the AS index is invalid.
    ''' </summary>
    Public Sub DisableInterfaceEigrp(ByRef router As nsEngine.global.router_type, _
                   ByVal interfaceIndex As Integer, _
                   ByVal asIndex As Integer)

        Dim debugAll As Boolean = False

        Dim pkt As nsEngine.global.EigrpPacket
        Dim eth As New nsEngine.global.packet_type

        If IsAsIndexValid(router, asIndex) Then
            If router.interface(interfaceIndex).eigrp_enabled(asIndex) = True Then
                router.interface(interfaceIndex).eigrp_enabled(asIndex) = False

                eth.Initialize()

                eth.layer2_keepalive = False
                eth.layer2_cdp.is_cdp_packet = False
                ' The hello goes to the AS's own multicast address and carries the interface's
                ' IPv6 link-local address as its source, unlike the IPv4 hellos in
                ' RemoveEigrpNetwork.
                eth.ip_dest_address = router.rtr.eigrp_AS(asIndex).multicast_address
                eth.layer3_protocol = "IP"
                eth.layer4_protocol = "EIGRP"
                pkt = eigrp_create_hello_ack_packet(router, asIndex)
                eth.Eigrp = pkt
                eth.layer2_protocol = router.interface(interfaceIndex).layer2_protocol
                eth.layer2_address = router.interface(interfaceIndex).mac_address
                eth.ip_source_address = router.interface(interfaceIndex).ipv6_link_local
                eth.source_interface = router.interface(interfaceIndex).interface_name_pretty
                eth.Eigrp.mChecksum = "0x" & Hex(Rand(65536, 0))
                eth.Eigrp.mSourceIP = router.interface(interfaceIndex).ipv6_link_local

                If router.DebugEigrp.mPacketHello Or debugAll Then
                    LogMessages(router, GetSentHelloDebugLines(router, interfaceIndex, eth.Eigrp))
                End If

                If IsInterfaceAuthenticatingEigrp(router.interface(interfaceIndex), router.rtr.eigrp_AS(asIndex).as_num, router.rtr.eigrp_AS(asIndex).ip_version) = True Then
                    eth.Eigrp.mIP_authentication_keychain = GetKeychainByName(router.key_chains, router.interface(interfaceIndex).eigrp_authentication(GetIndexOfEigrpAuthenticationByAS(router.interface(interfaceIndex).eigrp_authentication, router.rtr.eigrp_AS(asIndex).as_num, router.rtr.eigrp_AS(asIndex).ip_version)).keychainName)
                    If String.IsNullOrEmpty(eth.Eigrp.mIP_authentication_keychain.keychainName) Then
                        eth.Eigrp.mIP_authentication_keychain.keychainName = "NOSENDKEY"
                    End If
                End If

                ' The hello is sent before InterfaceDownAS detaches the interface, and the
                ' authentication handling is the same as in RemoveEigrpNetwork.
                SendPacketOutOfDevice(router, interfaceIndex, eth)
                InterfaceDownAS(router, interfaceIndex, asIndex, False, "interface")
                BroadcastEigrpPacketAS(router, asIndex, "QUERY", True, "")
                BroadcastEigrpPacketAS(router, asIndex, "UPDATE", True, "")
            End If
        End If


    End Sub

    ''' <summary>
    ''' A VB Function returns its default value when it ends without a Return, so no match, or an
    ''' eigrp_AS of Nothing, yields False.
    ''' </summary>
    Public Function IsEigrpAsConfigured(ByVal router As nsEngine.global.router_type, _
                          ByVal asNumber As Integer, _
                          Optional ByVal ipVersion As Common.ChecksumMode = Common.ChecksumMode.IPV4) As Boolean
        Dim o As Integer
        If Not router.rtr.eigrp_AS Is Nothing Then
            For o = 0 To router.rtr.eigrp_AS.Count - 1
                If router.rtr.eigrp_AS(o).as_num = asNumber Then
                    If router.rtr.eigrp_AS(o).ip_version = ipVersion Then
                        Return True
                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Same lookup as the overload above, with AS number and IP version taken from the
    ''' configurator.
    ''' </summary>
    Public Function IsEigrpAsConfigured(ByVal router As nsEngine.global.router_type, _
                          ByVal config As IRouterConfigurator) As Boolean
        Dim o As Integer
        If Not router.rtr.eigrp_AS Is Nothing Then
            For o = 0 To router.rtr.eigrp_AS.Count - 1
                If router.rtr.eigrp_AS(o).as_num = config.as_num Then
                    If router.rtr.eigrp_AS(o).ip_version = config.ip_version Then
                        Return True
                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Returns the position in eigrp_AS of the entry matching both AS number and IP version. With
    ''' no match, a Nothing list or any exception, control falls past the Try to Return -1. Callers
    ''' use -1 as "not configured".
    ''' </summary>
    Public Function GetIndexOfEigrpAs(ByRef router As nsEngine.global.router_type, _
                          ByVal asNumber As Integer, _
                            Optional ByVal ipVersion As Common.ChecksumMode = Common.ChecksumMode.IPV4) As Integer
        Dim o As Integer
        Try

            If Not router.rtr.eigrp_AS Is Nothing Then
                For o = 0 To router.rtr.eigrp_AS.Count - 1
                    If router.rtr.eigrp_AS(o).as_num = asNumber Then
                        If router.rtr.eigrp_AS(o).ip_version = ipVersion Then
                            GoTo NextStep
                        End If
                    End If
                Next
            End If
            ' Exit Try skips the label, so an unmatched search reaches Return -1 rather than
            ' Return o.
            Exit Try

NextStep:

            Return o

        Catch ex As Exception
            NetSimLogError("GetIndexOfEigrpAS(...)", ex.ToString)
        End Try
        Return -1
    End Function


    ''' <summary>
    ''' Two parameter sets are equal only when all five K values match.
    ''' </summary>
    Public Function AreParametersEqual(ByRef first As nsEngine.global.EigrpPacketParameters, ByRef second As nsEngine.global.EigrpPacketParameters) As Boolean

        If first.mK1 <> second.mK1 Then Return False
        If first.mK2 <> second.mK2 Then Return False
        If first.mK3 <> second.mK3 Then Return False
        If first.mK4 <> second.mK4 Then Return False
        If first.mK5 <> second.mK5 Then Return False

        Return True

    End Function

    ''' <summary>
    ''' True only when every K value is 255.
    ''' </summary>
    Public Function AreParametersAllOnes(ByRef parameters As nsEngine.global.EigrpPacketParameters) As Boolean
        If parameters.mK1 = 255 AndAlso parameters.mK2 = 255 AndAlso parameters.mK3 = 255 AndAlso parameters.mK4 = 255 AndAlso parameters.mK5 = 255 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the index of the first neighbor in this AS's list with exactly this IP address
    ''' string. It returns -1 when there is none, or when any exception occurs, such as an
    ''' out-of-range asIndex.
    ''' </summary>
    Public Function GetIndexOfEigrpNeighbor(ByVal router As nsEngine.global.router_type, _
                          ByVal ipAddress As String, _
                          ByVal asIndex As Integer) As Integer
        Dim int As Integer
        Try
            For int = 0 To router.rtr.eigrp_neighbors(asIndex).Count - 1
                If router.rtr.eigrp_neighbors(asIndex)(int).ip_Address = ipAddress Then
                    GoTo NextStep
                End If
            Next
            Exit Try

NextStep:

            Return int

        Catch ex As Exception
            NetSimLogError("GetIndexOfEigrpNeighbor(...)", ex.ToString)

        End Try
        Return -1

    End Function

    ''' <summary>
    ''' Ages out neighbors in every AS and compacts each neighbor list in place. The loop copies
    ''' survivors down by the number of expired entries seen so far, then cuts the surplus entries
    ''' off the end. For example, with [A, B, C] and B expired, C is copied to slot 1, giving [A, C,
    ''' C], and one RemoveAt leaves [A, C]. Nothing is checked while eigrp_enabled is False.
    ''' </summary>
    Public Sub MaintainEigrpNeighbors(ByRef router As nsEngine.global.router_type)

        Dim i As Integer
        Dim j As Integer
        Dim expiredCount As Integer
        Dim debugAll As Boolean = False

        Dim rand_num As Integer

        Try

            If router.rtr.eigrp_enabled = True Then
                For i = 0 To router.rtr.eigrp_AS.Count - 1
                    expiredCount = 0
                    For j = 0 To router.rtr.eigrp_neighbors(i).Count - 1
                        'compare ticks
                        If Krang_Time - router.rtr.eigrp_neighbors(i)(j).lastHelloTime > router.rtr.eigrp_neighbors(i)(j).Hold_Time Then
                            expiredCount = expiredCount + 1

                            If (router.DebugEigrp.mNeighbor Or router.rtr.eigrp_log_neighbor_change(i) Or debugAll) Then
                                rand_num = Rand(994, 0)

                                If router.DebugEigrp.mNeighbor Or debugAll Then
                                    LogMessage(router, "EIGRP: Holdtime expired")
                                End If

                                If router.rtr.eigrp_log_neighbor_change(i) Or debugAll Then
                                    LogRouterEvent(router, "%DUAL-5-NBRCHANGE: IP-EIGRP(0) " & router.rtr.eigrp_AS(i).as_num & ": Neighbor " & router.rtr.eigrp_neighbors(i)(j).ip_Address & " (" & router.rtr.eigrp_neighbors(i)(j).interface & ") is down: holding time expired")
                                End If
                            End If

                            ' Entry j has not been overwritten yet, because survivors are only
                            ' copied into lower slots. NeighborDown and the GOODBYE send therefore
                            ' still see the expired neighbor's own data.
                            NeighborDown(router, i, j, False)
                            SendEigrpPacket(router, j, i, "GOODBYE", router.rtr.eigrp_neighbors(i)(j).ip_Address)
                        Else
                            ' With expiredCount 0, this copies an entry onto itself.
                            router.rtr.eigrp_neighbors(i)(j - expiredCount) = router.rtr.eigrp_neighbors(i)(j)
                        End If
                    Next

                    If expiredCount > 0 Then
                        For e As Integer = 1 To expiredCount
                            ' Removes one trailing slot per expired neighbor. After compaction
                            ' those slots only hold duplicates of surviving entries.
                            router.rtr.eigrp_neighbors(i).RemoveAt(router.rtr.eigrp_neighbors(i).Count - 1)
                        Next
                        ' QUERY then UPDATE is broadcast once per AS, however many neighbors
                        ' expired in this pass.
                        BroadcastEigrpPacketAS(router, i, "QUERY", True, "")
                        BroadcastEigrpPacketAS(router, i, "UPDATE", True, "")
                    End If

                    ' An AS left with no neighbors has its active routes removed, even when no
                    ' neighbor expired in this pass.
                    If router.rtr.eigrp_neighbors(i).Count = 0 Then
                        RemoveActiveRoutesAS(router, i)
                    End If
                Next
            End If

        Catch ex As Exception
            NetSimLogError("Maintain_Eigrp_Neighbors(...)", ex.ToString)
        End Try
    End Sub

End Module
End Namespace
