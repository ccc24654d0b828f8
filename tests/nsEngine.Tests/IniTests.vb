Imports nsEngine

Public Class IniTests

    Private Const Topology As String =
        "[General]" & vbCrLf & "NumberOfRouters=2" & vbCrLf & "NumberOfSwitches=1" & vbCrLf & "NumberOfPCs=0" & vbCrLf & "NumberOfConnectors=2" & vbCrLf &
        "[Router1]" & vbCrLf & "Hostname=Router1" & vbCrLf & "DeviceGuid=5f1c7a1e-3a47-4a55-9f0e-0d0c1b2a3f44" & vbCrLf & "Model=2621" & vbCrLf & "Series=2600" & vbCrLf & "FastEthernet=2" & vbCrLf & "Serial=0/2" & vbCrLf &
        "[Switch1]" & vbCrLf & "Model=2950" & vbCrLf & "FastEthernet=24" & vbCrLf &
        "[Connector1]" & vbCrLf & "connectortype=Ethernet" & vbCrLf & "dev1name=Router1" & vbCrLf & "dev1interface=FastEthernet0/0" & vbCrLf & "dev2name=Switch1" & vbCrLf & "dev2interface=FastEthernet0/1" & vbCrLf &
        "[Connector2]" & vbCrLf & "connectortype=FrameRelay" & vbCrLf & "NumOfDevices=2" & vbCrLf &
        "dev1name=Router1" & vbCrLf & "dev1interface=Serial0/0" & vbCrLf & "dev2name=Router2" & vbCrLf & "dev2interface=Serial0/0" & vbCrLf &
        "Line1=0,102,0,0,0,0,0,0" & vbCrLf & "Line2=201,0,0,0,0,0,0,0" & vbCrLf

    <Fact>
    Public Sub MemoryIni_ReadsDeviceAndConnectorSections_CaseInsensitively()
        Dim ini As IIniSourceProvider = New MemoryIni
        ini.LoadFile(Topology)
        Assert.Equal("2", ini.ReadString("GENERAL", "numberofrouters"))
        Assert.Equal("2621", ini.ReadString("Router1", "Model"))
        Assert.Equal("0/2", ini.ReadString("Router1", "Serial"))
        Assert.Equal("FastEthernet0/1", ini.ReadString("Connector1", "dev2interface"))
        Assert.Null(ini.ReadString("Switch1", "Serial"))
        Assert.Equal(String.Empty, New MemoryIni().ReadString("Router1", "Model"))
    End Sub

    <Fact>
    Public Sub IniFileCalls_ChangeOnlyTheValueWritten_AndReadAValueWithAnEqualsSignWhole()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "nsengine-setup-" & Guid.NewGuid().ToString("N") & ".ini")
        Try
            IO.File.WriteAllText(path, "; setup" & vbCrLf & "[General]" & vbCrLf & "affiliateid = 77" & vbCrLf & "link=http://localhost/?id=5" & vbCrLf)
            [global].saveini("General", "affiliateid", "78", path)
            Assert.Equal({"; setup", "[General]", "affiliateid=78", "link=http://localhost/?id=5"}, IO.File.ReadAllLines(path))
            Assert.Equal("http://localhost/?id=5", [global].loadini("General", "link", path))
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub FrameSwitch_IsLoadedFromItsConnectorSection_WithEngineDeviceNames()
        [global].Number_Of_Routers = 2
        [global].Number_Of_Switches = 1
        [global].Number_OF_PCS = 0
        [global].number_of_devices = 3
        [global].Frame_Switch_number_of = 0
        Dim ini As New MemoryIni
        ini.LoadFile(Topology)

        [global].frmPatchPanel.load_frame_switch_config(2, ini)

        Dim fr = [global].Frame_Switch(1)
        Assert.Equal(1S, [global].Frame_Switch_number_of)
        Assert.Equal("Router2", fr.device(2))
        Assert.Equal("Serial0/0", fr.device_Int(1))
        Assert.Equal("102", fr.DLCIs(1, 2))
        Assert.Equal("201", fr.DLCIs(2, 1))
        Assert.True([global].frmPatchPanel.Determine_if_interface_is_connected_to_frame_Switch("Router1", "Serial0/0"))
        Assert.False([global].frmPatchPanel.Determine_if_interface_is_connected_to_frame_Switch("Router1", "Serial0/1"))
    End Sub

    <Fact>
    Public Sub FrameSwitch_DeviceNamedByAHostnameHoldingRouter_IsFoundByItsHostname()
        [global].Number_Of_Routers = 2
        [global].number_of_devices = 3
        [global].Frame_Switch_number_of = 0
        [global].Device_Hostnames(2) = "CoreRouter"
        Dim ini As New MemoryIni
        ini.LoadFile(Topology.Replace("dev2name=Router2", "dev2name=CoreRouter"))

        [global].frmPatchPanel.load_frame_switch_config(2, ini)

        Assert.Equal("Router2", [global].Frame_Switch(1).device(2))
    End Sub

    <Fact>
    Public Sub IniFileCalls_ReadAndWriteThroughMemIni()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "nsengine-setup-" & Guid.NewGuid().ToString("N") & ".ini")
        Try
            [global].saveini("General", "demomode", "false", path)
            [global].saveini("General", "affiliateid", "77", path)
            Assert.Equal("false", [global].loadini("General", "demomode", path))
            Assert.Equal(77, [global].loadIniInt("General", "affiliateid", path, 5))
            Assert.Equal(5, [global].loadIniInt("General", "missing", path, 5))

            Dim buffer As String = New String(" "c, 10)
            Assert.Equal(0, PrivateProfile.GetPrivateProfileString("General", "missing", "", buffer, 10, path))
            Assert.Equal(9, PrivateProfile.GetPrivateProfileString("Other", "key", "abcdefghijkl", buffer, 10, path))
            Assert.Equal("abcdefghi" & ChrW(0), buffer)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub MemIni_ToString_ShowsEditsMadeAfterAnEarlierCall()
        Dim ini As New memIni
        ini.LoadFromString("[a]" & vbLf & "k=1")
        Assert.Contains("k=1", ini.ToString())
        ini.WriteString("a", "k", "2")
        Assert.Contains("k=2", ini.ToString())
    End Sub

End Class
