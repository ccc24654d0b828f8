' Moves simulated frame relay traffic between routers, and separately fills in ISDN dialer
' strings. load_frame_switch_config reads one Connector section of the topology into a new slot of
' the shared Frame_Switch array: the device name and interface of each line, plus eight DLCI
' columns per line. Packet_into_Frame_Switch and
' Determine_if_interface_is_connected_to_frame_Switch look up a sender's name and interface in
' those slots. Packet_into_Frame_Switch then maps the packet's DLCI to the far line and hands the
' packet to the matching frmrouter entry. Process_ISDN_Dialer_Pool_Packet works on the router held
' in temp_router.
#Region " Imports "

Imports System.IO
Imports nsEngine.Network_Devices
#End Region

Namespace nsEngine
    Partial Friend Class clsPatchPanel

#Region " Declarations "

        ''' <summary>
        ''' These three are set by Packet_into_Frame_Switch from the destination line just before
        ''' the packet is handed on.
        ''' </summary>
        Dim Destination_Device As String
        Dim Destination_Interface As String
        Dim Connector_Number As Short
        Dim from_Device As String
        Dim from_devnum As Short

#End Region

#Region " Load Frame Relay Switch Configuration "

        Public Sub load_frame_switch_config(ByRef number As Short, ByVal Topology As IIniSourceProvider)

            Dim num_of_devices As Integer
            Dim correct_line As String
            Dim Frame_Switch_num As Short

            Dim sect As String
            Dim strarr(10) As String
            Dim comma1 As Short
            Dim i As Integer
            Dim comma2 As Short
            Dim j As Integer

            'increases the number of frame switches in the simulation
            Frame_Switch_num = CShort(Frame_Switch_number_of + 1)
            ' Each call claims the next slot, so switches are numbered 1, 2, 3 in load order; the
            ' lookups below loop up to this count.
            Frame_Switch_number_of = Frame_Switch_num
            Frame_Switch(Frame_Switch_num).Initialize()
            'works out the section name  
            sect = "Connector" & CStr(number)

            'sets up the number of devices for the Frame switch
            num_of_devices = CInt(Topology.ReadString(sect, "NumOfDevices"))

            ' Device i of the section becomes line i of the switch, with spaces removed from its
            ' name and interface.
            For i = 1 To num_of_devices
                Frame_Switch(Frame_Switch_num).device(i) = Replace(Topology.ReadString(sect, "dev" & CStr(i) & "name"), " ", "")
            Next

            For i = 1 To num_of_devices
                Frame_Switch(Frame_Switch_num).device_Int(i) = Replace(Topology.ReadString(sect, "dev" & CStr(i) & "interface"), " ", "")
            Next


            Frame_Switch(Frame_Switch_num).number_of_devices = CShort(num_of_devices)
            'connector number is used for topology layout only.
            Frame_Switch(Frame_Switch_num).Connector_Number = CStr(number)


            'for each line in the connector configured, works out the routing and 
            'stores that routing information in the array
            For i = 1 To num_of_devices
                ' Each LineN entry needs eight comma-separated values. With fewer than seven
                ' commas, a computed length goes negative and Left or Mid throws.
                correct_line = Topology.ReadString(sect, "Line" & CStr(i))

                ' For "100, 200, 300, 0, 0, 0, 0, 0", comma1 is 4 and comma2 is 9, so the second
                ' field is Mid(line, 5, 4) = " 200", trimmed to "200". The two variables take
                ' turns holding the next comma position.
                comma1 = CShort(InStr(1, correct_line, ","))
                comma2 = CShort(InStr((comma1 + 1), correct_line, ","))

                ' Unlike the other fields, the first one is not trimmed.
                strarr(1) = Left(correct_line, comma1 - 1)
                strarr(2) = Trim(Mid(correct_line, (comma1 + 1), ((comma2 - comma1) - 1)))
                comma1 = CShort(InStr((comma2 + 1), correct_line, ","))
                strarr(3) = Trim(Mid(correct_line, (comma2 + 1), ((comma1 - comma2) - 1)))
                comma2 = CShort(InStr((comma1 + 1), correct_line, ","))
                strarr(4) = Trim(Mid(correct_line, (comma1 + 1), ((comma2 - comma1) - 1)))
                comma1 = CShort(InStr((comma2 + 1), correct_line, ","))
                strarr(5) = Trim(Mid(correct_line, (comma2 + 1), ((comma1 - comma2) - 1)))

                comma2 = CShort(InStr((comma1 + 1), correct_line, ","))
                strarr(6) = Trim(Mid(correct_line, (comma1 + 1), ((comma2 - comma1) - 1)))

                comma1 = CShort(InStr((comma2 + 1), correct_line, ","))
                strarr(7) = Trim(Mid(correct_line, (comma2 + 1), ((comma1 - comma2) - 1)))

                'gets the last DLCI
                comma2 = CShort(Len(correct_line))
                ' The eighth field runs from the seventh comma to the end of the line, so any
                ' further commas end up inside it.
                strarr(8) = Trim(Mid(correct_line, (comma1 + 1), (comma2 - comma1)))

                'stores the DLCI mapping in the array
                For j = 1 To 8
                    ' Row i holds device i's DLCIs. Packet_into_Frame_Switch reads cell (i, j) as
                    ' the DLCI that device i uses to reach device j.
                    Frame_Switch(Frame_Switch_num).DLCIs(i, j) = strarr(j)
                Next

            Next

            ' replaces the name of the device with R1, R2 etc... to be compatible with
            ' the name of the router that was renamed
            For i = 1 To num_of_devices
                ' The names are rewritten after parsing, so later lookups by Router_Name compare
                ' against the names Return_Device_name returns.
                Frame_Switch(Frame_Switch_num).device(i) = Return_Device_name(Frame_Switch(Frame_Switch_num).device(i))
            Next

        End Sub

