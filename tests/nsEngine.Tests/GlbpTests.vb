Imports nsEngine

Public Class GlbpTests

    ''' <summary>
    ''' A router whose interface 1 (up, 10.0.0.1, MAC 0000.0000.0001) holds one group of
    ''' protocol pProtocol with virtual address 10.0.0.254; interface 2 is up and can be tracked.
    ''' </summary>
    Private Shared Function BuildRouter(ByVal pProtocol As String) As [global].router_type
        Dim r As [global].router_type = main_bas.init_router()
        r.number_of_interfaces = 2
        ReDim r.interface(2)
        For i As Integer = 1 To 2
            r.interface(i).Initialize()
            r.interface(i).protocol_state = "up"
        Next
        r.interface(1).ip_Address = "10.0.0.1"
        r.interface(1).mac_address = "0000.0000.0001"
        r.interface(1).hsrp_vrrp_groups_joined_num = 1
        ReDim r.interface(1).hsrp_vrrp_group(1)
        r.interface(1).hsrp_vrrp_group(1).Protocol = pProtocol
        r.interface(1).hsrp_vrrp_group(1).groupnum = "10"
        r.interface(1).hsrp_vrrp_group(1).ip = "10.0.0.254"
        r.interface(1).hsrp_vrrp_group(1).priority = "100"
        Return r
    End Function

    Private Shared Function Forwarder(ByVal number As Integer, ByVal ownerMac As String) As [global].ConfigEntry
        Dim f As [global].ConfigEntry
        f.forwarder_number = number
        f.forwarder_virtual_mac = "0007.b400.0a0" & number
        f.OwnerMac = ownerMac
        Return f
    End Function

    <Fact>
    Public Sub AvgState_FollowsTheElection_AndTheAvfIsPrimaryOnlyWithAnOwnForwarder()
        Dim r = BuildRouter("GLBP")
        r.interface(1).hsrp_vrrp_group(1).State = "MASTER"
        r.interface(1).hsrp_vrrp_group(1).GLBP.Members.Add(Forwarder(1, "0000.0000.0001"))
        Api.GlbpReport.Calculate_Hsrp_VRRP_Master_State(r, 1, 1)
        Dim glbp = r.interface(1).hsrp_vrrp_group(1).GLBP
        Assert.True(glbp.AVG = [global].TrackStatus.Short)
        Assert.True(glbp.AVG.AVG_EnumNum.IsActiveAvg)
        Assert.False(glbp.AVG.localAvg.isListening)
        Assert.True(glbp.AVG.AVF.forwarder_primary)

        ' A backup that owns only a forwarder taken over from another router speaks and listens.
        Dim taken = r.interface(1).hsrp_vrrp_group(1).GLBP.Members(0)
        taken.PreviousOwnerMac = "0000.0000.0002"
        r.interface(1).hsrp_vrrp_group(1).GLBP.Members(0) = taken
        r.interface(1).hsrp_vrrp_group(1).State = "BACKUP"
        Api.GlbpReport.Calculate_Hsrp_VRRP_Master_State(r, 1, 1)
        glbp = r.interface(1).hsrp_vrrp_group(1).GLBP
        Assert.True(glbp.AVG = [global].TrackStatus.Up)
        Assert.True(glbp.AVG.localAvg.isListening)
        Assert.False(glbp.AVG.AVF.forwarder_primary)

        ' A master whose interface went down is in Init.
        r.interface(1).hsrp_vrrp_group(1).State = "MASTER"
        r.interface(1).protocol_state = "down"
        Api.GlbpReport.Calculate_Hsrp_VRRP_Master_State(r, 1, 1)
        Assert.True(r.interface(1).hsrp_vrrp_group(1).GLBP.AVG = [global].TrackStatus.Down)

        ' Without a virtual address as well, the group is disabled.
        r.interface(1).hsrp_vrrp_group(1).ip = ""
        Assert.Equal("Disabled", Api.GlbpReport.GetGlbpGroupState(r, 1, 1))
    End Sub

    <Fact>
    Public Sub ArpReplies_TakeTheForwardersInTurn_FromTheTableTheAvgAssigned()
        Dim r = BuildRouter("GLBP")
        r.interface(1).hsrp_vrrp_group(1).GLBP.Members.Add(Forwarder(1, "0000.0000.0001"))
        r.interface(1).hsrp_vrrp_group(1).GLBP.Members.Add(Forwarder(2, "0000.0000.0002"))
        Dim answers As New List(Of String)
        For i As Integer = 1 To 4
            answers.Add(Api.GlbpReport.SelectMacAddressForArpReply(r, 1, 1))
        Next
        Assert.Equal(New String() {"0007.b400.0a01", "0007.b400.0a02", "0007.b400.0a01", "0007.b400.0a02"}, answers.ToArray())
    End Sub

    <Fact>
    Public Sub ArpReply_WithNoForwarders_IsEmpty()
        Dim r = BuildRouter("GLBP")
        Assert.Equal("", Api.GlbpReport.SelectMacAddressForArpReply(r, 1, 1))
    End Sub

    <Fact>
    Public Sub Priority_IsTheConfiguredOneLessTheDecrementOfEachDownTrackedInterface()
        Dim r = BuildRouter("HSRP")
        Assert.Equal(100, Various_Functions.Return_HSRP_VRRP_Priority(r, 1, 1))

        r.interface(1).hsrp_vrrp_group(1).priority_configured = "120"
        r.interface(1).hsrp_vrrp_group(1).track_int_num_of = 1
        ReDim r.interface(1).hsrp_vrrp_group(1).track_interface(1)
        ReDim r.interface(1).hsrp_vrrp_group(1).track_int_priority_decrement(1)
        r.interface(1).hsrp_vrrp_group(1).track_interface(1) = "2"
        r.interface(1).hsrp_vrrp_group(1).track_int_priority_decrement(1) = "30"
        Assert.Equal(120, Various_Functions.Return_HSRP_VRRP_Priority(r, 1, 1))

        r.interface(2).protocol_state = "down"
        Assert.Equal(90, Various_Functions.Return_HSRP_VRRP_Priority(r, 1, 1))
        ' The hellos carry the stored priority.
        Assert.Equal("90", r.interface(1).hsrp_vrrp_group(1).priority)
    End Sub

    <Fact>
    Public Sub Priority_OfTheVrrpAddressOwner_StaysAt255_AndAnUnknownGroupHasNone()
        Dim r = BuildRouter("VRRP")
        r.interface(1).hsrp_vrrp_group(1).priority = "255"
        r.interface(1).vrrpIntTrackedObjCount = 1
        ReDim r.interface(1).vrrpIntTrackedObj(1)
        r.interface(1).vrrpIntTrackedObj(1).GroupNumber = 1
        r.interface(1).vrrpIntTrackedObj(1).InterfaceIndex = 2
        r.interface(1).vrrpIntTrackedObj(1).DecrementAmount = 20
        r.interface(2).protocol_state = "down"
        Assert.Equal(255, Various_Functions.Return_HSRP_VRRP_Priority(r, 1, 1))

        ' A VRRP tracked object takes its decrement off a priority that is not the owner's.
        r.interface(1).hsrp_vrrp_group(1).priority = "100"
        Assert.Equal(80, Various_Functions.Return_HSRP_VRRP_Priority(r, 1, 1))

        Assert.Equal(0, Various_Functions.Return_HSRP_VRRP_Priority(r, 1, 2))
    End Sub

End Class
