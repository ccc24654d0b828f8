Option Strict Off
Option Explicit On

Namespace nsEngine
Partial Public Class clsMain

    ''' <summary>
    ''' Creates the devices of a topology: [General] gives the numbers of routers, switches and PCs;
    ''' devices are numbered routers first, then switches, then PCs, each built from its [RouterN],
    ''' [SwitchN] or [PCN] section and given a console by DeviceCallback. The connectors are read
    ''' next: their device names become the engine's "Router&lt;n&gt;" names and the ports they
    ''' join are marked as cabled.
    ''' </summary>
    Private Function load_topology(ByVal Topology As IIniSourceProvider) As Boolean
        Try
            Number_Of_Routers = CShort(Val(Topology.ReadString("GENERAL", "numberofrouters")))
            Number_Of_Switches = CShort(Val(Topology.ReadString("GENERAL", "numberofswitches")))
            Number_OF_PCS = CShort(Val(Topology.ReadString("GENERAL", "numberofpcs")))
            number_of_devices = Number_Of_Routers + Number_Of_Switches + Number_OF_PCS
            Total_Devices = number_of_devices
            lDocumentCount = number_of_devices
            ReDim frmrouter(number_of_devices)

            Dim kinds() As String = {"Router", "Switch", "PC"}
            Dim counts() As Short = {Number_Of_Routers, Number_Of_Switches, Number_OF_PCS}
            Dim index As Short = 0
            For k As Integer = 0 To kinds.Length - 1
                For n As Integer = 1 To counts(k)
                    index += 1S
                    Dim section As String = kinds(k) & n
                    Dim doc As New clsDocument
                    frmrouter(index) = doc
                    doc.BuildFromTopology(index, kinds(k), section, Topology)
                    ParseGuid(doc, section, Topology)

                    Dim caption As String = Topology.ReadString(section, "Devicename")
                    Device_Hostnames(index) = If(String.IsNullOrEmpty(caption), section, caption)
                    Router_Descriptions(index) = Device_Hostnames(index)
                    If DeviceCallback IsNot Nothing Then
                        DeviceCallback.AddConsole(index, Device_Hostnames(index))
                        doc.txtin = DeviceCallback.GetTextIn(index)
                        doc.txtout = DeviceCallback.GetTextOut(index)
                    End If
                Next
            Next

            read_connector_ini_info(Topology)
            For X As Integer = 1 To numconnectors
                ConnectTopologyPort(Connector(X).dev1name, Connector(X).dev1interface)
                ConnectTopologyPort(Connector(X).dev2name, Connector(X).dev2interface)
            Next

            Top_Loaded = True
            Return True
        Catch ex As Exception
            LogError(ex.ToString(), "clsMain::load_topology()")
            RaiseEvent LoadingError(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns a connector end's device name into the engine's "Router&lt;n&gt;" form and marks the
    ''' port as cabled.
    ''' </summary>
    Private Sub ConnectTopologyPort(ByRef pDeviceName As String, ByVal pInterfaceName As String)
        If String.IsNullOrEmpty(pDeviceName) Then Exit Sub
        pDeviceName = Return_Device_name(pDeviceName)
        Dim device As Integer = CInt(Val(Mid(pDeviceName, 7)))
        If Not pDeviceName.StartsWith("Router") OrElse device < 1 OrElse device > number_of_devices OrElse Not frmrouter(device).ConnectInterface(pInterfaceName) Then
            LogError(String.Format("{0} has no port {1}", pDeviceName, pInterfaceName), "clsMain::load_topology()")
        End If
    End Sub

    ''' <summary>
    ''' Readies the loaded devices for commands: the mode prompts, the command parser when none is
    ''' loaded yet, and each device's default configuration.
    ''' </summary>
    Public Sub Load()
        init_variables()
        If cparse Is Nothing Then cparse = New Parser_Class
        SetDefaultConfig()
        If Total_Devices > 0 Then frmrouter(1).Make_Active_Router()
    End Sub

    ''' <summary>
    ''' Loads the pre-version-9 form of a saved network: pContents(0) holds the device counts
    ''' ("Number of Devices =N" ...) and pContents(I) the configuration of device I.
    ''' </summary>
    Public Function LoadNetworkConfigurations(ByRef pContents() As String) As Boolean
        If pContents Is Nothing OrElse pContents.Length = 0 OrElse String.IsNullOrEmpty(pContents(0)) Then Return False

        For Each line As String In pContents(0).Split(ControlChars.Lf)
            If line.StartsWith("Number of Devices", StringComparison.OrdinalIgnoreCase) AndAlso line.Contains("=") Then
                If CInt(Val(line.Substring(line.IndexOf("=") + 1))) <> Total_Devices Then
                    LogError("The saved network has another number of devices than the topology.", "clsMain::LoadNetworkConfigurations()")
                    Return False
                End If
            End If
        Next

        loading_config_wait = True
        Loading_config = True
        TotalTimeParsing = 0
        TotalTimeExecuting = 0

        For I As Integer = 1 To Total_Devices
            Call frmrouter(I).ClearPacketQueue2()
        Next
        For I As Integer = 1 To Math.Min(pContents.Length - 1, Total_Devices)
            RaiseEvent LoadingProgress(I)
            If Not String.IsNullOrEmpty(pContents(I)) Then
                frmrouter(I).Make_Active_Router()
                frmrouter(I).LoadRouterConfigFromString("ZZ" & pContents(I), False, False, False, False)
            End If
        Next

        loading_finish_time = Krang_Time
        If Total_Devices > 0 Then frmrouter(1).Make_Active_Router()
        Loading_config = False
        Return True
    End Function

End Class
End Namespace
