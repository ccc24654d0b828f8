' Handles the interface-level HSRP and VRRP configuration commands held in curr, and provides
' helpers for first-hop redundancy priorities, debug message text, interface counts, OSPF router
' ID selection and route ordering. HSRP_VRRP_Command finds or creates a group on temp_router's
' current interface and then applies the ip, authentication, priority, preempt or track subcommand
' to it. Where a follow-up action is needed, it writes a keyword into temp_router.Function. Group
' and track entries live in 1-based arrays whose sizes are kept equal to their counters, so every
' append or removal updates the counter and the array together.
Namespace nsEngine
Partial Module Various_Functions


	''' <summary>
	''' Parses a standby or vrrp command from curr and applies it to a group on the current
	''' interface of temp_router, creating the group or removing it as needed.
	''' </summary>
	Public Sub HSRP_VRRP_Command()
		Dim Exists As Boolean
		Dim group_index As Short
		Dim Track_NumberEX As Short
		Dim i As Integer
		Dim j As Short
		Dim InputActualGroupNumber As Integer
		Dim InputGroupNumberIndex As Integer

		' The group number is optional. With "standby 5 ip x", cmds(2) is "5" and the subcommand
		' sits at index 3. With "standby ip x" the group is 0 and every later word moves down one
		' place, so the code reads each word at its base index minus InputGroupNumberIndex.
		If IsNumeric(curr.cmds(2)) = True Then
			InputActualGroupNumber = curr.cmds(2)
			InputGroupNumberIndex = 0
		Else
			InputActualGroupNumber = 0
			InputGroupNumberIndex = 1
		End If

		Dim ProtocolString As String
		If curr.foundcmds(1) = "standby" Then
			ProtocolString = "HSRP"
		ElseIf curr.foundcmds(1) = "vrrp" Then
			ProtocolString = "VRRP"
		End If

		' Groups are matched on both number and protocol, so HSRP group 1 and VRRP group 1 on the
		' same interface are separate entries.
		For i = 1 To temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_groups_joined_num
			If temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(i).groupNum = InputActualGroupNumber And temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(i).Protocol = ProtocolString Then
				GoTo established
			End If
		Next

		' Only the established path sets group_index. After a full loop without a match, i is
		' one past the count and must not be used as an index.
		GoTo Not_established
established:
		Exists = True
		group_index = i
