Namespace Api
Partial Module GlbpReport
    ''' <summary>
    ''' Works out this device's AVG state in GLBP group group_number from the last election
    ''' (calculate_vrrp_hsrp_master): Short while the group is MASTER here, Down while it is in
    ''' INIT or cannot speak (GetGlbpGroupState), Up otherwise. The AVF is primary while the
    ''' interface owns a forwarder it did not take over from another router.
    ''' </summary>
    Public Sub Calculate_Hsrp_VRRP_Master_State(router As nsEngine.global.router_type, interface_number As Integer, group_number As Integer)
        Dim avg As nsEngine.global.GlbpAvg
        Dim mac As String = router.interface(interface_number).mac_address

        If router.interface(interface_number).hsrp_vrrp_group(group_number).State = "INIT" OrElse GetGlbpGroupState(router, interface_number, group_number) <> "Speak" Then
            avg.AVG_EnumNum = nsEngine.global.TrackStatus.Down
        ElseIf router.interface(interface_number).hsrp_vrrp_group(group_number).State = "MASTER" Then
            avg.AVG_EnumNum = nsEngine.global.TrackStatus.Short
        Else
            avg.AVG_EnumNum = nsEngine.global.TrackStatus.Up
        End If
        avg.AVF.forwarder_primary = router.interface(interface_number).hsrp_vrrp_group(group_number).GLBP.Members.Exists(
            Function(f) f.OwnerMac = mac AndAlso (String.IsNullOrEmpty(f.PreviousOwnerMac) OrElse f.PreviousOwnerMac = mac))

        router.interface(interface_number).hsrp_vrrp_group(group_number).GLBP.AVG = avg
    End Sub
End Module
End Namespace
