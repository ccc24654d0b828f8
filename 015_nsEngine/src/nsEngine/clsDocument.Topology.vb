Option Strict Off
Option Explicit On

Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' The device's identity in the topology and in saved network configurations.
    ''' </summary>
    Public Property DeviceGuid As Guid

    ''' <summary>
    ''' "router", "pc", or "Switch" followed by the switch family (Switch2900, Switch3550,
    ''' Switch3700, Switch5000).
    ''' </summary>
    Public ReadOnly Property DeviceType As String
        Get
            Return Router.Device_Type
        End Get
    End Property

    ''' <summary>
    ''' Makes this device the one the command and show routines work on (temp_router/temp_rlocal).
    ''' </summary>
    Public Sub Make_Active_Router()
        temp_router = Router
        temp_rlocal = rlocal
    End Sub

    ''' <summary>
    ''' Takes back what the routines changed in temp_router/temp_rlocal.
    ''' </summary>
    Public Sub Make_Router_Active()
        Router = temp_router
        rlocal = temp_rlocal
    End Sub

    ''' <summary>
    ''' Where the device was built from, so that a reload can build it again.
    ''' </summary>
    Private mTopology As IIniSourceProvider
    Private mTopologyKind As String
    Private mTopologySection As String

    ''' <summary>
    ''' Builds the device from its topology section ([RouterN], [SwitchN] or [PCN]): model,
    ''' series, name and the ports listed under Ethernet, FastEthernet, GigabitEthernet, Serial and
    ''' BRI, then the defaults of its kind.
    ''' </summary>
    Friend Sub BuildFromTopology(ByVal pDeviceNumber As Short, ByVal pKind As String, ByVal pSection As String, ByVal pTopology As IIniSourceProvider)
        mTopology = pTopology
        mTopologyKind = pKind
        mTopologySection = pSection
        Router = init_router()
        rlocal.Initialize()
        Router.my_router_number = pDeviceNumber
        Router.Model = If(pTopology.ReadString(pSection, "Model"), "")
        Router.Series = If(pTopology.ReadString(pSection, "Series"), "")

        Dim name As String = pTopology.ReadString(pSection, If(pKind = "PC", "Name", "Hostname"))
        Select Case pKind
            Case "Switch"
                Router.Device_Type = SwitchDeviceType(Router.Series, Router.Model)
                Router.hostname = "Switch"
            Case "PC"
                Router.Device_Type = "pc"
                If Not String.IsNullOrEmpty(name) Then Router.hostname = name
            Case Else
                Router.Device_Type = "router"
        End Select

        ReDim Router.interface(0)
        For Each portType As String In New String() {"Ethernet", "FastEthernet", "GigabitEthernet", "Serial", "BRI"}
            AddTopologyPorts(pKind, portType, pTopology.ReadString(pSection, portType))
        Next
        If pKind = "Router" Then SetDceSerialPorts(pTopology.ReadString(pSection, "DCE"))

        Select Case pKind
            Case "Switch"
                Various_Functions.InitializeSwitch(Router)
                Various_Functions.InitializeCreatedVlanInterfaceForSwitch(Router)
                InitializeRouter(Router)
                ' Spanning tree starts as per-VLAN STP with the one instance of VLAN 1.
                Router.Switch.Running_PVST = True
                Router.STP_Instance_Num_of = 0
                Router.my_Lowest_Mac = newswitch.Return_lowest_mac(Router)
                newswitch.Redim_for_new_STP_Instance(Router, 0S, 1)
                Router.Switch.STP_MST_Inst(0).vlans = "1"
            Case "PC"
                InitializeRouter(Router)
                If Router.number_of_interfaces > 0 Then InitializePC(Router)
            Case Else
                InitializeRouter(Router)
        End Select
        StartDeviceTimer()
    End Sub

    Private Shared Function SwitchDeviceType(ByVal pSeries As String, ByVal pModel As String) As String
        Select Case pSeries
            Case "3500", "3550", "3560"
                Return "Switch3550"
            Case "3700", "3750"
                Return "Switch3700"
            Case "4000", "5000"
                Return "Switch5000"
            Case Else
                If pModel.StartsWith("50") Then Return "Switch5000"
                Return "Switch2900"
        End Select
    End Function

    ''' <summary>
    ''' Adds the ports of one type. Each comma-separated entry is a count, slot/count or
    ''' module/slot/count; routers and PCs number ports from 0, switches from 1 in slot 0 (a 1912's
    ''' FastEthernet from 26). Router 2600/2800 FastEthernet ports always get a slot.
    ''' </summary>
    Private Sub AddTopologyPorts(ByVal pKind As String, ByVal pPortType As String, ByVal pPorts As String)
        If String.IsNullOrEmpty(pPorts) Then Exit Sub
        For Each entry As String In Split(pPorts, ",")
            Dim parts() As String = Split(Trim(entry), "/")
            If Not IsNumeric(parts(UBound(parts))) Then Continue For
            Dim count As Integer = CInt(parts(UBound(parts)))
            Dim prefix As String = ""
            If UBound(parts) > 0 Then prefix = Join(parts, "/").Substring(0, Len(Trim(entry)) - Len(parts(UBound(parts))))
            Dim first As Integer = 0
            If pKind = "Switch" Then
                If prefix = "" Then prefix = "0/"
                first = If(Router.Model = "1912" AndAlso pPortType = "FastEthernet", 26, 1)
            ElseIf pKind = "Router" AndAlso pPortType = "FastEthernet" AndAlso prefix = "" AndAlso (Router.Series = "2600" Or Router.Series = "2800") Then
                prefix = "0/"
            End If
            For port As Integer = first To first + count - 1
                AddPhysicalInterface(pKind, pPortType, prefix & port)
            Next
        Next
    End Sub

    Private Sub AddPhysicalInterface(ByVal pKind As String, ByVal pPortType As String, ByVal pNumber As String)
        Dim i As Short = Router.number_of_interfaces + 1S
        ReDim Preserve Router.interface(i)
        Router.interface(i).Initialize()
        With Router.interface(i)
            .interface_type = UCase(pPortType)
            .interface_number = pNumber
            .interface_name_pretty = pPortType & pNumber
            .mac_address = String.Format("00D0.{0:X4}.{1:X4}", CInt(Router.my_router_number), i + 1)
            .layer2_protocol = If(pPortType = "Serial", "HDLC", If(pPortType = "BRI", "HDLC", "ETHERNET"))
            .encapsulation = If(.layer2_protocol = "ETHERNET", "ARPA", "HDLC")
            If pKind = "Switch" Then .vlan = "1"
        End With
        Router.number_of_interfaces = i
        Various_Functions.InitializeGeneralInterfaceToDefaults(Router, i)
        ' A PC's network card has no shutdown command, so it starts enabled.
        If pKind = "PC" Then Router.interface(i).shutdown_state = False
    End Sub

    ''' <summary>
    ''' DCE is a comma list of [slot/]port serial numbers; those serial ports take the DCE end.
    ''' </summary>
    Private Sub SetDceSerialPorts(ByVal pDce As String)
        If String.IsNullOrEmpty(pDce) OrElse pDce = "-1" Then Exit Sub
        For Each entry As String In Split(pDce, ",")
            For i As Integer = 1 To Router.number_of_interfaces
                If Router.interface(i).interface_type = "SERIAL" AndAlso (Router.interface(i).interface_number = Trim(entry) OrElse "0/" & Router.interface(i).interface_number = Trim(entry)) Then
                    Router.interface(i).is_DCE = True
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Marks the port named pInterfaceName (no spaces, any case) as cabled; False if no such port.
    ''' </summary>
    Friend Function ConnectInterface(ByVal pInterfaceName As String) As Boolean
        For i As Integer = 1 To Router.number_of_interfaces
            If String.Equals(Router.interface(i).interface_name_pretty, pInterfaceName, StringComparison.OrdinalIgnoreCase) Then
                Router.interface(i).Is_Connected = True
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when one of the device's interfaces has the address pAddress.
    ''' </summary>
    Friend Function HasInterfaceAddress(ByVal pAddress As String) As Boolean
        If String.IsNullOrEmpty(pAddress) Then Return False
        For i As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If Router.interface(i).ip_Address = pAddress Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Stops the device: its one-second timer stops, its OSPF, per-interface OSPF and BGP processes
    ''' end and its packet queue is emptied.
    ''' </summary>
    Public Sub Class_Terminate_Renamed()
        If Timer1sec IsNot Nothing Then Timer1sec.Enabled = False
        If Router.rtr.OspfV2 IsNot Nothing Then Router.rtr.OspfV2.Terminate()
        If Router.rtr.OspfV3 IsNot Nothing Then Router.rtr.OspfV3.Terminate()
        If Router.rtr.BgpProcess IsNot Nothing Then
            Router.rtr.BgpProcess.Terminate()
            Router.rtr.BgpProcess = Nothing
        End If
        If Router.interface IsNot Nothing Then
            For i As Integer = 1 To UBound(Router.interface)
                If Router.interface(i).OspfInterface IsNot Nothing Then Router.interface(i).OspfInterface.Terminate()
            Next
        End If
        If Router.PacketQueue.Packets IsNot Nothing Then ClearPacketQueue(Router)
    End Sub

    ''' <summary>
    ''' Runs a configuration text through the device's command line, line by line from global
    ''' configuration mode, as when a startup configuration is read. Text of a saved network
    ''' configuration comes with the two-character "ZZ" mark in front, which is dropped. Unless
    ''' pMerge (or pKeepPrompt) is set the device ends in user mode, as after a boot; otherwise it
    ''' returns to the mode it was in.
    ''' </summary>
    Public Sub LoadRouterConfigFromString(ByVal pContents As String, ByVal pShowLines As Boolean, ByVal pKeepPrompt As Boolean, ByVal pFromSdm As Boolean, ByVal pMerge As Boolean)
        If pContents Is Nothing Then Exit Sub
        If pContents.StartsWith("ZZ") Then pContents = pContents.Substring(2)

        Dim oldMode As Short = Router.mode
        Dim oldPrompt As String = Router.curr_prompt
        Dim wasLoading As Boolean = Loading_config
        Loading_config = True
        Loading_Router_config = True
        Router.mode = GlobMode
        Router.curr_prompt = prompts(GlobMode)
        Try
            For Each rawLine As String In pContents.Split(ControlChars.Lf)
                Dim line As String = rawLine.TrimEnd(ControlChars.Cr)
                If line.Trim() = "" OrElse line.TrimStart().StartsWith("!") Then Continue For
                If line.Trim() = "end" Then Exit For
                If pShowLines Then output_text(line & vbCrLf)
                curr.curr_line(0) = line.Trim()
                Parse_KeyStroke(13S)
            Next
        Catch ex As Exception
            LogError(ex.ToString(), "clsDocument::LoadRouterConfigFromString()")
        Finally
            If pMerge OrElse pKeepPrompt Then
                Router.mode = oldMode
                Router.curr_prompt = oldPrompt
            Else
                Router.mode = UserMode
                Router.curr_prompt = prompts(UserMode)
            End If
            Loading_Router_config = False
            Loading_config = wasLoading
        End Try
    End Sub

    ''' <summary>
    ''' Merges a configuration file into the running configuration.
    ''' </summary>
    Public Sub LoadRouterConfigFromFile(ByVal pFilePath As String, ByVal pShowLines As Boolean, ByVal pKeepPrompt As Boolean, ByVal pFromSdm As Boolean)
        If Not IO.File.Exists(pFilePath) Then
            LogError("Configuration file not found: " & pFilePath, "clsDocument::LoadRouterConfigFromFile()")
            Exit Sub
        End If
        LoadRouterConfigFromString(IO.File.ReadAllText(pFilePath), pShowLines, pKeepPrompt, pFromSdm, True)
    End Sub

End Class
End Namespace
