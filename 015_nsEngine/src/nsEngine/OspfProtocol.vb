' Runs one OSPF instance of version 2 or 3: it owns the OspfProcess objects, the interfaces
' reported up to it, and the table of best routes the processes produce. Configuration calls
' arrive with a process ID and are resolved through GetProcessByID. Areas are created on demand,
' and each tracked interface is then checked with Covers to decide whether it goes up or down.
' Processes report back through the IOspfProcessEventHandler members: packets and default-route
' queries are forwarded to mCallback, and UpdateRoute fills mCurrentBestRoutes and mChangedRoutes
' until MaintainRoutes pushes them out. A one-shot timer retries router ID assignment while any
' process still shows 0.0.0.0. Callback must be set before AddProcess or that timer runs, and
' Terminate releases all state.
Imports nsEngine.clsInterface

Namespace nsEngine
''' <summary>
''' Registers the class for COM under this ProgId, so COM clients can create it by that name.
''' </summary>
<System.Runtime.InteropServices.ProgId("OspfProtocol_NET.OspfProtocol")> _
Friend Class OspfProtocol
    Implements IOspfProcessEventHandler

    ''' <summary>
    ''' Always 2 or 3 after construction, because the constructor rejects other values; stored as
    ''' Integer and cast back to eOspfVersion by OspfVersion.
    ''' </summary>
    Private mVersion As Integer
    ''' <summary>
    ''' OspfProcess objects in insertion order; every lookup is a linear scan on ProcessID, and that
    ''' order decides which process gets an interface first in InterfaceProtocolUp.
    ''' </summary>
    Private mProcesses As OrderedList
    Private mDebugging As OspfDebug
    Private mOutputStream As Routing.OutputStream
    ''' <summary>
    ''' Interfaces added by InterfaceProtocolUp; every bring-up and tear-down loop in this class
    ''' walks this list, so an interface missing from it is never re-evaluated.
    ''' </summary>
    Private mInterfaces As OrderedList
    ''' <summary>
    ''' Supplies router IDs and the default-route answer, and receives packets and route updates;
    ''' several members use it without a Nothing check.
    ''' </summary>
    Private mCallback As IOspfProtocolEventHandler
    ''' <summary>
    ''' Current best routes, one per network address plus outgoing interface name, kept by
    ''' UpdateRoute.
    ''' </summary>
    Private mCurrentBestRoutes As OrderedList
    ''' <summary>
    ''' Routes changed since the last MaintainRoutes call; a replacement adds both the old route,
    ''' marked for removal, and the new one.
    ''' </summary>
    Private mChangedRoutes As OrderedList
    ''' <summary>
    ''' Not Nothing only while a router ID evaluation is pending; the Nothing check in
    ''' BeginRouterIDEvaluationTimer relies on this to keep at most one timer alive.
    ''' </summary>
    Private _RouterIDEvaluationTimer As System.Timers.Timer

    ''' <summary>
    ''' The values equal the protocol version numbers, so the Integer in mVersion converts straight
    ''' to this enum.
    ''' </summary>
    Public Enum eOspfVersion
        Version2 = 2
        Version3 = 3
    End Enum

    Private Sub Class_Terminate_Renamed()
        Terminate()
    End Sub
    ''' <summary>
    ''' Validates before any field is set; Err.Raise with error 5 (invalid procedure call or
    ''' argument) aborts construction on a bad version or a Nothing output stream.
    ''' </summary>
    Public Sub New(ByVal pVersion As eOspfVersion, ByVal pOutputStream As Routing.OutputStream)


        ' Check arguments
        If pVersion <> eOspfVersion.Version2 And pVersion <> eOspfVersion.Version3 Then
            Err.Raise(5, "OspfProtocol::Initialize", "Parameter pProcessID is not valid.")
        ElseIf pOutputStream Is Nothing Then
            Err.Raise(5, "OspfProtocol::Initialize", "Parameter pOutputStream is not valid.")
        End If

        ' All lists start empty, so ProcessCount is 0 and IsEnabled is False until AddProcess
        ' succeeds.
        mVersion = pVersion
        mProcesses = New OrderedList
        mDebugging = New OspfDebug
        mOutputStream = pOutputStream
        mInterfaces = New OrderedList
        mCurrentBestRoutes = New OrderedList
        mChangedRoutes = New OrderedList
    End Sub

    ''' <summary>
    ''' Tears down interfaces first, then processes, then drops every reference; afterwards any
    ''' member that reads mProcesses or mInterfaces must not be called, because both become Nothing.
    ''' </summary>
    Public Sub Terminate()
        Dim i As Integer
        Dim iInterface As IOspfInterface
        Dim oProcess As OspfProcess

        If Not mInterfaces Is Nothing Then
            For i = 0 To mInterfaces.Count - 1
                iInterface = CType(mInterfaces.Item(i), IOspfInterface)
                iInterface.Terminate()
            Next i
            mInterfaces = Nothing
        End If

        If Not mProcesses Is Nothing Then
            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                oProcess.Terminate()
            Next i
            mProcesses = Nothing
        End If

        mDebugging = Nothing
        mOutputStream = Nothing
        mCallback = Nothing
        mCurrentBestRoutes = Nothing
        mChangedRoutes = Nothing
    End Sub

    Public ReadOnly Property OspfVersion() As eOspfVersion
        Get
            OspfVersion = CType(mVersion, eOspfVersion)
        End Get
    End Property

    Public ReadOnly Property Debugging() As OspfDebug
        Get
            Debugging = mDebugging
        End Get
    End Property

    Public ReadOnly Property ProcessCount() As Integer
        Get
            ProcessCount = mProcesses.Count
        End Get
    End Property

    ''' <summary>
    ''' True when UpdateRoute has queued changes that MaintainRoutes has not yet delivered; the
    ''' Nothing guard lets it return False after Terminate.
    ''' </summary>
    Public ReadOnly Property IsChangedRoutes() As Boolean
        Get
            If mChangedRoutes IsNot Nothing Then
                IsChangedRoutes = mChangedRoutes.Count > 0
            Else : Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Write-only; must be set before AddProcess, EvaluateRouterID or ClearProcess paths that ask
    ''' for a router ID.
    ''' </summary>
    Public WriteOnly Property Callback() As IOspfProtocolEventHandler
        Set(ByVal value As IOspfProtocolEventHandler)
            mCallback = value
        End Set
    End Property

    Public ReadOnly Property CurrentBestRoutes() As OrderedList
        Get
            CurrentBestRoutes = mCurrentBestRoutes
        End Get
    End Property

    Public ReadOnly Property Processes() As OrderedList
        Get
            Processes = mProcesses
        End Get
    End Property

    ''' <summary>
    ''' Explicit interface implementation that gives processes the raw version number, while the
    ''' public OspfVersion returns the enum.
    ''' </summary>
    Private ReadOnly Property OspfVersion1() As Integer Implements IOspfProcessEventHandler.OspfVersion
        Get
            OspfVersion1 = mVersion
        End Get
    End Property

    ''' <summary>
    ''' Any version other than 2 yields "ipv6"; since the constructor allows only 2 or 3, that means
    ''' version 3.
    ''' </summary>
    Public ReadOnly Property VersionText() As String
        Get
            If mVersion = eOspfVersion.Version2 Then
                VersionText = "ip"
            Else
                VersionText = "ipv6"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Adds nothing if a process with that ID exists. Otherwise a router ID is requested from
    ''' mCallback, which must already be set because it is called without a Nothing check.
    ''' </summary>
    Public Sub AddProcess(ByVal pProcessID As Double)
        If Not ProcessExists(pProcessID) Then

            Dim oProcess As OspfProcess
            Dim oRouterID As IPv4Address

            ' Check if routerid is available.
            oRouterID = mCallback.GetAvailableRouterID(Me)
            ' A missing router ID only produces a warning; the process is still created with
            ' Nothing as its router ID and can get one later through EvaluateRouterID.
            If oRouterID Is Nothing Then
                mOutputStream.OutputWarning(OspfDebugMessages.GetNoRouterID(pProcessID))
            End If

            ' Create the new process.
            oProcess = New OspfProcess

            ' Initialize process and add it to collection.
            oProcess.Initialize(pProcessID, oRouterID, mDebugging, mOutputStream)
            ' Pointing the process back at this object routes its packet, route, default-route and
            ' router ID events into the IOspfProcessEventHandler members below.
            oProcess.Callback = Me
            mProcesses.Add(oProcess)
        End If
    End Sub

    ''' <summary>
    ''' A process ID of -1 clears every process; any other value clears only the matching process,
    ''' and an unknown ID does nothing at all.
    ''' </summary>
    Public Sub ClearProcess(Optional ByVal pProcessID As Double = -1)
        Dim i As Integer
        Dim j As Integer
        Dim oIface As IOspfInterface
        Dim oProcess As OspfProcess
        Dim oDown As Boolean

        If pProcessID = -1 Then
            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                oProcess.Clear()
                oDown = True
                If Not oProcess.ConfiguredRouterID Is Nothing Then
                    ' Clear is followed by reapplying the router ID the process had configured, so
                    ' a configured ID survives the clear.
                    oProcess.ConfigureRouterID(oProcess.ConfiguredRouterID)
                End If
            Next i
        Else
            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                If oProcess.ProcessID = pProcessID Then
                    Exit For
                End If
            Next i
            ' When the loop above finishes without Exit For, VB leaves i at mProcesses.Count; with
            ' 3 processes and no match, i is 3 and this test fails, so nothing is cleared.
            If i <= mProcesses.Count - 1 Then
                ' Found expected process.
                oProcess.Clear()
                oDown = True
                If Not oProcess.ConfiguredRouterID Is Nothing Then
                    oProcess.ConfigureRouterID(oProcess.ConfiguredRouterID)
                End If
            End If
        End If
        ' After any clear, every process, not only the cleared one, is offered every tracked
        ' interface it covers that is still at or below emDown.
        If oDown Then
            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                For j = 0 To mInterfaces.Count - 1
                    oIface = CType(mInterfaces.Item(j), IOspfInterface)
                    ' Relies on the enum order: any state whose value is not above emDown counts
                    ' as down here.
                    If oIface.State <= OspfBaseInterface.eOspfInterfaceState.emDown Then
                        If oProcess.Covers(oIface) Then
                            oProcess.InterfaceProtocolUp(oIface, Nothing)
                        End If
                    End If
                Next j
            Next i
        End If
    End Sub

    ''' <summary>
    ''' An unknown process ID is ignored. The area named by the mask is created if missing, and
    ''' interfaces are re-checked only when the area reports that the mask changed something.
    ''' </summary>
    Public Sub ConfigureInterfaceMask(ByVal pProcessID As Double, ByVal pInterfaceMask As IInterfaceMask)
        Dim j As Integer
        Dim oProcess As OspfProcess
        Dim oArea As OspfArea
        Dim oInterface As IOspfInterface

        ' Get process.
        oProcess = GetProcessByID(pProcessID)

        ' Pass on configuration to the area.
        If Not oProcess Is Nothing Then

            ' Check if area exists.
            oArea = oProcess.GetAreaByID(pInterfaceMask.AreaID)
            If oArea Is Nothing Then
                oProcess.AddArea(pInterfaceMask.AreaID)
                ' Looked up again after AddArea, so the code below works on the object the process
                ' actually stored.
                oArea = oProcess.GetAreaByID(pInterfaceMask.AreaID)
            End If

            ' Configure interface mask.
            If oArea.ConfigureInterfaceMask(pInterfaceMask) Then
                For j = 0 To mInterfaces.Count - 1
                    oInterface = CType(mInterfaces.Item(j), IOspfInterface)

                    ' Check if new interface have to be enabled for this process.
                    If oProcess.Covers(oInterface) AndAlso (oInterface.State = OspfBaseInterface.eOspfInterfaceState.emDown Or oInterface.State = OspfBaseInterface.eOspfInterfaceState.emLoopback) Then
                        oProcess.InterfaceProtocolUp(oInterface, Nothing)
                    End If
                Next j
            End If
        End If
    End Sub

    ''' <summary>
    ''' pValue True adds the summary and creates the area if needed; pValue False removes it and
    ''' never creates an area, so removing from a missing area is silently ignored.
    ''' </summary>
    Public Sub ConfigureInternalSummary(ByVal pProcessID As Double, ByVal pSummary As OspfSummary, ByVal pAreaID As Double, ByVal pValue As Boolean)
        Dim oProcess As OspfProcess
        Dim oArea As OspfArea

        oProcess = GetProcessByID(pProcessID)

        ' Pass on configuration to the area.
        If Not oProcess Is Nothing Then

            ' Check if area exists.
            oArea = oProcess.GetAreaByID(pAreaID)
            If oArea Is Nothing And pValue Then
                oProcess.AddArea(pAreaID)
                oArea = oProcess.GetAreaByID(pAreaID)
            End If

            ' Configure summary.
            If Not oArea Is Nothing Then oArea.ConfigureSummary(pSummary, pValue)
        End If
    End Sub

    ''' <summary>
    ''' Summaries not tied to an area are handed to the process itself; an unknown process ID is
    ''' ignored.
    ''' </summary>
    Public Sub ConfigureExternalSummary(ByVal pProcessID As Double, ByVal pSummary As OspfSummary, ByVal pValue As Boolean)
        Dim oProcess As OspfProcess
        oProcess = GetProcessByID(pProcessID)

        ' Pass on configuration.
        If Not oProcess Is Nothing Then
            oProcess.ConfigureSummary(pSummary, pValue)
        End If
    End Sub

    ''' <summary>
    ''' The area is created only when enabling. The checks below are ordered, and the first one that
    ''' matches wins.
    ''' </summary>
    Public Sub ConfigureStub(ByVal pProcessID As Double, ByVal pAreaID As Integer, ByVal pValue As Boolean, Optional ByVal pTotallyStubby As Boolean = False)
        Dim oProcess As OspfProcess
        Dim oArea As OspfArea

        oProcess = GetProcessByID(pProcessID)

        ' Pass on configuration to the area.
        If Not oProcess Is Nothing Then

            ' Check if area exists.
            oArea = oProcess.GetAreaByID(pAreaID)
            If oArea Is Nothing And pValue Then
                oProcess.AddArea(pAreaID)
                oArea = oProcess.GetAreaByID(pAreaID)
            End If

            If Not oArea Is Nothing Then
                ' Example: "no stub" on an area with StubType emNone prints the notice; on any
                ' other stub type it resets to emNone, even when ConfigureNssa set that type.
                If Not pValue And oArea.StubType = OspfArea.AreaStubType.emNone Then
                    mOutputStream.OutputInformation("OSPF: Specified area is not configured")

                ElseIf Not pValue Then
                    oArea.ConfigureStub(OspfArea.AreaStubType.emNone)

                ElseIf pValue And oArea.AreaID = 0 Then
                    mOutputStream.OutputInformation("OSPF: Backbone can not be configured as stub area")

                ElseIf pValue And (oArea.IsNssa Or oArea.IsNssaTotallyStub) Then
                    mOutputStream.OutputInformation("OSPF: Area is configured as NSSA already")

                ElseIf pTotallyStubby Then
                    oArea.ConfigureStub(OspfArea.AreaStubType.emTotallyStubby)

                Else
                    oArea.ConfigureStub(OspfArea.AreaStubType.emStub)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors ConfigureStub with NSSA and stub swapped: removal resets any stub type to emNone,
    ''' area 0 is refused, and an area that is already stub or totally stubby is refused.
    ''' </summary>
    Public Sub ConfigureNssa(ByVal pProcessID As Double, ByVal pAreaID As Integer, ByVal pValue As Boolean, Optional ByVal pTotallyStubby As Boolean = False)
        Dim oProcess As OspfProcess
        Dim oArea As OspfArea

        oProcess = GetProcessByID(pProcessID)

        ' Pass on configuration to the area.
        If Not oProcess Is Nothing Then

            ' Check if area exists.
            oArea = oProcess.GetAreaByID(pAreaID)
            If oArea Is Nothing And pValue Then
                oProcess.AddArea(pAreaID)
                oArea = oProcess.GetAreaByID(pAreaID)
            End If

            ' Configure NSSA status.
            If Not oArea Is Nothing Then
                If Not pValue And oArea.StubType = OspfArea.AreaStubType.emNone Then
                    mOutputStream.OutputInformation("OSPF: Specified area is not configured")

                ElseIf Not pValue Then
                    oArea.ConfigureStub(OspfArea.AreaStubType.emNone)

                ElseIf pValue And oArea.AreaID = 0 Then
                    mOutputStream.OutputInformation("OSPF: Backbone can not be configured as nssa area")

                ElseIf pValue And (oArea.IsStub Or oArea.IsTotallyStub) Then
                    mOutputStream.OutputInformation("OSPF: Area is configured as stub area already")

                ElseIf pTotallyStubby Then
                    oArea.ConfigureStub(OspfArea.AreaStubType.emNssaTotallyStub)

                Else
                    oArea.ConfigureStub(OspfArea.AreaStubType.emNssa)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing happens unless the process exists, the mask's area exists, and that area holds the
    ''' mask; only then are interfaces re-evaluated, in two passes.
    ''' </summary>
    Public Sub RemoveInterfaceMask(ByVal pProcessID As Double, ByVal pInterfaceMask As IInterfaceMask)
        Dim j As Integer
        Dim oProcess As OspfProcess
        Dim oArea As OspfArea
        Dim oInterface As IOspfInterface

        oProcess = GetProcessByID(pProcessID)

        ' Remove the interfaceMask and refresh the interfaces.
        If Not oProcess Is Nothing Then
            oArea = oProcess.GetAreaByID(pInterfaceMask.AreaID)
            If Not oArea Is Nothing Then
                If oArea.InterfaceMasks.Contains(pInterfaceMask, True) Then
                    oArea.InterfaceMasks.Remove(pInterfaceMask, True)

                    ' Check if an interface has to be removed.
                    For j = 0 To mInterfaces.Count - 1
                        oInterface = CType(mInterfaces.Item(j), IOspfInterface)
                        ' First pass: takes down active interfaces in this area that the process
                        ' no longer covers once the mask is gone.
                        If oInterface.State <> OspfBaseInterface.eOspfInterfaceState.emDown And oInterface.AreaID = oArea.AreaID And Not oProcess.Covers(oInterface) Then
                            oProcess.InterfaceProtocolDown(oInterface)
                        End If
                    Next j

                    ' Check if an interface should be enabled.
                    For j = 0 To mInterfaces.Count - 1
                        oInterface = CType(mInterfaces.Item(j), IOspfInterface)
                        If oInterface.State = OspfBaseInterface.eOspfInterfaceState.emDown And oProcess.Covers(oInterface) Then
                            oProcess.InterfaceProtocolUp(oInterface, Nothing)
                        End If
                    Next j
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Linear scan with exact Double equality; returns the first process with that ID, or Nothing,
    ''' which every caller here except InterfaceProtocolDown checks.
    ''' </summary>
    Public Function GetProcessByID(ByVal pProcessID As Double) As OspfProcess
        Dim i As Integer
        Dim oProcess As OspfProcess
        For i = 0 To mProcesses.Count - 1
            oProcess = CType(mProcesses.Item(i), OspfProcess)
            If oProcess.ProcessID = pProcessID Then
                GetProcessByID = oProcess
                Exit Function
            End If
        Next i

        ' Not found.
        GetProcessByID = Nothing
    End Function

    ''' <summary>
    ''' True once any process exists, no matter whether it has interfaces or a router ID.
    ''' </summary>
    Public Function IsEnabled() As Boolean
        Return mProcesses.Count > 0
    End Function

    Public Function ProcessExists(ByVal pProcessID As Double) As Boolean
        Dim i As Integer
        Dim oProcess As OspfProcess
        For i = 0 To mProcesses.Count - 1
            oProcess = CType(mProcesses.Item(i), OspfProcess)
            If oProcess.ProcessID = pProcessID Then
                ProcessExists = True
                Exit Function
            End If
        Next i

        ' Not found.
        ProcessExists = False
    End Function

    ''' <summary>
    ''' A Nothing interface is ignored. On the first report of an interface it is tracked and handed
    ''' to the first covering process only; a repeat report skips that step.
    ''' </summary>
    Public Sub InterfaceProtocolUp(ByVal pInterface As IOspfInterface)
        Dim i As Integer
        Dim oProcess As OspfProcess

        If pInterface Is Nothing Then
            Exit Sub
        End If

        If Not mInterfaces.Contains(pInterface, True) Then
            mInterfaces.Add(pInterface)

            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                If oProcess.Covers(pInterface) Then
                    oProcess.InterfaceProtocolUp(pInterface, Nothing)
                    ' Exit For means that when two processes cover the same interface, the one
                    ' added earlier to mProcesses wins.
                    Exit For
                End If
            Next i
        End If

        ' Runs even for an interface already tracked, so each report can schedule another router
        ' ID attempt.
        For i = 0 To mProcesses.Count - 1
            oProcess = CType(mProcesses.Item(i), OspfProcess)
            If oProcess.RouterID.ToString_Renamed() = "0.0.0.0" Then
                BeginRouterIDEvaluationTimer()
                Exit For
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Same scan as the end of InterfaceProtocolUp, for callers that need a retry without reporting
    ''' an interface.
    ''' </summary>
    Friend Sub CheckRouterID()
        Dim i As Integer
        Dim oProcess As OspfProcess

        For i = 0 To mProcesses.Count - 1
            oProcess = CType(mProcesses.Item(i), OspfProcess)
            If oProcess.RouterID.ToString_Renamed = "0.0.0.0" Then
                BeginRouterIDEvaluationTimer()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Starts a single 1000 ms timer with AutoReset False, so it fires once; further calls while
    ''' one is pending do nothing.
    ''' </summary>
    Private Sub BeginRouterIDEvaluationTimer()
        If _RouterIDEvaluationTimer Is Nothing Then
            _RouterIDEvaluationTimer = New System.Timers.Timer(1000)
            _RouterIDEvaluationTimer.AutoReset = False
            AddHandler _RouterIDEvaluationTimer.Elapsed, AddressOf RouterIDEvaluationTimer_Elapsed
            _RouterIDEvaluationTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, because the System.Timers.Timer has no SynchronizingObject.
    ''' The field is cleared before evaluating, so EvaluateRouterID or later calls can arm a new
    ''' timer.
    ''' </summary>
    Private Sub RouterIDEvaluationTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        RemoveHandler _RouterIDEvaluationTimer.Elapsed, AddressOf RouterIDEvaluationTimer_Elapsed
        _RouterIDEvaluationTimer = Nothing
        EvaluateRouterID()
    End Sub

    ''' <summary>
    ''' Asks mCallback for a router ID and gives it to at most one process: the first without a
    ''' router ID, using the first tracked interface that qualifies. It does not rearm the timer if
    ''' nothing is assigned.
    ''' </summary>
    Private Sub EvaluateRouterID()
        Dim j As Integer
        Dim i As Integer
        Dim oIface As IOspfInterface
        Dim oProcess As OspfProcess
        Dim oRouterID As IPv4Address

        ' Get routerid.
        oRouterID = mCallback.GetAvailableRouterID(Me)

        ' Propage routerid to an enabled interface when routerid exists.
        If Not oRouterID Is Nothing Then

            ' Looping through all active interfaces.
            For i = 0 To mInterfaces.Count - 1
                oIface = CType(mInterfaces.Item(i), IOspfInterface)

                ' Check if the interface already has this address, or is a down OSPFv3 interface with an address.
                Dim bContinueIfaceLoop As Boolean = False
                ' An interface qualifies if its address text equals the router ID, or, for OSPFv3
                ' only, if it has a non-empty address and is still down.
                If oIface.Address.ToString_Renamed() = oRouterID.ToString_Renamed() Then
                    bContinueIfaceLoop = True
                ElseIf Not String.IsNullOrEmpty(oIface.Address.ToString_Renamed()) AndAlso _
                        mVersion = eOspfVersion.Version3 AndAlso _
                        oIface.State = OspfBaseInterface.eOspfInterfaceState.emDown Then
                    bContinueIfaceLoop = True
                End If
                If bContinueIfaceLoop = True Then
                    ' Look for a process with no routerid.
                    For j = 0 To mProcesses.Count - 1
                        oProcess = CType(mProcesses.Item(j), OspfProcess)
                        If oProcess.RouterID.ToString_Renamed() = "0.0.0.0" Then

                            ' Propage the new available routerid to the process.
                            oProcess.InterfaceProtocolUp(oIface, oRouterID)
                            Exit For
                        End If
                    Next j
                    ' The outer loop ends at the first qualifying interface even when no process
                    ' needed a router ID, so at most one assignment happens per evaluation.
                    Exit For
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' change OSPF network type.
    ''' </summary>
    ''' <param name="router">Owing router.</param>
    ''' <param name="protocol">Owing OSPF process.</param>
    ''' <param name="interfaceIndex">Changing interface index of router.</param>
    ''' <param name="newInterface">New interface object.</param>
    Friend Sub ConfigureNetworkType(ByRef router As router_type, ByVal protocol As OspfProtocol, _
                                    ByVal interfaceIndex As Integer, ByVal newInterface As IOspfInterface)
        ' change OSPF network type.
        Try
            ' InterfaceProtocolDown is called on the protocol argument, while the cleanup below
            ' uses this instance's own list; any exception is swallowed so the replacement always
            ' goes ahead.
            protocol.InterfaceProtocolDown(router.interface(interfaceIndex).ospfInterface)
        Catch
            ' if router does not have assigned ip interface, 
            ' Interface protocol down function throws exception.
        End Try

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' The old interface gives way to the new one in three sections: a short wait, the
        ' removal of any entry the old interface left in the interface list, and the
        ' replacement, which carries the old interface's settings over.
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Section #01: Give the system a busy sleep.------------------------------------------
        Dim K As Integer = 1
        ' Five 100 ms sleeps block the calling thread for about half a second before the interface
        ' list is touched.
        Do While K <= 5
            Threading.Thread.Sleep(100)
            K = K + 1
        Loop

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Section #02: Remove ghost Interfaces -------------------------------------------------
        ' Detect and Remove the ghost of old Interface
        If Me.mInterfaces.Contains(router.interface(interfaceIndex).ospfInterface, True) Then
            ' Needed because InterfaceProtocolDown removes an interface only when its state is not
            ' emDown, so an already-down old interface would otherwise stay in mInterfaces.
            Me.mInterfaces.Remove(router.interface(interfaceIndex).ospfInterface, True)
        End If
        
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Section #03: Do the main routine.-----------------------------------------------------
        Dim BackupOspfInterface As IOspfInterface = router.interface(interfaceIndex).ospfInterface
        ' Passive mode is always carried over. Hello, dead interval, cost and priority are copied
        ' only when the old object's exact type is not OspfLoopbackInterface.
        newInterface.IsPassive = BackupOspfInterface.IsPassive
        If router.interface(interfaceIndex).ospfInterface.GetType IsNot GetType(OspfLoopbackInterface) Then
            newInterface.HelloInterval = BackupOspfInterface.HelloInterval
            newInterface.RouterDeadInterval = BackupOspfInterface.RouterDeadInterval
            newInterface.ConfiguredCost = BackupOspfInterface.ConfiguredCost
            newInterface.RouterPriority = BackupOspfInterface.RouterPriority
        End If
        ' The old interface must derive from OspfBaseInterface or this CType throws; the area mask
        ' is moved to the new interface with the old process and area IDs.
        If CType(router.interface(interfaceIndex).ospfInterface, OspfBaseInterface).IsAreaMaskConfigured Then
            newInterface.ConfigureAreaMask(BackupOspfInterface.ProcessID, BackupOspfInterface.AreaID, True)
        End If
        BackupOspfInterface = Nothing
        ' From here on the router entry refers to the new interface, which the calls below act on.
        router.interface(interfaceIndex).ospfInterface = newInterface
        ' With an address, the address-changed path runs with an empty previous address. Without
        ' one, the interface is brought up only if it is not shut down and its protocol state is
        ' "up". Otherwise the new interface stays idle.
        If Not String.IsNullOrEmpty(router.interface(interfaceIndex).ip_Address) Then
            ' on the event that the interface has been assigned an 
            ' ip address before change network type, re-assign ip address.
            Call Api.OspfCommandHandler.OspfAddressChanged(router, protocol, interfaceIndex, String.Empty)
        ElseIf Not CBool(router.interface(interfaceIndex).shutdown_state) AndAlso router.interface(interfaceIndex).protocol_state = "up" Then
            ' if ip address has not been assigned and the interface
            ' is up and not shut down, run interface protocol up.
            Call Api.OspfCommandHandler.OspfInterfaceUp(router, protocol, interfaceIndex)
        End If
    End Sub

    ''' <summary>
    ''' Only a tracked interface that is not down is processed. Its ProcessID must name an existing
    ''' process, because the lookup result is used without a Nothing check.
    ''' </summary>
    Public Sub InterfaceProtocolDown(ByVal pInterface As IOspfInterface)
        Dim oProcess As OspfProcess

        ' Check if interface is active.
        If mInterfaces.Contains(pInterface, True) And pInterface.State <> OspfBaseInterface.eOspfInterfaceState.emDown Then

            ' Remove interface.
            oProcess = GetProcessByID(pInterface.ProcessID)
            oProcess.InterfaceProtocolDown(pInterface)
            ' The interface leaves mInterfaces only here, after its process has handled the down
            ' event.
            mInterfaces.Remove(pInterface, True)
        End If
    End Sub

    ''' <summary>
    ''' The Integer process ID widens to Double for the lookup; an unknown ID drops the change.
    ''' </summary>
    Friend Sub RedistributedRouteChanged(ByVal pProcessID As Integer, ByVal pRoute As OspfRedistributedRoute, Optional ByVal pDelayFlood As Boolean = False)
        Dim oProcess As OspfProcess

        ' Get process.
        oProcess = GetProcessByID(pProcessID)
        If Not oProcess Is Nothing Then
            oProcess.RedistributedRouteChanged(pRoute, pDelayFlood)
        End If
    End Sub

    ''' <summary>
    ''' Link states are flushed first, while the interfaces are still up. Then each interface of
    ''' this process is taken down at the process level only, so those interfaces stay in
    ''' mInterfaces.
    ''' </summary>
    Public Sub RemoveProcess(ByVal pProcessID As Double)
        Dim i As Integer
        Dim oProcess As OspfProcess
        Dim oIface As IOspfInterface

        oProcess = GetProcessByID(pProcessID)
        If Not oProcess Is Nothing Then
            ' Mixes the field and the property, which both return mDebugging.
            If mDebugging.DebugAll Or Debugging.Events Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetFlushingExternalLinks)
            End If
            oProcess.FlushLinkStates()

            ' Remove from interface and interfaceMasks.
            For i = 0 To mInterfaces.Count - 1
                oIface = CType(mInterfaces.Item(i), IOspfInterface)
                If oIface.ProcessID = pProcessID Then
                    oProcess.InterfaceProtocolDown(oIface)
                End If
            Next i

            ' The process leaves the list last, after its interfaces were taken down through it.
            mProcesses.Remove(oProcess, True)
        End If
    End Sub

    ''' <summary>
    ''' For an unknown process a new empty list is returned instead of Nothing, so callers can read
    ''' Count without checking.
    ''' </summary>
    Public Function GetRedistributedRoutesForProcess(ByVal pProcessID As Double) As OrderedList
        Dim oProcess As OspfProcess

        oProcess = GetProcessByID(pProcessID)
        If Not oProcess Is Nothing Then
            GetRedistributedRoutesForProcess = oProcess.RedistributedRoutes
        Else
            GetRedistributedRoutesForProcess = New OrderedList
        End If
    End Function

    ''' <summary>
    ''' Scans pAvailable from last to first and returns the first address no process uses. Example:
    ''' available [A, B, C] with a process on C returns B; if every address is in use or the list is
    ''' empty, the result is Nothing.
    ''' </summary>
    Public Function GetBestUnusedRouterID(ByVal pAvailable As OrderedList) As IPv4Address
        Dim i As Integer
        Dim oProcess As OspfProcess

        ' Walk through all configured processes.
        If pAvailable.Count > 0 Then
            For i = pAvailable.Count - 1 To 0 Step -1
                Dim j As Integer = 0
                Dim oFound As Boolean = False
                Do While Not oFound And j < mProcesses.Count
                    oProcess = CType(mProcesses.Item(j), OspfProcess)
                    If oProcess.RouterID.CompareTo(CType(pAvailable.Item(i), IPv4Address)) = 0 Then
                        oFound = True
                    End If
                    j = j + 1
                Loop
                If Not oFound Then
                    GetBestUnusedRouterID = CType(pAvailable.Item(i), IPv4Address)
                    Exit Function
                End If
            Next i
        End If

        GetBestUnusedRouterID = Nothing
    End Function

    ''' <summary>
    ''' Packets from processes are dropped when no callback is set.
    ''' </summary>
    Private Sub SendPacket(ByVal pPacket As IOspfPacket, ByVal pInterfaceName As String) Implements IOspfProcessEventHandler.SendPacket
        If Not mCallback Is Nothing Then
            mCallback.SendPacket(Me, pPacket, pInterfaceName)
        End If
    End Sub

    ''' <summary>
    ''' Removal: the route leaves the best list and is queued as changed. Otherwise a best route
    ''' with the same network address and outgoing interface name is replaced, or the new route is
    ''' appended.
    ''' </summary>
    Private Sub UpdateRoute(ByVal pRoute As IRoute) Implements IOspfProcessEventHandler.UpdateRoute
        Dim i As Integer
        Dim j As Integer
        Dim oOld As OspfRoute
        Dim oNew As OspfRoute

        If pRoute.IsMarkedForRemoval Then
            ' Route is marged for removal.
            mCurrentBestRoutes.Remove(pRoute, True)
            mChangedRoutes.Add(pRoute)
        Else
            If mCurrentBestRoutes.Count > 0 Then
                i = -1
                For j = 0 To mCurrentBestRoutes.Count - 1
                    oOld = CType(mCurrentBestRoutes.Item(j), OspfRoute)
                    ' Entries must be OspfRoute for this cast, even though routes arrive as
                    ' IRoute.
                    If pRoute.NetworkAddress.CompareTo(oOld.NetworkAddress) = 0 AndAlso _
                            pRoute.OutgoingInterface = oOld.OutInterfaceName Then

                        ' Found matching route.
                        i = j
                        Exit For
                    End If
                Next j
                ' Example: best holds net N via interface A and a new route for N via A arrives;
                ' changed gets the old route, now marked for removal, then the new one, and best
                ' holds the new route at its end.
                If i <> -1 Then
                    ' Found a route with matching network destination and mask.
                    oNew = CType(mCurrentBestRoutes.Item(i), OspfRoute)

                    ' Release previous association for backward compatibility.
                    oNew.MarkForRemoval()

                    mChangedRoutes.Add(oNew)
                    mChangedRoutes.Add(pRoute)

                    ' Remove old entry.
                    mCurrentBestRoutes.RemoveAt(i)

                    ' Add new entry.
                    mCurrentBestRoutes.Add(pRoute)
                Else
                    ' Add new route.
                    mCurrentBestRoutes.Add(pRoute)
                    ' A route for a destination and interface not yet present is both stored and
                    ' queued.
                    mChangedRoutes.Add(pRoute)
                End If
            Else

                ' Add new route.
                mCurrentBestRoutes.Add(pRoute)
                mChangedRoutes.Add(pRoute)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Without a callback, processes are told that no default route exists.
    ''' </summary>
    Private Function DefaultRouteExists() As Boolean Implements IOspfProcessEventHandler.DefaultRouteExists
        If Not mCallback Is Nothing Then
            DefaultRouteExists = mCallback.DefaultRouteExists
        Else
            DefaultRouteExists = False
        End If
    End Function

    ''' <summary>
    ''' An unknown process or area is ignored; otherwise only that one area recalculates.
    ''' </summary>
    Public Sub ForceCalculation(ByVal pProcessID As Integer, ByVal pAreaID As Integer)
        Dim oProcess As OspfProcess
        Dim oArea As OspfArea

        oProcess = GetProcessByID(pProcessID)
        If Not oProcess Is Nothing Then
            oArea = oProcess.GetAreaByID(pAreaID)
            If Not oArea Is Nothing Then
                oArea.ForceRecalculation()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one process block in a fixed order: header, router-id, adjacency logging, default
    ''' information, passive interfaces, area settings and ranges, external summaries, interface
    ''' masks, redistribution, default metric, and distance.
    ''' </summary>
    Private Function GetRunningConfigForProcess(ByVal pProcessID As Double, Optional ByVal pIndention As String = "") As String
        Dim i As Integer
        Dim oProcess As OspfProcess
        Dim oString As String

        oProcess = GetProcessByID(pProcessID)
        If mVersion = eOspfVersion.Version2 Then
            oString = pIndention & "router ospf " & pProcessID & vbCrLf
        Else
            oString = pIndention & "ipv6 router ospf " & pProcessID & vbCrLf
        End If

        ' Only a configured router ID is written, not one learned at run time.
        If Not oProcess.ConfiguredRouterID Is Nothing Then
            oString = oString & pIndention & " router-id " & oProcess.ConfiguredRouterID.ToString_Renamed & vbCrLf
        End If
        ' Both settings are written explicitly, so the block always contains one of the two
        ' adjacency-logging lines.
        If oProcess.LogNeighborChanges Then
            oString = oString & pIndention & " log-adjacency-changes" & vbCrLf
        Else
            oString = oString & pIndention & " no log-adjacency-changes" & vbCrLf
        End If

        If oProcess.DefaultInformation.IsEnabled Then
            If oProcess.DefaultInformation.AlwaysAdvertise Then
                oString = oString & pIndention & " default-information originate always" & vbCrLf
            Else
                oString = oString & pIndention & " default-information originate" & vbCrLf
            End If
        End If

        ' Passive interface default.
        Dim oNPrefix As String = String.Empty
        ' With passive-interface default on, each interface listed afterwards is an exception and
        ' gets the "no " prefix.
        If oProcess.PassiveInterfaceDefault = Api.PassiveDefault.emEnabled Then
            oString = oString & pIndention & " passive-interface default" & vbCrLf
            oNPrefix = "no "
        End If

        ' Passive interface specific.
        Dim oPList As List(Of String) = New List(Of String)(oProcess.GetPassiveInterfaces())
        If oPList.Count > 0 Then
            oPList.Sort()
            For Each iName As String In oPList
                ' Placeholder {1} is the prefix and {0} the name. Example: default on, list [b, a]
                ' sorts to a, b and writes " no passive-interface a" then " no passive-interface
                ' b".
                oString = oString & pIndention & String.Format(" {1}passive-interface {0}", iName, oNPrefix) & vbCrLf
            Next
        End If

        ' Write out summaries configured on the backbone.
        Dim oSummary As OspfSummary
        For i = 0 To oProcess.Backbone.InternalSummaries.Count - 1
            oSummary = CType(oProcess.Backbone.InternalSummaries.Item(i), OspfSummary)
            oString = oString & pIndention & " area 0 range " & oSummary.ToString_Renamed & vbCrLf
        Next i

        ' Write out the summaries configured on other areas.
        Dim oArea As OspfArea
        Dim j As Integer
        Dim k As Double
        ' The Double counter k is converted with CInt for indexing.
        For k = 0 To oProcess.Areas.Count - 1
            oArea = CType(oProcess.Areas.Item(CInt(k)), OspfArea)
            ' The first matching stub type writes one line; an area of type emNone writes none,
            ' but its ranges still follow.
            If oArea.IsStub Then
                oString = oString & pIndention & " area " & CStr(oArea.AreaID) & " stub" & vbCrLf
            ElseIf oArea.IsTotallyStub Then
                oString = oString & pIndention & " area " & CStr(oArea.AreaID) & " stub no-summary" & vbCrLf
            ElseIf oArea.IsNssa Then
                oString = oString & pIndention & " area " & CStr(oArea.AreaID) & " nssa" & vbCrLf
            ElseIf oArea.IsNssaTotallyStub Then
                oString = oString & pIndention & " area " & CStr(oArea.AreaID) & " nssa no-summary" & vbCrLf
            End If
            For j = 0 To oArea.InternalSummaries.Count - 1
                oSummary = CType(oArea.InternalSummaries.Item(j), OspfSummary)
                oString = oString & pIndention & " area " & oArea.AreaID & " range " & oSummary.ToString_Renamed & vbCrLf
            Next j
        Next k

        ' Write out external summaries.
        For i = 0 To oProcess.ExternalSummaries.Count - 1
            oSummary = CType(oProcess.ExternalSummaries.Item(i), OspfSummary)
            oString = oString & pIndention & " summary-address " & oSummary.ToString_Renamed & vbCrLf
        Next i

        ' Write out the interface masks configured on the backbone.
        For i = 0 To oProcess.Backbone.InterfaceMasks.Count - 1

            Dim oInterfaceMask As IInterfaceMask
            oInterfaceMask = CType(oProcess.Backbone.InterfaceMasks.Item(i), IInterfaceMask)
            ' Masks for which IsProcessConfig is False are skipped, so they never show up in this
            ' process's config.
            If oInterfaceMask.IsProcessConfig() Then
                oString = oString & oInterfaceMask.ShowRunningConfig(pIndention & " ")
            End If
        Next i

        ' Write out the interfacemasks configured on other areas.
        For k = 0 To oProcess.Areas.Count - 1
            oArea = CType(oProcess.Areas.Item(CInt(k)), OspfArea)
            For j = 0 To oArea.InterfaceMasks.Count - 1
                Dim oInterfaceMask As IInterfaceMask
                oInterfaceMask = CType(oArea.InterfaceMasks.Item(j), IInterfaceMask)

                ' Exlude interface mask configured by other protocol.
                ' this happens in case of needing ip ospf net point-to-point
                If oInterfaceMask.IsProcessConfig() Then
                    oString = oString & oInterfaceMask.ShowRunningConfig(pIndention & " ")
                End If
            Next j
        Next k

        For i = 0 To oProcess.RedistributionsConfigured.Count - 1
            With CType(oProcess.RedistributionsConfigured.Item(i), RedistributionData)
                ' Defaults are omitted. Example: protocol "RIP", metric 5, metric type 1, subnets
                ' set, no route map gives " redistribute rip metric 5 metric-type 1 subnets".
                oString = oString & pIndention & " redistribute " & LCase(.DestinationProtocol)
                ' -1 is the marker for no AS number.
                If .DestinationAS <> -1 Then
                    oString = oString & " " & .DestinationAS
                End If
                If .Metric <> 0 Then
                    oString = oString & " metric " & .Metric
                End If
                ' Metric type 2 is the unwritten default; any other value is written as
                ' "metric-type 1".
                If .MetricType <> 2 Then
                    oString = oString & " metric-type 1"
                End If
                If .IsSubnets Then
                    oString = oString & " subnets"
                End If

                If Not String.IsNullOrEmpty(.RouteMap) Then
                    oString = oString & " route-map " & .RouteMap
                End If
                oString = oString & vbCrLf
            End With
        Next i

        ' A metric of 0 means none is set, so no line is written.
        If oProcess.DefaultMetric <> 0 Then
            oString = oString & pIndention & " default-metric " & oProcess.DefaultMetric & vbCrLf
        End If

        ' Write out distance.
        oString = oString & oProcess.ShowAdministrativeDistance(pIndention & " ")

        GetRunningConfigForProcess = oString
    End Function

    ''' <summary>
    ''' Returns an empty string when there are no processes. Each block ends with "!", and blocks
    ''' are separated by a line break after every block except the last.
    ''' </summary>
    Public Function GetRunningConfig(Optional ByVal pIndention As String = "") As String
        Dim i As Integer
        Dim iName As String
        Dim oProcess As OspfProcess

        ' List router ospf processes configs.
        GetRunningConfig = ""
        For i = 0 To mProcesses.Count - 1
            oProcess = CType(mProcesses.Item(i), OspfProcess)
            iName = GetRunningConfigForProcess(oProcess.ProcessID, pIndention)
            If iName <> "" Then
                GetRunningConfig = GetRunningConfig & iName & "!"
            End If
            If i <> mProcesses.Count - 1 Then
                GetRunningConfig = GetRunningConfig & vbCrLf
            End If
        Next i
    End Function

    ''' <summary>
    ''' The column header differs by version and is built only for non-detail output; it is added
    ''' only when some output exists that is not an error message.
    ''' </summary>
    Public Function ShowNeighbors(Optional ByVal pIndention As String = "", Optional ByVal pProcessID As Double = -1, Optional ByVal pAreaID As Object = -1, Optional ByVal pInterfaceName As String = "", Optional ByVal pDetail As Boolean = False) As String
        Dim i As Integer
        Dim oProcess As OspfProcess
        Dim oString As String
        Dim oHeader As String
        Dim oTemp As String

        If Not pDetail Then
            If mVersion = eOspfVersion.Version2 Then
                oHeader = pIndention & "Neighbor ID     Pri   State           Dead Time   Address         Interface" & vbCrLf
            Else
                oHeader = pIndention & "Neighbor ID     Pri   State           Dead Time   Interface ID    Interface" & vbCrLf
            End If
        End If

        ' -1 collects neighbors from all processes; a specific ID is checked for existence first,
        ' and then checked for the requested area.
        If pProcessID = -1 Then
            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                oString = oString & oProcess.ShowNeighbors(pIndention, CType(pAreaID, Double), pInterfaceName, pDetail)
            Next i
            If Len(oString) <> 0 Then
                oString = oHeader & oString
            End If
        ElseIf ProcessExists(pProcessID) Then
            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                If oProcess.ProcessID = pProcessID Then
                    If pAreaID <> -1 And Not oProcess.AreaExists(CType(pAreaID, Double)) Then

                        oString = "%OSPF: No area " & pAreaID & " for process " & pProcessID & vbCrLf
                    Else
                        oString = oString & oProcess.ShowNeighbors(pIndention, CType(pAreaID, Double), pInterfaceName, pDetail)
                    End If
                End If
            Next i
            ' Left(oString, 6) tells the "%OSPF:" error text apart from real output, so no header
            ' is put in front of an error.
            If Len(oString) <> 0 And Not Left(oString, 6) = "%OSPF:" Then
                oString = oHeader & oString
            End If
        Else
            oString = "%OSPF: No router process " & pProcessID & vbCrLf
        End If

        ' An interface filter that yields nothing becomes a not-enabled message, so this overrides
        ' an empty result.
        If Len(pInterfaceName) > 0 And Len(oString) = 0 Then
            oString = "%OSPF: OSPF not enabled on " & pInterfaceName & vbCrLf
        End If

        ' The result always starts with a line break, even when empty.
        oTemp = "" & vbCrLf & oString

        ShowNeighbors = oTemp
    End Function

    ''' <summary>
    ''' The version is passed to each process so it can format version-specific LSA output; an
    ''' unknown process ID yields just a line break.
    ''' </summary>
    Public Function ShowDatabase(Optional ByVal pIndention As String = "", Optional ByVal pProcessID As Double = -1, Optional ByVal pAreaID As Double = -1, Optional ByVal pLsaType As String = "", Optional ByVal pSpecific As String = "", Optional ByVal pLinkID As String = "") As String
        Dim i As Integer
        Dim oString As String
        Dim oProcess As OspfProcess
        Dim oTemp As String

        If pProcessID = -1 Then
            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                oString = oString & oProcess.ShowDatabase(pIndention, pAreaID, pLsaType, pSpecific, pLinkID, CType(mVersion, OspfProtocol.eOspfVersion))
            Next i
        Else
            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                If oProcess.ProcessID = pProcessID Then
                    oString = oString & oProcess.ShowDatabase(pIndention, pAreaID, pLsaType, pSpecific, pLinkID, CType(mVersion, OspfProtocol.eOspfVersion))
                End If
            Next i
        End If
        oTemp = "" & vbCrLf & oString
        ShowDatabase = oTemp
    End Function

    ''' <summary>
    ''' The brief-mode header is added only when some output exists, and it names its address column
    ''' by version.
    ''' </summary>
    Public Function ShowInterface(Optional ByVal pIndention As String = "", Optional ByVal pProcessID As Double = -1, Optional ByVal pAreaID As Double = -1, Optional ByVal pInterfaceType As String = "", Optional ByVal pBrief As Boolean = False) As String
        Dim i As Integer
        Dim oString As String
        Dim oProcess As OspfProcess
        Dim oTemp As String

        If pProcessID = -1 Then
            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                oString = oString & oProcess.ShowInterface(pIndention, pAreaID, pInterfaceType, pBrief)
            Next i
        Else
            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                If oProcess.ProcessID = pProcessID Then
                    oString = oString & oProcess.ShowInterface(pIndention, pAreaID, pInterfaceType, pBrief)
                End If
            Next i
        End If

        If Len(oString) > 0 And pBrief Then
            If mVersion = eOspfVersion.Version3 Then
                oString = "Interface    PID   Area            Intf ID    Cost  State Nbrs F/C" & vbCrLf & oString
            Else
                oString = "Interface    PID   Area            IP Address/Mask    Cost  State Nbrs F/C" & vbCrLf & oString
            End If
        End If

        ' An empty result with an interface filter becomes a not-enabled message.
        If Len(pInterfaceType) > 0 And Len(oString) = 0 Then
            oString = "%OSPF: OSPF not enabled on " & pInterfaceType & vbCrLf
        End If

        oTemp = "" & vbCrLf & oString

        ShowInterface = oTemp
    End Function

    ''' <summary>
    ''' Unlike the other show methods, it adds no leading line break; in all-process mode a line
    ''' break goes between processes, and version 3 uses the IPv6 rendering.
    ''' </summary>
    Public Function ShowProtocol(Optional ByVal pIndention As String = "", Optional ByVal pProcessID As Integer = -1) As String
        Dim i As Integer
        Dim oString As String
        Dim oProcess As OspfProcess

        If pProcessID = -1 Then
            For i = 0 To mProcesses.Count - 1
                If i > 0 Then
                    oString = oString & vbCrLf
                End If
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                If Me.OspfVersion = eOspfVersion.Version3 Then
                    oString = oString & oProcess.ShowIPV6Protocol(pIndention)
                Else
                    oString = oString & oProcess.ShowProtocol(pIndention)
                End If
            Next i
        Else
            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                If oProcess.ProcessID = pProcessID Then
                    If Me.OspfVersion = eOspfVersion.Version3 Then
                        oString = oString & oProcess.ShowIPV6Protocol(pIndention)
                    Else
                        oString = oString & oProcess.ShowProtocol(pIndention)
                    End If
                End If
            Next i
        End If

        ShowProtocol = oString
    End Function

    ''' <summary>
    ''' Each process is rendered with a fixed single-space indentation, and processes are separated
    ''' by a line break in all-process mode.
    ''' </summary>
    Public Function ShowOspf(Optional ByVal pIndention As String = "", Optional ByVal pProcessID As Integer = -1) As String
        Dim i As Integer
        Dim oString As String
        Dim oProcess As OspfProcess
        Dim oTemp As String

        If pProcessID = -1 Then
            For i = 0 To mProcesses.Count - 1
                If i > 0 Then
                    oString = oString & vbCrLf
                End If
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                oString = oString & oProcess.ShowOspf(" ")
            Next i
        Else
            For i = 0 To mProcesses.Count - 1
                oProcess = CType(mProcesses.Item(i), OspfProcess)
                If oProcess.ProcessID = pProcessID Then
                    oString = oString & oProcess.ShowOspf(" ")
                End If
            Next i
        End If

        oTemp = "" & vbCrLf & oString

        ShowOspf = oTemp
    End Function

    Public Function ShowFloodList(Optional ByVal pIndention As String = "", Optional ByVal pProcessID As Double = -1, Optional ByVal pAreaID As Double = -1, Optional ByVal pInterfaceType As String = "") As String
        Dim oString As String = String.Empty

        ShowFloodList = oString
    End Function

    Public Function ShowRequestList(Optional ByVal pIndention As String = "", Optional ByVal pProcessID As Double = -1, Optional ByVal pAreaID As Double = -1, Optional ByVal pInterfaceType As String = "") As String
        Dim oString As String = String.Empty

        ShowRequestList = oString
    End Function

    Public Function ShowRetransmissionList(Optional ByVal pIndention As String = "", Optional ByVal pProcessID As Double = -1, Optional ByVal pAreaID As Double = -1, Optional ByVal pInterfaceType As String = "") As String
        Dim oString As String = String.Empty

        ShowRetransmissionList = oString
    End Function

    Public Function ShowSummaryList(Optional ByVal pIndention As String = "", Optional ByVal pProcessID As Double = -1, Optional ByVal pAreaID As Double = -1, Optional ByVal pInterfaceType As String = "") As String
        Dim oString As String = String.Empty

        ShowSummaryList = oString
    End Function

    Public Function ShowVirtualLinks(Optional ByVal pIndention As String = "", Optional ByVal pProcessID As Double = -1, Optional ByVal pAreaID As Double = -1, Optional ByVal pInterfaceType As String = "") As String
        Dim oString As String = String.Empty

        ShowVirtualLinks = oString
    End Function

    ''' <summary>
    ''' pRoutesWereCleared True resends every current best route; otherwise only the queued changes
    ''' are sent.
    ''' </summary>
    Public Sub MaintainRoutes(Optional ByVal pRoutesWereCleared As Boolean = False)
        Dim i As Integer
        Dim oRoute As OspfRoute
        Dim oList As OrderedList

        If pRoutesWereCleared Then
            oList = mCurrentBestRoutes
        Else
            oList = mChangedRoutes
        End If

        ' mChangedRoutes is cleared only when the chosen list was non-empty. Example: True with an
        ' empty best list keeps the queued changes.
        If oList.Count > 0 Then
            For i = 0 To oList.Count - 1
                oRoute = CType(oList.Item(i), OspfRoute)
                ' Routes are consumed even without a callback, because the clear below still runs.
                If Not mCallback Is Nothing Then
                    mCallback.RouteUpdate(Me, oRoute)
                End If
            Next i
            mChangedRoutes.Clear()
        End If
    End Sub


    ''' <summary>
    ''' Broadcasts the change to every process in order; with no processes it does nothing.
    ''' </summary>
    Public Sub DefaultRoutesConfiguredChanged()
        Dim i As Integer
        Dim oProcess As OspfProcess
        For i = 0 To mProcesses.Count - 1
            oProcess = CType(mProcesses.Item(i), OspfProcess)
            oProcess.DefaultRoutesConfiguredChanged()
        Next i
    End Sub

    ''' <summary>
    ''' When a process gets a new router ID, it is offered every tracked interface that has an
    ''' address and is still down. There is no Covers check here, and interfaces that are already up
    ''' are left alone.
    ''' </summary>
    Public Sub ProcessRouterIDChanged(ByVal process As OspfProcess, ByVal routerID As IPv4Address) Implements IOspfProcessEventHandler.ProcessRouterIDChanged
        Dim i As Integer
        Dim oIface As IOspfInterface

        ' Looping through all active interfaces.
        For i = 0 To mInterfaces.Count - 1
            oIface = CType(mInterfaces.Item(i), IOspfInterface)

            ' Check if the interface is down.
            If Not String.IsNullOrEmpty(oIface.Address.ToString_Renamed()) AndAlso _
                oIface.State = OspfBaseInterface.eOspfInterfaceState.emDown Then
                process.InterfaceProtocolUp(oIface, routerID)
            End If
        Next i
    End Sub

End Class
End Namespace