Not_established:

		' A group that does not exist yet is appended for the positive form only. The counter is
		' bumped first and the array is then resized to it, which leaves index 0 unused.
		If Exists = False And curr.a_NO_command = False Then
			With temp_router.interface(temp_router.current_interface_number)
				.hsrp_vrrp_groups_joined_num = .hsrp_vrrp_groups_joined_num + 1
				ReDim Preserve .hsrp_vrrp_group(.hsrp_vrrp_groups_joined_num)
				.hsrp_vrrp_group(.hsrp_vrrp_groups_joined_num).Protocol = ProtocolString
				group_index = .hsrp_vrrp_groups_joined_num ' join group
				.hsrp_vrrp_group(group_index).groupNum = InputActualGroupNumber
				' The group number goes in as its last two hex digits. Group 10 gives Hex "A",
				' padded to "0A". Group 300 gives "12C", which is cut to "2C".
				.hsrp_vrrp_group(group_index).Mac = "0000.0c07.ac" & Microsoft.VisualBasic.Right("00" & Hex(InputActualGroupNumber), 2)
				' New VRRP groups start with preempt on, while HSRP groups keep the field's
				' default.
				If .hsrp_vrrp_group(group_index).Protocol = "VRRP" Then
					.hsrp_vrrp_group(group_index).preempt = True
				End If
			End With
		ElseIf Exists = True And curr.a_NO_command = True Then
			' Nothing after the group number means the whole group is removed. Later entries shift
			' down one slot and the array shrinks. With three groups, removing index 1 copies 2 to
			' 1 and 3 to 2, leaving a count of 2.
			If curr.cmds(3 - InputGroupNumberIndex) = "" Then
				With temp_router.interface(temp_router.current_interface_number)
					If group_index < .hsrp_vrrp_groups_joined_num Then
						For i = group_index To .hsrp_vrrp_groups_joined_num - 1
							.hsrp_vrrp_group(i) = .hsrp_vrrp_group(i + 1)
						Next
					End If
					.hsrp_vrrp_groups_joined_num = .hsrp_vrrp_groups_joined_num - 1
					ReDim Preserve .hsrp_vrrp_group(.hsrp_vrrp_groups_joined_num)
				End With
			End If
		End If

		' Each subcommand below works on group_index, whether it was found above or just created.
		If curr.foundcmds(3 - InputGroupNumberIndex) = "ip" Then

				' Both the positive and the "no" form need a valid address here, or Invalid_Input
				' is raised.
				If Is_Ip_Valid(curr.cmds(4 - InputGroupNumberIndex)) = True Then

					If curr.a_NO_command = True Then

						temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).active = False
						temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).ip = Nothing

					Else

						' Whether the group was inactive is captured before active is set, so the
						' Init -> Backup message is logged only when the group is first activated.
						Dim was_inactive As Boolean = False

						If temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).active = False Then
							was_inactive = True
						End If

						temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).ip = curr.cmds(4 - InputGroupNumberIndex)
						temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).active = True

						' With no configured priority, the effective priority becomes 100. When
						' the group currently holds 255 and the new virtual address differs from
						' the interface's own address, the group drops back to its configured
						' priority.
						If String.IsNullOrEmpty(temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority_configured) = True Then

							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority = "100"

						ElseIf temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority = "255" Then
							If temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).ip <> temp_router.interface(temp_router.current_interface_number).ip_Address Then
								temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority = temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority_configured
							End If
						End If

						' A virtual address inside the interface's subnet starts the group as
						' MASTER. Otherwise it sits in INIT and a warning is logged.
						If Is_IP_Covered_In_subnet(temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).ip, temp_router.interface(temp_router.current_interface_number).ip_Address, temp_router.interface(temp_router.current_interface_number).subnet_mask) = True Then
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).State = "MASTER"
						Else
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).State = "INIT"
							frmrouter(temp_router.my_router_number).Logger.Error("% Warning: address is not within a subnet on this interface")
						End If

						' The time the group entered its state and the interface's vlan are
						' recorded on the group.
						temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).master_time = Krang_Time
						temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).vlan = temp_router.interface(temp_router.current_interface_number).vlan

						' For VRRP, a virtual address equal to the interface's own address makes
						' this router the owner with priority 255. The state is then blanked and
						' left for the VRRP one-second timer to set.
						If ProtocolString = "VRRP" Then
							If temp_router.interface(temp_router.current_interface_number).ip_Address = curr.cmds(4 - InputGroupNumberIndex) Then
								temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority = "255"
							End If
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).State = ""

							' The keyword in temp_router.Function tells later processing which
							' timer to start. HSRP uses its own keyword.
							temp_router.Function = "VRRPENABLE_1_SEC_TIMER"

						Else

							temp_router.Function = "ENABLE_1_SEC_TIMER"

						End If

						If ProtocolString = "VRRP" Then

							If was_inactive = True Then
								frmrouter(temp_router.my_router_number).Logger.LogInformationalFormat("%VRRP-6-STATECHANGE: {0} Grp {1} state Init -> Backup", temp_router.interface(temp_router.current_interface_number).interface_name_pretty, temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).groupNum)
							End If

						End If

					End If

				Else
					Invalid_Input()
				End If


		ElseIf curr.foundcmds(3 - InputGroupNumberIndex) = "authentication" Then

				' "no ... authentication" clears all three fields, whatever form was configured.
				If curr.a_NO_command = True Then

					temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).authentication_enabled = False
					temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).auth_password = ""
					temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).auth_md5 = False

				Else
					' A bare "authentication" with nothing after it only reports an incomplete
					' command and changes nothing.
					If String.IsNullOrEmpty(curr.foundcmds(4 - InputGroupNumberIndex)) = True Then
						temp_router.show_output = vbCrLf + "% Incomplete command."
						temp_router.show_output_exist = True
					ElseIf curr.foundcmds(4 - InputGroupNumberIndex) = "md5" Then
						If curr.foundcmds(6 - InputGroupNumberIndex) = "0" Then
							' cmds_with_case is used for every key, so the password keeps the case
							' it was typed in.
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).auth_password = curr.cmds_with_case(7 - InputGroupNumberIndex)
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).authentication_enabled = True
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).auth_md5 = True
						ElseIf curr.foundcmds(6 - InputGroupNumberIndex) = "7" Then
							Dim sString As String
							Dim sNEWs As String
							Dim DecValue As Integer
							sString = curr.cmds_with_case(7 - InputGroupNumberIndex)
							' The i loop variable is reused here; nothing after this branch reads
							' it.
							For i = 1 To Len(sString)
								DecValue = Asc(Mid(sString, i, 1))
								sNEWs = sNEWs & Chr(DecValue - 1)
							Next i
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).auth_password = sNEWs
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).authentication_enabled = True
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).auth_md5 = True
						Else
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).auth_password = curr.cmds_with_case(6 - InputGroupNumberIndex)
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).authentication_enabled = True
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).auth_md5 = True
						End If
					ElseIf curr.foundcmds(4 - InputGroupNumberIndex) = "text" Then
						' The length limit is checked on cmds, but the value stored comes from
						' cmds_with_case at the same position.
						If curr.cmds(5 - InputGroupNumberIndex).Length > 8 Then
							temp_router.show_output = vbCrLf + "% Maximum text authentication string length is 8"
							temp_router.show_output_exist = True
						Else
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).auth_password = curr.cmds_with_case(5 - InputGroupNumberIndex)
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).authentication_enabled = True
						End If
					Else
						' Any other word after "authentication" is taken as a plain text key of at
						' most 8 characters. The md5 flag is left as it was.
						If curr.cmds(4 - InputGroupNumberIndex).Length > 8 Then
							temp_router.show_output = vbCrLf + "% Maximum text authentication string length is 8"
							temp_router.show_output_exist = True
						Else
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).auth_password = curr.cmds_with_case(4 - InputGroupNumberIndex)
							temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).authentication_enabled = True
						End If
					End If
				End If

		ElseIf curr.foundcmds(3 - InputGroupNumberIndex) = "priority" Then

			' "no priority" keeps whatever offset tracking has applied. If the configured value
			' was 120 and the current one is 110, the offset is -10 and the new priority is 100 +
			' -10 = 90.
			If curr.a_NO_command = True Then

				Dim iDecrementBy As Integer
				' With no configured priority the offset stays 0, and the priority resets to
				' exactly 100.
				If Not temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority_configured Is Nothing Then
					If temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority_configured > 0 Then
						iDecrementBy = temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority - temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority_configured
					End If
				End If

				temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority = 100 + iDecrementBy
				temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority_configured = Nothing

			Else

				If IsNumeric(curr.cmds(4 - InputGroupNumberIndex)) = True Then
					' The configured value is always stored, so it can be restored once the group
					' stops owning the address.
					temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority_configured = curr.cmds(4 - InputGroupNumberIndex)

					If temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority = "255" Then
						'value gets stored as configured value, but has no effect whilst interface is vrrp address owner
						temp_router.show_output = vbCrLf + "% Priority change will have no effect whilst interface is vrrp address owner"
						temp_router.show_output_exist = True
					Else
						temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).priority = curr.cmds(4 - InputGroupNumberIndex)
					End If

					' The priority keyword in temp_router.Function is set even when the effective
					' priority was left at 255.
					temp_router.Function = "HSRP_UPDATED_PRIOROTY"
				Else
					Invalid_Input()
				End If

			End If

		ElseIf curr.foundcmds(3 - InputGroupNumberIndex) = "preempt" Then

			' Each form names a follow-up action so that mastership can be rechecked after preempt
			' changes.
			If curr.a_NO_command = True Then
				temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).preempt = False

				temp_router.Function = "HSRPVRRPMASTER0"
			Else
				temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).preempt = True
				temp_router.Function = "HSRPVRRPMASTER1"
			End If
		ElseIf curr.foundcmds(3 - InputGroupNumberIndex) = "track" Then
			' An entry for the same tracked interface is updated, for VRRP as for HSRP.
				Exists = False
				' An interface named in one token, such as "fa0/1", ends in a digit. A split name,
				' such as "fa 0/1", puts the type at index 4 and the number at index 5, and the
				' later indexes shift by one.
				If IsNumeric(Microsoft.VisualBasic.Right(curr.cmds(4 - InputGroupNumberIndex), 1)) = True Then
					Track_NumberEX = newswitch.Return_Interface_number(curr.cmds(4 - InputGroupNumberIndex), "")
				Else
					Track_NumberEX = newswitch.Return_Interface_number((curr.cmds(4 - InputGroupNumberIndex)), curr.cmds(5 - InputGroupNumberIndex))
				End If
				' The search decides whether j points at an existing entry or at a new slot.
				For i = 1 To temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_int_num_of
					If temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_interface(i) = Track_NumberEX Then
						GoTo found_track
					End If
				Next
				GoTo Not_found_track
