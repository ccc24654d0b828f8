Namespace nsEngine
Partial Module Various_Functions

	''' <summary>
	''' The effective priority of group group_number (list position) on int_num: the configured
	''' priority, 100 when none is set, less the decrement of each tracked interface whose line
	''' protocol is not up and of each VRRP tracked object of the group whose interface is not up.
	''' The VRRP address owner keeps 255. The result is stored in the group's priority, which the
	''' hellos carry.
	''' </summary>
	Public Function Return_HSRP_Priority(ByRef pRouter As router_type, int_num As Integer, group_number As Integer) As Integer
		Dim iPriority As Integer
		Dim i As Integer

		With pRouter.interface(int_num).hsrp_vrrp_group(group_number)
			If .priority = "255" Then Return 255

			If String.IsNullOrEmpty(.priority_configured) Then
				iPriority = 100
			Else
				iPriority = CInt(.priority_configured)
			End If

			For i = 1 To .track_int_num_of
				If pRouter.interface(CInt(.track_interface(i))).protocol_state <> "up" Then
					iPriority = iPriority - CInt(.track_int_priority_decrement(i))
				End If
			Next

			For i = 1 To pRouter.interface(int_num).vrrpIntTrackedObjCount
				If pRouter.interface(int_num).vrrpIntTrackedObj(i).GroupNumber = group_number AndAlso
				   pRouter.interface(pRouter.interface(int_num).vrrpIntTrackedObj(i).InterfaceIndex).protocol_state <> "up" Then
					iPriority = iPriority - pRouter.interface(int_num).vrrpIntTrackedObj(i).DecrementAmount
				End If
			Next

			.priority = CStr(iPriority)
		End With

		Return iPriority
	End Function

End Module
End Namespace
