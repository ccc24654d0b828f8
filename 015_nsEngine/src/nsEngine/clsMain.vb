Option Strict Off
Option Explicit On
Imports CytaFen
Imports System.Text

Namespace nsEngine
Partial Public Class clsMain
#Region "Public/Public ReadWrite Variables"

    Public Total_Devices As Short
    ''' <summary>
    ''' Holds per-device description text shown beside each entry in the telnet device menus,
    ''' indexed by device number from 1; slot 0 is not used by those menus.
    ''' </summary>
    Dim Router_Descriptions(200) As String
    ''' <summary>
    ''' Listening telnet socket; its Close, ConnectionRequest and DataArrival events reach the
    ''' Winsock1_*1 handlers through Handles clauses, so assigning a new instance in
    ''' Enable_Telnet_Access rewires them without AddHandler.
    ''' </summary>
    Public WithEvents Winsock1 As SocketTC.SocketTC
    Public WithEvents Timer1 As System.Timers.Timer
    Public gblActivationObject As CytaFen.Activation
    ''' <summary>
    ''' The external telnet client process opened for each device, indexed by device number 1 to
    ''' 200; Open_Telnet_Session reuses a non-Nothing slot instead of starting another process, and
    ''' StopSimulator and StandardInterfaceClicked close and clear the slots.
    ''' </summary>
    Private mTelnetSessions(200) As ProcessControl

    ''' <summary>
    ''' Raised by LoadNetworkConfigurations2 once per device entry, with the 1-based count of
    ''' entries processed so far.
    ''' </summary>
    Public Event LoadingProgress(ByVal pFinished As Int32)
    Public Delegate Sub LoadingErrorHandler(ByVal pError As String)
    Public Event LoadingError As LoadingErrorHandler
    ''' <summary>
    ''' Data handed to SelneroEditorLaunched subscribers when LaunchSelneroEditor is called.
    ''' </summary>
    Public Class SelneroEditorLaunchedEventArgs
        Public arg As Integer
        Public ExecutablePath As String
        Public CommandLine As String
        Public Property HostFilePath As String
        Public Property DevicePort As Integer
        Public Property DeviceIndex As Integer
    End Class
    Public Delegate Sub SelneroEditorLaunchedHandler(ByVal e As SelneroEditorLaunchedEventArgs)
    Public Event SelneroEditorLaunched As SelneroEditorLaunchedHandler
    ''' <summary>
    ''' Port the telnet listener binds to and that started clients are told to connect to; only a
    ''' value other than 0 and 23 is passed to the client explicitly.
    ''' </summary>
    Private mTelnetListeningPort As Integer = 23
    Public DeviceCallback As IUIDeviceHandler

    Private Sub Sleep(ByVal dwMilliseconds As Integer)
        Threading.Thread.Sleep(dwMilliseconds)
    End Sub

    ''' <summary>
    ''' The process whose main window has the handle hWnd, or Nothing.
    ''' </summary>
    Private Function ProcessOfWindow(ByVal hWnd As Long) As Process
        ' Scans every running process because only a window handle is known; processes whose
        ' MainWindowHandle cannot be read throw and are skipped by the empty Catch.
        For Each p As Process In Process.GetProcesses()
            Try
                If p.MainWindowHandle.ToInt64() = hWnd Then Return p
            Catch
            End Try
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Any show command but hide (0) brings the window's process to the front.
    ''' </summary>
    Private Function ShowWindow(ByVal hWnd As Long, ByVal nCmdShow As Integer) As Integer
        ' Only zero versus non-zero matters for nCmdShow: Open_Telnet_Session calls with 0 and
        ' then 1, so the first call just confirms the process exists and the second activates it
        ' by process id.
        Dim p As Process = ProcessOfWindow(hWnd)
        If p Is Nothing Then Return 0
        If nCmdShow <> 0 Then AppActivate(p.Id)
        Return 1
    End Function

    ''' <summary>
    ''' Only WM_CLOSE (&amp;H10) is handled: it closes the main window of the window's process.
    ''' </summary>
    Private Function PostMessage(ByVal hWnd As Long, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        ' Returns 1 only when CloseMainWindow reports that a close message was sent; 0 when no
        ' process owns hWnd or the message is not WM_CLOSE.
        Dim p As Process = ProcessOfWindow(hWnd)
        If p Is Nothing OrElse wMsg <> &H10 Then Return 0
        Return If(p.CloseMainWindow(), 1, 0)
    End Function


    '*** Public/Public ReadWrite Properties
    ReadOnly Property Name() As String
        Get
            Name = "clsMain"    'Class Name - Do Not Modify
        End Get
    End Property

#End Region

    Friend Sub New()
        MyBase.New()

        ' Stores the construction time in milliseconds in gblTimer.
        gblTimer = UnixTimeStampMilliSecond()

        curr.Initialize()

        ' Publishes this instance through the shared frmMain2 reference so other code can reach
        ' the engine.
        frmMain2 = Me

        ' The SocketIPC ports: the engine listens on NETSIM_ENGINE (and gives it to the SDM program
        ' it starts) and sends to the SDM program on SDM.
        SocketIPCPortNumbers.NETSIM_ENGINE = 31001
        ' The navigator and vpn_client ports are set alongside them; all four must be in place
        ' before LaunchSDM starts the IPC server on NETSIM_ENGINE.
        SocketIPCPortNumbers.NAVIGATOR = 31002
        SocketIPCPortNumbers.SDM = 31003
        SocketIPCPortNumbers.vpn_client = 31004

        ' Starts the one-second clock that drives Krang_Time.
        InitializeKrangTimer()
    End Sub


#Region "Timer"
    '***  Initialise Krang Timer 
    Private Sub InitializeKrangTimer()
        ' Elapsed handling is Timer1_Tick, bound through the WithEvents field, so this assignment
        ' is what connects the tick handler.
        Timer1 = New System.Timers.Timer

        'This timer runs every second, every TICK is equal to 1 Second of Krang Time
        Timer1.Interval = 1000.0#

        ' With a SynchronizingObject set, Elapsed is marshalled onto that object's thread instead
        ' of a thread-pool thread, so Timer1_Tick does not race with code on that thread that
        ' reads Krang_Time.
        Timer1.SynchronizingObject = GlobalSynchronizingObject
        Timer1.Enabled = True
    End Sub


#End Region


#Region "Config: Load / Serialize"

    ''' <summary>
    ''' Reads the DeviceGuid key from the device's topology section; a missing or malformed value
    ''' gets a fresh random Guid, so a saved XML network config cannot match that device by Guid in
    ''' GetIndexOfDeviceByGuid.
    ''' </summary>
    Private Sub ParseGuid(ByRef pDevice As clsDocument,
                          ByVal pDeviceName As String,
                          ByVal pTopology As IIniSourceProvider)

        Dim deviceGuid = pTopology.ReadString(pDeviceName, "DeviceGuid")
        Dim parsedDeviceGuid As Guid
        If Guid.TryParse(deviceGuid, parsedDeviceGuid) Then
            pDevice.DeviceGuid = parsedDeviceGuid
        Else
            pDevice.DeviceGuid = Guid.NewGuid()
        End If
    End Sub

#End Region

#Region "Navigator Interface Commands"

    Public Sub ParseSingleLine(ByVal pDeviceID As Int32,
                               ByVal pKeyAscii As Int16,
                               Optional ByVal argument As String = "")
        ' Out-of-range device ids are ignored silently; valid ids run from 1 to number_of_devices.
        If pDeviceID > 0 And pDeviceID <= number_of_devices Then
            frmrouter(pDeviceID).Parse_Navigator_KeyStroke(pKeyAscii, argument)
        End If
    End Sub

    Public Function MergeSingleDeviceConfiguration(ByVal pContents As String,
                                                   ByVal pDeviceNumber As Integer) As Boolean
        ' Returns False for an index outside 1..number_of_devices; on success the merge flag
        ' Loading_config is cleared so normal processing resumes.
        If pDeviceNumber > 0 And pDeviceNumber <= number_of_devices Then

            frmrouter(pDeviceNumber).LoadRouterConfigFromString(pContents, False, False, False, True)
            Loading_config = False
            Return True
        End If
        Return False
    End Function

    Public Sub Load_Config_Merge(ByVal sFile As String,
                                 ByVal deviceNumber As Short)
        Try
            ' Only the lower bound is checked here; an index above the device count raises, and
            ' the Catch logs it.
            If deviceNumber > 0 Then
                frmrouter(deviceNumber).LoadRouterConfigFromFile(sFile, False, False, False)
            End If
        Catch ex As Exception
            LogError(ex.ToString(), "load router config merge()")
        Finally
            ' In Finally so Loading_config is cleared whether the load succeeded or threw.
            Loading_config = False
        End Try
    End Sub

    Public Sub StandardInterfaceClicked()
        On Error Resume Next
        ' Nothing to undo when the telnet interface is not in use.
        If Not Use_Telnet_Interface Then Exit Sub
        Use_Telnet_Interface = False
        Pelranix_Telnet_Interface = False
        Using_Advanced_Mode = False
        ' Sends WM_CLOSE to each open telnet client window for devices 1..Total_Devices and drops
        ' the session reference whether or not the close succeeded.
        For X As Integer = 1 To Total_Devices
            If Not mTelnetSessions(X) Is Nothing Then
                If IsNumeric(mTelnetSessions(X).ProcessMainWindowHandle) Then
                    PostMessage(mTelnetSessions(X).ProcessMainWindowHandle, &H10, 0, 0)
                End If
            End If
            mTelnetSessions(X) = Nothing
        Next X

        ' Session counters return to their standard-interface values, and the navigator is told
        ' with device -1 and the WIWMODEENABLED text.
        Telnet_Session = 1
        Num_Of_Telnet_Sessions = 1

        UPDATE_TEXT_FOR_NAVIGATOR(-1, "WIWMODEENABLED")
    End Sub

    Public Sub TelnetInterfaceClicked()
        On Error Resume Next
        ' Already in the telnet interface, so a repeated click changes nothing.
        If Use_Telnet_Interface And Pelranix_Telnet_Interface Then Exit Sub
        Using_Advanced_Mode = True
        ' Without a configured client path the interface cannot be used; the user is shown a
        ' localized message and the telnet flags stay as they were.
        If Telnet_App_Loc = "" Then
            LogError("couldn't find " & Telnet_App_Loc, "mnu_telnet_interface_click()")
            LogMsgBox(Ids_Mapped_To_Language(567), MsgBoxStyle.OkOnly, Ids_Mapped_To_Language(568), "", "")
            Exit Sub
        End If

        ' Counters are zeroed here and Pelranix_Telnet_Interface is set before
        ' Enable_Telnet_Access, which therefore skips its own reset of the same counters.
        Telnet_Session = 0
        Num_Of_Telnet_Sessions = 0
        Pelranix_Telnet_Interface = True
        Use_Telnet_Interface = True
        Enable_Telnet_Access()
    End Sub

    Public Sub StopSimulator()
        Dim doc As clsDocument
        Dim i As Integer

        LogError("Enter StopSimulator.", "clsMain:StopSimulator")

        ' The SDM program is closed first, while device state it may still query is intact.
        CloseSDMIfOpened()

        ' All device and session counts drop to zero so loops bounded by them do nothing after the
        ' stop.
        Krang_Time = 0
        number_of_devices = 0
        Number_Of_Routers = 0

        Number_Of_Switches = 0
        Number_OF_PCS = 0
        Total_Devices = 0
        lDocumentCount = 0

        Telnet_Session = 1
        Num_Of_Telnet_Sessions = 0
        Frame_Switch_number_of = 0

        ' Stopping and dropping the timer halts Krang_Time; a later run needs a new timer since
        ' InitializeKrangTimer is only called from the constructor.
        If Not Timer1 Is Nothing Then
            Timer1.Enabled = False
            Timer1 = Nothing
        End If

        If frmrouter Is Nothing = False Then

            ' Each device is torn down with Class_Terminate_Renamed; setting doc to Nothing only
            ' clears the loop variable, so Array.Clear is what removes the references from
            ' frmrouter.
            For Each doc In frmrouter
                If doc IsNot Nothing Then
                    doc.Class_Terminate_Renamed()
                    doc = Nothing
                End If
            Next
            Array.Clear(frmrouter, 0, frmrouter.Length)
        End If

        ' Uses the array bound (200) rather than Total_Devices, which is already zero at this
        ' point, so every session slot is closed and cleared.
        For i = 1 To UBound(mTelnetSessions)
            If Not mTelnetSessions(i) Is Nothing Then
                If IsNumeric(mTelnetSessions(i).ProcessMainWindowHandle) Then
                    PostMessage(mTelnetSessions(i).ProcessMainWindowHandle, &H10, 0, 0)
                End If
            End If
            mTelnetSessions(i) = Nothing
        Next

        LogError("Exit StopSimulator.", "clsMain:StopSimulator")

    End Sub

    Private Sub SetDefaultConfig()
        Dim i As Integer

        Try
            ' For each device: make it the active router, capture its running config as
            ' temp_router.default_config, then call Make_Router_Active; an exception stops the
            ' loop at that device and is only logged.
            For i = 1 To Total_Devices
                frmrouter(i).Make_Active_Router()

                temp_router.default_config = cmds_show.Build_Running_Config()
                frmrouter(i).Make_Router_Active()
            Next i
        Catch ex As Exception
            LogError(ex.ToString(), "SetDefaultConfig")
        End Try
    End Sub

    ''' <summary>
    ''' Both loaders wrap the topology in an IIniSourceProvider so load_topology reads it the same
    ''' way from a string or a file.
    ''' </summary>
    Public Function LoadTopologyFromMemory(ByVal pTopology As String) As Boolean
        Dim Topology As New MemoryIni
        Topology.LoadFile(pTopology)
        Return load_topology(Topology)
    End Function

    Public Function LoadTopologyFromFile(ByVal pFilePath As String) As Boolean
        Dim Topology As New FileIni
        Topology.LoadFile(pFilePath)
        Return load_topology(Topology)
    End Function

    Public Sub routergotfocus(ByRef RouterNum As Short)
        temp_router.my_router_number = RouterNum
    End Sub

    ''' <summary>
    ''' Reads connector sections CONNECTOR1..CONNECTORn (n from GENERAL/numberofconnectors) and
    ''' normalizes their device names and interface names before storing them in Connector.
    ''' </summary>
    Public Sub read_connector_ini_info(ByVal Topology As IIniSourceProvider)
        Dim Connector_Num As Object
        Dim X As Short
        Dim Entry As String
        If Not Topology Is Nothing Then
            'Read the overall configuration
            numconnectors = CShort(Val(Topology.ReadString("GENERAL", "numberofconnectors")))

            For X = 1 To numconnectors
                Entry = "CONNECTOR" & Trim(Str(X))
                Connector(X).connectortype = Topology.ReadString(Entry, "connectortype")
                ' Frame Relay connectors are loaded by the patch panel and keep empty endpoint
                ' names here.
                If Connector(X).connectortype = "FrameRelay" Then
                    frmPatchPanel.load_frame_switch_config(X, Topology)
                    Connector(X).dev1name = ""
                    Connector(X).dev2name = ""
                    Connector(X).dev1interface = ""
                    Connector(X).dev2interface = ""
                Else
                    Connector(X).dev1name = Topology.ReadString(Entry, "dev1name")
                    Connector(X).dev2name = Topology.ReadString(Entry, "dev2name")
                    Connector(X).dev1interface = Topology.ReadString(Entry, "dev1interface")
                    Connector(X).dev2interface = Topology.ReadString(Entry, "dev2interface")
                    ' Short forms are expanded; e.g. "Fe 0/26" becomes "FastEthernet0/26" and
                    ' "FastEthernet 0" becomes "FastEthernet0/0".
                    If Connector(X).dev1interface = "Fe 0/26" Then
                        Connector(X).dev1interface = "FastEthernet0/26"
                    ElseIf Connector(X).dev1interface = "Fe 0/27" Then
                        Connector(X).dev1interface = "FastEthernet0/27"
                    End If

                    If Connector(X).dev2interface = "Fe 0/26" Then
                        Connector(X).dev2interface = "FastEthernet0/26"
                    ElseIf Connector(X).dev2interface = "Fe 0/27" Then
                        Connector(X).dev2interface = "FastEthernet0/27"
                    End If

                    If Connector(X).dev1interface = "FastEthernet 0" Then
                        Connector(X).dev1interface = "FastEthernet0/0"
                    End If
                    If Connector(X).dev2interface = "FastEthernet 0" Then
                        Connector(X).dev2interface = "FastEthernet0/0"
                    End If


                    ' Any remaining "Fe " prefix is rewritten, e.g. "Fe 0/5" becomes
                    ' "FastEthernet0/5"; the second Replace then finds nothing left to remove.
                    If InStr(1, Connector(X).dev1interface, "Fe ", CompareMethod.Binary) Then
                        Connector(X).dev1interface = Replace(Connector(X).dev1interface, "Fe ", "FastEthernet")
                        Connector(X).dev1interface = Replace(Connector(X).dev1interface, "Fe ", "")
                    End If
                    If InStr(1, Connector(X).dev2interface, "Fe ", CompareMethod.Binary) Then
                        Connector(X).dev2interface = Replace(Connector(X).dev2interface, "Fe ", "FastEthernet")
                        Connector(X).dev2interface = Replace(Connector(X).dev2interface, "Fe ", "")
                    End If
                    ' A name like "Router3" gives Connector_Num "3" (text after the first six
                    ' characters), which selects device 3 so its model can be checked.
                    If InStr(1, Connector(X).dev1name, "Router", CompareMethod.Binary) Then
                        Connector_Num = Right(Connector(X).dev1name, Len(Connector(X).dev1name) - 6)
                        frmrouter(Connector_Num).Make_Active_Router()
                        ' On models 2620 and 2621 a plain Ethernet name is remapped, e.g.
                        ' "Ethernet1" keeps the text after its eighth character and becomes
                        ' "FastEthernet0/1"; FastEthernet0/0 and 0/1 are left unchanged.
                        If (temp_router.Model = "2620" Or temp_router.Model = "2621") And (Connector(X).dev1interface <> "FastEthernet0/0" And Connector(X).dev1interface <> "FastEthernet0/1" And InStr(1, Connector(X).dev1interface, "Ethernet", CompareMethod.Binary) <> 0) Then
                            Connector(X).dev1interface = "FastEthernet0/" & Right(Connector(X).dev1interface, Len(Connector(X).dev1interface) - 8)
                        End If
                    End If
                    If InStr(1, Connector(X).dev2name, "Router", CompareMethod.Binary) Then
                        Connector_Num = Right(Connector(X).dev2name, Len(Connector(X).dev2name) - 6)
                        frmrouter(Connector_Num).Make_Active_Router()
                        If (temp_router.Model = "2620" Or temp_router.Model = "2621") And (Connector(X).dev2interface <> "FastEthernet0/0" And Connector(X).dev2interface <> "FastEthernet0/1" And InStr(1, Connector(X).dev2interface, "Ethernet", CompareMethod.Binary) <> 0) Then
                            Connector(X).dev2interface = "FastEthernet0/" & Right(Connector(X).dev2interface, Len(Connector(X).dev2interface) - 8)
                        End If
                    End If
                    ' Spaces are stripped last so the comparisons above still see the spaced
                    ' forms.
                    Connector(X).dev1name = Replace(Connector(X).dev1name, " ", "")
                    Connector(X).dev2name = Replace(Connector(X).dev2name, " ", "")
                    Connector(X).dev1interface = Replace(Connector(X).dev1interface, " ", "")
                    Connector(X).dev2interface = Replace(Connector(X).dev2interface, " ", "")

                    ' ISDN and BRI connectors read their dial numbers and SPIDs and are both
                    ' stored with type "ISDN".
                    If UCase(Connector(X).connectortype) = "ISDN" Or UCase(Connector(X).connectortype) = "BRI" Then
                        Connector(X).isdn.IsdnSwitchType = Topology.ReadString(Entry, "IsdnSwitchType")
                        Connector(X).isdn.Dev1Dial1 = Topology.ReadString(Entry, "Dev1Dial1")
                        Connector(X).isdn.Dev1Spid1 = Topology.ReadString(Entry, "Dev1Spid1")
                        Connector(X).isdn.Dev2Dial1 = Topology.ReadString(Entry, "Dev2Dial1")
                        Connector(X).isdn.Dev2Spid1 = Topology.ReadString(Entry, "Dev2Spid1")
                        Connector(X).isdn.Dev1Spid2 = Topology.ReadString(Entry, "Dev1Spid2")
                        Connector(X).isdn.Dev2Spid2 = Topology.ReadString(Entry, "Dev2Spid2")
                        Connector(X).connectortype = "ISDN"

                        ' A second SPID whose second character is ":" is treated as not set and
                        ' emptied.
                        If Mid(Connector(X).isdn.Dev1Spid2, 2, 1) = ":" Then Connector(X).isdn.Dev1Spid2 = ""
                        If Mid(Connector(X).isdn.Dev2Spid2, 2, 1) = ":" Then Connector(X).isdn.Dev2Spid2 = ""
                    End If
                End If
            Next
        End If
    End Sub

    Public Sub Winsock1_Close(ByVal index As Integer)
        On Error Resume Next
        ' Frees the device's telnet client slot and resets the socket's session record so the
        ' index can be reused by a later connection request.
        mTelnetSessions(Telnet_Sessions(index).router_num) = Nothing
        Telnet_Sessions(index).picked_router = False
        Telnet_Sessions(index).Origin_IP = ""
        Telnet_Sessions(index).router_num = 0
        Telnet_Sessions(index).winsock_index = 0
        Telnet_Sessions(index).picket_Student = False
        Telnet_Sessions(index).Student_Number = 0
        mDeviceNumberInput(index) = ""
        Winsock1(index).Close()
        ' The listener port is reset from the saved "portnum" setting, falling back to 23 when
        ' none is stored; errors here are ignored by On Error Resume Next.
        Dim x As String = GetSetting("bosontest", "NetSim", "portnum")
        If x <> "" Then
            Winsock1.LocalPort = CInt(x)
        Else
            Winsock1.LocalPort = 23
        End If
    End Sub

    Private Sub Winsock1_ConnectionRequest(ByVal requestID As Integer)
        On Error Resume Next

        ' Socket events can arrive off the UI thread; the call is re-issued on the application
        ' dispatcher thread and this invocation returns.
        If System.Windows.Application.Current.Dispatcher.Thread.ManagedThreadId <> System.Threading.Thread.CurrentThread.ManagedThreadId Then
            System.Windows.Application.Current.Dispatcher.Invoke(New Action(Of Integer)(AddressOf Winsock1_ConnectionRequest), requestID)
            Return
        End If


        Dim X As Object
        Dim Socket_To_Use As Short = 0
        ' Reuses the first socket slot whose State is 0, searching 1..Num_Of_Telnet_Sessions.
        For X = 1 To Num_Of_Telnet_Sessions
            If Winsock1(X).State = 0 Then
                Socket_To_Use = X
                Exit For
            End If
        Next X
        ' With all 200 slots busy the request is dropped without being accepted.
        If Num_Of_Telnet_Sessions = 200 And Socket_To_Use = 0 Then Exit Sub
        ' No free slot: a new one is added at the end, e.g. with 3 sessions in use the new socket
        ' gets index 4.
        If Socket_To_Use = 0 Then
            Num_Of_Telnet_Sessions += 1
            Telnet_Session = Num_Of_Telnet_Sessions
            Socket_To_Use = Num_Of_Telnet_Sessions
        Else
            Telnet_Session = Socket_To_Use
        End If
        ' Saves the current curr state for this session before accepting.
        tmp_curr(Telnet_Session) = curr
        Winsock1.Accept((requestID))
        ' Router_Telnetting_To is set by Open_Telnet_Session, so a connection from a client it
        ' started is bound straight to that device; 9999 gets two localized messages instead of a
        ' device.
        If Router_Telnetting_To <> 0 Then
            If Router_Telnetting_To = 9999 Then
                Winsock1(Socket_To_Use).SendData(Ids_Mapped_To_Language(558) & vbCrLf & vbCrLf)
                Winsock1(Socket_To_Use).SendData(Ids_Mapped_To_Language(559) & vbCrLf)
            Else
                Winsock1(Socket_To_Use).SendData(Ids_Mapped_To_Language(554) & vbCrLf & vbCrLf)
                ' Sends an Enter (13) to the device so its prompt is written to the new
                ' connection.
                frmrouter(Router_Telnetting_To).Parse_KeyStroke(CShort("13"))
                Telnet_Sessions(Telnet_Session).router_num = Router_Telnetting_To
                Telnet_Sessions(Telnet_Session).picked_router = True
                Telnet_Sessions(Telnet_Session).winsock_index = Socket_To_Use
                Telnet_Sessions(Telnet_Session).Origin_IP = Winsock1(Socket_To_Use).RemoteHostIP
                Telnet_Sessions(Telnet_Session).router_num = Router_Telnetting_To
                ' Cleared so the next incoming connection is not bound to the same device.
                Router_Telnetting_To = 0
                If Pelranix_Telnet_Interface = False Then UPDATE_TEXT_FOR_NAVIGATOR(-1, "TELNETDEVICECONNECTED:" & Telnet_Session)
            End If
        Else
            ' A connection not started for a device gets the device menu and picks one by typing
            ' its number.
            Winsock1(Socket_To_Use).SendData(Ids_Mapped_To_Language(554) & vbCrLf & vbCrLf)
            Display_Telnet_Menu(Socket_To_Use)
        End If
    End Sub

    Private Sub Winsock1_DataArrival(ByVal index As Integer, ByVal totalBytes As Integer)
        On Error Resume Next
        Dim str1 As String = String.Empty
        If System.Windows.Application.Current.Dispatcher.Thread.ManagedThreadId <> System.Threading.Thread.CurrentThread.ManagedThreadId Then
            System.Windows.Application.Current.Dispatcher.Invoke(New Action(Of Integer, Integer)(AddressOf Winsock1_DataArrival), index, totalBytes)
            Return
        End If

        ' Telnet_Session is set to the socket that produced the data before any device parses it.
        Telnet_Session = index
        Winsock1(index).GetData(str1)
        ' A lone CR is echoed back as a newline to the client.
        If Asc(str1) = &HD And totalBytes = 1 Then Winsock1(index).SendData(vbNewLine)

        ' Ctrl-Q (17) unbinds the session from its device and shows the device menu again.
        If Asc(str1) = 17 Then
            Telnet_Sessions(index).router_num = 0
            Telnet_Sessions(index).picked_router = False
            Display_Router_Menu(index)
            Exit Sub
        ElseIf str1 = Chr(27) & "[15~" Then
            'F5 KEY -- DO NOTHING WITH IT
            Exit Sub
        End If

        ' An unbound session with no pending device feeds its keystrokes into the device-number
        ' prompt.
        If Not Telnet_Sessions(index).picked_router And Router_Telnetting_To = 0 Then
            Get_Student_Connected(str1, index)
            Exit Sub
        ElseIf Router_Telnetting_To > 0 Then
            Telnet_Sessions(index).router_num = Router_Telnetting_To
            Telnet_Sessions(index).picked_router = True
            Telnet_Sessions(index).winsock_index = index
            Telnet_Sessions(index).Origin_IP = Winsock1(index).RemoteHostIP
            Router_Telnetting_To = 0
        End If
        If Telnet_Sessions(index).router_num = 9999 Then
            Exit Sub
        End If
        ' Cursor keys become the control codes the device parser expects: up is 16 (Ctrl-P), down
        ' 14 (Ctrl-N), right 6 (Ctrl-F), left 2 (Ctrl-B); DEL (127) deletes a character.
        Select Case str1
            Case Chr(27) & "[A"
                frmrouter(Telnet_Sessions(index).router_num).Parse_KeyStroke(CShort("16"))
            Case Chr(27) & "[B"
                frmrouter(Telnet_Sessions(index).router_num).Parse_KeyStroke(CShort("14"))
            Case Chr(27) & "[C"
                frmrouter(Telnet_Sessions(index).router_num).Parse_KeyStroke(CShort("6"))
            Case Chr(27) & "[D"
                frmrouter(Telnet_Sessions(index).router_num).Parse_KeyStroke(CShort("2"))
            Case Chr(127)
                frmrouter(Telnet_Sessions(index).router_num).Handle_Delete_Char()
            Case Else
                ' A telnet client ends a line with CR LF or CR NUL: either pair is one Enter.
                For Each ch As Char In Replace(Replace(str1, vbCrLf, vbCr), vbCr & vbNullChar, vbCr)
                    frmrouter(Telnet_Sessions(index).router_num).Parse_KeyStroke(Asc(ch))
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Per-socket buffer of the device number typed so far, indexed like Telnet_Sessions.
    ''' </summary>
    Private mDeviceNumberInput(200) As String

    Public Sub Get_Student_Connected(ByRef str1 As String, ByRef index As Short)

        ' Until Enter, each chunk is appended to the buffer and the prompt line is redrawn with
        ' ANSI erase-line (ESC [2K) and cursor-up (ESC [1A) so it shows "Device Number?" followed
        ' by the typed digits.
        If Asc(str1) <> 13 Then
            mDeviceNumberInput(index) = mDeviceNumberInput(index) & str1
            If Telnet_Sessions(index).picket_Student = False Then
                Winsock1(Telnet_Session).SendData(Chr(27) & "[2K")
                Winsock1(Telnet_Session).SendData(Chr(27) & "[1A")
                Winsock1(index).SendData(vbNewLine & "Device Number?" & mDeviceNumberInput(index))
                Exit Sub
            End If
        Else
            ' On Enter the buffered text becomes the choice and the buffer is cleared for the next
            ' attempt.
            str1 = mDeviceNumberInput(index)
            mDeviceNumberInput(index) = ""
            Winsock1(Telnet_Session).SendData(Chr(27) & "[2K")
            Winsock1(Telnet_Session).SendData(Chr(27) & "[1A")
            Winsock1(index).SendData(vbNewLine & "Device Number?")
        End If
        ' Enter on an empty buffer does nothing.
        If str1 = "" Then
            Exit Sub
        End If
        If IsNumeric(str1) Then
            ' A number in 1..200 that is also within number_of_devices binds the session, e.g. "3"
            ' with 5 devices binds device 3 and sends it an Enter to print its prompt; a number
            ' out of range is ignored without a new menu.
            If CShort(str1) > 0 And CShort(str1) < 201 And CShort(str1) <= number_of_devices Then
                Telnet_Sessions(index).router_num = CInt(str1)
                Telnet_Sessions(index).picked_router = True
                Telnet_Sessions(index).winsock_index = index
                Telnet_Sessions(index).Origin_IP = Winsock1(index).RemoteHostIP
                frmrouter(Telnet_Sessions(index).router_num).Parse_KeyStroke(CShort("13"))
                Exit Sub
            End If
            Exit Sub
        End If
        ' Non-numeric input redisplays the device menu.
        Display_Telnet_Menu(index)
    End Sub

    Public Sub Display_Telnet_Menu(ByRef index As Short)
        Dim Y As String
        Winsock1(index).SendData(vbNewLine & vbNewLine & Ids_Mapped_To_Language(555) & vbNewLine & vbNewLine)
        Dim X As Integer
        For X = 1 To Total_Devices
            ' Y pads one-digit numbers with a space so the columns line up for entries 1 to 9 and
            ' 10 onward.
            If X < 10 Then
                Y = " "
            Else : Y = ""
            End If
            Winsock1(index).SendData(X & Y & Space(5) & Ids_Mapped_To_Language(556) & "  " & Y & X & Space(5) & Router_Descriptions(X) & vbNewLine)
        Next X
        Winsock1(index).SendData(Ids_Mapped_To_Language(557))
    End Sub

    Public Sub Display_Student_Menu(ByRef index As Short)
        Dim Y As String
        Winsock1(index).SendData(vbNewLine & vbNewLine & "Please select your student number from the list below." & vbNewLine & vbNewLine)
        Dim X As Integer
        ' One entry per eleven devices, e.g. 22 devices list students 1 and 2.
        For X = 1 To number_of_devices / 11
            If X < 10 Then
                Y = " "
            Else : Y = ""
            End If
            Winsock1(index).SendData(X & Y & Space(5) & "Student #" & Y & X & vbNewLine)
        Next X
        Winsock1(index).SendData("Student number?")
    End Sub

    Public Sub Display_Router_Menu(ByRef index As Short)
        Dim Y As String
        ' Same list as Display_Telnet_Menu, preceded by blank lines that push earlier output up
        ' the screen; it is shown after Ctrl-Q.
        Winsock1(index).SendData(vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & Ids_Mapped_To_Language(555) & vbNewLine & vbNewLine)
        Dim X As Integer
        For X = 1 To Total_Devices
            If X < 10 Then
                Y = " "
            Else : Y = ""
            End If
            Winsock1(index).SendData(X & Y & Space(5) & Ids_Mapped_To_Language(556) & " " & Y & X & Space(7) & Router_Descriptions(X) & vbNewLine)
        Next X
        Winsock1(index).SendData(vbNewLine & vbNewLine & vbNewLine & Ids_Mapped_To_Language(557))
    End Sub

    Public Sub Save_Entire_Config(ByRef filePath As String)
        Dim star As String
        Dim configDir As String
        Dim I As Integer

        ' The summary file written at filePath uses the pre-XML text form, not the Guid-based XML.
        Dim networkSummary As String = GetNetworkConfig(NetworkConfigVersionType.PreVersion9)
        FileOpen(7, filePath, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
        PrintLine(7, networkSummary)
        FileClose(7)


        ' Save each Router, Switch, and PC as individual files
        I = Len(filePath)
        Do While I > 0
            If Mid(filePath, I, 1) = "\" Then
                Exit Do
            End If
            I = I - 1
        Loop

        Dim configFileName As String
        configFileName = Right(filePath, Len(filePath) - I)
        configFileName = Left(configFileName, Len(configFileName) - 4)

        configDir = IO.Path.GetDirectoryName(filePath)

        ' The base name "r" redirects device files to a month-day folder under
        ' gblUserPath\autosave.
        If configFileName = "r" Then
            configDir = gblUserPath & "autosave\" & Month(Now) & "-" & Day(Now)
        End If

        Dim configs As List(Of String) = GetRunningConfigs()
        For I = 1 To Number_Of_Routers + Number_Of_Switches + Number_OF_PCS
            star = IO.Path.Combine(configDir, configFileName & I & ".rtr")
            ' An existing device file is deleted first when NewDir returns a non-empty result for
            ' it.
            If NewDir(star, FileAttribute.Normal) <> "" Then
                Kill(star)
            End If
            FileOpen(7, star, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
            PrintLine(7, configs(I - 1))
            FileClose(7)
        Next

    End Sub

    ''' <summary>
    ''' PreVersion9 is 0 and Version9 is 1; Current and DeviceGuidToIpMappings are aliases of
    ''' Version9, so they select the same branch in GetNetworkConfig.
    ''' </summary>
    Public Enum NetworkConfigVersionType
        PreVersion9
        Version9
        ' The XML NetworkConfig that maps each device index to its DeviceGuid is the current form.
        Current = Version9
        DeviceGuidToIpMappings = Version9
    End Enum
    Public Function GetNetworkConfig(Optional ByVal pVersion As NetworkConfigVersionType = NetworkConfigVersionType.Version9) As String
        If pVersion = NetworkConfigVersionType.PreVersion9 Then
            'It must match the format used by frmOpenDlg.ReadNetworkConfiguration function
            Return "Number of Devices =" & Number_Of_Routers + Number_Of_Switches + Number_OF_PCS & vbCrLf &
            "Number of Routers =" & Number_Of_Routers & vbCrLf &
            "Number of Switches=" & Number_Of_Switches & vbCrLf &
            "Number of PCs=" & Number_OF_PCS & vbCrLf
        End If
        Dim config As New NetworkConfig
        config.NumberOfRouters = Number_Of_Routers
        config.NumberOfSwitches = Number_Of_Switches
        config.NumberOfPCs = Number_OF_PCS
        config.NumberOfDevices = Number_Of_Routers + Number_Of_Switches + Number_OF_PCS
        ' Each device number from 1 is paired with its DeviceGuid so a later load can match
        ' devices by Guid instead of position.
        For I As Integer = 1 To Number_Of_Routers + Number_Of_Switches + Number_OF_PCS
            config.AddDevice(I, frmrouter(I).DeviceGuid)
        Next

        'serialize the object
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(NetworkConfig))
        Using memoryStream As New IO.MemoryStream
            serializer.Serialize(memoryStream, config)
            ' Converted as ASCII, so any non-ASCII character in the serialized XML becomes "?".
            Return Encoding.ASCII.GetString(memoryStream.ToArray())
        End Using
    End Function

    ''' <summary>
    ''' Returns the device name in their index'd location in the list
    ''' </summary>
    Public Function GetRunningDeviceNames() As List(Of String)
        Dim names As New List(Of String)
        ' Entry 0 of the result is device 1, matching the order of GetRunningConfigs.
        For I As Integer = 1 To Number_Of_Routers + Number_Of_Switches + Number_OF_PCS
            names.Add(Device_Hostnames(I))
        Next
        Return names
    End Function


    Public Function GetRunningConfigs() As List(Of String)
        Dim result As New List(Of String)
        Dim config As String
        Dim originalHostName As String = ""

        ' curr is reset to a fresh initialized value before the configs are built.
        curr = Nothing
        curr.Initialize()

        ' Each device is made active because the hostname swap below and GetRunningConfig work
        ' through temp_router, which follows the active device.
        For I As Integer = 1 To Number_Of_Routers + Number_Of_Switches + Number_OF_PCS
            Call frmrouter(I).Make_Active_Router()

            ' [temp_router.Function] is used in [cmds_show.Build_Running_Config()]
            ' to locally substitute the [NETSIM NAME] for [VPN ROUTER NAMES]
            ' while generating the config.
            temp_router.Function = "SAVING"
            originalHostName = ""
            If Not IsStringEmpty(temp_router.hostname_good) AndAlso temp_router.hostname <> temp_router.hostname_good Then
                'When the user enters a VPN name, the counterpart NetSim hostname is stored in the [hostname_good] var.
                'When NetSim saves the config, it needs to store the real VPN name, and not the NetSim hostname.
                originalHostName = temp_router.hostname
                temp_router.hostname = temp_router.hostname_good
            End If

            config = frmrouter(I).GetRunningConfig()

            ' The NetSim hostname is restored after the config is captured so the running device
            ' keeps its displayed name.
            If Not IsStringEmpty(originalHostName) Then
                temp_router.hostname = originalHostName
                originalHostName = ""
            End If

            temp_router.Function = ""
            ' Entry I - 1 holds device I's config; Save_Entire_Config relies on this order.
            result.Add(config)
        Next

        Return result
    End Function

    Public Sub Open_Telnet_Session(ByVal pDeviceID As Integer)
        On Error Resume Next
        Dim App As String
        Dim appnoparms As String
        App = Telnet_App_Loc
        ' Cuts any arguments after ".exe" to get the path to check, e.g. "C:\t\client.exe IP"
        ' gives "C:\t\client.exe".
        If InStr(1, Telnet_App_Loc, ".exe") <> 0 Then
            appnoparms = Left(Telnet_App_Loc, InStr(1, Telnet_App_Loc, ".exe") + 3)
        Else
            appnoparms = Telnet_App_Loc
        End If

        ' A client path that NewDir does not find shows a localized error and starts nothing.
        If NewDir(appnoparms, FileAttribute.Normal) = "" Then
            LogMsgBox(String.Format("{0} :: {1}", Ids_Mapped_To_Language(544), appnoparms), MsgBoxStyle.OkOnly, Ids_Mapped_To_Language(340), "", "")
            Exit Sub
        End If
        ' The client command line gets the loopback address: an "IP" placeholder is replaced, a
        ' path containing "telnet" gets it appended, and one containing "hyper" gets "/t" and the
        ' address.
        If InStr(1, Telnet_App_Loc, "IP") Then
            App = Replace(Telnet_App_Loc, "IP", "127.0.0.1")
        ElseIf InStr(1, Telnet_App_Loc, "telnet") Then
            App = Telnet_App_Loc & " 127.0.0.1 "
        ElseIf InStr(1, Telnet_App_Loc, "hyper") Then
            App = Telnet_App_Loc & " /t 127.0.0.1"
        End If

        If pDeviceID <> -1 Then
            ' Recorded so the next incoming telnet connection is bound to this device in
            ' Winsock1_ConnectionRequest.
            Router_Telnetting_To = pDeviceID
            ' An existing client for the device is brought to the front instead of starting
            ' another.
            If Not mTelnetSessions(pDeviceID) Is Nothing Then
                ShowWindow(mTelnetSessions(pDeviceID).ProcessMainWindowHandle, 0)
                Sleep(100)
                ShowWindow(mTelnetSessions(pDeviceID).ProcessMainWindowHandle, 1)
                Exit Sub
            Else
                mTelnetSessions(pDeviceID) = New ProcessControl
                Dim cmdline As String = Trim(Replace(App, "127.0.0.1", ""))
                If mTelnetListeningPort <> 0 And mTelnetListeningPort <> 23 Then
                    mTelnetSessions(pDeviceID).StartProcess(cmdline, "127.0.0.1 " & mTelnetListeningPort)
                Else
                    mTelnetSessions(pDeviceID).StartProcess(cmdline, "127.0.0.1")
                End If
            End If
        Else
            ' Device -1 starts the client with no device bound, so the connecting user picks one
            ' from the menu.
            App = Interaction.Shell(App, AppWinStyle.NormalFocus)
        End If
    End Sub

    Public Function Load_Multi_Device_Configs(ByRef sFile As String) As Boolean
        If Not IO.File.Exists(sFile) Then
            Return False
        End If

        ' Slot 0 holds the summary file; slots 1..n hold the per-device files named as
        ' Save_Entire_Config writes them (base name, device number, ".rtr"), and a missing device
        ' file leaves its slot Nothing.
        Dim contents(Number_Of_Routers + Number_Of_Switches + Number_OF_PCS) As String
        contents(0) = IO.File.ReadAllText(sFile)

        For I As Integer = 1 To Total_Devices
            'Get the file path for a specific device
            Dim devicePath As String = IO.Path.GetDirectoryName(sFile) & "\" & IO.Path.GetFileNameWithoutExtension(sFile) & I & ".rtr"
            If IO.File.Exists(devicePath) Then
                contents(I) = IO.File.ReadAllText(devicePath)
            End If
        Next

        ' Summaries containing the XML NetworkConfig are matched by Guid; older text summaries go
        ' to LoadNetworkConfigurations.
        If contents(0).Contains("xml version=") And contents(0).Contains("NetworkConfig") Then
            Return LoadNetworkConfigurations2(contents)
        Else
            Return LoadNetworkConfigurations(contents)
        End If
    End Function

    Public Function GetDeviceGuids() As List(Of Guid)
        Dim deviceGuids As New List(Of Guid)

        ' Slots that are Nothing are skipped, so the list position is not the device number.
        For Each rtr As clsDocument In frmrouter
            If rtr IsNot Nothing Then
                deviceGuids.Add(rtr.DeviceGuid)
            End If
        Next

        Return deviceGuids
    End Function
    ''' <summary>
    ''' When user loads a saved .rtr or .net file, this helps find the specific device index by its guid
    ''' </summary>
    Private Function GetIndexOfDeviceByGuid(ByVal deviceGuid As Guid) As Integer
        ' Returns the first device from 1..Total_Devices with the Guid, or -1 when none has it, in
        ' which case the caller skips that entry.
        For I As Integer = 1 To Total_Devices
            If frmrouter(I).DeviceGuid = deviceGuid Then
                Return I
            End If
        Next

        Return -1
    End Function
    Public Function LoadNetworkConfigurations2(ByRef pContents() As String) As Boolean
        ' Non-XML input is handed to the text-format loader, so either format can be passed here.
        If Not (pContents(0).Contains("xml version=") And pContents(0).Contains("NetworkConfig")) Then
            Return LoadNetworkConfigurations(pContents)
        End If

        'Identifying devices by [DeviceGuid] instead of by index-number
        If pContents.Length = 0 OrElse pContents(0).Length = 0 Then Return False

        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(NetworkConfig))
        Dim memoryStream As New IO.MemoryStream(Encoding.ASCII.GetBytes(pContents(0)))
        ' DTDs are prohibited and no resolver is set, so the XML cannot pull in external entities
        ' or definitions.
        Dim readerSettings As New Xml.XmlReaderSettings With {.DtdProcessing = Xml.DtdProcessing.Prohibit, .XmlResolver = Nothing}
        Dim loadedConfig As NetworkConfig = serializer.Deserialize(Xml.XmlReader.Create(memoryStream, readerSettings))

        ' Loading flags are raised and parse and execute timing counters reset before any device
        ' config is applied.
        loading_config_wait = True
        Loading_config = True
        TotalTimeParsing = 0
        TotalTimeExecuting = 0

        ' Every device's packet queue is cleared before configs are replaced.
        For I As Integer = 1 To Number_Of_Routers + Number_Of_Switches + Number_OF_PCS
            Call frmrouter(I).ClearPacketQueue2()
        Next
        For I As Integer = 0 To loadedConfig.Devices.Count - 1
            RaiseEvent LoadingProgress(I + 1)
            Dim deviceIndex As Integer = GetIndexOfDeviceByGuid(loadedConfig.Devices(I).DeviceGuid)
            If deviceIndex >= 0 Then
                If loadedConfig.Devices(I).LoadSetupWizard Then
                    frmrouter(deviceIndex).DisplaySetupWizard = True
                End If
                frmrouter(deviceIndex).Make_Active_Router()
                frmrouter(deviceIndex).LoadRouterConfigFromString("ZZ" & pContents(I + 1), False, False, False, False)
                ' Lets pending UI messages run between devices during a long load.
                System.Windows.Forms.Application.DoEvents()
                'LoadRouterConfigFromString will overwrite the [DisplaySetupWizard] value that we used to trigger the draw, so we must save its previous state before load and restore its state after load
                If frmrouter(deviceIndex).DisplaySetupWizard Then
                    frmrouter(deviceIndex).Is_FirstRun = True 'reset the setupwizard flag
                    frmrouter(deviceIndex).SetFunction("INIT-SETUP-WIZARD")
                End If
            End If
        Next


        ' Marks when the load finished in Krang_Time, then leaves device 1 active.
        loading_finish_time = Krang_Time
        frmrouter(1).Make_Active_Router()

        Loading_config = False

        Return True
    End Function

    Public Sub Enable_Telnet_Access()

        ' Counters are reset only when the telnet interface is not already marked active.
        If Not Pelranix_Telnet_Interface Then
            Telnet_Session = 0
            Num_Of_Telnet_Sessions = 0
        End If

        ' The listener is started unless Book_Mode is on with a publisher other than henry_miretor
        ' or selnero.
        If Not (Book_Mode = True And (Book_Publisher <> Publishers.henry_miretor) And (Book_Publisher <> Publishers.selnero)) Then
            ' Created and listening only once; later calls reuse the existing socket.
            If Winsock1 Is Nothing Then
                Winsock1 = New SocketTC.SocketTC
                Winsock1.LocalPort = mTelnetListeningPort
                Winsock1.Listen()
            End If

            If mTelnetListeningPort <> 0 And mTelnetListeningPort <> 23 Then
                Winsock1.LocalPort = mTelnetListeningPort
            End If
        End If

    End Sub

    Public Sub Reset_STP()
        ' Do_Not_Allow_5sTimer is held True only while Start_with_device is cleared.
        Do_Not_Allow_5sTimer = True
        Start_with_device = False
        Do_Not_Allow_5sTimer = False
    End Sub

    'Added on 19/03/2013
    Public Function IsPausedText(ByVal pDeviceID As Integer) As Boolean
        Return frmrouter(pDeviceID).IsPausedText
    End Function
    'End added on 19/03/2013

    Public Event OutputMessage(ByVal message As String)
    Public Sub UPDATE_TEXT_FOR_NAVIGATOR(ByRef DEVNUM As Short, ByRef inputText As String)
        ' The message has the form device/$/KEY/$/text, e.g. -1 and "WIWMODEENABLED" give
        ' "-1/$/KEY/$/WIWMODEENABLED".
        RaiseEvent OutputMessage(DEVNUM & "/$/" & "KEY" & "/$/" & inputText)
    End Sub

    Private Sub Winsock1_Close1(ByVal index As Integer) Handles Winsock1.Close
        Winsock1_Close(index)
    End Sub

    Private Sub Winsock1_ConnectionRequest1(ByVal requestID As Integer) Handles Winsock1.ConnectionRequest
        Winsock1_ConnectionRequest(requestID)
    End Sub

    Private Sub Winsock1_DataArrival1(ByVal index As Integer, ByVal totalBytes As Integer) Handles Winsock1.DataArrival
        Winsock1_DataArrival(index, totalBytes)
    End Sub

    Public Function GetPromptForDevice(ByVal deviceIndex As Integer) As String
        Return frmrouter(deviceIndex).CurrentPrompt
    End Function
    Public Function GetPasswordEntered(ByVal deviceIndex As Integer) As String
        Return frmrouter(deviceIndex).PasswordEntered
    End Function

    Public Sub DeviceKeyPress(ByVal index As Integer, ByVal pData As Int16)
        frmrouter(index).Parse_KeyStroke((pData))
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Elapsed
        ' Krang_Time stays within Int16: at 32767 it wraps to 1 and the increment below makes it
        ' 2.
        If Krang_Time = Int16.MaxValue Then
            Krang_Time = 1
        End If
        Krang_Time = Krang_Time + 1
    End Sub

    ''' <summary>
    ''' As the default property, clsMain(i) tells whether device i has DeviceType "pc"; indexes
    ''' outside 1..Total_Devices give False.
    ''' </summary>
    Default Public ReadOnly Property IsDeviceAPC(ByVal pDeviceIndex As Integer) As Boolean
        Get
            If pDeviceIndex > 0 And pDeviceIndex <= Total_Devices Then
                Return frmrouter(pDeviceIndex).DeviceType = "pc"
            End If
            Return False
        End Get
    End Property


    Public Function IsValidSdmDestination(ByVal pSourceDevice As Integer,
                     ByRef pAddressOrHostname As String,
                     ByRef pDeviceIndex As Integer) As Boolean
        ' The source device is made active first so LaunchSDMClicked runs in that device's
        ' context; pDeviceIndex is passed ByRef and may be set by it.
        frmrouter(pSourceDevice).Make_Active_Router()
        Return LaunchSDMClicked(pAddressOrHostname, pDeviceIndex)
    End Function

    Friend Sub LaunchSelneroEditor(ByVal e As SelneroEditorLaunchedEventArgs)
        RaiseEvent SelneroEditorLaunched(e)
    End Sub

    Public Sub SaveHostsFile(ByVal pContents As String, ByVal pDeviceIndex As Integer)
        If pDeviceIndex > 0 And pDeviceIndex <= Total_Devices Then
            frmrouter(pDeviceIndex).SaveHostsFile(pContents)
        End If
    End Sub

    Public Function GetHostsFileContent(ByVal pDeviceIndex As Integer) As String
        If pDeviceIndex > 0 And pDeviceIndex <= Total_Devices Then
            Return frmrouter(pDeviceIndex).GetHostsFileContent()
        End If
        Return String.Empty
    End Function

    Public Sub SetIgnoreMoreParsing(ByVal value As Boolean)
        IgnoreMoreParsing = value
    End Sub
#End Region

#Region "SDM IPC Section"
    Private WithEvents mIpcListener As SocketIPC.Server
    Private WithEvents mIpcSender As SocketIPC.Client

    Public Sub LaunchSDM(ByVal pDeviceIndex As Int32,
                         ByVal pIPAddress As String,
                         Optional ByVal pConfigPath As String = "")
        ' Sender and listener are created once and reused by later launches; the listener's
        ' handler is added only at creation, so messages are not delivered twice.
        If mIpcSender Is Nothing Then
            mIpcSender = New SocketIPC.Client
        End If
        If mIpcListener Is Nothing Then
            mIpcListener = New SocketIPC.Server
            AddHandler mIpcListener.MessageReceived,
                       AddressOf IpcMessageReceived
            ' The engine listens on NETSIM_ENGINE and, in CommandFromSDM, replies to the SDM port
            ' set in the constructor.
            mIpcListener.portNumber = SocketIPCPortNumbers.NETSIM_ENGINE
            mIpcListener.StartServer()
        End If
        SDM.LaunchSDM(CShort(pDeviceIndex), pIPAddress, pConfigPath)
    End Sub

    Private Sub IpcMessageReceived(ByVal Message As String)
        ' Messages are source/$/device/$/type/$/command with an optional fifth argument, e.g.
        ' "SDM/$/3/$/SYS/$/GETROUTER" asks for device 3's data; text without "/$/" is ignored.
        Dim strarray() As String = Split(Message, "/$/")
        Dim arg As Int32
        Dim arg2 As String
        Dim arg3 As String
        If InStr(1, Message, "/$/") = 0 Then
            Exit Sub
        End If
        arg2 = strarray(0)
        arg = strarray(1)
        arg3 = strarray(2)
        Message = strarray(3)
        Dim arg4 As String
        If strarray.Count = 5 Then
            arg4 = strarray(4)
        Else
            arg4 = ""
        End If
        ' Only messages whose source field is "SDM" are acted on.
        If arg2 = "SDM" Then
            CommandFromSDM(arg, arg3, Message, arg4)
        End If
        Return
    End Sub

    Public Sub CommandFromSDM(ByVal deviceNum As Int32, ByVal msgType As String, ByVal Message As String, ByVal pArgument As String)

        Dim APPSDMPORTNUM As Long
        APPSDMPORTNUM = SocketIPCPortNumbers.SDM

        Dim txt As String
        ' Only "SYS" commands are handled; each reply starts with an eight-character tag
        ' (RTRUPDTE, VPNTSTRS, RCFGRPLY, STLEASED) so SDM can tell replies apart, and LOADCONFIG
        ' is matched anywhere in the command text.
        If msgType = "SYS" Then
            If (Message = "GETROUTER") Then
                If (UBound(frmrouter) > 0) Then
                    txt = "RTRUPDTE" & frmrouter(deviceNum).SerializeRouterForSDM()
                    mIpcSender.SendMessageToServer(txt, APPSDMPORTNUM)
                End If
            ElseIf InStr(1, Message, "LOADCONFIG") Then
                frmrouter(deviceNum).LoadRouterConfigFromFile(pArgument, False, False, True)
            ElseIf Message = "TESTVPN" Then
                txt = "VPNTSTRS" & frmrouter(deviceNum).TroubleshootVPNForSDM(Message, pArgument)
                mIpcSender.SendMessageToServer(txt, APPSDMPORTNUM)
            ElseIf Message = "GETRNCFG" Then
                txt = "RCFGRPLY" & frmrouter(deviceNum).GetRunningConfigForSDM()
                mIpcSender.SendMessageToServer(txt, APPSDMPORTNUM)
            ElseIf Message = "GTLEASED" Then
                txt = "STLEASED/$/" & frmrouter(deviceNum).GetIPAddressesLeased(pArgument)
                mIpcSender.SendMessageToServer(txt, APPSDMPORTNUM)
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
