' Models EtherChannel link aggregation on a router or switch: it groups physical interfaces under
' port-channel interfaces, runs PAgP and LACP negotiation from received packets, picks LACP
' hot-standby members, chooses an outgoing member by hashing packet addresses, and renders the
' etherchannel show-command text. All state lives in pRouter.interface: each port channel sits in
' the index range PortChannelExists scans, and holds a 1-based Ports array of member interface
' indexes counted by NumberofPorts. NegotiateEtherchannelPacket and AddInterfaceToPortChannel
' write per-member negotiation fields and then call PortChannelRefreshInterfaceStates before
' PortChannelRefreshLacpStandbyInterfaces, because standby selection only ranks members the
' refresh has marked up. The forwarding path and the show functions then read port_state,
' successful_negotiation and lacp.standby_port to decide eligibility and flags.
Namespace nsEngine
Module Etherchannel

    ''' <summary>
    ''' Records in the group's port channel whether this router won the LACP priority comparison;
    ''' PortChannelRefreshLacpStandbyInterfaces reads LacpMaster to decide whether to rank members
    ''' itself or copy the neighbor's standby choices. When the group has no port channel,
    ''' PortChannelExists returns -1 and nothing is written.
    ''' </summary>
    Public Sub LacpSetMaster(ByRef pRouter As router_type, ByVal ChannelGroup As Integer, ByVal Master As Boolean)

        Dim portChannelInterfaceIndex As Integer

        portChannelInterfaceIndex = PortChannelExists(pRouter, ChannelGroup)
        If portChannelInterfaceIndex >= 0 Then

            pRouter.interface(portChannelInterfaceIndex).portChannel.LacpMaster = Master

        End If

    End Sub

    ''' <summary>
    ''' Sets lacp.standby_port on the members of one group. As slave it mirrors the neighbor's
    ''' verdict per port; as master it ranks up, negotiated members by LACP priority with interface
    ''' index as tie-breaker, keeps the best eight active and marks the rest standby. In the master
    ''' path, members that are not up and negotiated are left out of the ranking, so their
    ''' standby_port keeps whatever value it had.
    ''' </summary>
    Public Sub PortChannelRefreshLacpStandbyInterfaces(ByRef pRouter As router_type, ByVal ChannelGroup As Integer)

        Dim i As Integer
        Dim hotStandbyPorts() As Integer
        Dim portChannelIPorts() As Integer
        Dim portChannelInterfaceIndex As Integer
        Dim j As Integer
        Dim thisPort As Integer

        ' Slots 0 to 15 hold the ranking, best first. A value of 0 or less means an empty slot, so
        ' the ranking assumes member interface indexes are positive.
        ReDim hotStandbyPorts(16)

        ' Find the port channel interface and get the array of interface indicies for the bundles
        portChannelInterfaceIndex = PortChannelExists(pRouter, ChannelGroup)
        If portChannelInterfaceIndex >= 0 Then

            ' Ports is 1-based: entries 1 through NumberofPorts are member interface indexes,
            ' which is why every loop over it in this module starts at 1.
            portChannelIPorts = pRouter.interface(portChannelInterfaceIndex).portChannel.Ports

            ' If we are the slave, the standby port is whatever the neighbor chose
            If pRouter.interface(portChannelInterfaceIndex).portChannel.LacpMaster = False Then

                ' Loop through the ports on the bundle, and mark that ports standby status as whatever the neighbor said it is
                For thisPort = 1 To pRouter.interface(portChannelInterfaceIndex).portChannel.NumberofPorts
                    ' Slave path: every member, whatever its state, takes the
                    ' neighbor_is_standby_port value that NegotiateEtherchannelPacket last stored
                    ' from the partner's LACP packet.
                    pRouter.interface(portChannelIPorts(thisPort)).Etherchannel.lacp.standby_port = pRouter.interface(portChannelIPorts(thisPort)).Etherchannel.lacp.neighbor_is_standby_port
                Next

            Else

                ' We are the master, which means we pick who has the best priority for the standby port
                ' Loop through the ports in the port channel ports array
                For thisPort = 1 To pRouter.interface(portChannelInterfaceIndex).portChannel.NumberofPorts

                    ' We only check priorities of operational active ports
                    If pRouter.interface(portChannelIPorts(thisPort)).Etherchannel.port_state = "up" And pRouter.interface(portChannelIPorts(thisPort)).Etherchannel.successful_negotiation Then

                        ' Find where in the array we need to put this item to sort it
                        For i = 0 To 15

                            ' Make sure we have a priority set. 
                            If hotStandbyPorts(i) <= 0 Then

                                ' The array index is empty, lets toss our port in there and move on to the next one.
                                hotStandbyPorts(i) = portChannelIPorts(thisPort)
                                ' Slots fill from 0 upward and a port is only inserted ahead of a
                                ' worse entry, so the first empty slot reached means every filled
                                ' slot before it ranks better; the port goes at the end of the
                                ' filled range.
                                Exit For

                            ElseIf LacpComparePriorities(pRouter.interface(portChannelIPorts(thisPort)).Etherchannel.lacp.priority & ":" & portChannelIPorts(thisPort), pRouter.interface(hotStandbyPorts(i)).Etherchannel.lacp.priority & ":" & hotStandbyPorts(i)) = 1 Then

                                ' This priority is better than the existing one.  
                                ' Shift everything out of the way, and put ourselves in
                                For j = 15 To i + 1 Step -1
                                    ' The key passed to LacpComparePriorities is priority & ":" &
                                    ' interface index, so equal priorities fall back to comparing
                                    ' indexes numerically. For example 32768:3 against 32768:5
                                    ' returns 1, so port 3 is placed ahead of port 5. Shifting
                                    ' from slot 15 down to i+1 moves each lower-ranked entry back
                                    ' one place; whatever was in slot 15 is dropped when the list
                                    ' is full.
                                    hotStandbyPorts(j) = hotStandbyPorts(j - 1)
                                Next
                                ' Put this port in here.
                                hotStandbyPorts(i) = portChannelIPorts(thisPort)
                                ' Leaving the slot loop here keeps the port from being inserted a
                                ' second time further down. A port worse than all sixteen filled
                                ' slots is never placed and so keeps its earlier standby_port
                                ' value.
                                Exit For

                            End If

                        Next

                    End If

                Next

                ' Loop through the hot standby pots and call the lowest 8 as the active and the rest standby
                For i = 0 To 15

                    ' Empty slots are skipped, so only ranked ports have standby_port rewritten
                    ' here.
                    If hotStandbyPorts(i) > 0 Then
                        ' The eight best-ranked ports are active. With ten eligible members, slots
                        ' 0 to 7 get standby_port False and slots 8 and 9 get True.
                        If i < 8 Then
                            pRouter.interface(hotStandbyPorts(i)).Etherchannel.lacp.standby_port = False
                        Else

                            pRouter.interface(hotStandbyPorts(i)).Etherchannel.lacp.standby_port = True

                        End If
                    End If

                Next

            End If


        End If

    End Sub

    ''' <summary>
    ''' Clears the keep_alive_count of the port channel that the given member belongs to, as long as
    ''' that member counts as alive: a PAgP or LACP member must be up and negotiated, while a member
    ''' configured with mode "on" and no negotiating protocol clears the count regardless of its
    ''' state. The port channel must be found at an index above zero.
    ''' </summary>
    Public Sub PortChannelUpdateKeepalive(ByRef pRouter As router_type, ByVal physicalInterfaceIndex As Integer)

        ' Find which bundle this interface belongs to.
        Dim portChannelInterfaceIndex As Integer

        ' The member's own channel_group_number selects the port channel, so a member with no
        ' group, or a group without a port channel, leaves every count untouched.
        portChannelInterfaceIndex = PortChannelExists(pRouter, pRouter.interface(physicalInterfaceIndex).Etherchannel.channel_group_number)
        If portChannelInterfaceIndex > 0 Then

            ' We need to reset the keep alive to whatever.
            With pRouter.interface(physicalInterfaceIndex)

                ' The protocol check comes first, so a PAgP or LACP member that is not up and
                ' negotiated never falls through to the mode "on" branch.
                If .Etherchannel.channel_protocol = "pagp" Or .Etherchannel.channel_protocol = "lacp" Then

                    If .Etherchannel.port_state = "up" AndAlso .Etherchannel.successful_negotiation Then

                        pRouter.interface(portChannelInterfaceIndex).keep_alive_count = 0
                        If pRouter.interface(portChannelInterfaceIndex).protocol_state = "down" Then
                        End If

                    End If

                ElseIf .Etherchannel.mode = "on" Then

                    pRouter.interface(portChannelInterfaceIndex).keep_alive_count = 0
                    If pRouter.interface(portChannelInterfaceIndex).protocol_state = "down" Then
                    End If

                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Recomputes Etherchannel.port_state for every member of one group and the group's State text.
    ''' A member whose protocol_state is not up becomes "down"; a PAgP or LACP member becomes "up"
    ''' when its gc equals the port channel's GroupCapabilities and "suspended" otherwise; a mode
    ''' "on" member is forced up and negotiated. Transitions into and out of "up" are recorded as
    ''' the last bundled or unbundled port, and the channel is "Port-channel Ag-Inuse" when at least
    ''' one member ends up both up and negotiated.
    ''' </summary>
    Public Sub PortChannelRefreshInterfaceStates(ByRef pRouter As router_type, ByVal ChannelGroup As Integer)

        Dim i As Integer
        Dim portChannelInterfaceIndex As Integer
        Dim portChannelIPorts() As Integer
        Dim L3 As Boolean
        Dim pclbi As PortChannelLastBundled

        ' Find the port channel interface and get the array of interface indicies for the bundles
        portChannelInterfaceIndex = PortChannelExists(pRouter, ChannelGroup)
        If portChannelInterfaceIndex >= 0 Then

            ' The last-bundled record is read into pclbi, updated inside the loop and assigned
            ' back to LastBundledInfo once the loop ends; if several members change state in one
            ' pass, the last one in Ports order is what is kept.
            pclbi = pRouter.interface(portChannelInterfaceIndex).portChannel.LastBundledInfo
            portChannelIPorts = pRouter.interface(portChannelInterfaceIndex).portChannel.Ports
            ' Loop through all the interfaces in the bundle
            For i = 1 To pRouter.interface(portChannelInterfaceIndex).portChannel.NumberofPorts
                ' enable the port if available
                If pRouter.interface(portChannelIPorts(i)).protocol_state = "up" Then

                    ' Only members whose own protocol_state is up reach the protocol checks; PAgP
                    ' and LACP members are judged here by group capabilities, while negotiation
                    ' success itself is set by NegotiateEtherchannelPacket.
                    If pRouter.interface(portChannelIPorts(i)).Etherchannel.channel_protocol = "pagp" Or pRouter.interface(portChannelIPorts(i)).Etherchannel.channel_protocol = "lacp" Then

                        ' Ok, we know that the protocol of the port channel and interface match, 
                        ' but to in order to safely bundle, the step will need to make sure that it matches who they 
                        ' negotiated with.
                        If pRouter.interface(portChannelIPorts(i)).Etherchannel.gc = pRouter.interface(portChannelInterfaceIndex).portChannel.GroupCapabilities Then

                            ' The index is recorded only on a change into "up", so refreshing an
                            ' already bundled member does not move the last-bundled marker.
                            If pRouter.interface(portChannelIPorts(i)).Etherchannel.port_state <> "up" Then
                                pclbi.LastBundledPortIndex = portChannelIPorts(i)
                            End If
                            pRouter.interface(portChannelIPorts(i)).Etherchannel.port_state = "up"
                            If pRouter.interface(portChannelIPorts(i)).Etherchannel.successful_negotiation Then
                                ' L3 needs just one member that is both up and negotiated; a
                                ' member that matched gc but has not finished negotiating is
                                ' marked up yet does not by itself put the channel in use.
                                L3 = True
                            End If

                        Else

                            If pRouter.interface(portChannelIPorts(i)).Etherchannel.port_state = "up" Then
                                pclbi.LastUnbundledPortIndex = portChannelIPorts(i)
                            End If
                            ' A gc mismatch suspends the member even if it had negotiated, and if
                            ' it was up it becomes the last unbundled port.
                            ' EtherchannelSelectInterfaceToSendPacket skips suspended members.
                            pRouter.interface(portChannelIPorts(i)).Etherchannel.port_state = "suspended"

                        End If

                        If pRouter.interface(portChannelIPorts(i)).Etherchannel.channel_protocol = "lacp" Then
                        End If

                    ElseIf pRouter.interface(portChannelIPorts(i)).Etherchannel.mode = "on" Then

                        ' Mode "on" has no partner to negotiate with, so successful_negotiation is
                        ' forced True here. A member with protocol_state up that is neither
                        ' PAgP/LACP nor mode "on" matches neither branch and keeps its previous
                        ' port_state.
                        pRouter.interface(portChannelIPorts(i)).Etherchannel.successful_negotiation = True
                        If pRouter.interface(portChannelIPorts(i)).Etherchannel.port_state <> "up" Then
                            pclbi.LastBundledPortIndex = portChannelIPorts(i)
                        End If
                        pRouter.interface(portChannelIPorts(i)).Etherchannel.port_state = "up"

                    End If

                Else
                    ' An interface whose protocol_state is not up is taken out of the bundle as
                    ' "down", and counts as the last unbundled port only if it was up before this
                    ' pass.
                    If pRouter.interface(portChannelIPorts(i)).Etherchannel.port_state = "up" Then
                        pclbi.LastUnbundledPortIndex = portChannelIPorts(i)
                    End If
                    pRouter.interface(portChannelIPorts(i)).Etherchannel.port_state = "down"


                End If
            Next

            pRouter.interface(portChannelInterfaceIndex).portChannel.LastBundledInfo = pclbi
            ' L3Refresh
            If L3 Then
                ' Example: three members where one is up and negotiated and two are down gives
                ' Ag-Inuse; if all three are suspended or down the State is Ag-Not-Inuse.
                pRouter.interface(portChannelInterfaceIndex).portChannel.State = "Port-channel Ag-Inuse"
            Else
                pRouter.interface(portChannelInterfaceIndex).portChannel.State = "Port-channel Ag-Not-Inuse"
            End If

        End If

    End Sub

    ' physicalInterfaceIndex is an index of the interface on which the packet came
    Public Function EtherchannelSelectInterfaceToSendPacket( _
                    ByRef pRouter As router_type, _
                    ByVal pPacket As packet_type, _
                    ByVal ChannelGroup As Integer) As Integer

        ' Chooses the member interface a packet leaves on. Eligible members are gathered in Ports
        ' order into indexOfIntToUse starting at index 1, the packet's addresses are hashed per
        ' the switch's port_channel_load_balance setting, only the low bits needed for the member
        ' count are kept, and that number modulo the member count picks the slot. Returns -1 when
        ' the group has no port channel or no eligible member; if an exception is caught it is
        ' logged and the function ends with the Integer default of 0.
        Try

            Dim num_active_interfaces As Integer
            Dim i As Integer
            Dim hashValue As String
            Dim hash As Integer
            Dim portChannelInterfaceIndex As Integer
            Dim portChannelInterface As PortChannelInterface
            Dim bundledIPorts() As Integer
            Dim indexOfIntToUse() As Integer
            Dim intTouse As Integer

            ' -1 is the result callers receive when no member can carry the packet.
            intTouse = -1

            ' Convert the index of the interface that came in to port channel port
            portChannelInterfaceIndex = PortChannelExists(pRouter, ChannelGroup)
            ' Checked before touching pRouter.interface, because PortChannelExists returns -1 for
            ' an unknown group.
            If portChannelInterfaceIndex < 0 Then
                Return intTouse
            End If
            portChannelInterface = pRouter.interface(portChannelInterfaceIndex).portChannel
            num_active_interfaces = 0
            ' loop through the channel, find all bundled interfaces
            If (Not portChannelInterface Is Nothing) Then
                If portChannelInterface.NumberofPorts > 0 Then

                    ' Get the array of physical interfaces that are part of the port channel
                    bundledIPorts = portChannelInterface.Ports

                    ' Loop through all the interfaces in the bundle
                    For i = 1 To portChannelInterface.NumberofPorts

                        ' A member is eligible when its protocol_state is up, it is negotiated
                        ' (mode "on" ports are marked negotiated by
                        ' PortChannelRefreshInterfaceStates), it is not suspended, and it is not
                        ' an LACP hot-standby port.
                        If pRouter.interface(bundledIPorts(i)).protocol_state = "up" AndAlso pRouter.interface(bundledIPorts(i)).Etherchannel.port_state <> "suspended" Then

                            If pRouter.interface(bundledIPorts(i)).Etherchannel.successful_negotiation Then

                                ' The Or lets every non-LACP member through and filters LACP
                                ' members on standby_port, so hot-standby links receive no
                                ' traffic.
                                If pRouter.interface(bundledIPorts(i)).Etherchannel.channel_protocol <> "lacp" Or Not pRouter.interface(bundledIPorts(i)).Etherchannel.lacp.standby_port Then
                                    ' We have an available bundled interface
                                    num_active_interfaces = num_active_interfaces + 1
                                    ' ReDim Preserve grows the array by one per eligible member;
                                    ' slot 0 is never filled, so members sit at 1 through
                                    ' num_active_interfaces to match the hash + 1 lookup below.
                                    ReDim Preserve indexOfIntToUse(num_active_interfaces)
                                    indexOfIntToUse(num_active_interfaces) = bundledIPorts(i)
                                End If

                            End If

                        End If

                    Next

                End If

            End If

            ' If there is at least 1 interface in the port channel 
            If num_active_interfaces > 0 Then
                ' hash based on src-mac, dst-mac, src-ip, dst-ip or src-dst
                hashValue = EtherchannelComputeLoadBalanceHash(pPacket, pRouter.Switch.port_channel_load_balance)

                ' get the significant bits
                hashValue = GetBinarySignificantDigits(hashValue, num_active_interfaces)

                ' convert it to decimal
                hash = bin_to_dec(hashValue)

                ' mod it by number of interfaces
                If hash > 0 Then
                    ' Example with three eligible members: two low bits are kept, so the hash
                    ' falls between 0 and 3; 3 Mod 3 is 0, so both 0 and 3 select
                    ' indexOfIntToUse(1), while 1 selects slot 2 and 2 selects slot 3. A hash of 0
                    ' skips the Mod and also picks slot 1.
                    hash = hash Mod num_active_interfaces
                End If

                ' send, and return what was sent
                intTouse = indexOfIntToUse(hash + 1)

            End If

            Return intTouse

        Catch ex As Exception
            LogError(ex.ToString, "EtherchannelSelectInterfaceToSendPacket")
        End Try

    End Function

    ''' <summary>
    ''' Builds a string of 0 and 1 digits from the packet addresses the load-balance method names.
    ''' Single-address methods return that address's bits directly; src-dst methods return the
    ''' bitwise XOR of source and destination. not_configured, or any other value, falls to Case
    ''' Else and uses the source MAC, matching what ShowEtherchannelLoadBalance reports.
    ''' </summary>
    Public Function EtherchannelComputeLoadBalanceHash( _
                    ByVal pPacket As packet_type, _
                    ByVal loadBalanceMethod As port_channel_load_balance_enum) As String

        Dim addressBasis1 As String = String.Empty
        Dim addressBasis2 As String = String.Empty
        Dim returnVal As String

        ' determine 2 addresses on which we will compute, given the addressing type
        Select Case loadBalanceMethod

            Case port_channel_load_balance_enum.dst_ip
                addressBasis1 = IpAsBinary(pPacket.ip_dest_address)

            Case port_channel_load_balance_enum.dst_mac
                addressBasis1 = MacAsBinary(pPacket.layer2_dest_mac)

            Case port_channel_load_balance_enum.src_dst_ip
                addressBasis1 = IpAsBinary(pPacket.ip_source_address)
                addressBasis2 = IpAsBinary(pPacket.ip_dest_address)

            Case port_channel_load_balance_enum.src_dst_mac
                addressBasis1 = MacAsBinary(pPacket.layer2_address)
                addressBasis2 = MacAsBinary(pPacket.layer2_dest_mac)


            Case port_channel_load_balance_enum.src_ip
                addressBasis1 = IpAsBinary(pPacket.ip_source_address)

            Case port_channel_load_balance_enum.src_mac
                addressBasis1 = MacAsBinary(pPacket.layer2_address)

            Case Else
                addressBasis1 = MacAsBinary(pPacket.layer2_address)

        End Select

        ' perform the hash
        If System.String.IsNullOrEmpty(addressBasis2) Then
            ' addressBasis2 stays empty for every single-address method, which is how the code
            ' tells them apart from the src-dst ones.
            returnVal = addressBasis1
        ElseIf (IsNumeric(addressBasis1) AndAlso IsNumeric(addressBasis2)) Then
            ' The XOR only runs when both strings pass IsNumeric, which a string made only of 0
            ' and 1 digits does.
            returnVal = XorBinaryStrings(addressBasis1, addressBasis2)
        End If

        Return returnVal

    End Function

    ''' <summary>
    ''' XORs two bit strings character by character after left-padding the shorter one with zeros,
    ''' so addresses converted to different bit lengths still line up at their low bits. Example:
    ''' "101" and "11" become "101" and "011", giving "110".
    ''' </summary>
    Private Function XorBinaryStrings(ByVal first As String, ByVal second As String) As String
        Dim length As Integer = Math.Max(first.Length, second.Length)
        first = first.PadLeft(length, "0"c)
        second = second.PadLeft(length, "0"c)
        Dim result As New System.Text.StringBuilder(length)
        For k As Integer = 0 To length - 1
            If first(k) = second(k) Then
                result.Append("0"c)
            Else
                result.Append("1"c)
            End If
        Next
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Keeps just the trailing bits the member count needs: one bit for up to 2 members, two for 3
    ''' or 4, three for 5 to 8. Example: an address ending in 0110 with 4 members yields "10". The
    ''' kept bits can address more slots than there are members, so the caller still applies Mod.
    ''' </summary>
    Public Function GetBinarySignificantDigits( _
                    ByVal binaryAddress As String, _
                    ByVal numberOfPorts As Integer) As String

        Dim returnValue As String

        If numberOfPorts <= 2 Then
            ' We only look at the last bit
            returnValue = Right(binaryAddress, 1)
        ElseIf numberOfPorts <= 4 Then
            ' We check the last 2 bits
            returnValue = Right(binaryAddress, 2)
        ElseIf numberOfPorts <= 8 Then
            ' We check the last 3 bits
            returnValue = Right(binaryAddress, 3)
        End If

        GetBinarySignificantDigits = returnValue

    End Function

    ''' <summary>
    ''' Removes the dots from a MAC address and passes each remaining character on its own to
    ''' hex_to_bin, joining the results in order. Dotted and undotted forms of the same address
    ''' therefore give the same bit string.
    ''' </summary>
    Public Function MacAsBinary(ByVal macAddress As String) As String
        Dim newMacAddr As String = String.Empty
        Dim returnBinary As String
        Dim i As Integer
        Dim nextPiece As String

        ' first, get rid of the periods, with no hex it means we can just appends
        returnBinary = Replace(macAddress, ".", "")

        ' account for possibility of address without periods
        ' concoct a converter that takes hex to binary
        For i = 1 To Len(returnBinary)
            nextPiece = hex_to_bin(Mid(returnBinary, i, 1))
            newMacAddr = newMacAddr & nextPiece
        Next

        MacAsBinary = newMacAddr

    End Function

    Public Function IpAsBinary(ByVal ipaddress As String) As String

        Dim newIpAddress As String

        ' convert the ip address to an integer
        If IPv4Address.IsValidAddress(ipaddress) = False Then
            ipaddress = "0.0.0.0"
        End If

        Dim ips As Double
        ips = IPv4Address.AddressToDecimal(ipaddress)

        newIpAddress = DecimalToBinary(ips, 8)

        IpAsBinary = newIpAddress

    End Function

    ''' <summary>
    ''' Writes a non-negative value as a bit string at least NoOfBits long, widening in steps of 8
    ''' until the value fits. Each pass masks one bit with CLng(DeciValue) And 2^Mask, divides it
    ''' down to 0 or 1 and prepends it, so bits are built from least to most significant. Example:
    ''' 300 exceeds 255, so the width grows to 16 and the result is 0000000100101100. Any runtime
    ''' error jumps to L0 and returns "0".
    ''' </summary>
    Public Function DecimalToBinary(ByVal DeciValue As Double, Optional ByVal NoOfBits As Integer = 8) As String

        On Error GoTo L0

        Dim Mask As Long
        Dim BinaryVal As String = Nothing

        ' The following loop will make sure that the passed value
        ' is within the legal range

        While DeciValue > (2 ^ NoOfBits - 1)
            NoOfBits += 8
        End While


        For Mask = 0 To NoOfBits - 1
            BinaryVal = (CLng(DeciValue) And ((2 ^ Mask))) / (2 ^ Mask) & BinaryVal
        Next

        ' You will end up with in the BinaryVal a string with length 
        ' of NoBits with the binary conversion

        Return BinaryVal

L0:
        Return "0"

    End Function

    ''' <summary>
    ''' Reports whether a physical interface is currently carrying traffic for its group: its
    ''' port_state must be "up", a PAgP or LACP member must also have negotiated, and its index must
    ''' appear among its port channel's Ports. When portChannelNumber is above zero the interface
    ''' must also belong to that group; the default -1 skips that test. Hot-standby status is not
    ''' consulted, so an LACP standby member that is up and negotiated counts as active here.
    ''' </summary>
    Public Function IsInterfaceActiveInChannelGroup( _
                    ByRef pRouter As router_type, _
                    ByVal interfaceIndex As Integer, _
                    Optional ByVal portChannelNumber As Integer = -1) As Boolean

        Dim piPorts() As Integer
        Dim thisPort As Integer
        Dim portChannelInterfaceIndex As Integer
        Dim portChannelInterface As PortChannelInterface

        ' Starts False so any path that falls out of the checks, including an interface missing
        ' from Ports, reports inactive.
        IsInterfaceActiveInChannelGroup = False

        ' if ChannelGroup is given check that it fits
        If portChannelNumber > 0 AndAlso _
            pRouter.interface(interfaceIndex).Etherchannel.channel_group_number <> portChannelNumber Then
            Return False
        End If

        ' Check to see if the interface and protocol are up
        If pRouter.interface(interfaceIndex).Etherchannel.port_state <> "up" Then
            Return False
        End If

        If pRouter.interface(interfaceIndex).Etherchannel.channel_protocol = "pagp" Or pRouter.interface(interfaceIndex).Etherchannel.channel_protocol = "lacp" Then
            ' If the port has a protocol thats pagp/lacp need to make sure we have negotiated it.
            If pRouter.interface(interfaceIndex).Etherchannel.successful_negotiation = False Then
                ' The state is not up, because we have not successfully negotiated
                Return False
            End If

        End If

        ' determine if the individual physical port is part of a bundle
        portChannelInterfaceIndex = PortChannelExists(pRouter, pRouter.interface(interfaceIndex).Etherchannel.channel_group_number)
        ' The group's port channel is only used when found at an index above zero; otherwise the
        ' function returns the initial False.
        If portChannelInterfaceIndex > 0 Then
            portChannelInterface = pRouter.interface(portChannelInterfaceIndex).portChannel
            If Not portChannelInterface Is Nothing Then
                If portChannelInterface.NumberofPorts > 0 Then

                    ' Make my PIPortsArray() of physical interface indicies
                    piPorts = portChannelInterface.Ports

                    ' Loop through all the interfaces in the bundle
                    For thisPort = 1 To portChannelInterface.NumberofPorts
                        ' set the interfaceIndex to be active
                        If piPorts(thisPort) = interfaceIndex Then
                            ' The interface is in the bundle and it is active
                            Return True
                        End If

                    Next
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Counts interfaces 1 to number_of_interfaces that IsInterfaceActiveInChannelGroup accepts for
    ''' the group, so only indexes in that range are considered. The Number of ports line in
    ''' GetPortChannelPortDetails shows this count rather than NumberofPorts.
    ''' </summary>
    Public Function GetNumberOfActiveInterfacesInChannelGroup( _
                    ByRef pRouter As router_type, _
                    ByVal portChannelNumber As Integer) As Integer

        Dim i As Integer
        Dim retVal As Integer
        For i = 1 To pRouter.number_of_interfaces
            If IsInterfaceActiveInChannelGroup(pRouter, i, portChannelNumber) Then
                retVal += 1
            End If
        Next

        GetNumberOfActiveInterfacesInChannelGroup = retVal
    End Function

    ''' <summary>
    ''' Finds the port-channel interface for a group number by scanning indexes from
    ''' number_of_interfaces through number_of_interfaces + number_of_Created_Interfaces for an
    ''' interface_type of "PORTCHANNEL" with a matching PortChannelNumber. Returns the first match
    ''' or -1; the callers in this module test the result before indexing pRouter.interface with it.
    ''' </summary>
    Public Function PortChannelExists( _
                    ByRef pRouter As router_type, _
                    ByVal portChannelNumber As Integer) As Integer

        Dim i As Integer
        PortChannelExists = -1

        For i = pRouter.number_of_interfaces To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            If pRouter.interface(i).interface_type = "PORTCHANNEL" Then
                If pRouter.interface(i).portChannel.PortChannelNumber = portChannelNumber Then
                    PortChannelExists = i
                    Exit For
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Adds a physical interface to a group's port channel, when one exists at an index above zero,
    ''' and brings the group up to date. GroupCapabilities is computed from the joining interface
    ''' while it is still empty, and when the member count becomes 1 the port channel adopts that
    ''' member's switching settings and protocol. Member states are then refreshed, followed by the
    ''' standby ranking for an LACP member.
    ''' </summary>
    Public Sub AddInterfaceToPortChannel( _
                    ByRef pRouter As router_type, _
                    ByVal portChannelNumber As Integer, _
                    ByVal interfaceIndex As Integer)

        Dim portChannelInterfaceIndex As Integer
        Dim portChannel As PortChannelInterface

        portChannelInterfaceIndex = PortChannelExists(pRouter, portChannelNumber)

        If portChannelInterfaceIndex > 0 Then

            portChannel = pRouter.interface(portChannelInterfaceIndex).portChannel
            ' GroupCapabilities is computed once, from whichever interface joins while it is
            ' empty; later joiners are compared against it in PortChannelRefreshInterfaceStates
            ' and suspended if their gc differs.
            If portChannel.GroupCapabilities = "" Then
                ' First time, GC value
                ' Must calculate the GC value.
                pRouter.interface(portChannelInterfaceIndex).portChannel.GroupCapabilities = _
                                PortChannelCalculateGCValue(pRouter, interfaceIndex)
            End If
            ' The local reference only served the empty check; all writes below go through
            ' pRouter.interface directly.
            portChannel = Nothing

            pRouter.interface(portChannelInterfaceIndex).portChannel.AddPort(interfaceIndex)

            ' When the count reads 1 after AddPort, the port channel takes on this member's VLAN,
            ' trunk, port-security and guard settings, so later members do not overwrite them.
            If pRouter.interface(portChannelInterfaceIndex).portChannel.NumberofPorts = 1 Then ' first one. Adopt the vlan values for storage
                pRouter.interface(portChannelInterfaceIndex).Switchport_Disabled = pRouter.interface(interfaceIndex).Switchport_Disabled
                pRouter.interface(portChannelInterfaceIndex).vlan = pRouter.interface(interfaceIndex).vlan
                pRouter.interface(portChannelInterfaceIndex).layer2_protocol = pRouter.interface(interfaceIndex).layer2_protocol
                ' Array.Copy copies as many STP_Int entries as the member has into the port
                ' channel's existing array, so the port channel's STP_Int must already be at least
                ' that long.
                System.Array.Copy(pRouter.interface(interfaceIndex).STP_Int, _
                                  pRouter.interface(portChannelInterfaceIndex).STP_Int, _
                                  pRouter.interface(interfaceIndex).STP_Int.Count)

                pRouter.interface(portChannelInterfaceIndex).trunk = pRouter.interface(interfaceIndex).trunk
                pRouter.interface(portChannelInterfaceIndex).trunk_encapsulation_Admin = pRouter.interface(interfaceIndex).trunk_encapsulation_Admin
                pRouter.interface(portChannelInterfaceIndex).trunk_encapsulation = pRouter.interface(interfaceIndex).trunk_encapsulation
                pRouter.interface(portChannelInterfaceIndex).mode = pRouter.interface(interfaceIndex).mode
                pRouter.interface(portChannelInterfaceIndex).port_secure_max_mac_count = pRouter.interface(interfaceIndex).port_secure_max_mac_count
                pRouter.interface(portChannelInterfaceIndex).trunk_non_negotiate = pRouter.interface(interfaceIndex).trunk_non_negotiate
                pRouter.interface(portChannelInterfaceIndex).BPDU_Guard_Enabled = pRouter.interface(interfaceIndex).BPDU_Guard_Enabled
                pRouter.interface(portChannelInterfaceIndex).port_security_enabled = pRouter.interface(interfaceIndex).port_security_enabled
                pRouter.interface(portChannelInterfaceIndex).Root_Guard_Enabled = pRouter.interface(interfaceIndex).Root_Guard_Enabled

                ' A channel_protocol other than pagp, lacp or empty matches no case and leaves
                ' Protocol as it was.
                Select Case pRouter.interface(interfaceIndex).Etherchannel.channel_protocol
                    Case "pagp"
                        pRouter.interface(portChannelInterfaceIndex).portChannel.Protocol = IPortChannelInterface.ePortChannelProtocol.pagp
                    Case "lacp"
                        pRouter.interface(portChannelInterfaceIndex).portChannel.Protocol = IPortChannelInterface.ePortChannelProtocol.lacp
                    Case ""
                        pRouter.interface(portChannelInterfaceIndex).portChannel.Protocol = IPortChannelInterface.ePortChannelProtocol.None
                End Select

            End If

            ' The refresh must come first, because the LACP ranking only considers members the
            ' refresh has left up.
            PortChannelRefreshInterfaceStates(pRouter, portChannelNumber)
            If pRouter.interface(interfaceIndex).Etherchannel.channel_protocol = "lacp" Then
                PortChannelRefreshLacpStandbyInterfaces(pRouter, portChannelNumber)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Removes the interface from the group's member list through DeletePort when the port channel
    ''' exists. Neither refresh routine is called here, so member port_state values and the
    ''' channel's State keep their last computed values until something refreshes the group.
    ''' </summary>
    Public Sub DeleteInterfaceFromPortChannel( _
                    ByRef pRouter As router_type, _
                    ByVal portChannelNumber As Integer, _
                    ByVal interfaceIndex As Integer)

        Dim portChannelInterfaceIndex As Integer

        portChannelInterfaceIndex = PortChannelExists(pRouter, portChannelNumber)

        If portChannelInterfaceIndex > 0 Then

            pRouter.interface(portChannelInterfaceIndex).portChannel.DeletePort(interfaceIndex)

        End If

    End Sub

    ''' <summary>
    ''' Produces the channel-group listing for every port channel in the scanned range. The protocol
    ''' string fixes the displayed limits: PAgP shows 8 ports and 1 port channel, LACP 16 and 16,
    ''' anything else 8 and 1. Group state prints L3 when the port channel's Switchport_Disabled is
    ''' True, L2 otherwise.
    ''' </summary>
    Public Function ShowEtherchannel(ByRef pRouter As router_type) As String
        Dim i As Integer
        Dim protocolName As String
        Dim maxNumOfPorts As Integer
        Dim maxNumOfPortChannels As Integer
        Dim ReturnString As String
        Dim portChannel As PortChannelInterface

        ReturnString = vbCrLf

        ReturnString = ReturnString & "                Channel-group listing:" & vbCrLf
        ReturnString = ReturnString & "                ----------------------" & vbCrLf

        For i = pRouter.number_of_interfaces To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces

            If pRouter.interface(i).interface_type = "PORTCHANNEL" Then

                portChannel = pRouter.interface(i).portChannel
                If Not (portChannel Is Nothing) Then

                    With portChannel

                        Select Case .ProtocolString.ToLower

                            Case "pagp"
                                protocolName = "PAgP"
                                maxNumOfPortChannels = 1
                                maxNumOfPorts = 8
                            Case "lacp"
                                protocolName = "LACP"
                                maxNumOfPortChannels = 16
                                maxNumOfPorts = 16
                            Case Else
                                protocolName = "   -"
                                maxNumOfPortChannels = 1
                                maxNumOfPorts = 8

                        End Select

                        ReturnString = ReturnString & vbCrLf & "Group: " & .PortChannelNumber & vbCrLf
                        ReturnString = ReturnString & "----------" & vbCrLf

                        ReturnString = ReturnString & "Group state = "
                        If pRouter.interface(i).Switchport_Disabled = True Then
                            ReturnString = ReturnString & "L3" & vbCrLf
                        Else
                            ReturnString = ReturnString & "L2" & vbCrLf
                        End If

                        ReturnString = ReturnString & "Ports: " & _
                                        Precision(CStr(.NumberofPorts), 4, "Left", " " _
                                        ) & "Maxports = " & maxNumOfPorts & vbCrLf
                        ReturnString = ReturnString & "Port-channels: 1 Max Port-channels = " & maxNumOfPortChannels & vbCrLf
                        ReturnString = ReturnString & "Protocol: " & protocolName & vbCrLf

                    End With
                End If
            End If

        Next

        ShowEtherchannel = ReturnString

    End Function

    ''' <summary>
    ''' Lists every interface that belongs to a group plus every port channel, in index order from 1
    ''' up to the last created interface. Port channels get the block from GetPortChannelPortDetails
    ''' on the same line as their name; members get the block from GetEtherchannelPortDetails
    ''' starting on the next line.
    ''' </summary>
    Public Function ShowInterfacesEtherchannel(ByRef pRouter As router_type) As String
        Dim i As Integer
        Dim ReturnString As String

        ReturnString = vbCrLf

        For i = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            If (pRouter.interface(i).Etherchannel.channel_group_number > 0) Or (pRouter.interface(i).interface_type = "PORTCHANNEL") Then
                ReturnString = ReturnString & "----" & vbCrLf
                ReturnString = ReturnString & pRouter.interface(i).interface_name_pretty & ":"
                If (pRouter.interface(i).interface_type = "PORTCHANNEL") Then
                    ReturnString = ReturnString & GetPortChannelPortDetails(pRouter, i)
                Else
                    ReturnString = ReturnString & vbCrLf & GetEtherchannelPortDetails(pRouter, i)
                End If
            End If
        Next

        ShowInterfacesEtherchannel = ReturnString

    End Function

    ''' <summary>
    ''' Lists the group block for each port channel, or only for the one whose PortChannelNumber
    ''' equals ChannelGroup when that is above zero; the default -1 shows them all.
    ''' </summary>
    Public Function ShowEtherchannelPortChannel(ByRef pRouter As router_type, _
                                Optional ByVal ChannelGroup As Integer = -1) As String

        Dim i As Integer
        Dim ReturnString As String
        Dim process As Boolean

        ReturnString = vbCrLf
        ReturnString = ReturnString & Space(16) & "Channel-group listing:" & vbCrLf
        ReturnString = ReturnString & Space(16) & "----------------------" & vbCrLf

        For i = pRouter.number_of_interfaces To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces

            If pRouter.interface(i).interface_type = "PORTCHANNEL" Then

                process = True
                If ChannelGroup > 0 Then
                    If ChannelGroup <> pRouter.interface(i).portChannel.PortChannelNumber Then
                        process = False
                    End If
                End If

                If process Then
                    ReturnString = ReturnString & vbCrLf
                    ReturnString = ReturnString & ShowEtherChannelPortChannelSpecific(pRouter, i)
                End If

            End If
        Next

        ShowEtherchannelPortChannel = ReturnString

    End Function

    ''' <summary>
    ''' Formats the header and detail block for the port channel at interfaceIndex. When that
    ''' interface has no portChannel object, ReturnString is never assigned and the function returns
    ''' Nothing.
    ''' </summary>
    Public Function ShowEtherChannelPortChannelSpecific(ByRef pRouter As router_type, _
                                            ByVal interfaceIndex As Integer) As String

        Dim portChannel As PortChannelInterface
        Dim ReturnString As String

        portChannel = pRouter.interface(interfaceIndex).portChannel
        If Not (portChannel Is Nothing) Then
            With portChannel
                ReturnString = "Group: " & .PortChannelNumber & vbCrLf
                ReturnString = ReturnString & "----------" & vbCrLf
                ReturnString = ReturnString & Space(16) & "Port-channels in the group:" & vbCrLf
                ReturnString = ReturnString & Space(16) & "---------------------------" & vbCrLf
                ReturnString = ReturnString & "Port-channel: " & getInterfaceNameShort(pRouter.interface(interfaceIndex).interface_name_pretty, 2) & vbCrLf
                ReturnString = ReturnString & "------------" & vbCrLf


                ReturnString = ReturnString & GetPortChannelPortDetails(pRouter, interfaceIndex)
            End With
        End If

        ShowEtherChannelPortChannelSpecific = ReturnString

    End Function

    ''' <summary>
    ''' Builds the detail block for one port channel. The port count comes from
    ''' GetNumberOfActiveInterfacesInChannelGroup and the hot-standby count from GetHotStandbyCount,
    ''' so neither is the raw NumberofPorts. The member table lists each physical interface
    ''' IsInterfaceActiveInChannelGroup accepts, with the same fixed columns on every row. The last
    ''' bundled and unbundled lines appear only when their time text is set.
    ''' </summary>
    Public Function GetPortChannelPortDetails(ByVal pRouter As router_type,
                                              ByVal interfaceIndex As Integer) As String
        Dim ReturnString As String

        Dim portChannel As PortChannelInterface

        portChannel = pRouter.interface(interfaceIndex).portChannel
        If Not (portChannel Is Nothing) Then

            With portChannel

                ReturnString = vbCrLf
                ReturnString = ReturnString & "Age of the Port-channel   = " & .Age & vbCrLf
                ReturnString = ReturnString & "Logical slot/port   = " & .LogicalSlotPort & Space(10)
                ReturnString = ReturnString & "Number of ports = " & GetNumberOfActiveInterfacesInChannelGroup(pRouter, .PortChannelNumber) & vbCrLf

                ReturnString = ReturnString & "GC" & Space(18) & "= " & .GroupCapabilities & Space(6) & "HotStandBy port = " & GetHotStandbyCount(pRouter, .PortChannelNumber) & vbCrLf

                ReturnString = ReturnString & "Port State" & Space(10) & "= " & .State & vbCrLf

                ReturnString = ReturnString & "Protocol" & Space(12) & "= "
                If .Protocol = IPortChannelInterface.ePortChannelProtocol.None Then
                    ReturnString = ReturnString & "    -" & vbCrLf
                Else
                    ReturnString = ReturnString & .ProtocolString & vbCrLf
                End If

                ReturnString = ReturnString & "Port security" & Space(7) & "= "
                If .PortSecurity = False Then
                    ReturnString = ReturnString & "Disabled"
                Else
                    ReturnString = ReturnString & "Enabled"
                End If
                ReturnString = ReturnString & vbCrLf

                ReturnString = ReturnString & "Ports in the Port-channel:" & vbCrLf & vbCrLf
                ReturnString = ReturnString & "Index   Load   Port     EC state        No of bits" & vbCrLf
                ReturnString = ReturnString & "------+------+------+------------------+-----------" & vbCrLf

                ' Scans physical interfaces rather than the Ports array, so rows follow interface
                ' index order.
                For i As Integer = 1 To pRouter.number_of_interfaces
                    If IsInterfaceActiveInChannelGroup(pRouter, i, .PortChannelNumber) Then
                        ReturnString = ReturnString & "  0     00     " & getInterfaceNameShort(pRouter.interface(i).interface_name_pretty, 2) & "    On/FEC" & Space(13) & "0" & vbCrLf
                    End If
                Next

                ReturnString = ReturnString & vbCrLf

                If .LastBundledInfo.LastBundledTime <> "" Then
                    ReturnString = ReturnString & "Time since last port bundled:    " & .LastBundledInfo.LastBundledTime
                    ReturnString = ReturnString & "    " & getInterfaceNameShort(pRouter.interface(.LastBundledInfo.LastBundledPortIndex).interface_name_pretty, 2)
                    ReturnString = ReturnString & vbCrLf
                End If
                If .LastBundledInfo.LastUnbundledTime <> "" Then
                    ReturnString = ReturnString & "Time since last port Un-bundled: " & .LastBundledInfo.LastUnbundledTime
                    ReturnString = ReturnString & "    " & getInterfaceNameShort(pRouter.interface(.LastBundledInfo.LastUnbundledPortIndex).interface_name_pretty, 2)
                    ReturnString = ReturnString & vbCrLf
                End If

            End With

        End If

        Return ReturnString

    End Function

    ''' <summary>
    ''' Builds the summary table. The group counts in the header include every port channel even
    ''' when ChannelGroup narrows the rows to one group. Each row shows the group number, the port
    ''' channel name with GetPortChannelFlags, the protocol, then every entry of Ports with its
    ''' GetPortChannelPortFlags letter, whatever the member's state.
    ''' </summary>
    Public Function ShowEtherchannelSummary(ByRef pRouter As router_type,
                                Optional ByVal ChannelGroup As Integer = -1) As String

        Dim numOfPortChannels As Integer
        Dim ReturnString As String
        Dim protocolName As String
        Dim i As Integer
        Dim process As Boolean

        ' Counted in a separate pass so the totals can be printed before the rows.
        For i = pRouter.number_of_interfaces To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            If pRouter.interface(i).interface_type = "PORTCHANNEL" Then
                numOfPortChannels += 1
            End If
        Next

        ReturnString = vbCrLf

        ReturnString = ReturnString & "Flags:  D - down" & Space(8) & "P - bundled in port-channel" & vbCrLf
        ReturnString = ReturnString & Space(8) & "I - stand-alone s - suspended" & vbCrLf
        ReturnString = ReturnString & Space(8) & "H - Hot-standby (LACP only)" & vbCrLf
        ReturnString = ReturnString & Space(8) & "R - Layer3" & Space(6) & "S - Layer2" & vbCrLf
        ReturnString = ReturnString & Space(8) & "U - in use" & Space(6) & "f - failed to allocate aggregator" & vbCrLf

        ReturnString = ReturnString & vbCrLf

        ReturnString = ReturnString & Space(8) & "M - not in use, minimum links not met" & vbCrLf
        ReturnString = ReturnString & Space(8) & "u - unsuitable for bundling" & vbCrLf
        ReturnString = ReturnString & Space(8) & "w - waiting to be aggregated" & vbCrLf
        ReturnString = ReturnString & Space(8) & "d - default port" & vbCrLf

        ReturnString = ReturnString & vbCrLf & vbCrLf
        ReturnString = ReturnString & "Number of channel-groups in use: " & numOfPortChannels & vbCrLf
        ReturnString = ReturnString & "Number of aggregators:" & Space(11) & numOfPortChannels & vbCrLf & vbCrLf

        ReturnString = ReturnString & "Group  Port-channel  Protocol    Ports" & vbCrLf
        ReturnString = ReturnString & "---------------------------------------------------------------" & vbCrLf

        For i = pRouter.number_of_interfaces To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            If pRouter.interface(i).interface_type = "PORTCHANNEL" Then

                process = True
                If ChannelGroup > 0 Then
                    If ChannelGroup <> pRouter.interface(i).portChannel.PortChannelNumber Then
                        process = False
                    End If
                End If

                If process Then

                    ReturnString = ReturnString & Precision(CStr(pRouter.interface(i).portChannel.PortChannelNumber), 7, "Left", " ")
                    ReturnString = ReturnString & Precision(getInterfaceNameShort(pRouter.interface(i).interface_name_pretty, 2) & "(" & _
                                GetPortChannelFlags(pRouter, i) & ")", 16, "Left", " ")

                    protocolName = pRouter.interface(i).portChannel.ProtocolString
                    ' An empty ProtocolString prints as a dash, with 9 passed to Precision instead
                    ' of the 10 used for a named protocol.
                    If protocolName = "" Then
                        ReturnString = ReturnString & Precision(" -  ", 9, "Left", " ")
                    Else
                        ReturnString = ReturnString & Precision(protocolName, 10, "Left", " ")
                    End If

                    Dim thesePorts() As Integer

                    thesePorts = pRouter.interface(i).portChannel.Ports
                    For n = 1 To pRouter.interface(i).portChannel.NumberofPorts
                        ReturnString = ReturnString & getInterfaceNameShort(pRouter.interface(thesePorts(n)).interface_name_pretty, 2)
                        ReturnString = ReturnString & "(" & GetPortChannelPortFlags(pRouter, thesePorts(n)) & ")"
                        ReturnString = ReturnString & Space(3)
                    Next

                    ReturnString = ReturnString & vbCrLf

                End If

            End If
        Next

        ShowEtherchannelSummary = ReturnString

    End Function

    ''' <summary>
    ''' For each port channel, prints a block for every physical interface whose
    ''' channel_group_number matches, bundled or not, using ShowEtherchannelPortSpecific.
    ''' </summary>
    Public Function ShowEtherchannelPort(ByVal pRouter As router_type) As String

        Dim i As Integer
        Dim ReturnString As String

        Dim portChannelNumber As Integer

        ReturnString = vbCrLf
        ReturnString = ReturnString & Space(16) & "Channel-group listing:" & vbCrLf
        ReturnString = ReturnString & Space(16) & "----------------------" & vbCrLf

        For i = pRouter.number_of_interfaces To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            If pRouter.interface(i).interface_type = "PORTCHANNEL" Then

                portChannelNumber = pRouter.interface(i).portChannel.PortChannelNumber
                ReturnString = ReturnString & "Group: " & portChannelNumber & vbCrLf
                ReturnString = ReturnString & "----------" & vbCrLf
                ReturnString = ReturnString & Space(16) & "Ports in the group:" & vbCrLf
                ReturnString = ReturnString & Space(16) & "-------------------" & vbCrLf

                For n = 1 To pRouter.number_of_interfaces
                    If pRouter.interface(n).Etherchannel.channel_group_number = portChannelNumber Then
                        ReturnString = ReturnString & ShowEtherchannelPortSpecific(pRouter, n)
                    End If
                Next

            End If
        Next

        ShowEtherchannelPort = ReturnString

    End Function

    ''' <summary>
    ''' Describes the configured load-balance method: the method name from
    ''' ReturnLoadBalanceStringFromEnum followed by which address is used for non-IP, IPv4 and IPv6
    ''' traffic. For the IP-based methods the Non-IP line names the corresponding MAC address
    ''' instead.
    ''' </summary>
    Public Function ShowEtherchannelLoadBalance(ByVal pRouter As router_type) As String

        Dim loadBalanceMethod As port_channel_load_balance_enum
        Dim nonIpAddressUsed As String = Nothing
        Dim ipv4AddressUsed As String = Nothing
        Dim ipv6AddressUsed As String = Nothing
        Dim result As String = vbCrLf

        loadBalanceMethod = pRouter.Switch.port_channel_load_balance

        ' convert the method to a string that will be output as a respons
        Select Case loadBalanceMethod

            Case port_channel_load_balance_enum.dst_ip
                nonIpAddressUsed = "Destination MAC address"
                ipv4AddressUsed = "Destination IP address"
                ipv6AddressUsed = "Destination IP address"


            Case port_channel_load_balance_enum.dst_mac
                nonIpAddressUsed = "Destination MAC address"
                ipv4AddressUsed = "Destination MAC address"
                ipv6AddressUsed = "Destination MAC address"


            Case port_channel_load_balance_enum.src_dst_ip
                nonIpAddressUsed = "Source XOR Destination MAC address"
                ipv4AddressUsed = "Source XOR Destination IP address"
                ipv6AddressUsed = "Source XOR Destination IP address"


            Case port_channel_load_balance_enum.src_dst_mac
                nonIpAddressUsed = "Source XOR Destination MAC address"
                ipv4AddressUsed = "Source XOR Destination MAC address"
                ipv6AddressUsed = "Source XOR Destination MAC address"


            Case port_channel_load_balance_enum.src_ip
                nonIpAddressUsed = "Source MAC address"
                ipv4AddressUsed = "Source IP address"
                ipv6AddressUsed = "Source IP address"


            Case port_channel_load_balance_enum.src_mac
                nonIpAddressUsed = "Source MAC address"
                ipv4AddressUsed = "Source MAC address"
                ipv6AddressUsed = "Source MAC address"


            Case Else
                ' not_configured, which ReturnLoadBalanceEnumFromString returns for unknown
                ' strings, reaches this branch; hashing uses the source MAC in that case.
                nonIpAddressUsed = "Source MAC address"
                ipv4AddressUsed = "Source MAC address"
                ipv6AddressUsed = "Source MAC address"


        End Select

        ' Put it all together
        result = result & "EtherChannel Load-Balancing Configuration:" & vbCrLf
        result = result & Space(8)
        ' For not_configured the method name is empty, so this line holds only the eight spaces.
        result = result & ReturnLoadBalanceStringFromEnum(loadBalanceMethod) & vbCrLf & vbCrLf

        result = result & "Etherchannel Load-Balancing Addresses Used Per-Protocol:" & vbCrLf
        result = result & "Non-IP: " & nonIpAddressUsed & vbCrLf
        result = result & "  IPV4: " & ipv4AddressUsed & vbCrLf
        result = result & "  IPV6: " & ipv6AddressUsed & vbCrLf

        ' return the string
        Return result

    End Function

    ''' <summary>
    ''' Prefixes GetEtherchannelPortDetails with a Port header carrying the short interface name.
    ''' </summary>
    Public Function ShowEtherchannelPortSpecific(ByVal pRouter As router_type, _
                                                 ByVal interfaceIndex As Integer) As String

        Dim returnString As String

        returnString = "Port: " & getInterfaceNameShort(pRouter.interface(interfaceIndex).interface_name_pretty, 2) & vbCrLf
        returnString = returnString & "------------" & vbCrLf & vbCrLf
        returnString = returnString & GetEtherchannelPortDetails(pRouter, interfaceIndex)

        Return returnString

    End Function

    ''' <summary>
    ''' Formats the detail block for one physical member: state, group, mode, port channel name, gc
    ''' and position in the bundle, then a PAgP or LACP section with local and partner rows. The
    ''' port channel is looked up through the member's own channel_group_number, and the bundle
    ''' position and port channel name are only printed when IsInterfaceActiveInChannelGroup accepts
    ''' the interface; otherwise 0 and null are shown.
    ''' </summary>
    Public Function GetEtherchannelPortDetails(ByVal pRouter As router_type, _
                                               ByVal interfaceIndex As Integer) As String

        Dim returnString As String
        Dim thisPort As Integer
        Dim neighborIndex As Integer

        ' find my bundle
        Dim piPortChannel As PortChannelInterface = Nothing
        Dim portChannelIndex As Integer = PortChannelExists(pRouter, pRouter.interface(interfaceIndex).Etherchannel.channel_group_number)

        ' piPortChannel stays Nothing when the member's group has no port channel at an index
        ' above zero.
        If portChannelIndex > 0 Then
            piPortChannel = pRouter.interface(portChannelIndex).portChannel
        End If

        ' Get my PIPortsArray() from the bundle
        Dim piPorts() As Integer
        If Not piPortChannel Is Nothing Then
            piPorts = piPortChannel.Ports
        End If

        ' determine port index within bundle
        Dim portIndex As Integer
        Dim portChannelProtocol As String

        returnString = "Port state    = " & GetPortStateString(pRouter, interfaceIndex) & vbCrLf
        returnString = returnString & "Channel group = " & pRouter.interface(interfaceIndex).Etherchannel.channel_group_number & Space(11)
        returnString = returnString & "Mode = " & GetFullProtocolModeString(pRouter.interface(interfaceIndex).Etherchannel.mode)

        If pRouter.interface(interfaceIndex).Etherchannel.channel_protocol = "pagp" Then
            returnString = returnString & " - " & GetProtocolModeTransmissionState(pRouter, interfaceIndex)
        End If

        returnString = returnString & "    Gccchange = "
        ' Gccchange is 0 for PAgP and LACP members and a dash for the rest; the GC field below
        ' follows the same split.
        If pRouter.interface(interfaceIndex).Etherchannel.channel_protocol = "pagp" Or pRouter.interface(interfaceIndex).Etherchannel.channel_protocol = "lacp" Then
            returnString = returnString & "0"
        Else
            returnString = returnString & " - "
        End If
        returnString = returnString & vbCrLf

        returnString = returnString & "Port-channel  = "
        If IsInterfaceActiveInChannelGroup(pRouter, interfaceIndex, pRouter.interface(interfaceIndex).Etherchannel.channel_group_number) Then
            returnString = returnString & getInterfaceNameShort(pRouter.interface(portChannelIndex).interface_name_pretty, 2) & Space(9)
        Else
            returnString = returnString & "null" & Space(7)
        End If

        If pRouter.interface(interfaceIndex).Etherchannel.channel_protocol = "pagp" Or pRouter.interface(interfaceIndex).Etherchannel.channel_protocol = "lacp" Then
            returnString = returnString & "GC   = " & pRouter.interface(interfaceIndex).Etherchannel.gc & Space(3)
        Else
            returnString = returnString & "GC   =   -" & Space(3)
        End If

        returnString = returnString & "Psuedo port-channel = "
        If portChannelIndex > 0 Then
            returnString = returnString & getInterfaceNameShort(pRouter.interface(portChannelIndex).interface_name_pretty, 2)
        End If
        returnString = returnString & vbCrLf

        returnString = returnString & "Port index    = "
        If IsInterfaceActiveInChannelGroup(pRouter, interfaceIndex, pRouter.interface(interfaceIndex).Etherchannel.channel_group_number) Then
            ' Position is the 1-based slot the interface holds in Ports, found by linear search.
            ' It is only searched when the interface is active, which means its port channel was
            ' found and piPorts was loaded from it.
            For thisPort = 1 To piPortChannel.NumberofPorts
                If interfaceIndex = piPorts(thisPort) Then
                    portIndex = thisPort
                    Exit For
                End If
            Next
            returnString = returnString & CStr(portIndex)
        Else
            returnString = returnString & "0"
        End If
        returnString = returnString & Space(11) & "Load = 0x00" & Space(2)

        portChannelProtocol = piPortChannel.ProtocolString
        If portChannelProtocol = "" Then
            returnString = returnString & "Protocol =    -" & vbCrLf & vbCrLf
        Else
            returnString = returnString & "Protocol = " & portChannelProtocol & vbCrLf & vbCrLf
        End If

        ' find your port index based on interface index
        If pRouter.interface(interfaceIndex).Etherchannel.channel_protocol = "pagp" Then

            ' PAgP section: the local row's flags and timers come from GetPagpPortStateFlags and
            ' GetPagpPortTimerFlags, and the state column is chosen by whether the interface is
            ' active in its group; the remaining columns are fixed text apart from the group
            ' number appended to the last one.
            returnString = returnString & "Flags:  S - Device is sending Slow hello.  C - Device is in Consistent state." & vbCrLf
            returnString = returnString & Space(8) & "A - Device is in Auto mode.        P - Device learns on physical port." & vbCrLf
            returnString = returnString & Space(8) & "d - PAgP is down." & vbCrLf
            returnString = returnString & "Timers: H - Hello timer is running.        Q - Quit timer is running." & vbCrLf
            returnString = returnString & "S - Switching timer is running.    I - Interface timer is running." & vbCrLf & vbCrLf

            returnString = returnString & "Local information:" & vbCrLf
            returnString = returnString & Space(32) & "Hello    Partner  PAgP     Learning  Group" & vbCrLf
            returnString = returnString & "Port     Flags State   Timers  Interval Count   Priority   Method  Ifindex" & vbCrLf

            returnString = returnString & getInterfaceNameShort(pRouter.interface(interfaceIndex).interface_name_pretty, 2) & Space(4)

            returnString = returnString & GetPagpPortStateFlags(pRouter, interfaceIndex) & Space(4)

            If IsInterfaceActiveInChannelGroup(pRouter, interfaceIndex, pRouter.interface(interfaceIndex).Etherchannel.channel_group_number) Then
                returnString = returnString & "U6/S7"
            Else
                returnString = returnString & "U1/S1"
            End If
            returnString = returnString & Space(3)

            returnString = returnString & GetPagpPortTimerFlags(pRouter, interfaceIndex) & Space(7)

            returnString = returnString & "30s" & Space(6)
            returnString = returnString & "1" & Space(7)
            returnString = returnString & "128" & Space(7)
            returnString = returnString & "Any" & Space(6)
            returnString = returnString & "500" & pRouter.interface(interfaceIndex).Etherchannel.channel_group_number
            returnString = returnString & vbCrLf & vbCrLf

            ' Partner information is printed only when the port is up and has negotiated; the
            ' partner name and port come from the first CDP neighbor whose incoming interface is
            ' this interface.
            If pRouter.interface(interfaceIndex).Etherchannel.port_state = "up" And pRouter.interface(interfaceIndex).Etherchannel.successful_negotiation Then
                returnString = returnString & "Partner's information:" & vbCrLf & vbCrLf
                ' should fail if we have not successfully negotated
                returnString = returnString & "          Partner              Partner          Partner         Partner Group" & vbCrLf
                returnString = returnString & "Port      Name                 Device ID        Port       Age  Flags   Cap." & vbCrLf
                For thisPort = 1 To pRouter.cdp_number_of_neighbors
                    If interfaceIndex = pRouter.cdp_neighbors(thisPort).incoming_interface_num Then
                        neighborIndex = thisPort
                        Exit For
                    End If

                Next

                returnString = returnString & getInterfaceNameShort(pRouter.interface(interfaceIndex).interface_name_pretty, 2) & Space(5)
                returnString = returnString & pRouter.cdp_neighbors(neighborIndex).cdp_packet.hostname & Space(15)
                returnString = returnString & pRouter.interface(interfaceIndex).Etherchannel.neighbor_device_id & Space(3)
                returnString = returnString & pRouter.cdp_neighbors(neighborIndex).cdp_packet.port_id & Space(5)
                returnString = returnString & cmds_show.Rand(30, 1) & "s "
                returnString = returnString & pRouter.interface(interfaceIndex).Etherchannel.pagp.partnerStateFlags & Space(5)
                returnString = returnString & Right(pRouter.interface(interfaceIndex).Etherchannel.gc, 5)
                returnString = returnString & vbCrLf & vbCrLf

                returnString = returnString & "Age of the port in the current state: " & vbCrLf

            End If


        ElseIf pRouter.interface(interfaceIndex).Etherchannel.channel_protocol = "lacp" Then

            ' LACP section: flags, state string and state hex come from the helpers below, and the
            ' local priority from the member's lacp.priority.
            returnString = returnString & "Flags:  S - Device is sending Slow LACPDUs   F - Device is sending fast LACPDUs." & vbCrLf
            returnString = returnString & "        A - Device is in active mode.        P - Device is in passive mode." & vbCrLf
            returnString = returnString & vbCrLf
            returnString = returnString & "Local information:" & vbCrLf
            returnString = returnString & "                            LACP port     Admin     Oper    Port        Port" & vbCrLf
            returnString = returnString & "Port      Flags   State     Priority      Key       Key     Number      State" & vbCrLf
            returnString = returnString & getInterfaceNameShort(pRouter.interface(interfaceIndex).interface_name_pretty, 2) & Space(5)
            returnString = returnString & GetLacpPortStateFlags(pRouter, interfaceIndex) & Space(5)
            returnString = returnString & GetLacpPortStateString(pRouter, interfaceIndex) & Space(6)
            returnString = returnString & pRouter.interface(interfaceIndex).Etherchannel.lacp.priority & Space(8)
            returnString = returnString & "0x3" & Space(6) & "0x3" & Space(5)
            returnString = returnString & "0x" & CStr(interfaceIndex + 1) & Space(7)
            returnString = returnString & GetLacpPortStateHex(pRouter, interfaceIndex)
            returnString = returnString & vbCrLf & vbCrLf

            ' Unlike the PAgP section, the partner row needs only successful_negotiation, not an
            ' up port_state; its values are the partner fields NegotiateEtherchannelPacket stored
            ' from the last LACP packet.
            If pRouter.interface(interfaceIndex).Etherchannel.successful_negotiation Then
                returnString = returnString & "Partner's information:" & vbCrLf & vbCrLf
                returnString = returnString & "                  LACP port                        Admin  Oper   Port    Port" & vbCrLf
                returnString = returnString & "Port      Flags   Priority  Dev ID          Age    key    Key    Number  State" & vbCrLf
                returnString = returnString & getInterfaceNameShort(pRouter.interface(interfaceIndex).interface_name_pretty, 2) & Space(5)
                returnString = returnString & pRouter.interface(interfaceIndex).Etherchannel.lacp.partnerStateFlags & Space(5)
                returnString = returnString & pRouter.interface(interfaceIndex).Etherchannel.lacp.partnerPortPriority & Space(5)
                returnString = returnString & pRouter.interface(interfaceIndex).Etherchannel.neighbor_device_id & Space(2)
                returnString = returnString & cmds_show.Rand(30, 2) & "s" & Space(4)
                returnString = returnString & "0x0" & Space(4) & "0x3" & Space(4)
                returnString = returnString & "0x" & CStr(pRouter.interface(interfaceIndex).Etherchannel.lacp.partnerPortNumber + 1) & Space(4)
                returnString = returnString & pRouter.interface(interfaceIndex).Etherchannel.lacp.partnerStateFlags
                returnString = returnString & vbCrLf & vbCrLf
            End If

            returnString = returnString & "Age of the port in the current state:" & vbCrLf

        End If

        Return returnString

    End Function

    ''' <summary>
    ''' Maps a member's state to the LACP state column: up and negotiated gives bndl, or hot-sby
    ''' when standby_port is set; up but not negotiated gives indep; suspended gives susp; anything
    ''' else gives down.
    ''' </summary>
    Public Function GetLacpPortStateString(ByVal pRouter As router_type, ByVal interfaceIndex As Integer) As String

        With pRouter.interface(interfaceIndex)
            If .Etherchannel.port_state = "up" Then
                If .Etherchannel.successful_negotiation Then
                    If .Etherchannel.lacp.standby_port Then
                        Return "hot-sby"
                    Else
                        Return "bndl"
                    End If
                Else
                    Return "indep"
                End If
            ElseIf .Etherchannel.port_state = "suspended" Then
                Return "susp"
            Else
                Return "down"
            End If
        End With

    End Function

    ''' <summary>
    ''' Builds the PAgP flag letters: d when not negotiated or S when negotiated, then A in auto
    ''' mode, then C when negotiated. A negotiated auto-mode port shows SAC and an unnegotiated
    ''' desirable port shows d. Non-PAgP ports get Nothing, which concatenates as an empty string.
    ''' </summary>
    Public Function GetPagpPortStateFlags(ByVal pRouter As router_type, ByVal interfaceIndex As Integer) As String

        Dim returnString As String

        With pRouter.interface(interfaceIndex)

            If .Etherchannel.channel_protocol = "pagp" Then

                If .Etherchannel.successful_negotiation = False Then
                    returnString = returnString & "d"
                Else
                    returnString = returnString & "S"
                End If

                If .Etherchannel.mode = "auto" Then
                    returnString = returnString & "A"
                End If

                If .Etherchannel.successful_negotiation Then
                    returnString = returnString & "C"
                End If

            End If

        End With

        Return returnString

    End Function

    ''' <summary>
    ''' PAgP timer letters: HQ in auto mode, H in any other mode; non-PAgP ports get Nothing.
    ''' </summary>
    Public Function GetPagpPortTimerFlags(ByVal pRouter As router_type, ByVal interfaceIndex As Integer) As String

        Dim returnString As String

        With pRouter.interface(interfaceIndex)

            If .Etherchannel.channel_protocol = "pagp" Then

                If .Etherchannel.mode = "auto" Then
                    returnString = returnString & "HQ"
                Else
                    returnString = returnString & "H"
                End If

            End If

        End With

        Return returnString

    End Function

    ''' <summary>
    ''' LACP flag letters: SP for passive mode, SA for every other mode; only LACP ports get any
    ''' letters.
    ''' </summary>
    Public Function GetLacpPortStateFlags(ByVal pRouter As router_type, ByVal interfaceIndex As Integer) As String

        Dim returnString As String

        With pRouter.interface(interfaceIndex)
            If .Etherchannel.channel_protocol = "lacp" Then

                If .Etherchannel.mode = "passive" Then
                    returnString = returnString & "SP"
                Else
                    returnString = returnString & "SA"
                End If

            End If

        End With

        Return returnString

    End Function

    ''' <summary>
    ''' Builds the LACP port-state column as text after 0x: an up active port gives 0x3D, an up port
    ''' in any other mode gives 0x3C, and a port that is not up gives 0x45. Non-LACP ports get just
    ''' 0x.
    ''' </summary>
    Public Function GetLacpPortStateHex(ByVal pRouter As router_type, ByVal interfaceIndex As Integer) As String

        Dim returnString As String

        returnString = "0x"

        With pRouter.interface(interfaceIndex)

            If .Etherchannel.channel_protocol = "lacp" Then

                If .Etherchannel.port_state = "up" Then
                    returnString = returnString & "3"
                    If .Etherchannel.mode = "active" Then
                        returnString = returnString & "D"
                    Else
                        returnString = returnString & "C"
                    End If
                Else
                    returnString = returnString & "45"
                End If

            End If

        End With

        Return returnString

    End Function

    ''' <summary>
    ''' Returns S1 for PAgP ports and an empty string otherwise; GetEtherchannelPortDetails only
    ''' calls it for PAgP ports.
    ''' </summary>
    Public Function GetProtocolModeTransmissionState(ByVal pRouter As router_type, ByVal interfaceIndex As Integer) As String

        Dim returnString As String

        With pRouter.interface(interfaceIndex)

            If .Etherchannel.channel_protocol = "pagp" Then
                returnString = returnString & "S1"
            Else
                returnString = ""
            End If

        End With

        Return returnString

    End Function

    ''' <summary>
    ''' Spells out a channel-group mode for display; an unknown or empty mode gives an empty string.
    ''' </summary>
    Public Function GetFullProtocolModeString(ByVal channelGroupMode As String) As String

        Select Case channelGroupMode

            Case "on"
                Return "On"
            Case "auto"
                Return "Automatic"
            Case "desirable"
                Return "Desirable"
            Case "active"
                Return "Active"
            Case "passive"
                Return "Passive"
            Case Else
                Return ""

        End Select

    End Function

    ''' <summary>
    ''' Returns the port state line for a physical member; port channels get Nothing. A suspended
    ''' member reads as not in bundle; an up member reads In-Bndl only when it uses PAgP, LACP or
    ''' mode on and has negotiated; other up members read as single-port bundles; everything else
    ''' reads Down Not-in-Bndl.
    ''' </summary>
    Public Function GetPortStateString(ByRef pRouter As router_type, ByVal interfaceIndex As Integer) As String

        If pRouter.interface(interfaceIndex).interface_type = "PORTCHANNEL" Then
            Return Nothing
        End If


        With pRouter.interface(interfaceIndex)

            If .Etherchannel.port_state = "suspended" Then
                Return "Up Cnt-bndl Suspend Not-in-Bndl"
            Else
                If .Etherchannel.port_state = "up" Then
                    If .Etherchannel.channel_protocol = "pagp" Or .Etherchannel.channel_protocol = "lacp" Or .Etherchannel.mode = "on" Then
                        If .Etherchannel.successful_negotiation Then
                            Return "Up Mstr In-Bndl"
                        Else
                            Return "Up Sngl-port-Bndl Mstr Not-in-Bndl"
                        End If
                    Else
                        Return "Up Sngl-port-Bndl Mstr Not-in-Bndl"
                    End If
                Else
                    Return "Down Not-in-Bndl"
                End If
            End If

        End With

    End Function

    ''' <summary>
    ''' Two-letter flag for a port channel: U or D from its protocol_state, then R when
    ''' Switchport_Disabled is True or S otherwise. An up port channel with switching enabled prints
    ''' US.
    ''' </summary>
    Public Function GetPortChannelFlags(ByRef pRouter As router_type, ByVal PortChannelInterfaceIndex As Integer) As String

        Dim L3 As String = "R"
        Dim L2 As String = "S"
        Dim up As String = "U"
        Dim down As String = "D"

        Dim port_up_down As String
        Dim L2L3 As String

        With pRouter.interface(PortChannelInterfaceIndex)

            If .protocol_state = "up" Then  'Check protocol state (2 state)
                port_up_down = up
            Else
                port_up_down = down
            End If

            If .Switchport_Disabled = True Then 'Says it's a routed interface
                L2L3 = L3
            Else
                L2L3 = L2 'Says it's an switched interface
            End If

            Return port_up_down & L2L3

        End With

    End Function

    Public Function GetPortChannelPortFlags(ByRef pRouter As router_type, ByVal interfaceIndex As Integer) As String

        Dim returnString As String
        Dim P As String = "P" 'Bundled in port-channel
        Dim I As String = "I" 'Stand-alone
        Dim s As String = "s" 'Suspended
        Dim H As String = "H" 'Hot-standby (LACP only)
        Dim w As String = "w" 'Waiting to be aggregated
        ' Other values of W indicate that the port is not properly configured for aggregation from the IEEE 802.3
        Dim defaultPort As String = "d" 'Default port (Non-HSRP port)
        Dim D As String = "D" 'Down

        returnString = ""

        Dim portChannel As PortChannelInterface
        Dim portChannelIndex As Integer
        Dim thisPort As Integer
        Dim portPosition As Integer

        ' find my bundle
        portChannelIndex = PortChannelExists(pRouter, pRouter.interface(interfaceIndex).Etherchannel.channel_group_number)
        If portChannelIndex > 0 Then
            portChannel = pRouter.interface(portChannelIndex).portChannel
        End If

        ' Get my array of ports from the bundle
        Dim piPorts() As Integer
        piPorts = portChannel.Ports

        ' find my index based on ifnum
        For portPosition = 1 To portChannel.NumberofPorts
            ' thisPort ends as the member's 1-based slot in Ports, or stays 0 if it is not listed.
            If piPorts(portPosition) = interfaceIndex Then
                thisPort = portPosition
                Exit For
            End If
        Next

        With pRouter.interface(interfaceIndex)

            If .Etherchannel.port_state = "up" Then
                ' If the state is up
                If .Etherchannel.channel_protocol = "pagp" Or .Etherchannel.channel_protocol = "lacp" Or .Etherchannel.mode = "on" Then
                    ' If the port has a protocol thats pagp/lacp need to make sure we have negotiated it.
                    If .Etherchannel.successful_negotiation Then  ' Check if it can successfully connect to Etherchannel
                        ' Double negotiation required for PAGP and LACP
                        If .Etherchannel.lacp.standby_port Then
                            ' lacp.standby_port is read for every negotiated port, so a PAgP or
                            ' mode on member only shows H if that field is set.
                            returnString = returnString & H
                        Else
                            returnString = returnString & P 'The state is in-bundle. It is already connected to the Etherchannel
                            ' Here we have negotiated that this port is in the EC
                            If pRouter.Series = "2900" AndAlso portChannel.NumberofPorts > 0 Then 'Code works only for bundle capacity 2
                                Dim bA As Boolean = True
                                For portPosition = 1 To thisPort - 1
                                    If InStr(GetPortChannelPortFlags(pRouter, piPorts(portPosition)), "P") Then
                                        bA = False
                                    End If
                                Next

                                If bA Then returnString = returnString & defaultPort
                            End If
                        End If
                    Else
                        returnString = returnString & I ' timed out, so it is a stand alone
                    End If
                End If
            ElseIf .Etherchannel.port_state = "suspended" Then
                ' Layer 2 Etherchannel element either does not exist OR it is not connecting 
                returnString = returnString & s
            ElseIf .Etherchannel.port_state = "down" Then
                returnString = returnString & D
            Else
                returnString = returnString & w 'Waiting to get connected to the EC
                ' 'w' indicates that the port is not properly configured for aggregation from the IEEE 802.3
            End If
        End With

        Return returnString

    End Function

    ''' <summary>
    ''' Sums the default bandwidth of members that are up, negotiated and not LACP standby, as given
    ''' by TrafficFunctions.GetDefaultBandwidthByInterface. Any total below 10000, including 0 when
    ''' no member qualifies, is reported as 1000. The Long total is returned through the String
    ''' return type.
    ''' </summary>
    Public Function GetPortChannelInterfaceBandwidth(ByRef pRouter As router_type, ByVal interfaceIndex As Integer) As String

        Dim returnBwidth As Long
        Dim i As Integer

        With pRouter.interface(interfaceIndex)

            If Not (.portChannel Is Nothing) Then
                Dim thesePorts() As Integer
                thesePorts = .portChannel.Ports
                For i = 1 To .portChannel.NumberofPorts
                    If pRouter.interface(thesePorts(i)).Etherchannel.port_state = "up" AndAlso _
                            pRouter.interface(thesePorts(i)).Etherchannel.successful_negotiation Then
                        If pRouter.interface(thesePorts(i)).Etherchannel.lacp.standby_port = False Then
                            returnBwidth = returnBwidth + TrafficFunctions.GetDefaultBandwidthByInterface(pRouter, thesePorts(i))
                        End If
                    End If
                Next
            End If

        End With
        If returnBwidth < 10000 Then
            returnBwidth = 1000
        End If
        Return returnBwidth

    End Function

    ''' <summary>
    ''' Builds the group-capabilities string compared between link partners and against the port
    ''' channel's GroupCapabilities: 0x000 followed by one digit each for speed, duplex, trunk state
    ''' and interface base type, then one hex digit from the VLAN. Interfaces that differ in any of
    ''' these settings get different strings and so are not bundled together.
    ''' </summary>
    Public Function PortChannelCalculateGCValue(ByRef pRouter As router_type, ByVal interfaceIndex As Integer) As String

        Dim returnstring As String

        Dim thesePorts() As Integer
        Dim speed As InterfaceSpeedEnum
        Dim duplex As InterfaceDuplexEnum
        Dim trunkState As InterfaceTrunkEncapEnum
        Dim baseT As InterfaceBaseTypeEnum
        Dim intName As String
        Dim vLanHex As String
        Dim vlanval As Integer

        returnstring = "0x000"

        With pRouter.interface(interfaceIndex)

            ' Unrecognised speed and duplex values count as automatic, digit 0.
            Select Case .Speed
                Case "10"
                    speed = InterfaceSpeedEnum.TEN
                Case "100"
                    speed = InterfaceSpeedEnum.HUNDRED
                Case "1000"
                    speed = InterfaceSpeedEnum.GIG
                Case "auto"
                    speed = InterfaceSpeedEnum.AUTOMATIC
                Case Else
                    speed = InterfaceSpeedEnum.AUTOMATIC
            End Select


            Select Case .Duplex
                Case "half"
                    duplex = InterfaceDuplexEnum.HALF

                Case "full"
                    duplex = InterfaceDuplexEnum.FULL

                Case "auto"
                    duplex = InterfaceDuplexEnum.AUTOMATIC

                Case Else
                    duplex = InterfaceDuplexEnum.AUTOMATIC

            End Select


            ' Same as trunking (200/400 are for non negotiate)
            Select Case .trunk
                Case "on"
                    trunkState = InterfaceTrunkEncapEnum.TRUNK_ON
                Case "off"
                    trunkState = InterfaceTrunkEncapEnum.TRUNK_OFF
            End Select
            ' Non-negotiating trunks add 3: on becomes 4, off becomes 5, and a trunk value
            ' matching neither case stays at the default 0 and becomes 3.
            If .trunk_non_negotiate Then
                trunkState += 3
            End If

            ' vlan must be determined by my members
            If .interface_type = "PORTCHANNEL" Then
                ' A port channel takes its base type from the name of its first member, its first
                ' four letters lower-cased; with no members it falls back to fast.
                If .portChannel.NumberofPorts > 0 Then
                    thesePorts = .portChannel.Ports
                    intName = LCase(Left(pRouter.interface(thesePorts(1)).interface_name_pretty, 4))
                Else
                    ' No ports? Just set it back to fast eth
                    intName = "fast"
                End If


            Else
                intName = LCase(Left(.interface_name_pretty, 4))
            End If
            ' Only names starting giga get base-type digit 1; every other prefix gives 0.
            Select Case intName
                Case "fast"
                    '1000 and ping only
                    baseT = InterfaceBaseTypeEnum.TEN_ONEHUNDRED_TX
                Case "giga"
                    '1000 and ping only
                    baseT = InterfaceBaseTypeEnum.TEN_ONEHUNDRED_GIG_TX
                Case Else
                    baseT = InterfaceBaseTypeEnum.TEN_ONEHUNDRED_TX
            End Select

            ' A non-numeric VLAN counts as VLAN 1.
            If Not IsNumeric(.vlan) Then
                vlanval = 1
            Else
                vlanval = .vlan
            End If
            ' Only VLAN Mod 15 is encoded, so VLAN 10 gives A, VLAN 15 gives 0 and VLAN 16 gives
            ' 1, the same digit as VLAN 1.
            vLanHex = Hex(vlanval Mod 15)

            ' Example: speed 100, duplex full, trunk on with negotiation, a Fast name and VLAN 10
            ' give 0x000 & 2 & 2 & 1 & 0 & A = 0x0002210A. CStr on the enum values yields their
            ' numbers.
            returnstring = returnstring & CStr(speed) & CStr(duplex) & CStr(trunkState) & CStr(baseT) & vLanHex

            Return returnstring

        End With

    End Function

    ''' <summary>
    ''' Parses the load-balance keyword into the enum; any unknown keyword, including an empty one,
    ''' becomes not_configured, which hashing then treats as source MAC.
    ''' </summary>
    Public Function ReturnLoadBalanceEnumFromString(ByVal loadBalanceMethod As String) As port_channel_load_balance_enum

        Select Case loadBalanceMethod

            Case "dst-ip"

                ReturnLoadBalanceEnumFromString = port_channel_load_balance_enum.dst_ip

            Case "dst-mac"

                ReturnLoadBalanceEnumFromString = port_channel_load_balance_enum.dst_mac

            Case "src-dst-ip"

                ReturnLoadBalanceEnumFromString = port_channel_load_balance_enum.src_dst_ip

            Case "src-ip"

                ReturnLoadBalanceEnumFromString = port_channel_load_balance_enum.src_ip

            Case "src-mac"

                ReturnLoadBalanceEnumFromString = port_channel_load_balance_enum.src_mac

            Case "src-dst-mac"

                ReturnLoadBalanceEnumFromString = port_channel_load_balance_enum.src_dst_mac

            Case Else
                ReturnLoadBalanceEnumFromString = port_channel_load_balance_enum.not_configured

        End Select

    End Function

    ''' <summary>
    ''' Inverse of ReturnLoadBalanceEnumFromString for the six methods; not_configured and other
    ''' values give an empty string.
    ''' </summary>
    Public Function ReturnLoadBalanceStringFromEnum(ByVal loadBalanceMethod As port_channel_load_balance_enum) As String

        Select Case loadBalanceMethod

            Case port_channel_load_balance_enum.dst_ip
                Return "dst-ip"
            Case port_channel_load_balance_enum.dst_mac
                Return "dst-mac"
            Case port_channel_load_balance_enum.src_dst_ip
                Return "src-dst-ip"
            Case port_channel_load_balance_enum.src_dst_mac
                Return "src-dst-mac"
            Case port_channel_load_balance_enum.src_ip
                Return "src-ip"
            Case port_channel_load_balance_enum.src_mac
                Return "src-mac"
            Case Else
                Return ""

        End Select

    End Function

    ''' <summary>
    ''' Compares two priority:key strings and returns 1 when the first wins, -1 otherwise. The part
    ''' before the colon is compared as a number and the lower one wins; on a tie the part after the
    ''' colon is compared numerically when both are numeric, otherwise as strings, and again lower
    ''' wins. Equal keys return -1, so the first only wins with a strictly better value. Example:
    ''' 32768:5 against 32768:12 returns 1, although as strings 5 would lose to 12. A caught
    ''' exception is logged and 0 is returned.
    ''' </summary>
    Public Function LacpComparePriorities(ByVal firstPriority As String, ByVal secondPriority As String) As Integer

        Dim firstPriorityNumber As Long
        Dim secondPriorityNumber As Long
        Dim firstPriorityMac As String, secondPriorityMac As String

        Try

            ' grabbing the key, and then going to compare the integer of the first (priorities)

            firstPriorityNumber = LacpGetPriorityNumberFromString(firstPriority)
            secondPriorityNumber = LacpGetPriorityNumberFromString(secondPriority)

            ' compare the mac addresses if the above are equal they MUST be in order to break a tie
            firstPriorityMac = LacpGetPriorityMacFromString(firstPriority)
            secondPriorityMac = LacpGetPriorityMacFromString(secondPriority)

            ' if the first is lower, return 1
            If firstPriorityNumber < secondPriorityNumber Then
                Return 1
            ElseIf secondPriorityNumber < firstPriorityNumber Then
                Return -1
            ElseIf IsNumeric(firstPriorityMac) And IsNumeric(secondPriorityMac) Then
                ' lower priorities win
                If CLng(firstPriorityMac) < CLng(secondPriorityMac) Then
                    Return 1
                Else
                    Return -1
                End If
            ElseIf firstPriorityMac < secondPriorityMac Then
                Return 1
            Else
                Return -1

            End If

        Catch ex As Exception

            LogError(ex.ToString, "LacpComparePriorities()")

        End Try

    End Function

    ''' <summary>
    ''' Returns the numeric part before the first colon. Strings shorter than two characters or
    ''' without a colon give 0 through Exit Function, and a non-numeric first part also gives 0.
    ''' Example: 32768:0011.2233.4455 gives 32768.
    ''' </summary>
    Public Function LacpGetPriorityNumberFromString(ByVal priorityAndMac As String) As Long

        Dim returnNum As Long
        Dim piecesOfPriority() As String

        Try

            If Len(priorityAndMac) < 2 Then Exit Function
            If InStr(1, priorityAndMac, ":", CompareMethod.Text) = 0 Then Exit Function

            piecesOfPriority = Split(priorityAndMac, ":")

            If IsNumeric(piecesOfPriority(0)) Then
                returnNum = CLng(piecesOfPriority(0))
            End If

            Return returnNum

        Catch ex As Exception
            LogError(ex.ToString, "LacpGetPiorityNumberFromString()")
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Returns the text after the colon only when the string splits into exactly two pieces. 100:7
    ''' gives 7, while 1:2:3, a string with no colon or one shorter than two characters gives an
    ''' empty string.
    ''' </summary>
    Public Function LacpGetPriorityMacFromString(ByVal priorityAndMac As String) As String

        Dim piecesOfPriority() As String

        Try

            If Len(priorityAndMac) < 2 Then Return String.Empty
            If InStr(1, priorityAndMac, ":", CompareMethod.Text) = 0 Then Return String.Empty

            piecesOfPriority = Split(priorityAndMac, ":")

            If UBound(piecesOfPriority) = 1 Then
                Return piecesOfPriority(1)
            End If

            Return String.Empty

        Catch ex As Exception

            LogError(ex.ToString, "LacpGetPiorityMacFromString()")
            Return String.Empty

        End Try

    End Function

    ''' <summary>
    ''' Handles one received negotiation packet on current_active_interface. For PAgP the member
    ''' must be in auto or desirable mode, and for LACP in active or passive; it negotiates only
    ''' when its gc equals the packet's gc, storing the partner's device id and flags. A member in
    ''' another mode is marked not negotiated without a refresh. Packets whose negotiation_protocol
    ''' is neither pagp nor lacp, and members whose group has no port channel at an index above
    ''' zero, are ignored.
    ''' </summary>
    Public Sub NegotiateEtherchannelPacket(ByRef pRouter As router_type,
                                           ByVal packet As packet_type,
                                           ByVal current_active_interface As Integer)
        ' This function controls negotiation for both bundles that must be forced on or that have potential for negotiation based on speed/duplex
        If packet.Etherchannel.negotiation_protocol = "pagp" Then

            ' pagp does not bundle unless the neighbor matches the settings must be checked (vlan trunk/root guard etc) and the state is right.
            If PortChannelExists(pRouter, pRouter.interface(current_active_interface).Etherchannel.channel_group_number) > 0 Then

                ' There is a port channel already created, we just have to match the config now!!
                If pRouter.interface(current_active_interface).Etherchannel.mode = "auto" Or pRouter.interface(current_active_interface).Etherchannel.mode = "desirable" Then
                    ' We have potential to aggregate the 2:
                    If pRouter.interface(current_active_interface).Etherchannel.gc = packet.Etherchannel.gc Then
                        ' set the connectivity
                        pRouter.interface(current_active_interface).Etherchannel.neighbor_device_id = packet.Etherchannel.device_id
                        pRouter.interface(current_active_interface).Etherchannel.successful_negotiation = True

                        pRouter.interface(current_active_interface).Etherchannel.pagp.partnerStateFlags = packet.Etherchannel.pagp.stateFlags
                        pRouter.interface(current_active_interface).Etherchannel.pagp.partnerTimerFlags = packet.Etherchannel.pagp.timerFlags

                        If pRouter.interface(current_active_interface).Etherchannel.mode = "auto" Then
                            ' In auto mode, Cisco devices should be setting their packets, esp. the hello packets once they negotiate!
                            ' for the hello interval of the interface AUTO
                            pRouter.interface(current_active_interface).Etherchannel.respond_to_negotiation = True
                        End If

                    Else

                        ' the negotiation fails
                        pRouter.interface(current_active_interface).Etherchannel.successful_negotiation = False

                    End If
                    ' The timeout counter restarts for every PAgP packet the member compares,
                    ' matching gc or not, and the whole group is refreshed so the channel's in-use
                    ' State reflects the new negotiation result.
                    pRouter.interface(current_active_interface).Etherchannel.negotiation_timeout = 0

                    ' Refresh the state on all the ports
                    PortChannelRefreshInterfaceStates(pRouter, pRouter.interface(current_active_interface).Etherchannel.channel_group_number)

                Else

                    ' Any mode other than auto or desirable cannot negotiate PAgP, so the member
                    ' is marked not negotiated and no refresh follows.
                    pRouter.interface(current_active_interface).Etherchannel.successful_negotiation = False

                End If

            End If

        ElseIf packet.Etherchannel.negotiation_protocol = "lacp" Then

            ' lacp does not bundle unless the neighbor matches the settings must be checked (vlan trunk/root guard etc) and the state is right.
            If PortChannelExists(pRouter, pRouter.interface(current_active_interface).Etherchannel.channel_group_number) > 0 Then

                ' If we are in a negotiation state, then we can try a LACP bundle!
                If pRouter.interface(current_active_interface).Etherchannel.mode = "passive" Or pRouter.interface(current_active_interface).Etherchannel.mode = "active" Then

                    ' We have potential to aggregate the 2:
                    ' If we have higher priority than the other side, we are the MASTER!
                    If LacpComparePriorities(packet.Etherchannel.lacp.system_priority, _
                                             CStr(pRouter.Switch.lacp_priority) & ":" & Return_lowest_mac(pRouter, "", 0)) > 0 Then
                        ' The packet's system priority is compared against this switch's
                        ' lacp_priority joined to the lowest MAC from Return_lowest_mac; when the
                        ' packet side wins (result above 0) this switch becomes slave, otherwise
                        ' master. Master status is set before the gc check, so even a packet that
                        ' fails negotiation updates it.
                        LacpSetMaster(pRouter, pRouter.interface(current_active_interface).Etherchannel.channel_group_number, False)
                    Else
                        LacpSetMaster(pRouter, pRouter.interface(current_active_interface).Etherchannel.channel_group_number, True)
                    End If

                    If pRouter.interface(current_active_interface).Etherchannel.gc = packet.Etherchannel.gc Then

                        ' set this ports active status upward and let the master decide if the port is a "hot standby"
                        pRouter.interface(current_active_interface).Etherchannel.neighbor_device_id = packet.Etherchannel.device_id
                        pRouter.interface(current_active_interface).Etherchannel.successful_negotiation = True

                        ' The partner's standby choice is stored for the slave path of
                        ' PortChannelRefreshLacpStandbyInterfaces, which copies it into
                        ' standby_port.
                        pRouter.interface(current_active_interface).Etherchannel.lacp.neighbor_is_standby_port = packet.Etherchannel.lacp.standby_interface
                        pRouter.interface(current_active_interface).Etherchannel.lacp.partnerPortNumber = packet.Etherchannel.lacp.portNumber
                        ' port_priority is parsed with LacpGetPriorityNumberFromString, so it
                        ' needs the priority:key form; a value without a colon stores 0.
                        pRouter.interface(current_active_interface).Etherchannel.lacp.partnerPortPriority = LacpGetPriorityNumberFromString(packet.Etherchannel.lacp.port_priority)
                        pRouter.interface(current_active_interface).Etherchannel.lacp.partnerPortState = packet.Etherchannel.lacp.portState
                        pRouter.interface(current_active_interface).Etherchannel.lacp.partnerStateFlags = packet.Etherchannel.lacp.stateFlags
                        pRouter.interface(current_active_interface).Etherchannel.lacp.partnerSystemPriority = packet.Etherchannel.lacp.system_priority


                        If pRouter.interface(current_active_interface).Etherchannel.mode = "passive" Then
                            ' for the hello interval of the interface AUTO
                            pRouter.interface(current_active_interface).Etherchannel.respond_to_negotiation = True
                        End If

                    Else

                        ' the negotiation fails
                        pRouter.interface(current_active_interface).Etherchannel.successful_negotiation = False

                    End If

                    ' The refresh must run before the standby ranking: the master ranking only
                    ' considers members whose port_state is up and that have negotiated, and the
                    ' refresh is what sets those port states.
                    pRouter.interface(current_active_interface).Etherchannel.negotiation_timeout = 0
                    ' Refresh the state on all the ports
                    PortChannelRefreshInterfaceStates(pRouter, pRouter.interface(current_active_interface).Etherchannel.channel_group_number)
                    ' Pick up the standby ports again
                    PortChannelRefreshLacpStandbyInterfaces(pRouter, pRouter.interface(current_active_interface).Etherchannel.channel_group_number)


                Else
                    ' A member in a mode other than active or passive is marked not negotiated,
                    ' with no refresh.
                    pRouter.interface(current_active_interface).Etherchannel.successful_negotiation = False

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Counts physical interfaces in the group that have negotiated and carry standby_port,
    ''' regardless of port_state; the port-channel detail block shows this as HotStandBy port.
    ''' </summary>
    Public Function GetHotStandbyCount(ByVal pRouter As router_type, ByVal ChannelGroup As Integer) As Integer

        Dim i, hsc As Integer
        For i = 1 To pRouter.number_of_interfaces
            If pRouter.interface(i).Etherchannel.channel_group_number = ChannelGroup Then
                If pRouter.interface(i).Etherchannel.successful_negotiation Then
                    If pRouter.interface(i).Etherchannel.lacp.standby_port Then
                        hsc = hsc + 1
                    End If
                End If
            End If
        Next
        Return hsc

    End Function

    ''' <summary>
    ''' Digit for the base-type position of the GC string: 1 only for interface names starting giga.
    ''' </summary>
    Enum InterfaceBaseTypeEnum
        TEN_ONEHUNDRED_TX = 0
        TEN_ONEHUNDRED_GIG_TX = 1
    End Enum

    ''' <summary>
    ''' Duplex digit in the GC string; unrecognised duplex text uses AUTOMATIC, 0.
    ''' </summary>
    Enum InterfaceDuplexEnum
        HALF = 1
        FULL = 2
        AUTOMATIC = 0
    End Enum

    ''' <summary>
    ''' Speed digit in the GC string, from the interface's Speed text 10, 100 or 1000; anything else
    ''' is AUTOMATIC, 0.
    ''' </summary>
    Enum InterfaceSpeedEnum
        TEN = 1
        HUNDRED = 2
        GIG = 3
        AUTOMATIC = 0
    End Enum

    Enum InterfaceStatusEnum
        UP = 1
        Down = 0
        Suspended = 2
    End Enum

    ''' <summary>
    ''' Trunk digit in the GC string. Only TRUNK_ON and TRUNK_OFF are assigned by name; the
    ''' non-negotiate adjustment adds 3 to whichever value was set, so the stored digit can be 3, 4
    ''' or 5.
    ''' </summary>
    Enum InterfaceTrunkEncapEnum
        TRUNK_ON = 1
        TRUNK_OFF = 2
        TRUNK_DESIRABLE = 0
        TRUNK_NONEGOTIATE = 3
    End Enum

End Module
End Namespace
