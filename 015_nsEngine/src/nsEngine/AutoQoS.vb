Option Explicit On 

Namespace nsEngine
''' <summary>
''' Turns the results of an enabled AutoDiscoveryQoS into AutoQoS configuration on temp_router.
''' </summary>
Friend Class AutoQoS
    '---------------------------------------------------
    ' Auto QoS Class v1.0
    ' Modulate AutoDiscoveryQoS data into running-config
    Dim mIsEnabled As Boolean
	Dim mUsingDiscovery As AutoDiscoveryQoS
	Dim mCreatedPolicyName As String
	
	Private Sub Class_Initialize_Renamed()
		Me.mIsEnabled = False
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Public ReadOnly Property isEnabled() As Boolean
		Get
			isEnabled = Me.mIsEnabled
		End Get
	End Property
	
	''' <summary>
	''' Creates AutoQoS Running Config, the users must then apply it 
	''' manually via the terminal or the autoqos command.
	''' </summary>
	''' <param name="pUsingDiscovery">Pass in ByRef the AutoDiscoveryQoS object to be used for AutoQoS</param>
	''' <returns>Returns the policy name which was created by the function, this policy should be used by the caller to allocate the service-policy to the required interface</returns>
	Public Function Enable(ByRef pUsingDiscovery As AutoDiscoveryQoS, ByVal InterfaceNumber As Integer) As String
		Try
			If Not (pUsingDiscovery Is Nothing) Then
				If Not (pUsingDiscovery.isEnabled) Then Exit Function
				' This state is set before the policies are built, so Show can rely on
				' mUsingDiscovery once mIsEnabled is true.
				Me.mIsEnabled = True
				Me.mUsingDiscovery = pUsingDiscovery
				Me.mCreatedPolicyName = pUsingDiscovery.CreateRequiredAutoQoSPolicies(InterfaceNumber)
				Enable = Me.mCreatedPolicyName
			End If
		Catch pException As Exception
			Common.NetSimLogError("AutoQoS::Enable(...)", pException.ToString)
		End Try
	End Function
	
	Public Sub Disable()
		' Clearing the flag first means Show no longer reads the discovery object that is released
		' next.
		Me.mIsEnabled = False
		Me.mUsingDiscovery = Nothing
	End Sub
	
	''' <summary>
	''' Returns Nothing while AutoQoS is disabled. The class-map text has a "!" line put before each
	''' "class-map" so the blocks print separately.
	''' </summary>
	Public Function Show() As String
		Try
			If Me.mIsEnabled Then
				Show = "!" & vbNewLine
				Show = Show & cmds_queuing.Build_Policy_Map_Config(temp_router) & Replace(cmds_queuing.Build_Class_Map_Config(temp_router), "class-map", "!" & vbNewLine & "class-map")
				Show = Show & "!" & vbNewLine
				Show = Show & "rmon event 33333 log trap AutoQoS description " & ControlChars.Quote & "AutoQoS SNMP traps for Voice Drops" & ControlChars.Quote & " owner AutoQoS" & vbNewLine
				Show = Show & "!" & vbNewLine
				Show = Show & "rmon alarm 33333 cbQoSCMDropBitRate.1119.1121 30 absolute rising-threshold 1 33333 failing-threshold 0 owner AutoQoS" & vbNewLine
				Show = Show & vbNewLine
				Show = Show & Me.mUsingDiscovery.InterfaceName & " - " & vbNewLine
				Show = Show & "!" & vbNewLine
			End If
		Catch pException As Exception
			Common.NetSimLogError("AutoQoS::Show(...)", pException.ToString)
		End Try
	End Function
End Class
End Namespace