#End Region

#Region " Determine whether packet is to be routed via the Frame Relay Switch "

        ''' <summary>
        ''' Passes the packet to the correct device 
        ''' </summary>
        ''' <param name="Router_Name"></param>
        ''' <param name="Router_Interface"></param>
        ''' <param name="packet"></param>
        ''' <remarks></remarks>
        Public Sub Packet_into_Frame_Switch(ByRef Router_Name As String, ByRef Router_Interface As String, ByRef packet As packet_type)

            Dim found As Boolean
            Dim index As Integer
            Dim device_index As Integer
            Dim frame_Switch_num As Integer
            Dim line_num As Integer
            Dim DLCI_Value As Integer
            Dim Destination_Line As Integer
            Dim Source_Line As Integer
            Dim Router_num As Integer

            'loops through all the frame_switches that have been configured within
            'the topology file
            For index = 1 To Frame_Switch_number_of
                ' Finds the first switch and line whose device name and interface both equal the
                ' sender's. index and device_index keep those values after Exit For.
                For device_index = 1 To Frame_Switch(index).number_of_devices
                    If Frame_Switch(index).device(device_index) = Router_Name And Frame_Switch(index).device_Int(device_index) = Router_Interface Then
                        found = True
                        Exit For
                    End If
                Next
                If found Then Exit For
            Next

            If found Then
                frame_Switch_num = index
                line_num = device_index
                ' found is reused for the DLCI search. The column of the sender's row holding the
                ' destination DLCI becomes the destination line.
                found = False

                'looks for the destination DLCI on the line of the sending device
                For index = 1 To 8
                    If packet.Destination_DLCI <> "" And packet.Destination_DLCI <> "0" And Frame_Switch(frame_Switch_num).DLCIs(line_num, index) = packet.Destination_DLCI Then
                        found = True
                        packet.DLCI = packet.Destination_DLCI
                        Exit For
                    End If
                Next

                If Not found Then
                    ' Only keepalives get a fallback: they look up the packet's own DLCI in the
                    ' same row. Any other unmatched packet is dropped.
                    If packet.layer3_protocol = "KEEPALIVE" And packet.DLCI <> "" And packet.DLCI <> "0" Then
                        For device_index = 1 To 8
                            If Frame_Switch(frame_Switch_num).DLCIs(line_num, device_index) = packet.DLCI Then
                                index = device_index
                                packet.DLCI = Frame_Switch(frame_Switch_num).DLCIs(line_num, index)
                                found = True
                                Exit For
                            End If
                        Next
                    End If
                End If

                If found Then
                    ' Records that the sender used this circuit. A keepalive is forwarded only
                    ' once the far end has marked the reverse cell; other packets pass at once.
                    Frame_Switch(frame_Switch_num).Configured_Good(line_num, index) = True
                    If packet.layer3_protocol <> "KEEPALIVE" OrElse Frame_Switch(frame_Switch_num).Configured_Good(index, line_num) Then
                        DLCI_Value = CInt(packet.DLCI)
                        For index = 1 To 8
                            If CDbl(Frame_Switch(frame_Switch_num).DLCIs(line_num, index)) = DLCI_Value Then Exit For
                        Next
                        Destination_Line = index
                        Source_Line = line_num
                        packet.Destination_DLCI = Frame_Switch(frame_Switch_num).DLCIs(Destination_Line, Source_Line)
                        Destination_Device = Frame_Switch(frame_Switch_num).device(Destination_Line)
                        Destination_Interface = Frame_Switch(frame_Switch_num).device_Int(Destination_Line)
                        Connector_Number = CShort(Frame_Switch(frame_Switch_num).Connector_Number)
                        ' Drops the first six characters of the device name and parses the rest
                        ' with Val, which stops at the first non-digit, to get the frmrouter
                        ' index.
                        Router_num = CInt(Val(Right(Destination_Device, Len(Destination_Device) - 6)))
                        frmrouter(Router_num).packet_from_patch_panel_to_router(packet, Destination_Interface)
                    End If
                End If
            End If

        End Sub

#End Region

#Region " Check whether the Interface is connected to a Frame Relay Switch "
        Public Function Determine_if_interface_is_connected_to_frame_Switch(ByRef Router_Name As String, ByRef Router_Interface As String) As Boolean

            Dim Found_Match As Boolean
            Dim Frame_Switch_Num As Integer
            Dim Frame_Relay_device As Integer
            ' Uses the same name and interface match as Packet_into_Frame_Switch and returns True
            ' at the first switch that has such a line.
            For Frame_Switch_Num = 1 To Frame_Switch_number_of
                For Frame_Relay_device = 1 To Frame_Switch(Frame_Switch_Num).number_of_devices
                    If Frame_Switch(Frame_Switch_Num).device(Frame_Relay_device) = Router_Name And _
                    Frame_Switch(Frame_Switch_Num).device_Int(Frame_Relay_device) = Router_Interface Then
                        Found_Match = True
                        Exit For
                    End If
                Next
                If Found_Match Then Return True
            Next

            Return False
        End Function
#End Region

        ''' <summary>
        ''' Updates the Dialer String (for PPP) in ISDN
        ''' </summary>
        ''' <param name="pPacket"></param>
        ''' <param name="int_num"></param>
        ''' <remarks></remarks>
        Public Sub Process_ISDN_Dialer_Pool_Packet(ByRef pPacket As Object, ByRef int_num As Short)

            Dim packet As packet_type
            Dim found As Boolean
            Dim First_actual_interface As Integer
            Dim int_loop As Integer
            Dim Dialer_pool_Name As String

            packet = CType(pPacket, packet_type)
            'searches for a sub-interface with the same dialer pool number as the one belonging
            'to the Physical interface receiving the packet
            Dialer_pool_Name = Trim(temp_router.interface(int_num).isdn.dialer_pool)
            ' Created interfaces come after the first number_of_interfaces slots, so slot
            ' number_of_interfaces + k holds created interface k.
            First_actual_interface = temp_router.number_of_interfaces
            For int_loop = 1 To temp_router.number_of_Created_Interfaces

                ' Only the receiving interface's pool name is trimmed; the candidate's pool must
                ' already equal that trimmed text.
                If temp_router.interface(First_actual_interface + int_loop).isdn.dialer_pool = Dialer_pool_Name Then
                    found = True
                End If

                If found = True Then
                    ' int_loop becomes the absolute interface slot before the loop exits, so the
                    ' code below indexes the matched sub-interface.
                    int_loop = int_loop + First_actual_interface
                    Exit For
                End If
            Next

            If found = True Then
                ' An existing dialer string on the packet is never overwritten, and pPacket is
                ' written back only when a string was copied.
                If temp_router.interface(int_loop).isdn.dialer_string <> "" And packet.isdn.dialer_string = "" Then
                    packet.isdn.dialer_string = temp_router.interface(int_loop).isdn.dialer_string
                    pPacket = packet
                End If
            End If
        End Sub

    End Class
End Namespace