found_track:
				Exists = True
				j = i
Not_found_track:

			' A new track entry grows both parallel arrays together, so track_interface(j) and
			' track_int_priority_decrement(j) always describe the same entry.
			If Exists = False Then
				temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_int_num_of = temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_int_num_of + 1 'join track
				ReDim Preserve temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_interface(temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_int_num_of)
				ReDim Preserve temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_int_priority_decrement(temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_int_num_of)
				j = temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_int_num_of
			End If
			' The decrement is the word after the interface name. When that word is empty, 10 is
			' used.
			If IsNumeric(Microsoft.VisualBasic.Right(curr.cmds(4 - InputGroupNumberIndex), 1)) = True Then
				Track_NumberEX = newswitch.Return_Interface_number(curr.cmds(4 - InputGroupNumberIndex), "")
				If curr.cmds(5 - InputGroupNumberIndex) <> "" Then
					temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_interface(j) = Track_NumberEX
					temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_int_priority_decrement(j) = curr.cmds(5 - InputGroupNumberIndex)
				Else
					temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_interface(j) = Track_NumberEX
					temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_int_priority_decrement(j) = "10"
				End If
			Else
				Track_NumberEX = newswitch.Return_Interface_number(curr.cmds(4 - InputGroupNumberIndex), curr.cmds(5 - InputGroupNumberIndex))
				If curr.cmds(6 - InputGroupNumberIndex) <> "" Then
					temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_interface(j) = Track_NumberEX
					temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_int_priority_decrement(j) = curr.cmds(6 - InputGroupNumberIndex)
				Else
					temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_interface(j) = Track_NumberEX
					temp_router.interface(temp_router.current_interface_number).hsrp_vrrp_group(group_index).track_int_priority_decrement(j) = "10"
				End If
			End If

		End If

	End Sub
	''' <summary>
	''' When the interface at pChangedInterfaceIndex changes state, finds every VRRP tracked object
	''' on any interface that refers to it and recomputes that group's priority. The result of
	''' Return_HSRP_VRRP_Priority is discarded here.
	''' </summary>
	Public Sub Vrrp_Tracked_Obj_State_Change(pRouter As router_type, pChangedInterfaceIndex As Integer)

		Dim iInterface As Integer

		Dim iTrackedObjects As Integer

		' Created interfaces are stored after the physical ones, so the loop covers both ranges.
		For iInterface = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces

			For iTrackedObjects = 1 To pRouter.interface(iInterface).vrrpIntTrackedObjCount

				If pRouter.interface(iInterface).vrrpIntTrackedObj(iTrackedObjects).InterfaceIndex = pChangedInterfaceIndex Then

					Call Return_HSRP_VRRP_Priority(pRouter, iInterface, pRouter.interface(iInterface).vrrpIntTrackedObj(iTrackedObjects).GroupNumber)

				End If

			Next

		Next

	End Sub

	''' <summary>
	''' Drops the given track number from Track_Numbers on every HSRP group of every interface.
	''' KeyFilter.Matches serves as the RemoveAll predicate, and VRRP groups are left untouched.
	''' </summary>
	Public Sub HSRP_VRRP_Remove_Track_From_All_Groups(ByVal pRouter As router_type, ByVal tracknumber As Integer)

		Dim iInterface As Integer
		Dim igroup As Integer

		Dim obj As New KeyFilter
		obj.TargetId = tracknumber


		For iInterface = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces

			For igroup = 1 To pRouter.interface(iInterface).hsrp_vrrp_groups_joined_num

				If pRouter.interface(iInterface).hsrp_vrrp_group(igroup).Protocol = "HSRP" Then
					pRouter.interface(iInterface).hsrp_vrrp_group(igroup).Track_Numbers.RemoveAll(AddressOf obj.Matches)
				End If

			Next

		Next

	End Sub
	''' <summary>
	''' Returns True as soon as any group on the given interface has a non-empty virtual address
	''' equal to the ip_Address of any interface on the router, physical or created. All groups on
	''' the interface are checked, not just one.
	''' </summary>
	Public Function HSRP_VRRP_IP_Matches_Physical_Interface_Address(pRouter As router_type, current_interface_index As Integer, group_number As Integer) As Boolean
		Dim ii, z As Integer

		For ii = 1 To pRouter.interface(current_interface_index).hsrp_vrrp_groups_joined_num
			For z = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
				If String.IsNullOrEmpty(pRouter.interface(current_interface_index).hsrp_vrrp_group(ii).ip) = False And pRouter.interface(current_interface_index).hsrp_vrrp_group(ii).ip = pRouter.interface(z).ip_Address Then
					GoTo Found
				End If
			Next
		Next

		Return False
