Namespace nsEngine
Partial Friend Class AutoDiscoveryQoS

	''' <summary>
	''' One class of "show auto discovery qos": its recommended bandwidth (the sum of the average
	''' rates of its applications) and a row for each application seen.
	''' </summary>
	Private Function ShowClass(ByVal pBaselineClassName As String, Optional ByVal pIndentation As String = "") As String
		Dim data() As DiscoveryDetectedAppData = GetDetectedAppData(pBaselineClassName)
		ShowClass = pIndentation & " " & pBaselineClassName & ":" & vbNewLine
		If data Is Nothing OrElse UBound(data) < 1 Then
			Return ShowClass & pIndentation & "  No data found."
		End If
		Dim kbps, percent As Integer
		For I As Integer = 1 To UBound(data)
			kbps += data(I).mAvgRateInKbps
			percent += data(I).mAvgRateInPercent
		Next I
		ShowClass &= GetClassHeader(kbps & " Kbps/" & percent & "% (AverageRate)", pIndentation)
		For I As Integer = 1 To UBound(data)
			ShowClass &= vbNewLine & pIndentation & " " & Precision(data(I).mProtocolName, 19, "Left", " ") & Precision(data(I).mAvgRateInKbps & "/" & data(I).mAvgRateInPercent, 19, "Left", " ") & Precision(data(I).mPeakRateInKbps & "/" & data(I).mPeakRateInPercent, 19, "Left", " ") & Precision(CStr(data(I).mTotalBytes), 11, "Left", " ")
		Next I
	End Function

	''' <summary>
	''' Builds into pRouter a class-map "AutoQoS-&lt;class&gt;" matching the protocols seen for each
	''' class with traffic, and a policy-map "AutoQoS-Policy-&lt;interface&gt;" that gives each
	''' class its share of the bandwidth and fair-queues class-default. Returns the policy name.
	''' </summary>
	Private Function GetSuggestedAutoQoSPolicies(ByRef pRouter As router_type) As String
		Dim policyName As String = "AutoQoS-Policy-" & CommonString.InterfaceNameToShort(Me.InterfaceName)
		cmds_queuing.Edit_Policy_Map(policyName, pRouter)
		Dim pmapIndex As Int16 = pRouter.Queuing.curr_pmap_index
		Dim classIndex As Int16
		For I As Integer = 0 To 9
			Dim data() As DiscoveryDetectedAppData = GetDetectedAppData(Me.ElevenClassBaseline.Item(I))
			If data Is Nothing OrElse UBound(data) < 1 Then Continue For
			Dim className As String = "AutoQoS-" & Replace(Me.ElevenClassBaseline.Item(I), " ", "-")
			cmds_queuing.Edit_Class_Map("any", className, pRouter)
			Dim percent As Integer
			percent = 0
			With pRouter.Queuing.class_maps(pRouter.Queuing.curr_cmap_index)
				For J As Integer = 1 To UBound(data)
					.num_of_matches += 1S
					.Match(.num_of_matches).match_what = "protocol"
					.Match(.num_of_matches).Protocol = data(J).mProtocolName
					percent += data(J).mAvgRateInPercent
				Next J
			End With
			cmds_queuing.Config_Pmap_Class_Action_2(pRouter, pmapIndex, className)
			classIndex = CShort(pRouter.Queuing.policy_maps(pmapIndex).curr_class_map_index)
			cmds_queuing.Set_Class_Map_Bandwidth_2(pRouter, pmapIndex, classIndex, "percent", Math.Max(percent, 1), False, 0)
		Next I
		cmds_queuing.Config_Pmap_Class_Action_2(pRouter, pmapIndex, "class-default")
		classIndex = CShort(pRouter.Queuing.policy_maps(pmapIndex).curr_class_map_index)
		cmds_queuing.Set_Class_Map_Strategy_2(pRouter, pmapIndex, classIndex, False, "fair-queue", False)
		Return policyName
	End Function

End Class
End Namespace
