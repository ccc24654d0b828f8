Option Explicit On 
Namespace nsEngine
Partial Friend Class AutoDiscoveryQoS
    '---------------------------------------------------
    ' AutoDiscovery Class v1.0
    ' Emulates discovery of QoS types for CoS and AutoQoS
    Private mDiscoveredTraffic As InterfaceTraffic
	Private mDiscoveryEnabled As Boolean
	Private mEnabledTime As Double
	Private mElevenClassBaseline As List(Of String)
	Private mInterfaceName As String
	
	'Discovery data for a single application, split by class
	'-----------------------------------------------------
	Private Structure DiscoveryDetectedAppData
		Dim mProtocolName As String
		Dim mAvgRateInKbps As Integer
		Dim mAvgRateInPercent As Integer
		Dim mPeakRateInKbps As Integer
		Dim mPeakRateInPercent As Integer
		Dim mTotalBytes As Integer
	End Structure
	
	''' <summary>
	''' The order of this list matters. Show prints only indices 0 to 9, so the eleventh entry is
	''' never printed there.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		Try
			mElevenClassBaseline = New List(Of String)
			mElevenClassBaseline.Add("Voice")
			mElevenClassBaseline.Add("Interactive Video")
			mElevenClassBaseline.Add("Signaling")
			mElevenClassBaseline.Add("Streaming Video")
			mElevenClassBaseline.Add("Transactional")
			mElevenClassBaseline.Add("Bulk")
			mElevenClassBaseline.Add("Scavenger")
			mElevenClassBaseline.Add("Management")
			mElevenClassBaseline.Add("Routing")
			mElevenClassBaseline.Add("Best Effort")
			mElevenClassBaseline.Add("Mission Critical")
		Catch pException As Exception
			Common.NetSimLogError("AutoDiscoveryQoS::Class_Initialize(...)", pException.ToString)
		End Try
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Public ReadOnly Property EnabledTime() As Double
		Get
			EnabledTime = Me.mEnabledTime
		End Get
	End Property
	
	Public ReadOnly Property ElevenClassBaseline() As IList(Of String)
		Get
			ElevenClassBaseline = Me.mElevenClassBaseline
		End Get
	End Property
	Public ReadOnly Property InterfaceName() As String
		Get
			InterfaceName = Me.mInterfaceName
		End Get
	End Property
	
	''' <summary>
	''' Re-enabling resets the start time and replaces the traffic tracker, so earlier counts are
	''' discarded.
	''' </summary>
	Public Sub Enable(ByVal pInterfaceName As String)
		Try
			Me.mEnabledTime = UnixTimeStamp
			Me.mDiscoveryEnabled = True
			Me.mDiscoveredTraffic = New InterfaceTraffic
			Me.mDiscoveredTraffic.SetTrafficTypesToTrack(Me.GetDiscoveryTrafficToTrack)
			Me.mInterfaceName = pInterfaceName
		Catch pException As Exception
			Common.NetSimLogError("AutoDiscoveryQoS::Enable(...)", pException.ToString)
		End Try
	End Sub
	
	''' <summary>
	''' Stops auto-discovery processing at the interface
	''' </summary>
	Public Sub Disable()
		Try
			' Uptime and byte lookups return 0 after this, because both check isEnabled first.
			Me.mEnabledTime = 0
			Me.mDiscoveryEnabled = False
			Me.mDiscoveredTraffic = Nothing
		Catch pException As Exception
			Common.NetSimLogError("AutoDiscoveryQoS::Disable(...)", pException.ToString)
		End Try
	End Sub
	
	''' <summary>
	''' Constructs an array of traffic types to be tracked by the auto-discovery
	''' module.  
	''' </summary>
	Friend Shared Function GetDiscoveryTrafficToTrack() As IList(Of String)
		' Each category array is read from index 1, so element 0 is never added. If anything fails,
		' the error is logged and the protocols gathered so far are still returned.
		Dim pList As New List(Of String)
		Try
			Dim mStr() As String
			Dim I As Integer
			
			'get our list of traffic protocols
			mStr = TrafficFunctions.RoutingProtocols
			For I = 1 To UBound(mStr)
				pList.Add(mStr(I))
			Next I
			mStr = TrafficFunctions.VoiceProtocols
			For I = 1 To UBound(mStr)
				pList.Add(mStr(I))
			Next I
			mStr = TrafficFunctions.InteractiveVideoProtocols
			For I = 1 To UBound(mStr)
				pList.Add(mStr(I))
			Next I
			mStr = TrafficFunctions.StreamingVideoProtocols
			For I = 1 To UBound(mStr)
				pList.Add(mStr(I))
			Next I
			mStr = TrafficFunctions.SignalingProtocols
			For I = 1 To UBound(mStr)
				pList.Add(mStr(I))
			Next I
			mStr = TrafficFunctions.TransactionalProtocols
			For I = 1 To UBound(mStr)
				pList.Add(mStr(I))
			Next I
			mStr = TrafficFunctions.ManagementProtocols
			For I = 1 To UBound(mStr)
				pList.Add(mStr(I))
			Next I
			mStr = TrafficFunctions.BulkProtocols
			For I = 1 To UBound(mStr)
				pList.Add(mStr(I))
			Next I
			mStr = TrafficFunctions.ScavengerProtocols
			For I = 1 To UBound(mStr)
				pList.Add(mStr(I))
			Next I
			mStr = TrafficFunctions.BestEffortProtocols
			For I = 1 To UBound(mStr)
				pList.Add(mStr(I))
			Next I
		Catch pException As Exception
			Common.NetSimLogError("AutoDiscoveryQoS::GetDiscoveryTrafficToTrack(...)", pException.ToString)
		End Try
		GetDiscoveryTrafficToTrack = pList
	End Function
	
	''' <summary>
	''' Returns Nothing when the category has no protocols or an error occurs.
	''' </summary>
	Private Function GetDetectedAppData(ByVal pBaselineClassName As String) As DiscoveryDetectedAppData()
		Try
			Dim mStr() As String = TrafficFunctions.GetTrafficProtocols(TrafficFunctions.StringBaselineCategoryToEnum(pBaselineClassName))
			Dim result As Integer
			Dim mTrafficArr() As DiscoveryDetectedAppData
			
			' The first pass counts protocols with traffic above zero. ReDim(result) then gives
			' result + 1 slots, with slot 0 left unused. For example, 3 active protocols fill
			' slots 1 to 3 of a 4-slot array.
			If Not IsArrayEmpty(mStr) Then
				For I As Integer = 1 To UBound(mStr)
					'count the number of apps we will have info on
					If GetTrafficDiscovered(mStr(I)) > 0 Then
						result = result + 1
					End If
				Next I
				ReDim mTrafficArr(result)
				Dim iCounter As Integer = 1
				For I As Integer = 1 To UBound(mStr)
					If GetTrafficDiscovered(mStr(I)) > 0 Then
						'add the app data
						If iCounter <= result Then
							mTrafficArr(iCounter).mProtocolName = mStr(I)
							mTrafficArr(iCounter).mTotalBytes = GetTrafficDiscovered(mStr(I))
							If GetDiscoveryUpTime > 0 Then
								'were detected over the GetDiscoveryUpTime
								mTrafficArr(iCounter).mAvgRateInKbps = BytesToKilobits(mTrafficArr(iCounter).mTotalBytes / GetDiscoveryUpTime)
								' Percent is this protocol's share of all tracked bytes: 500 of
								' 2000 bytes gives 25.
								mTrafficArr(iCounter).mAvgRateInPercent = CInt(mTrafficArr(iCounter).mTotalBytes / Me.mDiscoveredTraffic.TotalTrafficBytes * 100)
							Else
								mTrafficArr(iCounter).mAvgRateInPercent = 0
								mTrafficArr(iCounter).mAvgRateInKbps = 0
							End If
							iCounter = iCounter + 1
						Else
							Common.NetSimLogError("GetDetectedAppData(...)", "Bound of returned array does not match the predicted count.")
						End If
					End If
				Next I
				GetDetectedAppData = mTrafficArr.Clone
			End If
		Catch pException As Exception
			Common.NetSimLogError("AutoDiscoveryQoS::GetDetectedAppData(...)", pException.ToString)
		End Try
	End Function
	
	
	''' <summary>
	''' Gives 0 while discovery is disabled, because the return value is never assigned.
	''' </summary>
	Public Function GetDiscoveryUpTime() As Double
		If Me.isEnabled Then
			GetDiscoveryUpTime = UnixTimeStamp - Me.EnabledTime
		End If
	End Function
	
	''' <summary>
	''' Gives 0 while discovery is disabled, so callers can treat "disabled" and "no traffic" alike.
	''' </summary>
	Public Function GetTrafficDiscovered(ByVal pMatchCriteria As String) As Double
		If Me.isEnabled Then
			GetTrafficDiscovered = mDiscoveredTraffic.GetTrafficBytesByName(pMatchCriteria)
		End If
	End Function
	
	Public Function isEnabled() As Boolean
		isEnabled = Me.mDiscoveryEnabled
	End Function
	
	Public Function Show(Optional ByVal pIndentation As String = "") As String
		Dim I As Integer
		Try
			Show = pIndentation & "AutoQoS Discovery enabled for applications" & vbNewLine
			Show = Show & pIndentation & "Discovery up time: " & Format_Time(CInt(GetDiscoveryUpTime), SelectionOption.Detailed) & vbNewLine
			Show = Show & pIndentation & "AutoQoS Class information:" & vbNewLine
			If Me.mDiscoveredTraffic.TotalTrafficBytes = 0 Then
				Show = Show & " No AutoQoS data discovered" & vbNewLine
			Else
				For I = 0 To 9
					Show = Show & Me.ShowClass(Me.ElevenClassBaseline.Item(I), pIndentation) & vbNewLine
				Next I
				Show = Show & pIndentation & "Suggested AutoQoS Policy for the current uptime:" & vbNewLine
				Show = Show & GetSuggestedAutoQoS(pIndentation)
			End If
		Catch pException As Exception
			Common.NetSimLogError("AutoDiscoveryQoS::Show(...)", pException.ToString)
		End Try
	End Function
	
	''' <summary>
	''' Packets that arrive while discovery is disabled are dropped and not counted.
	''' </summary>
	Public Sub UpdateTrafficDiscovered(ByRef thePacket As PacketTraffic)
		If Me.isEnabled Then
			Me.mDiscoveredTraffic.UpdateTotalTrafficReceived(thePacket)
		End If
	End Sub
	
	Public Function GetClassHeader(ByVal rateText As String, Optional ByVal pIndentation As String = "") As String
		Try
			GetClassHeader = pIndentation & " Recommended Minimum Bandwidth: " & rateText & vbNewLine
			GetClassHeader = GetClassHeader & pIndentation & " Detected applications and data:" & vbNewLine
			' Column widths 19, 19, 19 and 11 must match the widths used for the data rows below
			' this header.
			GetClassHeader = GetClassHeader & pIndentation & " " & Precision("Application/", 19, "Left", " ") & Precision("AverageRate", 19, "Left", " ") & Precision("PeakRate", 19, "Left", " ") & Precision("Total", 11, "Left", " ") & vbNewLine
			GetClassHeader = GetClassHeader & pIndentation & " " & Precision("Protocol", 19, "Left", " ") & Precision("(kbps/%)", 19, "Left", " ") & Precision("(kbps)", 19, "Left", " ") & Precision("(bytes)", 11, "Left", " ") & vbNewLine
			GetClassHeader = GetClassHeader & pIndentation & " " & Precision("-----------", 19, "Left", " ") & Precision("-----------", 19, "Left", " ") & Precision("--------", 19, "Left", " ") & Precision("------------", 11, "Left", " ")
		Catch pException As Exception
			Common.NetSimLogError("AutoDiscoveryQoS::GetClassHeader(...)", pException.ToString)
		End Try
	End Function
	
	Public Function GetSuggestedAutoQoS(Optional ByVal pIndentation As String = "") As String
		Try
			' Builds into a locally initialized router so that the suggestion does not change
			' temp_router.
			Dim mRouter As router_type
			
			mRouter.Initialize()
			' No traffic yet means no suggestion, so an empty string is returned.
			If mDiscoveredTraffic.TotalTrafficBytes = 0 Then
				GetSuggestedAutoQoS = ""
			Else
				Me.GetSuggestedAutoQoSPolicies(mRouter)
				GetSuggestedAutoQoS = cmds_queuing.Build_Class_Map_Config(mRouter) & "!" & vbNewLine
				GetSuggestedAutoQoS = GetSuggestedAutoQoS & cmds_queuing.Build_Policy_Map_Config(mRouter)
				' A "!" separator line is inserted before every class-map block.
				GetSuggestedAutoQoS = Replace(GetSuggestedAutoQoS, "class-map", "!" & vbNewLine & "class-map")
			End If
		Catch pException As Exception
			Common.NetSimLogError("AutoDiscoveryQoS::GetSuggestedAutoQoS(...)", pException.ToString)
		End Try
	End Function
	
	Public Function CreateRequiredAutoQoSPolicies(ByVal InterfaceNumber As Integer) As String
		Try
			' Fair queuing is turned off on the interface before the suggested policy is attached
			' as its output policy.
			temp_router.interface(InterfaceNumber).fair_queue = False
			temp_router.interface(InterfaceNumber).service_policy.output_policy = GetSuggestedAutoQoSPolicies(temp_router)
			CreateRequiredAutoQoSPolicies = temp_router.interface(InterfaceNumber).service_policy.output_policy
			' Leaves the function here so the success value is not overwritten by the empty-string
			' fallback below.
			Exit Function
		Catch pException As Exception
			Common.NetSimLogError("AutoDiscoveryQoS::CreateRequiredAutoQoSPolicies(...)", pException.ToString)
		End Try
		' An empty string tells the caller that no policy was attached.
		CreateRequiredAutoQoSPolicies = String.Empty
	End Function
End Class
End Namespace