Found:
		Return True

	End Function

	''' <summary>
	''' Treats group_number as a position in the interface's group array rather than matching it
	''' against groupNum. When the position lies between 1 and the group count, the work is handed
	''' to Return_HSRP_Priority. Otherwise, including when the interface has no groups, the function
	''' returns 0.
	''' </summary>
	Public Function Return_HSRP_VRRP_Priority(ByRef pRouter As router_type, int_num As Integer, group_number As Integer) As Integer


		If pRouter.interface(int_num).hsrp_vrrp_groups_joined_num > 0 Then
			Dim iHsrpGroups As Integer
			For iHsrpGroups = 1 To pRouter.interface(int_num).hsrp_vrrp_groups_joined_num
				If iHsrpGroups = group_number Then
					GoTo FoundGroup
				End If
			Next

			Exit Function

FoundGroup:

			Return Return_HSRP_Priority(pRouter, int_num, iHsrpGroups)

		End If

	End Function

	''' <summary>
	''' Builds the debug line for a received echo reply; pRouter is not read.
	''' </summary>
	Public Function GetReceivedDebugIcmpMessage(ByRef pRouter As router_type, ByVal pSource As String, ByVal pDestination As String) As String

		Dim ReturnValue As String = "ICMP: echo reply rcvd, src " + pSource + ", dst " + pDestination

		Return ReturnValue
	End Function
	''' <summary>
	''' Builds the debug line for a sent echo reply, in the same format as the received one.
	''' </summary>
	Public Function GetSentDebugIcmpMessage(ByRef pRouter As router_type, ByVal pSource As String, ByVal pDestination As String) As String

		Dim ReturnValue As String = "ICMP: echo reply sent, src " + pSource + ", dst " + pDestination

		Return ReturnValue
	End Function
	''' <summary>
	''' Counts the MAC table entries learned on the given interface. If an exception occurs, it is
	''' logged and the count reached so far is returned.
	''' </summary>
	Friend Function GetMacAddressCountInterface(local As local_router, ByVal pInterfaceIndex As Integer) As Integer

		Dim iMacCountInterface As Integer

		Try

			Dim iMacAddressIndex As Integer

			iMacCountInterface = 0

			For iMacAddressIndex = 1 To local.number_mac_entries
				If pInterfaceIndex = local.mac_table(iMacAddressIndex).Interface Then
					iMacCountInterface = iMacCountInterface + 1
				End If
			Next

		Catch ex As Exception
			Common.NetSimLogError("Various_Functions::GetMacAddressCountInterface()", ex.ToString())
		End Try

		Return iMacCountInterface

	End Function
	''' <summary>
	''' The bracketed number comes from Rand and changes on every call.
	''' </summary>
	Public Function GetDebugInsideNatMessage(ByVal pSource As String, ByVal pTranslated As String, ByVal pDestination As String) As String
		' NAT: s=192.168.1.5->3.0.0.16, d=1.0.0.1 [25971]
		Return "NAT: s=" + pSource + "->" + pTranslated + ", d=" + pDestination + " [" + Rand(40000, 2000) + "]"
	End Function
	''' <summary>
	''' In the outside form, the translation arrow follows the destination rather than the source.
	''' </summary>
	Public Function GetDebugOutsideNatMessage(ByVal pSource As String, ByVal pTranslated As String, ByVal pDestination As String) As String
		' NAT: s=1.0.0.1, d=3.1.0.16->192.168.1.5 [15646]
		Return "NAT: s=" + pSource + ", d=" + pDestination + "->" + pTranslated + " [" + Rand(40000, 2000) + "]"
	End Function
	''' <summary>
	''' Only physical interfaces are counted, by a case-insensitive "fa" prefix on the display name.
	''' An exception is logged and the partial count is returned.
	''' </summary>
	Public Function GetFastEthernetCount(ByRef pRouter As router_type) As Integer

		Dim iFastEthernetCount As Integer

		Try
			Dim iInterface As Integer

			For iInterface = 1 To pRouter.number_of_interfaces
				If LCase(Left(pRouter.interface(iInterface).interface_name_pretty, 2)) = "fa" Then
					iFastEthernetCount = iFastEthernetCount + 1
				End If
			Next

		Catch ex As Exception
			Common.NetSimLogError("Various_Functions::GetFastEthernetCount()", ex.ToString())
		End Try

		Return iFastEthernetCount
	End Function
	''' <summary>
	''' Counts physical interfaces whose name starts with "gi", ignoring case. On an error the
	''' handler logs the failure and the function returns 0.
	''' </summary>
	Public Function GetGigabitCount(ByRef pRouter As router_type) As Integer


		On Error GoTo errhandler
		Dim iInterface As Integer
		Dim iGigabitCount As Integer

		' loop through all interfaces
		For iInterface = 1 To pRouter.number_of_interfaces
			' if we find a Gigabit then increment the Gigabit count
			If LCase(Left(pRouter.interface(iInterface).interface_name_pretty, 2)) = "gi" Then
				iGigabitCount = iGigabitCount + 1
			End If

		Next
		' return the Gigabit count
		Return iGigabitCount

