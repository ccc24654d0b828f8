' Builds and handles first-hop redundancy hellos for a simulated device's interfaces, for GLBP and
' for HSRP/VRRP. Send_GLBP_Hello recalculates the group's master state and then sends one GLBP
' hello for each layer-2 address the interface answers for. Process_GLBP_Hello takes a received
' GLBP hello and merges its forwarder table into the matching local group, in one of two ways
' depending on whether this interface is MASTER. Send_Hsrp_Vrrp_hello copies the interface's whole
' group array into a single hello, with recomputed priorities. All three read and change the
' shared Router.interface(...).hsrp_vrrp_group(...) state, indexed from 1 up to
' hsrp_vrrp_groups_joined_num.
Option Strict Off
Option Explicit On

Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' Sends the GLBP hello for one group slot (instance) on interface intNum. Nothing is sent
    ''' unless the interface has an IP, the group has a virtual IP and is GLBP, and the hold-time
    ''' check passes.
    ''' </summary>
    Public Sub Send_GLBP_Hello(ByVal intNum As Short, ByVal instance As Short)
        Dim intInterfaceNum As Integer = intNum
        Dim instanceNum As Integer = instance
        Dim hsrpGroupList As New List(Of String)
        Dim glbpHello As New packet_type


        If String.IsNullOrEmpty(Router.interface(intInterfaceNum).ip_Address) Then Exit Sub
        If String.IsNullOrEmpty(Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).ip) Then Exit Sub


        ' Hellos are suppressed while calculate_master_hold_time is greater than Krang_Time minus
        ' 7. Process_GLBP_Hello and Send_Hsrp_Vrrp_hello use the same test.
        If Router.interface(intInterfaceNum).calculate_master_hold_time > Krang_Time - 7 Then Exit Sub
        If Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).Protocol <> "GLBP" Then Exit Sub

        'recalculate
        Api.GlbpReport.Calculate_Hsrp_VRRP_Master_State(Router, intInterfaceNum, instanceNum)

        ' The master recomputes the forwarder table before the list is built below. That way the
        ' Members read in the loop and copied into Entries are current.
        If Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).State = "MASTER" Then
            CalculateGLBPVrfTable(intInterfaceNum, instanceNum)
        End If


        ' The interface's own MAC always comes first. Each further entry is a forwarder virtual
        ' MAC. One copy of the hello goes out per entry, so an interface MAC plus two qualifying
        ' forwarders gives three sends.
        hsrpGroupList.Add(Router.interface(intInterfaceNum).mac_address)

        For Each nextForwarder In Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).GLBP.Members
            ' When the AVG is not Short, only forwarders whose OwnerIp is this interface's IP
            ' are added. When it is Short, only the master adds every forwarder's virtual MAC.
            If Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).GLBP.AVG <> TrackStatus.Short Then
                If nextForwarder.OwnerIp = Router.interface(intInterfaceNum).ip_Address AndAlso nextForwarder.forwarder_virtual_mac <> "" Then hsrpGroupList.Add(nextForwarder.forwarder_virtual_mac)
            Else
                'short so send to the Master
                If Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).State = "MASTER" AndAlso nextForwarder.forwarder_virtual_mac <> "" Then hsrpGroupList.Add(nextForwarder.forwarder_virtual_mac)
            End If
        Next

        ' Fixed IP header fields. The destination is the GLBP multicast group on port 3222, with a
        ' broadcast layer-2 destination.
        glbpHello.Initialize()
        glbpHello.ip_source_address = Router.interface(intInterfaceNum).ip_Address
        glbpHello.ip_dest_address = "224.0.0.102"
        glbpHello.layer3_protocol = "IP"
        glbpHello.layer4_protocol = "GLBP-HELLO"
        glbpHello.port_num = "3222"
        glbpHello.layer2_dest_mac = BroadcastMac

        glbpHello.GLBP_Hello.group_num = Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).groupnum
        glbpHello.GLBP_Hello.virtual_ip = Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).ip
        glbpHello.GLBP_Hello.group_AVG_enumNum = Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).GLBP.AVG.AVG_EnumNum
        ' The receiver compares authentication for equality, so both sides must agree on it.
        If Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).authentication_enabled Then
            glbpHello.GLBP_Hello.authentication = Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).auth_password
        End If
        glbpHello.GLBP_Hello.active = Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).State = "MASTER"
        ' Only the master advertises a forwarder table. A non-master's hello carries no entries
        ' from here, and receivers only read entries when active is set.
        If glbpHello.GLBP_Hello.active Then
            'glbpHello is master
            glbpHello.GLBP_Hello.Entries = Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).GLBP.Members
            For cnt = 0 To glbpHello.GLBP_Hello.Entries.Count - 1
                'Get the master interface in the list and change the AVG to the hello to the correct enumeration
                If glbpHello.GLBP_Hello.Entries(cnt).OwnerMac.ToLower = Router.interface(intInterfaceNum).mac_address.ToLower Then
                    Dim tempForwarder = glbpHello.GLBP_Hello.Entries(cnt)
                    tempForwarder.owner_AVG_state = Router.interface(intInterfaceNum).hsrp_vrrp_group(instanceNum).GLBP.AVG.AVG_EnumNum
                    glbpHello.GLBP_Hello.Entries(cnt) = tempForwarder
                End If
            Next
        End If
        glbpHello.GLBP_Hello.InterfaceMacAddress = Router.interface(intInterfaceNum).mac_address
        ' Frame-relay interfaces mark the packet's layer-2 protocol. Any other interface keeps
        ' whatever Initialize set.
        If Router.interface(intInterfaceNum).layer2_protocol = "FRAME-RELAY" Then glbpHello.layer2_protocol = "FRAME-RELAY"


        ' Nothing is sent unless the interface protocol is up. Each copy differs only in
        ' layer2_address.
        If Router.interface(intInterfaceNum).protocol_state = "up" Then
            For Each member In hsrpGroupList
                glbpHello.layer2_address = member
                ' A device type of "router" is matched without regard to case, but "Switch" is
                ' matched case-sensitively on its first six characters. Any other device type
                ' sends nothing.
                If Router.Device_Type.ToLower = "router" Then
                    Send_Packet_Out_Interface_To_Network(glbpHello, intInterfaceNum)
                ElseIf Left(Router.Device_Type, 6) = "Switch" Then
                    ' A switch that is switching on this interface floods the hello through the
                    ' interface's VLAN. Otherwise it sends it straight out the interface, the same
                    ' way a router does.
                    If IsDeviceSwitchingOnInterface(Router, intInterfaceNum) Then
                        Forward_Packet_from_Vlan_Int(intInterfaceNum, glbpHello, Router.interface(intInterfaceNum).vlan)
                    Else
                        Send_Packet_Out_Interface_To_Network(glbpHello, intInterfaceNum)
                    End If
                End If
            Next
        End If

    End Sub

    'triggered state change because received something better
    Friend Sub Process_GLBP_Hello(ByRef pPacket As packet_type, ByVal int_Num As Short)

        Dim receivedHello As packet_type = pPacket
        If String.IsNullOrEmpty(Router.interface(int_Num).ip_Address) Then Exit Sub
        If receivedHello.layer2_address.StartsWith("0007.b400.") Then Exit Sub

        ' Set when the sender's MAC is already owner or previous owner of some forwarder. If it is
        ' still False after the master's scan, a new forwarder is created for the sender. It is
        ' set once, before the group loop.
        Dim ipFoundInForwardTable As Boolean = False
        ' Group slots run from 1 to hsrp_vrrp_groups_joined_num. A hello can match more than one
        ' slot if several have the same groupnum.
        If Router.interface(int_Num).hsrp_vrrp_groups_joined_num > 0 Then
            For counter = 1 To Router.interface(int_Num).hsrp_vrrp_groups_joined_num
                If Router.interface(int_Num).hsrp_vrrp_group(counter).groupnum = receivedHello.GLBP_Hello.group_num Then
                    ' Both sides must hold exactly the same password string. A mismatch silently
                    ' skips the group.
                    If receivedHello.GLBP_Hello.authentication = Router.interface(int_Num).hsrp_vrrp_group(counter).auth_password Then
                        ' Each of these guards jumps to nextGroup and leaves the slot unchanged.
                        ' That covers a pending hold time, no virtual IP, or a group still in
                        ' INIT.
                        If Router.interface(int_Num).calculate_master_hold_time > Krang_Time - 7 Then GoTo nextGroup
                        If String.IsNullOrEmpty(Router.interface(int_Num).hsrp_vrrp_group(counter).ip) Then GoTo nextGroup
                        If String.IsNullOrEmpty(Router.interface(int_Num).hsrp_vrrp_group(counter).ip) Then GoTo nextGroup
                        If Router.interface(int_Num).hsrp_vrrp_group(counter).State = "INIT" Then GoTo nextGroup

                        ' A non-master that hears an active AVG logs forwarder ownership changes.
                        ' It then replaces its whole Members list with the received entries, so
                        ' the master's table always wins.
                        If receivedHello.GLBP_Hello.active = True And Router.interface(int_Num).hsrp_vrrp_group(counter).State <> "MASTER" Then
                            For Each nextNewForwMac In receivedHello.GLBP_Hello.Entries
                                Dim IsForwFoundInMyEntry = False
                                For Each nextForwEntry In Router.interface(int_Num).hsrp_vrrp_group(counter).GLBP.Members
                                    ' Forwarders are matched by forwarder number, and OwnerMac holds
                                    ' the owning MAC.
                                    If nextForwEntry.forwarder_number = nextNewForwMac.forwarder_number Then
                                        IsForwFoundInMyEntry = True
                                        ' Only forwarders whose owner MAC changed are logged. For
                                        ' example, if forwarder 2 moved from another MAC to this
                                        ' interface's MAC, "Listen -> Active" is logged. A move
                                        ' away from this MAC logs "Active -> Listen".
                                        If nextForwEntry.OwnerMac <> nextNewForwMac.OwnerMac Then
                                            If nextNewForwMac.OwnerMac = Router.interface(int_Num).mac_address Then
                                                Logger.LogInformationalFormat("%{0}-6-FWDSTATECHANGE: {1} Grp {2} Fwd {3} state Listen -> Active", Router.interface(int_Num).hsrp_vrrp_group(counter).Protocol, Router.interface(int_Num).interface_name_pretty, Router.interface(int_Num).hsrp_vrrp_group(counter).groupnum, nextForwEntry.forwarder_number)
                                            ElseIf nextForwEntry.OwnerMac = Router.interface(int_Num).mac_address Then
                                                Logger.LogInformationalFormat("%{0}-6-FWDSTATECHANGE: {1} Grp {2} Fwd {3} state Active -> Listen", Router.interface(int_Num).hsrp_vrrp_group(counter).Protocol, Router.interface(int_Num).interface_name_pretty, Router.interface(int_Num).hsrp_vrrp_group(counter).groupnum, nextForwEntry.forwarder_number)
                                            ElseIf (nextForwEntry.OwnerMac <> "" AndAlso nextNewForwMac.OwnerMac <> "") AndAlso (nextForwEntry.PreviousOwnerMac <> nextNewForwMac.OwnerMac) Then
                                                If Router.interface(int_Num).hsrp_vrrp_group(counter).State <> "INIT" Then
                                                    Logger.LogInformationalFormat("%{0}-6-FWDSTATECHANGE: {1} Grp {2} Fwd {3} state Listen -> Active", Router.interface(int_Num).hsrp_vrrp_group(counter).Protocol, Router.interface(int_Num).interface_name_pretty, Router.interface(int_Num).hsrp_vrrp_group(counter).groupnum, nextForwEntry.forwarder_number)
                                                    Logger.LogInformationalFormat("%{0}-6-FWDSTATECHANGE: {1} Grp {2} Fwd {3} state Active -> Listen", Router.interface(int_Num).hsrp_vrrp_group(counter).Protocol, Router.interface(int_Num).interface_name_pretty, Router.interface(int_Num).hsrp_vrrp_group(counter).groupnum, nextForwEntry.forwarder_number)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                ' A forwarder this group did not know yet, and that is owned by
                                ' this interface, counts as becoming active.
                                If Not IsForwFoundInMyEntry = True AndAlso nextNewForwMac.OwnerMac = Router.interface(int_Num).mac_address Then
                                    Logger.LogInformationalFormat("%{0}-6-FWDSTATECHANGE: {1} Grp {2} Fwd {3} state Listen -> Active", Router.interface(int_Num).hsrp_vrrp_group(counter).Protocol, Router.interface(int_Num).interface_name_pretty, Router.interface(int_Num).hsrp_vrrp_group(counter).groupnum, nextNewForwMac.forwarder_number)
                                End If
                            Next
                            Router.interface(int_Num).hsrp_vrrp_group(counter).GLBP.Members.Clear()
                            For Each nextForwEntry In receivedHello.GLBP_Hello.Entries
                                Router.interface(int_Num).hsrp_vrrp_group(counter).GLBP.Members.Add(nextForwEntry)
                            Next
                        ElseIf Router.interface(int_Num).hsrp_vrrp_group(counter).State = "MASTER" Then
                            For cnt = 0 To Router.interface(int_Num).hsrp_vrrp_group(counter).GLBP.Members.Count - 1
                                Dim tempForwarder = Router.interface(int_Num).hsrp_vrrp_group(counter).GLBP.Members(cnt)
                                ' A current owner gets its IP and AVG state refreshed. This IP is
                                ' what Send_GLBP_Hello matches against ip_Address when choosing
                                ' which virtual MACs to send from.
                                If Router.interface(int_Num).hsrp_vrrp_group(counter).GLBP.Members(cnt).OwnerMac = receivedHello.GLBP_Hello.InterfaceMacAddress Then
                                    ipFoundInForwardTable = True
                                    tempForwarder.OwnerIp = receivedHello.ip_source_address
                                    tempForwarder.owner_AVG_state = receivedHello.GLBP_Hello.group_AVG_enumNum
                                ElseIf Router.interface(int_Num).hsrp_vrrp_group(counter).GLBP.Members(cnt).PreviousOwnerMac = receivedHello.GLBP_Hello.InterfaceMacAddress Then
                                    ipFoundInForwardTable = True
                                    'Mac Address is new, add it and check which one goes active
                                    If Not receivedHello.GLBP_Hello.group_AVG_enumNum.IsActiveAvg Then
                                        tempForwarder.OwnerIp = receivedHello.ip_source_address
                                        tempForwarder.OwnerMac = receivedHello.GLBP_Hello.InterfaceMacAddress
                                        'forwarder num - if matches my mac switch to listen
                                        If Router.interface(int_Num).hsrp_vrrp_group(counter).GLBP.Members(cnt).OwnerMac = Router.interface(int_Num).mac_address Then
                                            Logger.LogInformationalFormat("%{0}-6-FWDSTATECHANGE: {1} Grp {2} Fwd {3} state Active -> Listen", Router.interface(int_Num).hsrp_vrrp_group(counter).Protocol, Router.interface(int_Num).interface_name_pretty, Router.interface(int_Num).hsrp_vrrp_group(counter).groupnum, tempForwarder.forwarder_number)
                                        End If
                                    End If
                                End If
                                ' The copy in tempForwarder is written back on every pass,
                                ' including passes where nothing changed.
                                Router.interface(int_Num).hsrp_vrrp_group(counter).GLBP.Members(cnt) = tempForwarder
                            Next
                            If Not ipFoundInForwardTable Then
                                ' An unknown sender gets a new forwarder. Its number is one above
                                ' the highest existing number, and its owner, IP and AVG state
                                ' come from the hello.
                                Dim newForwarder = New ConfigEntry
                                newForwarder.OwnerMac = receivedHello.GLBP_Hello.InterfaceMacAddress
                                newForwarder.forwarder_number = CreateNewGlbpForwarderNumber(counter, int_Num)
                                ' The virtual MAC is the prefix, then the group number as two hex
                                ' digits, then the forwarder number as two decimal digits. For
                                ' example, group 10 with forwarder 3 gives 0007.b400.0a03.
                                newForwarder.forwarder_virtual_mac = "0007.b400." & String.Format("{0:x2}", CInt(Router.interface(int_Num).hsrp_vrrp_group(counter).groupnum)) & newForwarder.forwarder_number.ToString("00")

                                newForwarder.forwarder_state = ScopeKind.Short
                                newForwarder.OwnerIp = receivedHello.ip_source_address
                                newForwarder.owner_AVG_state = receivedHello.GLBP_Hello.group_AVG_enumNum
                                Router.interface(int_Num).hsrp_vrrp_group(counter).GLBP.Members.Add(newForwarder)
                            End If
                        End If

                    End If
                End If
' Target of the GoTo guards above, so that a skipped group still moves on to the next slot.
nextGroup:
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns one more than the highest forwarder_number in the group's Members: an empty list
    ''' gives 1, and numbers 1, 2 and 4 give 5. The first argument is the slot index into
    ''' hsrp_vrrp_group, as the caller passes its loop counter, not the GLBP group number.
    ''' </summary>
    Private Function CreateNewGlbpForwarderNumber(ByVal glbpGroupNum As Integer, ByVal interfaceNum As Integer) As String

        Dim myNum = 0
        For Each nextForwarder In Router.interface(interfaceNum).hsrp_vrrp_group(glbpGroupNum).GLBP.Members
            If nextForwarder.forwarder_number > myNum Then myNum = nextForwarder.forwarder_number
        Next
        Return myNum + 1
    End Function

    ''' <summary>
    ''' Sends one HSRP/VRRP hello per interface that carries every joined group, rather than one
    ''' packet per group. The instance argument is not read.
    ''' </summary>
    Public Sub Send_Hsrp_Vrrp_hello(ByRef int_num As Short, ByRef instance As Short)

        Dim newHSRP As New packet_type
        newHSRP.Initialize()
        Dim hsrpGroupList As New List(Of String)
        If String.IsNullOrEmpty(Router.interface(int_num).ip_Address) Then Exit Sub
        ' Sent only when the interface has an IP and the hold time is not pending, using the same
        ' test as the GLBP sender.
        If Router.interface(int_num).calculate_master_hold_time > Krang_Time - 7 Then Exit Sub
        'Only send hello if interface is up

        newHSRP.ip_dest_address = "224.0.0.2"
        newHSRP.layer3_protocol = "IP"
        newHSRP.layer4_protocol = "HSRP-VRRP-HELLO"
        newHSRP.port_num = "1985"
        newHSRP.layer2_dest_mac = BroadcastMac
        Dim interfaceNum = int_num
        newHSRP.ip_source_address = Trim$(Router.interface(interfaceNum).ip_Address)
        newHSRP.source_interface = Router.interface(interfaceNum).interface_name_pretty

        If Router.interface(interfaceNum).layer2_protocol = "FRAME-RELAY" Then newHSRP.layer2_protocol = "FRAME-RELAY"
        ' The auth debug flag is set only on ticks where Krang_Time is a multiple of 5. For
        ' example, it is set at time 20 but not at 21.
        If Krang_Time Mod 5 = 0 Then
            newHSRP.glbpShowAuthDebug = True
        End If
        Dim tempInterfaceNum = interfaceNum
        ' The hello's layer-2 address is the interface's own MAC. Unlike GLBP, no virtual MACs are
        ' added.
        newHSRP.layer2_address = Router.interface(tempInterfaceNum).mac_address
        ' An interface with no joined groups sends nothing.
        If Router.interface(tempInterfaceNum).hsrp_vrrp_groups_joined_num > 0 Then

            ' The array is sized so that indexes 1 to joined_num exist, matching the 1-based group
            ' slots. The interface's group entries are then copied across with Array.Copy.
            ReDim newHSRP.hsrp_vrrp_group(Router.interface(tempInterfaceNum).hsrp_vrrp_groups_joined_num)
            Array.Copy(Router.interface(tempInterfaceNum).hsrp_vrrp_group, newHSRP.hsrp_vrrp_group, Router.interface(tempInterfaceNum).hsrp_vrrp_group.Count)
            newHSRP.hsrp_vrrp_groups_joined_num = Router.interface(tempInterfaceNum).hsrp_vrrp_groups_joined_num
            Dim tempInstance As Short
            For tempInstance = 1 To Router.interface(tempInterfaceNum).hsrp_vrrp_groups_joined_num
                ' Each copied group's priority is replaced by the value Return_HSRP_VRRP_Priority
                ' computes for that slot, so receivers see the current priority rather than the
                ' stored one.
                newHSRP.hsrp_vrrp_group(tempInstance).priority = Return_HSRP_VRRP_Priority(Router, tempInterfaceNum, tempInstance)
            Next

            If Router.Device_Type.ToLower = "router" Then
                ' On a router the protocol-up check happens here. The switch branches below send
                ' without checking it.
                If Router.interface(tempInterfaceNum).protocol_state = "up" Then
                    Send_Packet_Out_Interface_To_Network(newHSRP, tempInterfaceNum)
                End If
            ElseIf Left(Router.Device_Type, 6) = "Switch" Then
                If IsDeviceSwitchingOnInterface(Router, tempInterfaceNum) Then
                    Forward_Packet_from_Vlan_Int(tempInterfaceNum, newHSRP, Router.interface(tempInterfaceNum).vlan)
                Else 'in no switching then is probably a remote switch port
                    Send_Packet_Out_Interface_To_Network(newHSRP, tempInterfaceNum)
                End If
            End If
        End If


    End Sub

End Class
End Namespace
