' Helpers for devices held as router_type records. They set interface defaults, create a switch's
' VLAN 1 interface, look up created and multilink interfaces, build show-command text, describe
' queued OSPF packets, and hand outgoing packets to the patch panel, VLAN forwarding or a tunnel.
' Interfaces are indexes into the device's interface array: interfaces counted by
' number_of_interfaces come first, and created interfaces such as VLAN and IPv6 follow them, up to
' number_of_interfaces + number_of_Created_Interfaces. Most routines take the device ByRef and
' change it in place. IsDeviceSwitchingOnInterface feeds GetInterfacesSwitchingCount, and
' IsProcessRunning gates CloseSDMIfOpened.
Imports System.Windows.Forms
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports Microsoft.VisualBasic
Imports CytaFen
Imports NetSim.Common
Imports Microsoft.Win32
Imports System.Linq
Imports System.Reflection
Imports VPNClientClasses

Namespace nsEngine

Partial Module Various_Functions

    ''' <summary>
    ''' Initialize general interface (same for all devices).
    ''' </summary>
    ''' <remarks>This method was pulled from the middle of IpRouterModule.InitializeRouterInterfacesToDefaults() because StpModule needs this interface initialization in order to properly implement STP in other areas.</remarks>
    Public Sub InitializeGeneralInterfaceToDefaults(ByRef theRouter As router_type, ByVal pRealInterfaceNumber As Integer)
        theRouter.interface(pRealInterfaceNumber).line_state = "down"
        theRouter.interface(pRealInterfaceNumber).protocol_state = "down"
        Try
            ' A missing device type counts as a non-switch, so the interface starts shut down. Any
            ' type containing "switch" in any case leaves shutdown_state untouched.
            If IsNothing(theRouter.Device_Type) OrElse Not theRouter.Device_Type.ToLower().Contains("switch") Then
                theRouter.interface(pRealInterfaceNumber).shutdown_state = True
            End If
        Catch ex As Exception
            Call LogError(ex.Message, "InitializeGeneralInterfaceToDefaults")
        End Try
        theRouter.interface(pRealInterfaceNumber).keep_alive_count = 4
        theRouter.interface(pRealInterfaceNumber).cdp_enabled = True
        ' The Device_Type null check must come first, because AndAlso then skips the comparison
        ' when there is no type.
        If theRouter.Device_Type IsNot Nothing AndAlso ((theRouter.Device_Type = "Switch3550") Or (theRouter.Series = "2900")) Then
            theRouter.interface(pRealInterfaceNumber).mode = "dynamic desirable"
        End If
        ' Resets the per-interface STP array to a single element, so any earlier STP entries for
        ' this interface are dropped.
        ReDim theRouter.interface(pRealInterfaceNumber).STP_Int(0)
        theRouter.interface(pRealInterfaceNumber).portChannel = New PortChannelInterface()
        ' The IPv6 IAID comes from the interface MAC, so the MAC must be assigned before this call
        ' or the IAID is left as it was.
        If Not String.IsNullOrEmpty(theRouter.interface(pRealInterfaceNumber).mac_address) Then
            theRouter.interface(pRealInterfaceNumber).ipv6_iaid = Api.Ipv6Helpers.ConvertMacToDecimal(theRouter, pRealInterfaceNumber)
        End If
    End Sub

    ''' <summary>
    ''' Searches only the created interfaces, which sit after the numbered ones, and compares the
    ''' VLAN text without regard to case. The first match wins. If nothing matches, the function
    ''' returns 0, which can never be a created-interface index.
    ''' </summary>
    Function GetVlanIntFromVlanNum(ByRef therouter As router_type, ByVal vlannum As String) As Integer
        Dim rint As Integer
        rint = 0
        For rint = therouter.number_of_interfaces + 1 To therouter.number_of_interfaces + therouter.number_of_Created_Interfaces
            If UCase(vlannum) = UCase(therouter.interface(rint).vlan) Then GoTo foundit
        Next
        Exit Function
foundit:
        GetVlanIntFromVlanNum = rint
    End Function
    ''' <summary>
    ''' Returns -1 when the interface has no multilink bundle. Otherwise the choice of member is
    ''' left to the bundle's GetActiveMemberInterfaceID.
    ''' </summary>
    Function GetRandomInterfaceForMultilink(ByRef theRouter As router_type, ByVal multilinkInterfaceID As Integer) As Integer

        If theRouter.interface(multilinkInterfaceID).Multilink IsNot Nothing Then
            GetRandomInterfaceForMultilink = CInt(theRouter.interface(multilinkInterfaceID).Multilink.GetActiveMemberInterfaceID())
        Else
            GetRandomInterfaceForMultilink = -1
        End If
    End Function

    ''' <summary>
    ''' Rounds up to the next whole number. With the default Factor of 1, 2.3 gives Int 2, which
    ''' differs from X, so 2 + 1 = 3; 2.0 stays 2; and -2.3 gives Int -3 and then -2.
    ''' </summary>
    Public Function RoundUp(ByVal X As Double, Optional ByVal Factor As Double = 1.0) As Double
        Dim Int_X As Double
        Int_X = Int(X * Factor)
        RoundUp = (Int_X + IIf(X = Int_X, 0, 1)) / Factor
    End Function

    ''' <summary>
    ''' Builds the default "Vlan 1" interface right after the numbered interfaces. Setting the
    ''' created count to 1 and the ReDim Preserve to exactly that size discards any created
    ''' interfaces already present.
    ''' </summary>
    Public Sub InitializeCreatedVlanInterfaceForSwitch(ByRef pSwitch As router_type)

        Dim actInt As Integer = 1

        pSwitch.number_of_Created_Interfaces = 1

        actInt = pSwitch.number_of_interfaces + 1

        ReDim Preserve pSwitch.interface(actInt)
        pSwitch.interface(actInt).Initialize()

        pSwitch.interface(actInt).interface_name_pretty = "Vlan 1"
        pSwitch.interface(actInt).encapsulation = "ARPA"
        pSwitch.interface(actInt).layer2_protocol = "ETHERNET"
        pSwitch.interface(actInt).interface_number = actInt
        pSwitch.interface(actInt).interface_type = "VLAN"
        pSwitch.interface(actInt).is_a_Child = False
        pSwitch.interface(actInt).Is_Connected = True
        pSwitch.interface(actInt).type_of_interface = "VLAN"
        pSwitch.interface(actInt).vlan = "1"
        pSwitch.interface(actInt).protocol_state = "down"
        pSwitch.interface(actInt).line_state = "up" 'Default
        pSwitch.interface(actInt).shutdown_state = False
        pSwitch.interface(actInt).keep_alive_count = 4

        'Jump Start
        ReDim pSwitch.interface(actInt).STP_Int(0)

        ' Sets vtp_name to the literal text "NULL", not to Nothing.
        pSwitch.Switch.vtp_name = "NULL" 'Default

        ' The VLAN MAC is derived from interface 1's MAC in dotted three-group form, with the last
        ' group lowered by one. For example, 0001.4200.00A1 becomes 0001.4200.00A0.
        Dim macTokens() As String = Split(pSwitch.interface(1).mac_address, ".")
        If macTokens.Count() <> 3 Then
            Call LogError(String.Format("Invalid mac address. Expected address with three octets delimitted by periods (.); '{0}'", pSwitch.interface(1).mac_address), "Various_Functions::InitializeCreatedVlanInterfaceForSwitch()")
        Else
            Dim lastOctet As Integer
            ' The last group is parsed as hex. The result is written back as four uppercase hex
            ' digits, so 0010 becomes 000F.
            If Not Integer.TryParse(macTokens(2), NumberStyles.HexNumber, CultureInfo.CurrentCulture.NumberFormat, lastOctet) Then
                Call LogError(String.Format("Last octet of mac address is invalid HEX number; '{0}'", macTokens(2)), "Various_Functions::InitializeCreatedVlanInterfaceForSwitch()")
            Else
                ' A last group of zero has no lower value, so the error is logged and this method
                ' assigns no MAC.
                If lastOctet <= 0 Then
                    Call LogError(String.Format("Last octet was less than or equal to zero. We can't find one mac-address lower; '{0}'", macTokens(2)), "Various_Functions::InitializeCreatedVlanInterfaceForSwitch()")
                Else
                    ' Hex drops leading zeros, so PadLeft restores the four-digit group width.
                    pSwitch.interface(actInt).mac_address = String.Join(".", {macTokens(0), macTokens(1), Hex(lastOctet - 1).PadLeft(4, "0"c)})
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The comparison is case-insensitive and on the whole executable name, so "netsimsdm.exe"
    ''' matches but a longer name containing it does not.
    ''' </summary>
    Function IsProcessRunning(ByVal sProcess As String) As Boolean
        For Each p As Process In Process.GetProcesses()
            If String.Equals(p.ProcessName & ".exe", sProcess, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The running check uses the full executable name, but the stop call is given the name without
    ''' ".exe".
    ''' </summary>
    Public Sub CloseSDMIfOpened()
        If IsProcessRunning("NetSimSDM.exe") = True Then
            Dim psControl As New ProcessControl
            psControl.StopProcess("NetSimSDM")
        End If
    End Sub

    ''' <summary>
    ''' Builds one show-running line per STATIC MAC table entry, joined by CRLF with no trailing
    ''' newline. printHeader only marks the first line. Switch1900 lines name the interface, and
    ''' Switch2900 lines name the VLAN. Other device types add no text, only the separators.
    ''' </summary>
    Public Function GetStaticMacShowRun(ByRef pRouter As router_type, ByRef pLocalRouter As local_router, ByVal pDeviceType As String, Optional ByVal pIndentation As String = "") As String
        Dim returnValue As String = String.Empty
        Dim printHeader As Boolean = True
        If GetStaticMacAddressCount(pLocalRouter) > 0 Then
            ' The MAC table is read from index 1 to number_mac_entries.
            For i As Integer = 1 To pLocalRouter.number_mac_entries
                If pLocalRouter.mac_table(i).type = "STATIC" Then
                    If Not printHeader Then
                        returnValue = returnValue & vbCrLf
                    End If

                    Select Case pDeviceType
                        Case "Switch1900"
                            returnValue = returnValue & pIndentation & "mac-address-table permanent " & pLocalRouter.mac_table(i).mac_add & " " & pRouter.interface(pLocalRouter.mac_table(i).interface).interface_name_pretty
                        Case "Switch2900"
                            returnValue = returnValue & pIndentation & "mac-address-table static " & pLocalRouter.mac_table(i).mac_add & " vlan " & pLocalRouter.mac_table(i).vlan
                    End Select

                    printHeader = False
                End If
            Next
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Returns the two status columns of interface summary output. When the text is built here, the
    ''' line state is padded to 22 characters, so "up" is followed by 20 spaces and then the
    ''' protocol state. The fixed strings follow the same width, except the administratively-down
    ''' text.
    ''' </summary>
    Public Function GetLineProtocolText(ByRef pRouter As router_type, ByVal pInterfaceID As Integer) As String
        Dim returnValue As String
        Dim intID As Integer = pInterfaceID

        If pRouter.interface(intID).shutdown_state Then
            ' An interface shut down by STP still reports up/up. Only a shutdown not caused by STP
            ' shows as administratively down.
            If newswitch.IsStpShuttingDownInterface(pRouter, intID) Then
                returnValue = "up                    up"
            Else
                returnValue = "administratively down down"
            End If
        ElseIf pRouter.interface(intID).interface_type = "SERIAL" Then
            If pRouter.interface(intID).line_state <> "up" Then
                returnValue = "down                  down"
            ElseIf pRouter.interface(intID).line_state = "up" And pRouter.interface(intID).protocol_state <> "up" Then
                returnValue = "up                    down"
            Else
                returnValue = "up                    up"
            End If
        ElseIf Microsoft.VisualBasic.Left(pRouter.Device_Type, 6).ToLower = "switch" Then
            'Spacing in the returned string is important!
            If (Microsoft.VisualBasic.Left(pRouter.interface(intID).interface_name_pretty, 4) = "Vlan") Then
                returnValue = Left(pRouter.interface(intID).line_state & "                      ", 22)
                returnValue = returnValue & pRouter.interface(intID).protocol_state
            ElseIf pRouter.interface(intID).protocol_state = "up" Then
                returnValue = "up                    up"
            Else
                returnValue = "down                  down"
            End If
        Else
            'Spacing in the returned string is important!
            returnValue = Left(pRouter.interface(intID).line_state & "                      ", 22)
            returnValue = returnValue & pRouter.interface(intID).protocol_state
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Exits unless the device type starts with "switch", ignoring case. The loop starts at index 0
    ''' and covers both the numbered and the created interfaces.
    ''' </summary>
    Sub InitializeSwitch(ByRef pSwitch As router_type)
        If Microsoft.VisualBasic.Left(pSwitch.Device_Type, 6).ToLower <> "switch" Then Exit Sub
        For j As Integer = 0 To pSwitch.number_of_interfaces + pSwitch.number_of_Created_Interfaces
            ' Series 1900 switches get a port-security limit of 0. All others get a limit of 1, a
            ' two-slot secure MAC array when no secure MACs are counted, LACP priority 32768 and
            ' source-MAC port-channel load balancing.
            If pSwitch.Series <> "1900" Then
                pSwitch.interface(j).port_secure_max_mac_count = 1
                If pSwitch.interface(j).port_secure_mac_add_count < 1 Then
                    ReDim pSwitch.interface(j).port_secure_Mac_Addresses(1)
                End If
                pSwitch.Switch.lacp_priority = 32768

                pSwitch.interface(j).Etherchannel.lacp.priority = 32768
                pSwitch.Switch.port_channel_load_balance = port_channel_load_balance_enum.src_mac
            Else
                pSwitch.interface(j).port_secure_max_mac_count = 0
            End If
        Next j
    End Sub

    ''' <summary>
    ''' Returns an empty string when there is no packet. Hello and other types give one line. An LS
    ''' Update adds one line per LSA, marks poisoned ones, and adds the prefix, mask and cost for
    ''' summary LSAs.
    ''' </summary>
    Public Function GetPacketInQueueDescription(ByRef pRouter As router_type, ByRef pPacket As IOspfPacket) As String
        Dim returnValue As String = String.Empty

        If pPacket IsNot Nothing Then
            If pPacket.PacketType = CByte(OspfPacketHeader.eOspfPacketType.emHello) Then
                returnValue = pRouter.hostname & ": Hello from " & pPacket.IPSourceAddress.ToString_Renamed
            ElseIf pPacket.PacketType = CByte(OspfPacketHeader.eOspfPacketType.emLsUpdate) Then
                returnValue = pRouter.hostname & ": Update from " & pPacket.IPSourceAddress.ToString_Renamed & vbCrLf
                ' The cast relies on the LS Update type code always coming with an OspfLSUpdate
                ' object.
                Dim p = DirectCast(pPacket, OspfLSUpdate)
                returnValue = returnValue & "   Number of LSAs: " & p.LsaList.Count.ToString()
                ' LsaList is indexed from 1 through Count here.
                For i As Integer = 1 To p.LsaList.Count
                    Dim lsa = DirectCast(p.LsaList(i), IOspfLsa)
                    If lsa.OspfLsaHeader.IsPoisoned Then
                        returnValue = returnValue & vbCrLf & "    LSA#" & CStr(i) & "; Number of Links: " & lsa.LinkCount & "; Adv Rtr: " & lsa.OspfLsaHeader.AdvertisingRouter.ToString_Renamed & "; Seq#: " & lsa.OspfLsaHeader.SequenceNumberToString & "; POISONED"
                    Else
                        returnValue = returnValue & vbCrLf & "    LSA#" & CStr(i) & "; Number of Links: " & lsa.LinkCount & "; Adv Rtr: " & lsa.OspfLsaHeader.AdvertisingRouter.ToString_Renamed & "; Seq#: " & lsa.OspfLsaHeader.SequenceNumberToString
                    End If
                    If lsa.OspfLsaHeader.LSType = OspfLsaHeader.eOspfLsaType.emSummary Then
                        Dim summaryLsa = DirectCast(lsa, OspfSummaryNetLsa)
                        returnValue = returnValue & vbCrLf & "    Summary for " & summaryLsa.LsaHeader.LSID.ToString_Renamed & "/" & summaryLsa.Mask.ToString_Renamed & "; Cost: " & CStr(summaryLsa.Metric)
                    End If
                Next
            Else
                returnValue = pRouter.hostname & ": Other from " & pPacket.IPSourceAddress.ToString_Renamed
            End If
        End If

        Return returnValue
    End Function

    Public Function IsPacketQueueEmpty(ByRef pRouter As router_type) As Boolean
        Return (pRouter.PacketQueue.Packets.Count = 0)
    End Function

    ''' <summary>
    ''' Sends a packet out of the given interface. The branch is chosen by name prefix or
    ''' encapsulation. Loopback interfaces drop the packet. Frame Relay picks DLCIs. VLAN interfaces
    ''' broadcast through the device's VLAN forwarding. Tunnels wrap the packet as IPv4 or IPv6.
    ''' Everything else, multilink included, goes to the patch panel. Any exception is logged and
    ''' the packet is not sent.
    ''' </summary>
    Public Sub SendPacketOutOfDevice(ByRef pRouter As router_type, ByVal pInterfaceID As Integer, ByRef pPacket As packet_type)
        Dim intDLCI As String = Nothing

        Try
            If LCase(Microsoft.VisualBasic.Left(pRouter.interface(pInterfaceID).interface_name_pretty, 8)) = "loopback" Then
            ElseIf pRouter.interface(pInterfaceID).encapsulation = "FRAME-RELAY" Then
                Dim intMapNumber As Integer = 0

                If pPacket.ip_dest_address = "224.0.0.10" Or pPacket.ip_dest_address = "224.0.0.5" Then
                    For intMapNumber = 1 To pRouter.interface(pInterfaceID).framerelay_map_num_of
                        If pRouter.interface(pInterfaceID).framerelay_map(intMapNumber).Allows_broadcasts Then
                            pPacket.Destination_DLCI = pRouter.interface(pInterfaceID).framerelay_map(intMapNumber).DLCI
                            ' intDLCI collects the DLCIs already used as a comma list, such as
                            ' ",102,103". Appending a comma lets the search for ",102," match
                            ' whole entries only, so 10 does not match 102.
                            intDLCI = intDLCI & "," & pPacket.Destination_DLCI
                            frmPatchPanel.packet_into_panel("Router" & Trim(Str(pRouter.my_router_number)), pRouter.interface(pInterfaceID).interface_name_pretty, pPacket)
                        End If
                    Next intMapNumber
                    For intMapNumber = 1 To pRouter.interface(pInterfaceID).DLCI_Num_of
                        If InStr(1, intDLCI & ",", "," & pRouter.interface(pInterfaceID).DLCI(intMapNumber) & ",") = 0 Then
                            pPacket.Destination_DLCI = pRouter.interface(pInterfaceID).DLCI(intMapNumber)
                            intDLCI = intDLCI & "," & pPacket.Destination_DLCI
                            frmPatchPanel.packet_into_panel("Router" & Trim(Str(pRouter.my_router_number)), pRouter.interface(pInterfaceID).interface_name_pretty, pPacket)
                        End If
                    Next
                Else
                    Dim intMapEntry As Integer = 0
                    ' A unicast packet uses the map whose IP equals the destination. After Exit
                    ' For, intMapNumber equals intMapEntry, so the next branch reads the same
                    ' entry.
                    For intMapNumber = 1 To pRouter.interface(pInterfaceID).framerelay_map_num_of
                        If pRouter.interface(pInterfaceID).framerelay_map(intMapNumber).ip = pPacket.ip_dest_address Then
                            intMapEntry = intMapNumber
                            Exit For
                        End If
                    Next intMapNumber

                    If intMapEntry <> 0 Then
                        pPacket.Destination_DLCI = pRouter.interface(pInterfaceID).framerelay_map(intMapNumber).DLCI
                        frmPatchPanel.packet_into_panel("Router" & Trim(Str(pRouter.my_router_number)), pRouter.interface(pInterfaceID).interface_name_pretty, pPacket)
                    ElseIf intMapEntry = 0 And pRouter.interface(pInterfaceID).DLCI_Num_of > 0 Then
                        pPacket.Destination_DLCI = pRouter.interface(pInterfaceID).DLCI(1)
                        frmPatchPanel.packet_into_panel("Router" & Trim(Str(pRouter.my_router_number)), pRouter.interface(pInterfaceID).interface_name_pretty, pPacket)
                    End If

                End If
            ElseIf LCase(Microsoft.VisualBasic.Left(pRouter.interface(pInterfaceID).interface_name_pretty, 4)) = "vlan" Then
                ' Packets out of a VLAN interface are sent to the broadcast MAC.
                pPacket.layer2_dest_mac = "FFFF.FFFF.FFFF"
                frmrouter(pRouter.my_router_number).Forward_Packet_from_Vlan_Int(pInterfaceID, pPacket, "")
            ElseIf Microsoft.VisualBasic.Left(pRouter.interface(pInterfaceID).interface_name_pretty, 2) = "Tu" Then
                ' A colon in either address marks the packet as IPv6.
                If (pPacket.ip_dest_address IsNot Nothing AndAlso pPacket.ip_dest_address.Contains(":")) OrElse (pPacket.ip_source_address IsNot Nothing AndAlso pPacket.ip_source_address.Contains(":")) Then
                    ' This is an IPv6 packet
                    Dim info As New Forwarding.LegacyPacket()
                    info.Packet = pPacket
                    ' OSPF's IPv4 multicast is mapped to ff02::2 for tunnel transport.
                    If pPacket.ip_dest_address = "224.0.0.5" Then
                        info.Destination = New IPv6Address("ff02::2")
                    ElseIf InStr(pPacket.ip_dest_address, ":") > 0 Then
                        info.Destination = New IPv6Address(pPacket.ip_dest_address)
                    End If

                    If pPacket.ip_source_address Is Nothing OrElse pPacket.ip_source_address = "" Then
                        ' With no source address, the packet takes the address of a created IPV6
                        ' interface whose parent is this tunnel. If several match, the last one
                        ' wins.
                        For i As Integer = pRouter.number_of_interfaces + 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
                            If pRouter.interface(i).interface_type = "IPV6" Then
                                If pRouter.interface(i).Parent_int_number = pInterfaceID Then
                                    pPacket.ip_source_address = pRouter.interface(i).ip_Address
                                End If
                            End If
                        Next
                    End If

                    ' Without any source address the IPv6 packet cannot be built, so it is
                    ' dropped.
                    If pPacket.ip_source_address Is Nothing OrElse pPacket.ip_source_address = "" Then
                        Exit Sub
                    Else
                        info.Source = New IPv6Address(pPacket.ip_source_address)
                    End If

                    pRouter.interface(pInterfaceID).Tunnel.SendPacket(info, Nothing)
                Else
                    ' This is an IPv4 packet
                    Dim info As New Forwarding.RouterPacket()
                    info.Payload = pPacket
                    info.Destination = New IPv4Address(pPacket.ip_dest_address)
                    info.Source = New IPv4Address(pPacket.ip_source_address)
                    ' The IPv4 destination is passed a second time as the tunnel's next-hop
                    ' argument. The IPv6 path passes Nothing there.
                    pRouter.interface(pInterfaceID).Tunnel.SendPacket(info, New IPv4Address(pPacket.ip_dest_address))
                End If
            ElseIf Microsoft.VisualBasic.Left(pRouter.interface(pInterfaceID).interface_name_pretty, 2) = "Mu" Then
                frmPatchPanel.packet_into_panel("Router" & Trim(Str(pRouter.my_router_number)), pRouter.interface(pInterfaceID).interface_name_pretty, pPacket)
            Else
                frmPatchPanel.packet_into_panel("Router" & Trim(Str(pRouter.my_router_number)), pRouter.interface(pInterfaceID).interface_name_pretty, pPacket)
            End If
        Catch ex As Exception
            Call NetSimLogError("SendPacketOutOfDevice", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Any device type starting with "s" in either case counts as switching. An MLSW port with
    ''' switchport disabled routes instead. An index of -1 is logged and still returns True for such
    ''' devices. All other device types return False.
    ''' </summary>
    Public Function IsDeviceSwitchingOnInterface(ByRef pRouter As router_type, ByVal pInterfaceID As Integer) As Boolean
        Dim returnValue As Boolean = False

        'Both switches and MLSWs switch over ports, however, MLSWs may be configured to route on any L2 interface.
        If LCase(Microsoft.VisualBasic.Left(pRouter.Device_Type, 1)) = "s" Then
            returnValue = True

            If pInterfaceID <> -1 Then
                'A L2 port may or may not be switching only depending on whether switchport is disabled (MLSW)
                If pRouter.interface(pInterfaceID).Switchport_Disabled Then
                    returnValue = False
                End If
            Else
                Call LogError("Invalid interface index argument.", "Various_Functions::IsDeviceSwitchingOnInterface()")
            End If
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Converts the dotted form to colon form by fixed character positions. "aabb.ccdd.eeff" reads
    ''' positions 1, 3, 6, 8, 11 and 13 and gives "aa:bb:cc:dd:ee:ff". Other layouts give misplaced
    ''' characters.
    ''' </summary>
    Function Return_New_Mac_Format(ByVal macaddress As String) As String
        Dim s As String
        s = Mid(macaddress, 1, 2) & ":" & Mid(macaddress, 3, 2) & ":"
        s = s & Mid(macaddress, 6, 2) & ":" & Mid(macaddress, 8, 2) & ":"
        s = s & Mid(macaddress, 11, 2) & ":" & Mid(macaddress, 13, 2)

        Return s
    End Function

    ''' <summary>
    ''' Counts only interfaces 1 through number_of_interfaces that are switching and line-up,
    ''' skipping index 0 and created interfaces.
    ''' </summary>
    Public Function GetInterfacesSwitchingCount(ByRef pRouter As router_type) As Integer
        Dim returnValue As Integer = 0

        For i As Integer = 1 To pRouter.number_of_interfaces
            If IsDeviceSwitchingOnInterface(pRouter, i) Then
                If pRouter.interface(i).line_state = "up" Then
                    returnValue = returnValue + 1
                End If
            End If
        Next i

        Return returnValue
    End Function

    ''' <summary>
    ''' Logs the prompt and its arguments instead of showing a dialog, and returns a fixed answer.
    ''' </summary>
    Public Function LogMsgBox(ByRef Prompt As String, _
                              Optional ByRef Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                              Optional ByRef Title As String = "", _
                              Optional ByRef HelpFile As String = "", _
                              Optional ByRef Context As String = "") As MsgBoxResult
        Call LogError(Prompt & _
                            ", " & CStr(CShort(Buttons)) & _
                            ", " & Title & _
                            ", " & HelpFile & _
                            ", " & Context, _
                      "LogMsgBox(Prompt, Buttons, Title, HelpFile, Context)")

        Dim oInput As MsgBoxResult

        ' The answer is the least committal button of the style: Ignore, Cancel or No, and Ok for
        ' anything else. The whole value is compared, so a style combined with icon or other flags
        ' falls through to Ok.
        If (CInt(Buttons) = CInt(MsgBoxStyle.AbortRetryIgnore)) Then
            oInput = MsgBoxResult.Ignore
        ElseIf (Buttons = MsgBoxStyle.OkCancel Or Buttons = MsgBoxStyle.RetryCancel Or Buttons = MsgBoxStyle.YesNoCancel) Then
            oInput = MsgBoxResult.Cancel
        ElseIf (CInt(Buttons) = CInt(MsgBoxStyle.YesNo)) Then
            oInput = MsgBoxResult.No
        Else
            oInput = MsgBoxResult.Ok
        End If

        Return oInput
    End Function

End Module

End Namespace