errhandler:
		Common.NetSimLogError("Various_Functions::GetGigabitCount()", "")

	End Function

	Public Function Find_Ospf_Router_ID(ByRef pRouter As router_type) As String

		' OSPF needs a router ID. This is required to be unique within its AS (Autonomous System).
		' The router ID can be derived by finding the highest IP address assigned to the router
		' (the logic is that the highest IP is THE most likely to be unique)
		' If an IP is assigned to a loopback interface then this takes precedence over interfaces
		Dim returnedRouterId As String = ""
		' A Double is used because the padded form of an address can reach 255255255255, which is
		' too large for an Integer.
		Dim HighestIpAddressInt As Double = 0
		Dim iInterface As Integer

		Dim CurrentIpString As String
		Dim CurrentIpAddressInt As Double

		' Loop through all created interfaces which are used for loopbacks. Find the highest IP address (converted to int for ease of comparison ) of all loopbacks
		For iInterface = 1 To pRouter.number_of_Created_Interfaces

			' if the interface is type "loopback" and if it has an IP address and is up then we have a potential for the router ID
			If pRouter.interface(pRouter.number_of_interfaces + iInterface).protocol_state = "up" And pRouter.interface(pRouter.number_of_interfaces + iInterface).interface_type = "LOOPBACK" And pRouter.interface(pRouter.number_of_interfaces + iInterface).ip_Address <> "" Then
				' convert the IP address to an integer for easy comparison
				CurrentIpString = String.Join("", Array.ConvertAll(Split(pRouter.interface(pRouter.number_of_interfaces + iInterface).ip_Address, "."), Function(sOctet) Microsoft.VisualBasic.Right("00" & sOctet, 3)))
				CurrentIpAddressInt = CDbl(CurrentIpString)
				' if this is the highest yet then store the highest ip and the real (dotted) unconverted IP address
				If CurrentIpAddressInt > HighestIpAddressInt Then
					returnedRouterId = pRouter.interface(pRouter.number_of_interfaces + iInterface).ip_Address
					HighestIpAddressInt = CurrentIpAddressInt
				End If
			End If
		Next

		' if no loopback with an IP was found then check all non-loopback interfaces
		' as before store the highest IP (converted) and the real (dotted) version
		If HighestIpAddressInt = 0 Then
			For iInterface = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
				If pRouter.interface(iInterface).protocol_state = "up" And pRouter.interface(iInterface).ip_Address <> "" Then
					CurrentIpString = String.Join("", Array.ConvertAll(Split(pRouter.interface(iInterface).ip_Address, "."), Function(sOctet) Microsoft.VisualBasic.Right("00" & sOctet, 3)))
					CurrentIpAddressInt = CDbl(CurrentIpString)
					If CurrentIpAddressInt > HighestIpAddressInt Then
						returnedRouterId = pRouter.interface(iInterface).ip_Address
						HighestIpAddressInt = CurrentIpAddressInt
					End If
				End If
			Next
		End If

		Find_Ospf_Router_ID = returnedRouterId

	End Function
	''' <summary>
	''' Comparison for sorting routes: a negative result puts pLeft first. Ties fall through to the
	''' next key: destination, then mask. The result is 0 only when all five keys are equal.
	''' </summary>
	Public Function CompareRoutes(ByRef pLeft As routing_table_mail_type, ByRef pRight As routing_table_mail_type) As Integer

		' Sorts by admin distance, then interface, then metric

		' Bigger or smaller value returns 1 / - 1

		If pLeft.admin_distance < pRight.admin_distance Then
			Return -1
		End If

		If pLeft.admin_distance > pRight.admin_distance Then
			Return 1
		End If

		If pLeft.outgoing_interface_number < pRight.outgoing_interface_number Then
			Return -1
		End If

		If pLeft.outgoing_interface_number > pRight.outgoing_interface_number Then
			Return 1
		End If

		If pLeft.metric1 < pRight.metric1 Then
			Return -1
		End If

		If pLeft.metric1 > pRight.metric1 Then
			Return 1
		End If

		Dim Left As Double = ip_routines.Convert_Dotted_Decimal_Integer(pLeft.route)
		Dim Right As Double = ip_routines.Convert_Dotted_Decimal_Integer(pRight.route)

		If Left < Right Then
			Return -1
		End If

		If Left > Right Then
			Return 1
		End If

		' Masks are converted with CDbl and truncated before comparison, so Mask must hold a
		' numeric string.
		If Int(CDbl(pLeft.Mask)) < Int(CDbl(pRight.Mask)) Then
			Return -1
		End If

		If Int(CDbl(pLeft.Mask)) > Int(CDbl(pRight.Mask)) Then
			Return 1
		End If

		Return 0

	End Function
End Module
End Namespace
