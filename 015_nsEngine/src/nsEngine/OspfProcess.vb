' Runs one OSPF routing process: it owns the backbone (area 0) and the other areas, receives their
' events through IOspfAreaEventHandler, keeps the process-wide best-route table and AS-external
' LSA database, and reports route and packet output upward through mCallback. Initialize must run
' before any other member, and Terminate drops every reference afterwards. Area route changes
' enter through IOspfAreaEventHandler_UpdateRoutes, are merged into mBestRoutes, and UpdateRoute
' then notifies the callback, spreads summaries when the router is an ABR, and recalculates
' external routes. Redistributed routes enter through RedistributedRouteChanged, which turns them
' into type-5 LSAs queued in mExternalLSAsToFlood and type-7 LSAs handed to NSSA areas. LSAs
' learned from areas pass through mLsaPacer and come back in batches to mLsaPacer_LsasReleased.
' The Show* functions build command-style text from the same state.
Imports Routing
Imports Routing2
Imports Api

Namespace nsEngine

    <System.Runtime.InteropServices.ProgId("OspfProcess_NET.OspfProcess")> _
    Partial Friend Class OspfProcess
        Implements IComparable
        Implements IOspfAreaEventHandler
        'local variables to hold property values
        Private mProcessID As Double
        Private mRouterID As IPv4Address
        ''' <summary>
        ''' Area 0 is kept apart from mAreas, and AddArea refuses ID 0, so the backbone is never
        ''' stored in the list that the loops over mAreas walk.
        ''' </summary>
        Private mBackbone As OspfArea
        ''' <summary>
        ''' Non-backbone OspfArea objects only; many members count or scan it with index loops
        ''' starting at 0.
        ''' </summary>
        Private mAreas As OrderedList
        ''' <summary>
        ''' Stores what ConfigureRouterID was given even when that value could not be applied to
        ''' mRouterID yet.
        ''' </summary>
        Private mConfiguredRouterID As IPv4Address
        Private mLogNeighborChanges As Boolean
        Private mDebug As OspfDebug
        Private mOutputStream As OutputStream
        ''' <summary>
        ''' Upward event sink; most uses check it against Nothing first and skip the notification
        ''' when it is unset.
        ''' </summary>
        Private mCallback As IOspfProcessEventHandler

        'Route calculation
        Private mBestRoutes As OrderedList
        ''' <summary>
        ''' Set by AreaUp when more than one area is running, and cleared by AreaDown when the count
        ''' falls to one and by Clear.
        ''' </summary>
        Private mIsAbr As Boolean
        ''' <summary>
        ''' Set when a redistributed route with a positive metric is added, and cleared when the
        ''' last redistributed route is removed.
        ''' </summary>
        Private mIsAsbr As Boolean
        ''' <summary>
        ''' Only Initialize, Terminate and DistanceConfigured touch this list here;
        ''' DistanceConfigured rewrites its admin distances.
        ''' </summary>
        Private mExternalRoutes As OrderedList

        'External lsa database
        Private mExternalLSAs As OrderedList
        ''' <summary>
        ''' VB Collection (1-based) holding the current batch of type-5 LSAs waiting to be sent;
        ''' FloodExternalLsas sends it and then replaces it with an empty one.
        ''' </summary>
        Private mExternalLSAsToFlood As Collection
        ''' <summary>
        ''' Type-5 LSAs this router originated; their sequence numbers are continued from here when
        ''' the same LSA is originated again.
        ''' </summary>
        Private mMyExternalLSAs As OrderedList
        ''' <summary>
        ''' Type-7 LSAs this router originated for NSSA areas, kept apart from the type-5 set.
        ''' </summary>
        Private mMyNssaExternalLSAs As OrderedList
        ''' <summary>
        ''' Routes fed in by RedistributedRouteChanged; AreaUp, AdjacencyChange and StubChangedState
        ''' rebuild LSAs from this list.
        ''' </summary>
        Private mMyRedistributedRoutes As OrderedList
        ''' <summary>
        ''' Raised by AreaUp and lowered by AreaDown; crossing the value 1 is what switches the ABR
        ''' role on and off.
        ''' </summary>
        Private mAreasRunningCount As Integer
        ''' <summary>
        ''' Declared WithEvents so that its LsasReleased event reaches mLsaPacer_LsasReleased.
        ''' </summary>
        Private WithEvents mLsaPacer As OspfLsaPacer
        ''' <summary>
        ''' Obtained through GetInstance; supplies the last known sequence number for an LSA that is
        ''' not in this router's own lists.
        ''' </summary>
        Private mLsaHistory As OspfLsaHistory

        'Configuration objects
        Private mExternalSummaries As OrderedList
        ''' <summary>
        ''' Only read by ShowProtocol and ShowOspf in this class.
        ''' </summary>
        Private mRedistributionsConfigured As OrderedList
        Public Property DefaultMetric As Integer

        ''' <summary>
        ''' Builds an empty object; nothing is usable until Initialize has been called.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub Initialize(pProcessID As Double, pRouterID As IPv4Address, pDebug As OspfDebug, _
                              pOutputStream As OutputStream)
            'Insure the parametrs are valid
            If Not IsValidProcessID(pProcessID) Then Err.Raise(5, "OspfProcess::Initialize()", "Parameter pProcessID is not valid.")
            If pDebug Is Nothing Then Err.Raise(5, "OspfProcess::Initialize()", "Parameter pDebug must be set to an instance of an Object.")
            If pOutputStream Is Nothing Then Err.Raise(5, "OspfProcess::Initialize()", "Parameter pOutputStream must be set to an instance of an Object.")

            'Save values
            mProcessID = pProcessID
            If pRouterID Is Nothing Then
                mRouterID = New IPv4Address("0.0.0.0")
            Else
                mRouterID = pRouterID
            End If
            mDebug = pDebug
            mOutputStream = pOutputStream

            'create the backbone
            mBackbone = New OspfArea
            ' The backbone is created with area ID 0 and gets this process as its callback, so its
            ' events come back through the IOspfAreaEventHandler members below.
            mBackbone.Initialize(0, mDebug, mOutputStream)
            mBackbone.Callback = Me

            'create the empty collection
            mAreas = New OrderedList

            mAreasRunningCount = 0

            'Initialize routing calculation variables
            mBestRoutes = New OrderedList
            mExternalLSAs = New OrderedList
            mExternalLSAsToFlood = New Collection
            mMyExternalLSAs = New OrderedList
            mMyNssaExternalLSAs = New OrderedList
            mMyRedistributedRoutes = New OrderedList
            ' The pacer is created before any area event can arrive, because
            ' IOspfAreaEventHandler_UpdateExternalLsas hands every LSA to it.
            mLsaPacer = New OspfLsaPacer()
            mLsaHistory = OspfLsaHistory.GetInstance()

            'Initialize configuration variables
            mExternalRoutes = New OrderedList
            mExternalSummaries = New OrderedList
            mRedistributionsConfigured = New OrderedList
            ' The distance getters and UpdateRoutes read this object, so it has to exist before
            ' any route arrives.
            mRouteDistances = New OspfDistance

            ' Neighbor state changes are logged by default; AdjacencyChange also logs them when
            ' DebugAll is on.
            mLogNeighborChanges = True
        End Sub

        ''' <summary>
        ''' Terminates the backbone and every other area first, then drops all references and resets
        ''' the running-area count; the object needs Initialize again before reuse.
        ''' </summary>
        Public Sub Terminate()

            Dim lArea As OspfArea
            Dim lIndex As Integer

            ' Each area is terminated before its reference is cleared, so the areas can release
            ' their own state while still reachable.
            If mBackbone IsNot Nothing Then
                mBackbone.Terminate()
                mBackbone = Nothing
            End If
            If mAreas IsNot Nothing Then
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    lArea.Terminate()
                Next
                mAreas = Nothing
            End If
            mRouterID = Nothing
            mConfiguredRouterID = Nothing
            mDebug = Nothing
            mCallback = Nothing
            mBestRoutes = Nothing
            mExternalRoutes = Nothing
            mExternalLSAs = Nothing
            mExternalLSAsToFlood = Nothing
            mMyExternalLSAs = Nothing
            mMyNssaExternalLSAs = Nothing
            mMyRedistributedRoutes = Nothing

            mLsaPacer = Nothing
            mLsaHistory = Nothing
            mExternalSummaries = Nothing
            mRedistributionsConfigured = Nothing

            mOutputStream = Nothing
            mAreasRunningCount = 0
        End Sub

        '########################## Passive Interface - begin ####################################

        Private _PassiveInterface As IList(Of String) = New List(Of String)

        ''' <summary>
        ''' Written through the backing field by SetPassiveInterfaceDefault and
        ''' UnsetPassiveInterfaceDefault; it decides what the names in _PassiveInterface mean.
        ''' </summary>
        Public ReadOnly Property PassiveInterfaceDefault As PassiveDefault

        ''' <summary>
        ''' Returns the list itself, whose meaning depends on PassiveInterfaceDefault: passive names
        ''' when the default is Disabled, exceptions when it is Enabled.
        ''' </summary>
        Friend Function GetPassiveInterfaces() As IEnumerable(Of String)
            Return _PassiveInterface
        End Function

        ''' <summary>
        ''' Changing the default empties the name list because each name in it would now mean the
        ''' opposite.
        ''' </summary>
        Public Sub SetPassiveInterfaceDefault(state As PassiveDefault)
            _PassiveInterfaceDefault = state
            _PassiveInterface = New List(Of String)
        End Sub

        ''' <summary>
        ''' Returns to the Disabled default with an empty list, so no interface is passive.
        ''' </summary>
        Public Sub UnsetPassiveInterfaceDefault()
            _PassiveInterfaceDefault = PassiveDefault.Disabled
            _PassiveInterface = New List(Of String)
        End Sub

        ''' <summary>
        ''' Under the Disabled default a name is added as passive; under Enabled it is removed from
        ''' the exception list. A name already in the right state is left alone, so duplicates never
        ''' enter the list.
        ''' </summary>
        Public Sub SetPassiveInterface(names As IEnumerable(Of String))
            For Each Name As String In names
                If Not _PassiveInterface.Contains(Name) AndAlso _PassiveInterfaceDefault = PassiveDefault.Disabled Then
                    _PassiveInterface.Add(Name)
                ElseIf _PassiveInterface.Contains(Name) AndAlso _PassiveInterfaceDefault = PassiveDefault.Enabled Then
                    _PassiveInterface.Remove(Name)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Mirror of SetPassiveInterface: under Enabled the name is added as an exception; under
        ''' Disabled it is removed from the passive list.
        ''' </summary>
        Public Sub UnsetPassiveInterface(names As IEnumerable(Of String))
            If names.Count > 0 Then
                For Each Name As String In names
                    If Not _PassiveInterface.Contains(Name) AndAlso _PassiveInterfaceDefault = PassiveDefault.Enabled Then
                        _PassiveInterface.Add(Name)
                    ElseIf _PassiveInterface.Contains(Name) AndAlso _PassiveInterfaceDefault = PassiveDefault.Disabled Then
                        _PassiveInterface.Remove(Name)
                    End If
                Next
            End If
        End Sub

        '########################## Passive Interface - end ####################################

        '########################## Distance - begin ####################################

        Private mRouteDistances As OspfDistance

        Public ReadOnly Property IntraAreaDistance As Integer
            Get
                ' Reads the current OspfDistance object, which DistanceConfigured may replace.
                Return mRouteDistances.IntraAreaDistance
            End Get
        End Property

        Public ReadOnly Property InterAreaDistance As Integer
            Get
                Return mRouteDistances.InterAreaDistance
            End Get
        End Property

        Public ReadOnly Property ExternalDistance As Integer
            Get
                Return mRouteDistances.ExternalDistance
            End Get
        End Property

        ''' <summary> Invoke when configured </summary>
        Public Sub DistanceConfigured(pDistance As OspfDistance)

            ' Applies a new distance configuration only when it differs from the current one; then
            ' every best route and external route is replaced by a clone carrying the new
            ' distance, and each clone is reported to the callback.
            Dim pChangedRoutes As New OrderedList

            ' An identical configuration changes nothing and sends no route updates.
            If Not mRouteDistances.IsSameAs(pDistance) Then
                mRouteDistances = pDistance
                ' Both calls add to the same pChangedRoutes list, so one loop below reports all
                ' changes.
                UpdateAdminDistance(mBestRoutes, pChangedRoutes)
                UpdateAdminDistance(mExternalRoutes, pChangedRoutes)
                For i = 0 To pChangedRoutes.Count - 1
                    If (mCallback IsNot Nothing) Then
                        mCallback.UpdateRoute(DirectCast(pChangedRoutes.Item(i), IRoute))
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty string for the default distances, the short "distance N" form when the
        ''' intra-area, inter-area and external distances are equal (e.g. all 115 gives " distance
        ''' 115"), and otherwise "distance ospf" followed by the OspfDistance text.
        ''' </summary>
        Public Function ShowAdministrativeDistance(Optional ByVal pIndention As String = " ") As String
            Dim lRetString As String

            If mRouteDistances.IsDefault Then
                lRetString = String.Empty
            ElseIf (mRouteDistances.IntraAreaDistance = mRouteDistances.InterAreaDistance) AndAlso (mRouteDistances.IntraAreaDistance = mRouteDistances.ExternalDistance) Then
                lRetString = pIndention & "distance " & mRouteDistances.IntraAreaDistance & vbCrLf
            Else
                lRetString = pIndention & "distance ospf " & mRouteDistances.ToString & vbCrLf
            End If

            ShowAdministrativeDistance = lRetString
        End Function

        '########################## Distance - end ####################################

        Public ReadOnly Property ProcessID As Double
            Get
                ProcessID = mProcessID
            End Get
        End Property

        Public ReadOnly Property RouterID As IPv4Address
            Get
                RouterID = mRouterID
            End Get
        End Property

        Friend ReadOnly Property ConfiguredRouterID As IPv4Address
            Get
                Return mConfiguredRouterID
            End Get
        End Property

        Public ReadOnly Property Backbone As OspfArea
            Get
                Backbone = mBackbone
            End Get
        End Property

        Public ReadOnly Property Areas As OrderedList
            Get
                Areas = mAreas
            End Get
        End Property

        Public ReadOnly Property IsAbr As Boolean
            Get
                IsAbr = mIsAbr
            End Get
        End Property

        Public ReadOnly Property IsAsbr As Boolean
            Get
                IsAsbr = mIsAsbr
            End Get
        End Property

        Public WriteOnly Property Callback As IOspfProcessEventHandler
            Set(value As IOspfProcessEventHandler)
                mCallback = value
            End Set
        End Property

        ''' <summary>
        ''' The backbone counts only while it has interfaces; every entry of mAreas counts. Example:
        ''' backbone with 2 interfaces and 3 other areas gives 4; without backbone interfaces it
        ''' gives 3.
        ''' </summary>
        Friend ReadOnly Property AreaCount As Integer
            Get
                If mBackbone.Interfaces.Count > 0 Then
                    AreaCount = 1 + mAreas.Count
                Else
                    AreaCount = mAreas.Count
                End If
            End Get
        End Property

        ''' <summary>
        ''' Stub and NSSA counts look only at mAreas, so a counted backbone is always part of the
        ''' normal count.
        ''' </summary>
        Friend ReadOnly Property NormalAreaCount As Integer
            Get
                ' The normal count is the total less the stub and NSSA areas.
                NormalAreaCount = AreaCount - StubAreaCount - NssaAreaCount
            End Get
        End Property

        ''' <summary>
        ''' Counts non-backbone areas that are stub or totally stub.
        ''' </summary>
        Friend ReadOnly Property StubAreaCount As Integer
            Get
                Dim lArea As OspfArea
                Dim lIndex As Integer
                Dim lCount As Integer

                lCount = 0
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    ' Or evaluates both flags; either one makes the area count as a stub.
                    If lArea.IsStub Or lArea.IsTotallyStub Then
                        lCount = lCount + 1
                    End If
                Next
                StubAreaCount = lCount
            End Get
        End Property

        ''' <summary>
        ''' Counts non-backbone areas that are NSSA or NSSA totally stub.
        ''' </summary>
        Friend ReadOnly Property NssaAreaCount As Integer
            Get
                Dim lArea As OspfArea
                Dim lIndex As Integer
                Dim lCount As Integer

                lCount = 0
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    If lArea.IsNssa Or lArea.IsNssaTotallyStub Then
                        lCount = lCount + 1
                    End If
                Next
                NssaAreaCount = lCount
            End Get
        End Property

        Public Property LogNeighborChanges As Boolean
            Get
                LogNeighborChanges = mLogNeighborChanges
            End Get
            Set(ByVal Value As Boolean)
                mLogNeighborChanges = Value
            End Set
        End Property

        Friend ReadOnly Property RedistributedRoutes As OrderedList
            Get
                Return mMyRedistributedRoutes
            End Get
        End Property

        Friend ReadOnly Property ExternalSummaries As OrderedList
            Get
                Return mExternalSummaries
            End Get
        End Property

        Public ReadOnly Property RedistributionsConfigured As OrderedList
            Get
                Return mRedistributionsConfigured
            End Get
        End Property

        ''' <summary>
        ''' Holds the last applied default-information settings; DefaultInformationConfigured
        ''' compares a new configuration with it before copying the flags over.
        ''' </summary>
        Private mDefaultInformation As New DefaultOriginate

        ''' <summary> consists information such as always - advertise the Type 5 LSA for the default route.
        ''' The parameter <see cref="DefaultOriginate.AlwaysAdvertise"/> adds a default route to this process,
        ''' even if the routing table does not contain a default route. </summary>
        Public ReadOnly Property DefaultInformation As DefaultOriginate
            Get
                Return mDefaultInformation
            End Get
        End Property

        ''' <summary>
        ''' Adds a non-backbone area; ID 0 is ignored because the backbone already exists.
        ''' </summary>
        Public Sub AddArea(pAreaID As Double)
            Dim lArea As OspfArea

            If pAreaID = 0 Then
                'don't add the backbone here
            Else
                'see if the record is already in the collection
                lArea = New OspfArea
                Call lArea.Initialize(pAreaID, mDebug, mOutputStream)
                lArea.Callback = Me
                ' The candidate is compared by value (second argument True); when an equal area is
                ' already present the new object is not added and the existing one stays.
                If mAreas.Contains(lArea, True) = False Then
                    'no record was found in the collection, add the new one
                    mAreas.Add(lArea)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns True for the backbone only when it has interface masks, and for other IDs when a
        ''' matching area exists; otherwise the function's default False.
        ''' </summary>
        Friend Function AreaExists(pAreaID As Double) As Boolean
            Dim lArea As OspfArea
            Dim lIndex As Integer

            If pAreaID = 0 Then
                'check the backbone
                AreaExists = (mBackbone.InterfaceMasks.Count > 0)
            Else
                'check the other areas
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    If lArea.AreaID = pAreaID Then
                        AreaExists = True
                        Exit For
                    End If
                Next
            End If
        End Function

        Friend Sub Clear()
            'Clear the LSA database
            'Flush all external links
            'Flush all opaque link states

            Dim lArea As OspfArea
            Dim lIndex As Integer

            If mDebug.DebugAll Or mDebug.Events Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetFlushingExternalLinks())
                mOutputStream.OutputDebug(OspfDebugMessages.GetFlushingOpaqueLinks())
            End If

            mBackbone.Clear()
            For lIndex = 0 To mAreas.Count - 1
                lArea = mAreas.Item(lIndex)
                lArea.Clear()
            Next

            mIsAbr = False

            mBestRoutes.Clear()
            mRouterID = New IPv4Address("0.0.0.0")
        End Sub


        ''' <summary>
        ''' Always stores the configured value; applies it to mRouterID only when no area has
        ''' interfaces or Loading_config is set. Returns True when the value was applied that way,
        ''' False when it was only stored.
        ''' </summary>
        Public Function ConfigureRouterID(pValue As IPv4Address) As Boolean
            'Sets the router ID
            'If the process has never been started the Router ID is 0.0.0.0
            'It the process was running and the new Router
            '   ID is being set the Process must be restarted

            Dim lArea As OspfArea
            Dim lIndex As Integer
            Dim lFound As Boolean

            'save the configured value
            mConfiguredRouterID = pValue

            ' Any interface on the backbone or on another area counts as the process having
            ' started.
            If mBackbone.Interfaces.Count > 0 Then
                lFound = True
            End If

            If Not lFound Then
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    If lArea.Interfaces.Count > 0 Then
                        lFound = True
                        Exit For
                    End If
                Next
            End If

            ' Same condition as the return value: applied when nothing has started yet or while
            ' Loading_config is set.
            If (Not lFound) Or (Loading_config) Then
                If pValue Is Nothing Then
                    mRouterID = New IPv4Address("0.0.0.0")
                Else
                    ' Compared as strings so an equal address in a different object is not treated
                    ' as a change; the stored copy is a clone, and the callback hears only about
                    ' real changes.
                    If mRouterID.ToString <> pValue.ToString Then
                        mRouterID = pValue.Clone
                        Call mCallback.ProcessRouterIDChanged(Me, mRouterID)
                    End If
                End If
            End If

            Return lFound = False Or Loading_config
        End Function

        ''' <summary>
        ''' pValue True adds the external summary, False removes it; adding an existing summary or
        ''' removing an absent one does nothing. Adding withdraws the covered redistributed routes,
        ''' installs a null route for the summary, and originates one external LSA for the summary
        ''' prefix; removing does the reverse.
        ''' </summary>
        Friend Sub ConfigureSummary(ByVal pSummary As OspfSummary, ByVal pValue As Boolean)
            Dim lOspfRoute As OspfRoute
            Dim lDummyRdRoute As OspfRedistributedRoute
            Dim lChangedRoutes As OrderedList

            ' Contains with True compares by value, so a freshly built summary matches a stored
            ' one.
            If mExternalSummaries.Contains(pSummary, True) Then
                If Not pValue Then
                    mExternalSummaries.Remove(pSummary, True)
                    ExternalSummaryRemoved(pSummary)

                    lOspfRoute = OspfUtilities.GetNullSummaryRoute(pSummary)
                    ' The null route is marked for removal so that UpdateRoute passes a withdrawal
                    ' to the callback and to summarization.
                    lOspfRoute.MarkForRemoval()
                    lChangedRoutes = New OrderedList
                    lChangedRoutes.Add(lOspfRoute)
                    UpdateRoute(lChangedRoutes)

                    'recalculate the external routes
                    lDummyRdRoute = New OspfRedistributedRoute(lOspfRoute.NetworkAddress, -1, RouteCode.Unknown, OspfRedistributedRoute.RedistributedMetricType.Type2)
                    ' Metric -1 is not above zero, so RedistributedRouteChanged takes its removal
                    ' branch when it finds a matching entry, poisoning the summary's LSAs.
                    RedistributedRouteChanged(lDummyRdRoute)
                End If
            Else
                If pValue Then
                    'add the summary to the collection
                    mExternalSummaries.Add(pSummary)
                    ' Covered routes are withdrawn before the summary's own route and LSA are
                    ' installed below.
                    ExternalSummaryAdded(pSummary)

                    lOspfRoute = OspfUtilities.GetNullSummaryRoute(pSummary)
                    lChangedRoutes = New OrderedList
                    lChangedRoutes.Add(lOspfRoute)
                    UpdateRoute(lChangedRoutes)

                    ' Metric 20 is positive, so RedistributedRouteChanged adds this prefix and
                    ' originates its type-5 and type-7 LSAs.
                    lDummyRdRoute = New OspfRedistributedRoute(lOspfRoute.NetworkAddress, 20, RouteCode.Unknown, OspfRedistributedRoute.RedistributedMetricType.Type2)
                    RedistributedRouteChanged(lDummyRdRoute)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The backbone is tested first, then each other area; the result is False when no area
        ''' covers the interface.
        ''' </summary>
        Friend Function Covers(pInterface As IOspfInterface) As Boolean
            'return true if interface is convered by any area

            Dim lArea As OspfArea
            Dim lIndex As Integer

            lArea = mBackbone
            If lArea.IsInterfaceCovered(pInterface) Then
                Covers = True
            Else
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    If lArea.IsInterfaceCovered(pInterface) Then
                        Covers = True
                        Exit For
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' Valid IDs run from 1 to 4294967295 inclusive, the range of an unsigned 32-bit value;
        ''' e.g. 0 is rejected, 1 and 65535 are accepted.
        ''' </summary>
        Public Function IsValidProcessID(ByVal pProcessID As Double) As Boolean
            If pProcessID < 1 Or pProcessID > 4294967295 Then
                IsValidProcessID = False
            Else
                IsValidProcessID = True
            End If
        End Function

        Private Function IsRunning() As Boolean
            If mRouterID.ToString_Renamed <> "0.0.0.0" Then
                IsRunning = True
            End If
        End Function

        ''' <summary>
        ''' Type-5 LSAs are allowed when the backbone has interfaces, when any non-backbone area has
        ''' no stub type, or when the process has neither backbone interfaces nor areas. Example:
        ''' only area 1 (stub) and area 2 (NSSA), no backbone interfaces, gives False.
        ''' </summary>
        Private Function IsType5Allowed() As Boolean
            Dim lArea As OspfArea
            Dim lIndex As Integer

            If mBackbone.Interfaces.Count > 0 Then
                IsType5Allowed = True
            Else
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    If lArea.StubType = OspfArea.AreaStubType.emNone Then
                        IsType5Allowed = True
                        Exit For
                    End If
                Next
            End If
            ' A process with no areas at all still allows type-5, so redistribution can be set up
            ' before any area exists.
            If mBackbone.Interfaces.Count = 0 And mAreas.Count = 0 Then
                IsType5Allowed = True
            End If
        End Function

        Public Function IsRedistributionAllowed() As Boolean
            Return IsType5Allowed()
        End Function

        ''' <summary>
        ''' Relies on the enum's order: emNssa and every StubType value above it allow type-7 LSAs.
        ''' </summary>
        Private Function IsType7AllowedForArea(pArea As OspfArea) As Boolean
            IsType7AllowedForArea = pArea.StubType >= OspfArea.AreaStubType.emNssa
        End Function

        ''' <summary>
        ''' Area 0 returns the backbone; for other IDs the loop runs to the end and keeps the last
        ''' match, and an unknown ID returns Nothing.
        ''' </summary>
        Public Function GetAreaByID(pAreaID As Double) As OspfArea
            Dim lArea As OspfArea
            Dim lIndex As Integer

            If pAreaID = 0 Then
                GetAreaByID = mBackbone
            Else
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    If lArea.AreaID = pAreaID Then
                        GetAreaByID = lArea
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' When the process is not running, the router ID is taken from the interface address if it
        ''' is IPv4, otherwise from autoRouterID; without either nothing starts and False is
        ''' returned. The interface is then started in the first covering area, backbone first.
        ''' Returns whether any area covered it.
        ''' </summary>
        Friend Function InterfaceProtocolUp(pInterface As IOspfInterface, Optional autoRouterID As IPv4Address = Nothing) As Boolean
            Dim lArea As OspfArea
            Dim lIndex As Integer
            Dim lFound As Boolean


            If Not IsRunning() Then
                Select Case True
                    ' Select Case True picks the first Case whose expression is True, here a type
                    ' test on the address.
                    Case TypeOf pInterface.Address Is IPv4Address
                        mRouterID = pInterface.Address
                    Case Else
                        If autoRouterID Is Nothing Then Exit Function
                        mRouterID = autoRouterID
                End Select
            End If

            '''check the backbone
            lArea = mBackbone
            ' The router ID is set before this check, so it can be taken even when no area covers
            ' the interface.
            If lArea.IsInterfaceCovered(pInterface) Then
                Call lArea.InterfaceProtocolUp(pInterface, mProcessID, mRouterID)
                lFound = True
            Else
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    If lArea.IsInterfaceCovered(pInterface) Then
                        'found one, start the area
                        Call lArea.InterfaceProtocolUp(pInterface, mProcessID, mRouterID)
                        lFound = True
                        Exit For
                    End If
                Next
            End If
            Return lFound
        End Function

        ''' <summary>
        ''' Unlike InterfaceProtocolUp there is no coverage search: the backbone and every other
        ''' area all receive the call.
        ''' </summary>
        Friend Sub InterfaceProtocolDown(pInterface As IOspfInterface)
            'Inform the area the interface is covered by that the protocol state of the given
            'interface has gone from UP to DOWN
            'IP address removed here

            Dim lArea As OspfArea
            Dim lIndex As Integer

            '''check the backbone
            lArea = mBackbone
            lArea.InterfaceProtocolDown(pInterface)

            For lIndex = 0 To mAreas.Count - 1
                lArea = mAreas.Item(lIndex)
                lArea.InterfaceProtocolDown(pInterface)
            Next

        End Sub

        ''' <summary>
        ''' Orders processes by process ID alone; equal IDs compare as 0.
        ''' </summary>
        Public Function CompareTo(ByVal pObject As OspfProcess) As Integer
            If mProcessID < pObject.ProcessID Then
                CompareTo = -1
            ElseIf mProcessID > pObject.ProcessID Then
                CompareTo = 1
            Else
                CompareTo = 0
            End If
        End Function

        ''' <summary>
        ''' IComparable entry point; it forwards the object to the typed CompareTo above.
        ''' </summary>
        Private Function IsIComparable_CompareTo(ByVal pObject As Object) As Integer Implements IComparable.CompareTo
            IsIComparable_CompareTo = CompareTo(pObject)
        End Function

        '########################################
        '# Implementation of IOspfAreaEventHandler
        '########################################

        Private Sub IOspfAreaEventHandler_AdjacencyChange(pInterface As IOspfInterface, _
                                                                  ByVal pNeighbor As String, ByVal pFrom As String, _
                                                                  ByVal pTo As String, ByVal pReason As String) Implements IOspfAreaEventHandler.AdjacencyChange

            ' Reacts to a neighbor state change in an area. On "FULL" the neighbor's area gets a
            ' default route (stub or NSSA area on an ABR), this router's type-5 LSAs (when
            ' allowed) and type-7 LSAs (NSSA). On "DOWN" this router's external LSAs are poisoned
            ' and sent into that area. Any other state only logs.
            Dim lAreaOfNeighbor As OspfArea
            Dim lDefaultRoute As OspfRoute
            Dim lNewRoutes As OrderedList
            Dim lExternalLsas As Collection
            Dim lIndex As Integer
            Dim lLsa As IOspfLsa
            Dim lNssaLsas As OrderedList
            Dim lRedistributedRoute As OspfRedistributedRoute

            'send a notificaiton when neighbor changes state
            If (mDebug.DebugAll) Or (mLogNeighborChanges) Then
                ' Logged when neighbor-change logging or DebugAll is on; the message carries
                ' process ID, neighbor, interface and both states.
                mOutputStream.OutputNotification(OspfDebugMessages.GetAdjacencyChanged(mProcessID, pNeighbor, pInterface.Name, pFrom, pTo, pReason))
            End If

            'get a reference to the area the neighbor is in
            lAreaOfNeighbor = GetAreaByID(pInterface.AreaID)
            ' State names are compared as exact uppercase strings.
            If pTo = "FULL" Then
                'see if the area is a stub and if the router is an ABR
                If (lAreaOfNeighbor.StubType > OspfArea.AreaStubType.emNone) And (lAreaOfNeighbor.AreaID <> 0) And IsAbr Then
                    ''originate a default route
                    lDefaultRoute = GetDefaultRoute()
                    'announce a default route to the area if the route is best
                    lNewRoutes = New OrderedList
                    ' GetDefaultRoute builds a new object each time, so membership is checked by
                    ' value to avoid a second default route.
                    If mBestRoutes.Contains(lDefaultRoute, True) = False Then
                        'the route is not installed, add it
                        mBestRoutes.Add(lDefaultRoute)
                    End If
                    ' The default route is sent even when it was already installed, so the newly
                    ' full neighbor's area receives it.
                    lNewRoutes.Add(lDefaultRoute)
                    lAreaOfNeighbor.SummarizeRoutes(lNewRoutes, False)
                End If

                'start to or continue flooding external LSAs
                If (IsType5Allowed() = True) Then
                    If (mMyRedistributedRoutes.Count > 0) Then
                        lExternalLsas = New Collection

                        For lIndex = 0 To mMyRedistributedRoutes.Count - 1
                            lRedistributedRoute = mMyRedistributedRoutes.Item(lIndex)

                            'get the LSA for this route or originate a new one
                            lLsa = GetMyLsaForRedistributedRoute(lRedistributedRoute)
                            ' GetMyLsaForRedistributedRoute reuses an existing self-originated LSA
                            ' for the prefix or originates a new one.
                            lExternalLsas.Add(lLsa)

                            'put the LSA in the database
                            If mExternalLSAs.Contains(lLsa, True) Then
                                mExternalLSAs.Remove(lLsa, True)
                            End If
                            mExternalLSAs.Add(lLsa)
                        Next
                        ' Flooding here goes only into the area of the neighbor that reached FULL.
                        Call FloodExternalLsaListOutArea(lAreaOfNeighbor, lExternalLsas)
                    End If
                End If
                ' Type-7 LSAs are rebuilt for every redistributed route and handed to the NSSA
                ' area to install and flood.
                If (IsType7AllowedForArea(lAreaOfNeighbor)) Then
                    lNssaLsas = New OrderedList
                    'build the list of nssa LSAs
                    For lIndex = 0 To mMyRedistributedRoutes.Count - 1
                        lRedistributedRoute = mMyRedistributedRoutes.Item(lIndex)
                        lLsa = GetMyNssaLsaForRedistributedRoute(lRedistributedRoute)

                        'put the LSA in the datatbase
                        If mMyNssaExternalLSAs.Contains(lLsa, True) Then
                            mMyNssaExternalLSAs.Remove(lLsa, True)
                        End If
                        mMyNssaExternalLSAs.Add(lLsa)
                        lNssaLsas.Add(lLsa)
                    Next
                    lAreaOfNeighbor.ProcessInterAreaAndExternalLsas(lNssaLsas)
                End If

            ElseIf pTo = "DOWN" Then
                ' When no area allows type-5 any more, own LSAs are poisoned in place and removed
                ' from both databases; otherwise poisoned clones are flooded so the stored copies
                ' stay valid for the other areas. Loops run backwards because RemoveAt shifts
                ' later items.
                If Not IsType5Allowed() Then
                    lExternalLsas = New Collection
                    For lIndex = mMyExternalLSAs.Count - 1 To 0 Step -1
                        lLsa = mMyExternalLSAs.Item(lIndex)
                        lLsa.OspfLsaHeader.PoisonLsa()
                        lExternalLsas.Add(lLsa)

                        mExternalLSAs.Remove(lLsa, True)
                        mMyExternalLSAs.RemoveAt(lIndex)
                    Next
                    If lExternalLsas.Count > 0 Then
                        Call FloodExternalLsaListOutArea(lAreaOfNeighbor, lExternalLsas)
                    End If
                Else
                    lExternalLsas = New Collection
                    For lIndex = mMyExternalLSAs.Count - 1 To 0 Step -1
                        lLsa = mMyExternalLSAs.Item(lIndex)
                        lLsa = lLsa.Clone()
                        lLsa.OspfLsaHeader.PoisonLsa()
                        lExternalLsas.Add(lLsa)
                    Next
                    If lExternalLsas.Count > 0 Then
                        Call FloodExternalLsaListOutArea(lAreaOfNeighbor, lExternalLsas)
                    End If
                End If

                'process type 7 LSAs
                If mMyNssaExternalLSAs.Count > 0 Then
                    lNssaLsas = New OrderedList
                    For lIndex = mMyNssaExternalLSAs.Count - 1 To 0 Step -1
                        lLsa = mMyNssaExternalLSAs.Item(lIndex)
                        lLsa.OspfLsaHeader.PoisonLsa()
                        mMyNssaExternalLSAs.RemoveAt(lIndex)
                        lNssaLsas.Add(lLsa)
                    Next
                    lAreaOfNeighbor.ProcessInterAreaAndExternalLsas(lNssaLsas)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Lowers the running-area count; only when exactly one area remains does anything else
        ''' happen. The router stops being an ABR, removal clones of every best route are sent to
        ''' the backbone (if it has interfaces) and to every other area, and this router's type-5
        ''' and type-7 LSAs are withdrawn into the area that went down.
        ''' </summary>
        Private Sub IOspfAreaEventHandler_AreaDown(pArea As OspfArea) Implements IOspfAreaEventHandler.AreaDown
            Dim lArea As OspfArea
            Dim lExternalLsas As Collection
            Dim lIndex As Integer
            Dim lLsa As IOspfLsa
            Dim lNssaLsas As OrderedList

            Dim lChangedRoutes As OrderedList
            Dim lRoute As OspfRoute

            ' A count that drops to 0 or stays above 1 leaves the ABR state and summaries as they
            ' are.
            mAreasRunningCount = mAreasRunningCount - 1

            'if this is the second last area
            If mAreasRunningCount = 1 Then
                'no longer an ABR
                mIsAbr = False

                'withdraw all summary from the area
                lChangedRoutes = New OrderedList
                For lIndex = 0 To mBestRoutes.Count - 1
                    lRoute = mBestRoutes.Item(lIndex)
                    ' Clones are marked so that mBestRoutes itself keeps unmarked routes.
                    lRoute = lRoute.Clone
                    lRoute.MarkForRemoval()
                    lChangedRoutes.Add(lRoute)
                Next

                If mBackbone.Interfaces.Count > 0 Then
                    mBackbone.SummarizeRoutes(lChangedRoutes, False)
                End If

                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    lArea.SummarizeRoutes(lChangedRoutes, False)
                Next

                'withdraw external link-states in area

                'If the ABR was running as an ASBR
                '   then silently flush all Type-7 and Type-5 LSAs that were orginated by this router
                '   this does not affect the database of the other routers

                If Not IsType5Allowed() Then
                    lExternalLsas = New Collection
                    For lIndex = mMyExternalLSAs.Count - 1 To 0 Step -1
                        lLsa = mMyExternalLSAs.Item(lIndex)
                        lLsa.OspfLsaHeader.PoisonLsa()
                        lExternalLsas.Add(lLsa)

                        mExternalLSAs.Remove(lLsa, True)
                        mMyExternalLSAs.RemoveAt(lIndex)
                    Next
                    If lExternalLsas.Count > 0 Then
                        Call FloodExternalLsaListOutArea(pArea, lExternalLsas)
                    End If
                Else
                    lExternalLsas = New Collection
                    For lIndex = mMyExternalLSAs.Count - 1 To 0 Step -1
                        lLsa = mMyExternalLSAs.Item(lIndex)
                        lLsa = lLsa.Clone
                        lLsa.OspfLsaHeader.PoisonLsa()
                        lExternalLsas.Add(lLsa)
                    Next
                    If lExternalLsas.Count > 0 Then
                        Call FloodExternalLsaListOutArea(pArea, lExternalLsas)
                    End If
                End If

                ' All own type-7 LSAs are poisoned, removed, and processed by the area that went
                ' down.
                If mMyNssaExternalLSAs.Count > 0 Then
                    lNssaLsas = New OrderedList
                    For lIndex = mMyNssaExternalLSAs.Count - 1 To 0 Step -1
                        lLsa = mMyNssaExternalLSAs.Item(lIndex)
                        lLsa.OspfLsaHeader.PoisonLsa()
                        mMyNssaExternalLSAs.RemoveAt(lIndex)
                        lNssaLsas.Add(lLsa)
                    Next
                    pArea.ProcessInterAreaAndExternalLsas(lNssaLsas)
                End If
            End If


        End Sub

        ''' <summary>
        ''' Raises the running-area count; with more than one area running the router becomes an ABR
        ''' and the new area receives the best routes as summaries, a default route if it is a
        ''' non-backbone stub or NSSA area, this router's type-5 LSAs when allowed, and type-7 LSAs
        ''' when it is an NSSA. With only one area running nothing else happens.
        ''' </summary>
        Private Sub IOspfAreaEventHandler_AreaUp(pArea As OspfArea) Implements IOspfAreaEventHandler.AreaUp
            Dim lIndex As Integer
            Dim lLsa As IOspfLsa
            Dim lExternalLsas As Collection
            Dim lRedistributedRoute As OspfRedistributedRoute
            Dim lNssaLsas As OrderedList

            mAreasRunningCount = mAreasRunningCount + 1

            If mAreasRunningCount > 1 Then
                'the router has just become an ABR
                mIsAbr = True

                ' Only normal, plain NSSA and plain stub areas get the full summary list; totally
                ' stubby variants are left out here.
                If (pArea.StubType = OspfArea.AreaStubType.emNone Or _
                   pArea.StubType = OspfArea.AreaStubType.emNssa Or _
                   pArea.StubType = OspfArea.AreaStubType.emStub) AndAlso mBestRoutes.Count > 0 Then
                    pArea.SummarizeRoutes(mBestRoutes, False)
                End If

                'see if the area that just came up is stub or nssa
                If (pArea.StubType > OspfArea.AreaStubType.emNone) And (pArea.AreaID <> 0) Then
                    ''originate a default route
                    Dim lDefaultRoute As OspfRoute
                    ' Same default-route handling as AdjacencyChange: installed once by value,
                    ' then always announced into the area.
                    Dim lNewRoutes As OrderedList
                    lDefaultRoute = GetDefaultRoute()
                    'announce a default route to the area if the route is best
                    lNewRoutes = New OrderedList
                    If mBestRoutes.Contains(lDefaultRoute, True) = False Then
                        'the route is not installed, add it
                        mBestRoutes.Add(lDefaultRoute)
                    End If
                    lNewRoutes.Add(lDefaultRoute)
                    pArea.SummarizeRoutes(lNewRoutes, False)
                End If

                'originate external LSAs if it is an ASBR
                If (IsType5Allowed() = True) Then
                    If (mMyRedistributedRoutes.Count > 0) Then
                        lExternalLsas = New Collection
                        ' Debug output names the router and the number of redistributed routes
                        ' about to be turned into LSAs.
                        If mDebug.DebugAll Then
                            mOutputStream.OutputDebug(mRouterID.ToString_Renamed & " area up, redistributing " & mMyRedistributedRoutes.Count & " routes.")
                        End If
                        For lIndex = 0 To mMyRedistributedRoutes.Count - 1
                            lRedistributedRoute = mMyRedistributedRoutes.Item(lIndex)

                            'get the LSA for this route or originate a new one
                            lLsa = GetMyLsaForRedistributedRoute(lRedistributedRoute)
                            lExternalLsas.Add(lLsa)

                            'put the LSA in the database
                            If mExternalLSAs.Contains(lLsa, True) Then
                                mExternalLSAs.Remove(lLsa, True)
                            End If
                            mExternalLSAs.Add(lLsa)
                        Next
                        ' Flooding goes only into the area that just came up.
                        If (lExternalLsas.Count > 0) Then
                            Call FloodExternalLsaListOutArea(pArea, lExternalLsas)
                        End If
                    End If
                End If

                'process type 7 LSAs for NSSA areas
                If IsType7AllowedForArea(pArea) Then
                    lNssaLsas = New OrderedList
                    'build the list of LSAs
                    For lIndex = 0 To mMyRedistributedRoutes.Count - 1
                        lRedistributedRoute = mMyRedistributedRoutes.Item(lIndex)
                        lLsa = GetMyNssaLsaForRedistributedRoute(lRedistributedRoute)

                        'put the LSA in the datatbase
                        If mMyNssaExternalLSAs.Contains(lLsa, True) Then
                            mMyNssaExternalLSAs.Remove(lLsa, True)
                        End If
                        mMyNssaExternalLSAs.Add(lLsa)
                        lNssaLsas.Add(lLsa)
                    Next
                    pArea.ProcessInterAreaAndExternalLsas(lNssaLsas)
                End If

            End If
        End Sub

        ''' <summary>
        ''' A change in ASBR summaries changes how external routes resolve, so the external routes
        ''' are calculated again.
        ''' </summary>
        Private Sub IOspfAreaEventHandler_AsbrSummaryChanged(pArea As OspfArea) Implements IOspfAreaEventHandler.AsbrSummaryChanged
            CalculateExternalRoutes()
        End Sub

        ''' <summary>
        ''' Gives each outgoing packet a fresh header built from the callback's OSPF version, the
        ''' packet type, the area ID and this router's ID, then hands it to the callback with the
        ''' interface name. With no callback the packet is not sent.
        ''' </summary>
        Private Sub IOspfAreaEventHandler_SendPacket(pArea As OspfArea, pInterface As IOspfInterface,
                                                            pPacket As IOspfPacket) Implements IOspfAreaEventHandler.SendPacket
            If (mCallback IsNot Nothing) Then
                pPacket.OspfHeader = New OspfPacketHeader
                pPacket.OspfHeader.Initialize(mCallback.OspfVersion, pPacket.PacketType, pArea.AreaID, mRouterID)
                'Set all header values that need to be set after initialization
                pPacket.OspfHeader.Authentication = pInterface.Authentication.Clone()
                ' The NSSA and stub bits follow the area type, including the totally stubby
                ' variants.
                pPacket.OspfHeader.NssaBit = (pArea.IsNssa Or pArea.IsNssaTotallyStub)
                pPacket.OspfHeader.StubBit = (pArea.IsStub Or pArea.IsTotallyStub)

                mCallback.SendPacket(pPacket, pInterface.Name)
            End If
        End Sub

        Private Sub IOspfAreaEventHandler_StubChangedState(pArea As OspfArea) Implements IOspfAreaEventHandler.StubChangedState
            ' Reworks what an area is given after its stub type changed. With backbone interfaces:
            ' any stub type gets a default route (totally stubby variants also lose every other
            ' summary), loses type-5 LSAs when no area allows them, loses ASBR summaries and gets
            ' type-7 LSAs if NSSA; a normal area loses the default route, gets all best routes and
            ' type-5 LSAs back, and its type-7 LSAs are poisoned. Without backbone interfaces only
            ' the LSA parts are done.
            Dim lDefaultRoute As OspfRoute
            Dim lExternalLsas As Collection
            Dim lIndex As Integer
            Dim lLsa As IOspfLsa
            Dim lNssaLsas As OrderedList
            Dim lRedistributedRoute As OspfRedistributedRoute
            Dim lNewRoutes As OrderedList
            Dim lRoute As OspfRoute
            ' Summaries and default routes are only sent when the backbone has interfaces.
            If mBackbone.Interfaces.Count > 0 Then
                'if changed to stub remove the default route
                'if changed to an NSSA, originate default Type 7
                lNssaLsas = New OrderedList
                ' Any stub type, NSSA included, counts as "not normal" here.
                If (pArea.StubType <> OspfArea.AreaStubType.emNone) Then
                    'Originate Default route
                    lDefaultRoute = GetDefaultRoute()
                    'announce a default route to the area if the route is best
                    lNewRoutes = New OrderedList
                    If mBestRoutes.Contains(lDefaultRoute, True) = False Then
                        'the route is not installed, add it
                        mBestRoutes.Add(lDefaultRoute)
                    End If
                    lNewRoutes.Add(lDefaultRoute)
                    If (pArea.StubType = OspfArea.AreaStubType.emNssaTotallyStub) Or (pArea.StubType = OspfArea.AreaStubType.emTotallyStubby) Then
                        'remove the summaries from inter area summaries
                        For lIndex = 0 To mBestRoutes.Count - 1
                            lRoute = mBestRoutes.Item(lIndex)
                            If lRoute.NetworkAddress.Address.ToString_Renamed <> "0.0.0.0" Then
                                lRoute = lRoute.Clone
                                lRoute.MarkForRemoval()
                                lNewRoutes.Add(lRoute)
                            End If
                        Next
                    End If
                    pArea.SummarizeRoutes(lNewRoutes, False)
                    ' Own type-5 LSAs are poisoned and dropped only when no area allows type-5 at
                    ' all.
                    If Not IsType5Allowed() Then
                        'feel free to remove the Type 5 LSAs
                        'withdraw external link-states in area
                        lExternalLsas = New Collection
                        For lIndex = mMyExternalLSAs.Count - 1 To 0 Step -1
                            lLsa = mMyExternalLSAs.Item(lIndex)
                            lLsa.OspfLsaHeader.PoisonLsa()
                            lExternalLsas.Add(lLsa)

                            mExternalLSAs.Remove(lLsa, True)
                            mMyExternalLSAs.RemoveAt(lIndex)
                        Next
                        ' The whole external database is emptied here, including LSAs learned from
                        ' other routers.
                        mExternalLSAs.Clear()
                        If (lExternalLsas.Count > 0) Then
                            Call FloodExternalLsaListOutArea(pArea, lExternalLsas)
                        End If
                    End If

                    'remove the asbr summaries

                    'build the new list 
                    lNewRoutes.Clear()
                    ' Only summaries flagged IsAsbr are withdrawn, as removal clones.
                    For lIndex = 0 To pArea.SummarizedRoutes.Count - 1
                        lRoute = pArea.SummarizedRoutes.Item(lIndex)
                        If lRoute.IsAsbr Then
                            lRoute = lRoute.Clone()
                            lRoute.MarkForRemoval()
                            lNewRoutes.Add(lRoute)
                        End If
                    Next
                    If lNewRoutes.Count > 0 Then
                        ' The True argument goes with lists of ASBR summary routes, as in
                        ' SendRequestedExternalLsas.
                        pArea.SummarizeRoutes(lNewRoutes, True)
                    End If

                    ' For an NSSA, type-7 LSAs for every redistributed route are rebuilt and
                    ' collected into the same list.
                    If IsType7AllowedForArea(pArea) Then
                        'build the list of LSAs
                        For lIndex = 0 To mMyRedistributedRoutes.Count - 1
                            lRedistributedRoute = mMyRedistributedRoutes.Item(lIndex)
                            lLsa = GetMyNssaLsaForRedistributedRoute(lRedistributedRoute)

                            'put the LSA in the datatbase
                            If mMyNssaExternalLSAs.Contains(lLsa, True) Then
                                mMyNssaExternalLSAs.Remove(lLsa, True)
                            End If
                            mMyNssaExternalLSAs.Add(lLsa)
                            lNssaLsas.Add(lLsa)
                        Next
                    End If
                    ' Called even when the list is empty.
                    pArea.ProcessInterAreaAndExternalLsas(lNssaLsas)

                Else
                    'Remove Default Route
                    lDefaultRoute = GetDefaultRoute()
                    ' The default route is removed by value because GetDefaultRoute returns a new
                    ' object each time.
                    If mBestRoutes.Contains(lDefaultRoute, True) Then
                        mBestRoutes.Remove(lDefaultRoute, True)
                    End If
                    ' The area, now normal, receives the complete best-route list.
                    pArea.SummarizeRoutes(mBestRoutes, False)
                    'originate if asbr
                    If mMyRedistributedRoutes.Count > 0 Then
                        lExternalLsas = New Collection
                        For lIndex = 0 To mMyRedistributedRoutes.Count - 1
                            lRedistributedRoute = mMyRedistributedRoutes.Item(lIndex)

                            'get the LSA for this route or originate a new one
                            lLsa = GetMyLsaForRedistributedRoute(lRedistributedRoute)
                            lExternalLsas.Add(lLsa)

                            'put the LSA in the database
                            If mExternalLSAs.Contains(lLsa, True) Then
                                mExternalLSAs.Remove(lLsa, True)
                            End If
                            mExternalLSAs.Add(lLsa)
                        Next
                        If (lExternalLsas.Count > 0) Then
                            Call FloodExternalLsaListOutArea(pArea, lExternalLsas)
                        End If
                    End If

                    ' Backward loop because each poisoned LSA is removed with RemoveAt.
                    For lIndex = mMyNssaExternalLSAs.Count - 1 To 0 Step -1
                        lLsa = mMyNssaExternalLSAs.Item(lIndex)
                        lLsa.OspfLsaHeader.PoisonLsa()
                        mMyNssaExternalLSAs.RemoveAt(lIndex)
                        lNssaLsas.Add(lLsa)
                    Next
                    pArea.ProcessInterAreaAndExternalLsas(lNssaLsas)

                End If
            Else
                ' Without backbone interfaces there are no summaries or default routes to send,
                ' only LSA changes.
                If pArea.StubType <> OspfArea.AreaStubType.emNone Then
                    If Not IsType5Allowed() Then
                        'remove all redistributed routes
                        lExternalLsas = New Collection
                        For lIndex = mMyExternalLSAs.Count - 1 To 0 Step -1
                            lLsa = mMyExternalLSAs.Item(lIndex)
                            lLsa.OspfLsaHeader.PoisonLsa()
                            lExternalLsas.Add(lLsa)

                            mExternalLSAs.Remove(lLsa, True)
                            mMyExternalLSAs.RemoveAt(lIndex)
                        Next
                        ' Same full clear of the external database as the branch above.
                        mExternalLSAs.Clear()
                        If (lExternalLsas.Count > 0) Then
                            Call FloodExternalLsaListOutArea(pArea, lExternalLsas)
                        End If
                    End If

                    lNssaLsas = New OrderedList
                    If IsType7AllowedForArea(pArea) Then
                        'build the list of LSAs
                        For lIndex = 0 To mMyRedistributedRoutes.Count - 1
                            lRedistributedRoute = mMyRedistributedRoutes.Item(lIndex)
                            lLsa = GetMyNssaLsaForRedistributedRoute(lRedistributedRoute)

                            'put the LSA in the datatbase
                            If mMyNssaExternalLSAs.Contains(lLsa, True) Then
                                mMyNssaExternalLSAs.Remove(lLsa, True)
                            End If
                            mMyNssaExternalLSAs.Add(lLsa)
                            lNssaLsas.Add(lLsa)
                        Next
                    End If

                    pArea.ProcessInterAreaAndExternalLsas(lNssaLsas)
                Else
                    ' A normal area gets type-5 LSAs for every redistributed route, rebuilt or
                    ' reused, and flooded into it.
                    If mMyRedistributedRoutes.Count > 0 Then
                        lExternalLsas = New Collection
                        For lIndex = 0 To mMyRedistributedRoutes.Count - 1
                            lRedistributedRoute = mMyRedistributedRoutes.Item(lIndex)

                            'get the LSA for this route or originate a new one
                            lLsa = GetMyLsaForRedistributedRoute(lRedistributedRoute)
                            lExternalLsas.Add(lLsa)

                            'put the LSA in the database
                            If mExternalLSAs.Contains(lLsa, True) Then
                                mExternalLSAs.Remove(lLsa, True)
                            End If
                            mExternalLSAs.Add(lLsa)
                        Next

                        If lExternalLsas.Count > 0 Then
                            Call FloodExternalLsaListOutArea(pArea, lExternalLsas)
                        End If
                    End If

                    ' All own type-7 LSAs are poisoned and removed, since a normal area carries
                    ' none.
                    lNssaLsas = New OrderedList
                    For lIndex = mMyNssaExternalLSAs.Count - 1 To 0 Step -1
                        lLsa = mMyNssaExternalLSAs.Item(lIndex)
                        lLsa.OspfLsaHeader.PoisonLsa()
                        mMyNssaExternalLSAs.RemoveAt(lIndex)
                        lNssaLsas.Add(lLsa)
                    Next
                    pArea.ProcessInterAreaAndExternalLsas(lNssaLsas)
                End If
            End If

        End Sub

        Private Sub IOspfAreaEventHandler_SummaryAdded(pArea As OspfArea, pSummary As OspfSummary) Implements IOspfAreaEventHandler.SummaryAdded
            Dim lIndex As Integer
            Dim lChangedRoutes As OrderedList
            Dim lArea As OspfArea
            Dim lRoute As OspfRoute

            'get the list of routes that this summary covers
            lChangedRoutes = New OrderedList
            For lIndex = 0 To pArea.IntraAreaRoutes.Count - 1
                lRoute = pArea.IntraAreaRoutes.Item(lIndex)
                If pSummary.Covers(lRoute.NetworkAddress) Then
                    ' The unmarked original is stored, so SummaryRemoved can re-advertise it
                    ' later.
                    pSummary.AddCoveredRoute(lRoute)
                    lRoute = lRoute.Clone()
                    lRoute.MarkForRemoval()
                    lChangedRoutes.Add(lRoute)
                End If
            Next

            ' Nothing is sent unless at least one route is covered and the router is an ABR.
            If lChangedRoutes.Count > 0 AndAlso IsAbr Then
                'summarize these routes out all the other areas
                If pArea.AreaID <> 0 Then
                    mBackbone.SummarizeRoutes(lChangedRoutes, False)
                End If

                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    If lArea.AreaID <> pArea.AreaID Then
                        lArea.SummarizeRoutes(lChangedRoutes, False)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Sends the routes recorded by SummaryAdded, unmarked, to the other areas so that they are
        ''' advertised individually again. The recorded list is not cleared here.
        ''' </summary>
        Private Sub IOspfAreaEventHandler_SummaryRemoved(pArea As OspfArea, pSummary As OspfSummary) Implements IOspfAreaEventHandler.SummaryRemoved
            Dim lIndex As Integer
            Dim lArea As OspfArea
            Dim lChangedRoutes As OrderedList
            'remove the summaries covered by this sub range

            If pSummary.RoutesCovered.Count > 0 Then
                'see if there is a list of covered routes
                'build a list of covered routes
                lChangedRoutes = New OrderedList
                For lIndex = 0 To pSummary.RoutesCovered.Count - 1
                    lChangedRoutes.Add(pSummary.RoutesCovered.Item(lIndex))
                Next

                ' Same fan-out as SummaryAdded: the backbone unless it is the summary's own area,
                ' and every other area except the summary's own.
                If IsAbr Then
                    'summarize these routes in all of the other areas
                    If pArea.AreaID <> 0 Then
                        mBackbone.SummarizeRoutes(lChangedRoutes, False)
                    End If

                    For lIndex = 0 To mAreas.Count - 1
                        lArea = mAreas.Item(lIndex)
                        If lArea.AreaID <> pArea.AreaID Then
                            lArea.SummarizeRoutes(lChangedRoutes, False)
                        End If
                    Next
                End If
            End If
        End Sub


        ''' <summary>
        ''' True when any of the area's internal summaries covers the route's network; otherwise the
        ''' function's default False.
        ''' </summary>
        Private Function IsAreaSummarizingRoute(pArea As OspfArea, _
                                        pRoute As OspfRoute) As Boolean
            'summarize the route if it is not already within other summary

            Dim lSummary As OspfSummary
            Dim lIndex As Integer

            For lIndex = 0 To pArea.InternalSummaries.Count - 1
                lSummary = pArea.InternalSummaries.Item(lIndex)
                If lSummary.Covers(pRoute.NetworkAddress) Then
                    IsAreaSummarizingRoute = True
                    Exit For
                End If
            Next

        End Function

        ''' <summary>
        ''' Returns the first internal summary that covers the route's network, or Nothing.
        ''' </summary>
        Private Function GetAreaSummaryForRoute(pArea As OspfArea,
                                        pRoute As OspfRoute) As OspfSummary
            'pass the route covered by the summary returns the summary which covers the route

            Dim lSummary As OspfSummary
            Dim lIndex As Integer

            For lIndex = 0 To pArea.InternalSummaries.Count - 1
                lSummary = pArea.InternalSummaries.Item(lIndex)
                If lSummary.Covers(pRoute.NetworkAddress) Then
                    GetAreaSummaryForRoute = lSummary
                    Exit For
                End If
            Next
        End Function

        ''' <summary>
        ''' LSAs from areas are not applied here; each goes to the pacer, which later releases
        ''' batches to mLsaPacer_LsasReleased.
        ''' </summary>
        Private Sub IOspfAreaEventHandler_UpdateExternalLsas(pLsaList As UnorderedList) Implements IOspfAreaEventHandler.UpdateExternalLsas
            Dim lLsa As IOspfLsa
            Dim lIndex As Integer

            'process each of these LSAs
            For lIndex = 0 To pLsaList.Count - 1
                lLsa = pLsaList.Item(lIndex)
                mLsaPacer.PaceLsa(lLsa)
            Next
        End Sub

        ''' <summary>
        ''' The backbone is asked first; after that the first other area to give a non-empty name
        ''' wins. No match returns Nothing or an empty string.
        ''' </summary>
        Private Function GetOutInterfaceName(pNextHop As IIPAddress) As String
            Dim lArea As OspfArea
            Dim lIndex As Integer
            Dim lInterfaceName As String

            If mBackbone IsNot Nothing Then
                lInterfaceName = mBackbone.GetOutInterfaceName(pNextHop)
            End If
            If String.IsNullOrEmpty(lInterfaceName) Then
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    lInterfaceName = lArea.GetOutInterfaceName(pNextHop)
                    If Not String.IsNullOrEmpty(lInterfaceName) Then
                        Exit For
                    End If
                Next
            End If
            GetOutInterfaceName = lInterfaceName
        End Function

        ''' <summary>
        ''' Merges external routes into mBestRoutes, matching on prefix plus out-interface. A new
        ''' prefix is added unless marked for removal; a removal needs the same route type. A
        ''' replacement is taken for a lower route type, a lower distance, or any different metric
        ''' or external metric. Changes go only to the callback. Example: old metric 20, new metric
        ''' 30, same type and distance: replaced.
        ''' </summary>
        Private Sub UpdateExternalRoutes(pRoutes As IList)
            Dim lIndex As Integer
            Dim lChangedRoutes As UnorderedList
            Dim lExistingIndex As Integer
            Dim lIndex2 As Integer
            Dim lOldRoute As OspfRoute
            Dim lNewRoute As OspfRoute

            lChangedRoutes = New UnorderedList
            For lIndex = 0 To pRoutes.Count - 1
                lNewRoute = pRoutes.Item(lIndex)
                ' Every incoming route carries the external distance, whatever its type.
                lNewRoute.AdministrativeDistance = mRouteDistances.ExternalDistance

                ' -1 marks "no best route with this prefix and out-interface".
                lExistingIndex = -1
                For lIndex2 = 0 To mBestRoutes.Count - 1
                    lOldRoute = mBestRoutes.Item(lIndex2)
                    If (lOldRoute.NetworkAddress.CompareTo(lNewRoute.NetworkAddress) = 0) AndAlso lOldRoute.OutInterfaceName = lNewRoute.OutInterfaceName Then
                        lExistingIndex = lIndex2
                        Exit For
                    End If
                Next
                'new route calculations
                If lExistingIndex = -1 Then   'no such route
                    If Not lNewRoute.IsMarkedForRemoval Then
                        mBestRoutes.Add(lNewRoute)
                        lChangedRoutes.Add(lNewRoute)
                    End If
                Else    'such route already exists
                    'old route exists as a bestroute, it must be different from newroute
                    lOldRoute = mBestRoutes.Item(lExistingIndex)
                    ' And evaluates both sides; a removal of a different route type is ignored.
                    If lNewRoute.IsMarkedForRemoval And lNewRoute.OspfRouteType = lOldRoute.OspfRouteType Then
                        'new route is suitable for removal, remove and flood it
                        mBestRoutes.RemoveAt(lExistingIndex)
                        lChangedRoutes.Add(lNewRoute)
                    ElseIf Not lNewRoute.IsMarkedForRemoval Then
                        'new route is not marked for removal, then determine whether it is better route
                        If lNewRoute.OspfRouteType < lOldRoute.OspfRouteType OrElse
                                (lNewRoute.OspfRouteType = lOldRoute.OspfRouteType And lNewRoute.AdministrativeDistance < lOldRoute.AdministrativeDistance) OrElse
                                (lNewRoute.OspfRouteType = lOldRoute.OspfRouteType And
                                 lNewRoute.AdministrativeDistance = lOldRoute.AdministrativeDistance And
                                 (lNewRoute.Metric <> lOldRoute.Metric)) OrElse
                                (lNewRoute.OspfRouteType = lOldRoute.OspfRouteType And
                                 lNewRoute.AdministrativeDistance = lOldRoute.AdministrativeDistance And
                                 lNewRoute.Metric = lOldRoute.Metric And
                                 lNewRoute.ExternalMetric <> lOldRoute.ExternalMetric) Then
                            lChangedRoutes.Add(lNewRoute)
                            mBestRoutes.RemoveAt(lExistingIndex)
                            mBestRoutes.Add(lNewRoute)
                        End If
                    End If
                End If
            Next
            If mCallback IsNot Nothing Then
                For lIndex = 0 To lChangedRoutes.Count - 1
                    lNewRoute = lChangedRoutes.Item(lIndex)
                    mCallback.UpdateRoute(lNewRoute)
                Next
            End If


        End Sub

        ''' <summary>
        ''' Serialises concurrent calls with the lock object, stamps each route with the area ID and
        ''' the distance for its type, then merges it into mBestRoutes by prefix plus out-interface.
        ''' Only the owning area can remove a route. A replacement is taken for a lower type, a
        ''' lower distance, a lower metric, or any route of the same type from the same area.
        ''' Changed routes go to UpdateRoute.
        ''' </summary>
        Private Sub IOspfAreaEventHandler_UpdateRoutes(pArea As OspfArea, pRoutes As OrderedList) Implements IOspfAreaEventHandler.UpdateRoutes
            SyncLock mUpdateRouteLockObject
                Dim lIndex As Integer
                Dim lIndex2 As Integer
                Dim lChangedRoutes As UnorderedList
                Dim lExistingIndex As Integer
                Dim lNewRoute As OspfRoute
                Dim lOldRoute As OspfRoute

                lChangedRoutes = New UnorderedList
                For lIndex = 0 To pRoutes.Count - 1
                    lNewRoute = pRoutes.Item(lIndex)
                    ' The area ID is set before comparing, because removal and refresh checks
                    ' below compare it with the stored route's area.
                    lNewRoute.AreaID = pArea.AreaID
                    ' OIA gets the inter-area distance, O the intra-area distance, and every other
                    ' type the external distance.
                    If lNewRoute.OspfRouteType = OspfRoute.eOspfRouteType.OIA Then
                        lNewRoute.AdministrativeDistance = mRouteDistances.InterAreaDistance
                    ElseIf lNewRoute.OspfRouteType <> OspfRoute.eOspfRouteType.O Then
                        lNewRoute.AdministrativeDistance = mRouteDistances.ExternalDistance
                    Else
                        lNewRoute.AdministrativeDistance = mRouteDistances.IntraAreaDistance
                    End If
                    lExistingIndex = -1
                    For lIndex2 = 0 To mBestRoutes.Count - 1
                        lOldRoute = mBestRoutes.Item(lIndex2)

                        If (lOldRoute.NetworkAddress.CompareTo(lNewRoute.NetworkAddress) = 0) AndAlso lOldRoute.OutInterfaceName = lNewRoute.OutInterfaceName Then
                            lExistingIndex = lIndex2
                            Exit For
                        End If
                    Next

                    If lExistingIndex = -1 Then   'no such route
                        If Not lNewRoute.IsMarkedForRemoval Then
                            mBestRoutes.Add(lNewRoute)
                            lChangedRoutes.Add(lNewRoute)
                        End If
                    Else    'such route already exists
                        'old route exists as a bestroute, it must be different from newroute
                        lOldRoute = mBestRoutes.Item(lExistingIndex)
                        If lNewRoute.IsMarkedForRemoval And lNewRoute.OspfRouteType = lOldRoute.OspfRouteType Then
                            ' A withdrawal from another area leaves the stored route in place.
                            If lOldRoute.AreaID = lNewRoute.AreaID Then
                                'new route is suitable for removal, remove and flood it
                                mBestRoutes.RemoveAt(lExistingIndex)
                                lChangedRoutes.Add(lNewRoute)
                            End If
                            'old routes marked for removal are not removed until the notification from area has arrived
                        ElseIf Not lNewRoute.IsMarkedForRemoval Then
                            'new route is not marked for removal, then determine whether it is better route
                            If lNewRoute.OspfRouteType < lOldRoute.OspfRouteType Or
                              (lNewRoute.OspfRouteType = lOldRoute.OspfRouteType And lNewRoute.AdministrativeDistance < lOldRoute.AdministrativeDistance) Or
                              (lNewRoute.OspfRouteType = lOldRoute.OspfRouteType And lNewRoute.AdministrativeDistance = lOldRoute.AdministrativeDistance And lNewRoute.Metric < lOldRoute.Metric) _
                                Or lNewRoute.OspfRouteType = lOldRoute.OspfRouteType And lNewRoute.AreaID = lOldRoute.AreaID Then
                                lChangedRoutes.Add(lNewRoute)
                                mBestRoutes.RemoveAt(lExistingIndex)
                                mBestRoutes.Add(lNewRoute)
                            End If
                        End If
                    End If
                Next
                If lChangedRoutes.Count > 0 Then
                    UpdateRoute(lChangedRoutes)
                End If
            End SyncLock


        End Sub

        ''' <summary>
        ''' Notifies the callback of every route, removal-marked ones included; then, on an ABR,
        ''' passes the routes to DistributeSummaryForRoutes, and then recalculates external routes
        ''' when any external LSA is known. External routes are recomputed after the internal ones
        ''' they rely on.
        ''' </summary>
        Private Sub UpdateRoute(pRoutes As IList)
            Dim lIndex As Integer
            Dim lNewRoute As IRoute

            For lIndex = 0 To pRoutes.Count - 1
                lNewRoute = pRoutes.Item(lIndex)

                If mCallback IsNot Nothing Then
                    Call mCallback.UpdateRoute(lNewRoute)
                End If
            Next

            'call the abr handler and process summarization

            If IsAbr Then
                DistributeSummaryForRoutes(pRoutes)
            End If

            If mExternalLSAs.Count > 0 Then
                CalculateExternalRoutes()
            End If

        End Sub

        ''' <summary>
        ''' Marks every best route for removal in place, sends the whole list through UpdateRoute so
        ''' the callback and summarization see withdrawals, and only then empties it, because
        ''' UpdateRoute reads the same list.
        ''' </summary>
        Friend Sub FlushLinkStates()
            'when an areas route are no longer calculateable
            'dissociate the routes with the areas
            'Increment the Link state sequence number
            'flood the LSAs onto the network

            Dim lArea As OspfArea
            Dim lIndex As Integer
            Dim lOldRoute As OspfRoute

            ' Debug lines name the backbone only if it has interfaces, but every other area.
            If mDebug.DebugAll Or mDebug.Events Then
                If mBackbone.Interfaces.Count > 0 Then
                    mOutputStream.OutputDebug(OspfDebugMessages.GetFlushLinkStates(0))
                End If
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    mOutputStream.OutputDebug(OspfDebugMessages.GetFlushLinkStates(lArea.AreaID))
                Next
            End If

            For lIndex = 0 To mBestRoutes.Count - 1
                lOldRoute = mBestRoutes.Item(lIndex)
                lOldRoute.MarkForRemoval()
            Next
            UpdateRoute(mBestRoutes)

            mBestRoutes.Clear()
        End Sub

        Private Function GetLsaFromLSID(pLSID As IPv4Address, pAdvertisingRouter As IPv4Address,
                                maskSlash As Integer, Optional pSearchIn As OrderedList = Nothing) As OspfExternalLsa
            Dim lIndex As Integer

            If pSearchIn Is Nothing Then pSearchIn = mExternalLSAs
            For lIndex = 0 To pSearchIn.Count - 1
                Dim lLsa As OspfExternalLsa = pSearchIn.Item(lIndex)
                If lLsa.LsaHeader.LSID.ToString_Renamed = pLSID.ToString_Renamed AndAlso
                   lLsa.LsaHeader.AdvertisingRouter.ToString_Renamed = pAdvertisingRouter.ToString_Renamed AndAlso
                   lLsa.Mask.Slash = maskSlash Then
                    Return lLsa
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Treats a positive metric as add or update and a metric of 0 or less as removal. An add
        ''' stores the route, makes the router an ASBR, originates a type-5 LSA when allowed and one
        ''' type-7 LSA for all NSSA areas. A removal of a known route poisons its self-originated
        ''' LSAs. pDelayFlood lets batch callers flood once after the last call.
        ''' </summary>
        Friend Sub RedistributedRouteChanged(pRoute As OspfRedistributedRoute, Optional pDelayFlood As Boolean = False)
            'Find the intra-area route associated with this destination 
            'Route was calculated by the Dijkstra Shortest Path First O(n^2) algorithm

            Dim lIndex As Integer
            Dim lLsa As OspfExternalLsa
            Dim lArea As OspfArea
            Dim lNssaList As OrderedList

            'take out the existing externally redistributed route
            lIndex = mMyRedistributedRoutes.IndexOf(pRoute, True)
            ' Any equal existing entry is taken out first, so an update never leaves two copies
            ' and lIndex records whether the route was known.
            If lIndex >= 0 Then
                mMyRedistributedRoutes.RemoveAt(lIndex)
            End If

            'the route is being added, modified or it is not the connected route
            If (pRoute.Metric > 0) Then
                'put in the right place
                mMyRedistributedRoutes.Add(pRoute)
                mIsAsbr = True

                'flood the LSA out all areas if it is type5 allowed
                If IsType5Allowed() Then
                    'originate external LSAs
                    lLsa = OriginateExternalLsa(pRoute)
                    ' The LSA is queued for the next FloodExternalLsas call and also replaces any
                    ' equal copy in the database.
                    mExternalLSAsToFlood.Add(lLsa)

                    'put the LSA in the database
                    If mExternalLSAs.Contains(lLsa, True) Then
                        mExternalLSAs.Remove(lLsa, True)
                    End If
                    mExternalLSAs.Add(lLsa)
                End If

                'flood the LSA out all NSSA areas
                lLsa = Nothing
                lNssaList = New OrderedList
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)

                    If IsType7AllowedForArea(lArea) Then
                        'originate external LSAs if it has not already been originated while processing this new route
                        If lLsa Is Nothing Then
                            ' Created only when the first NSSA area is found, so no type-7 LSA
                            ' exists without one; later NSSA areas get the same list.
                            lLsa = OriginateNssaExternalLsa(pRoute)
                            lNssaList.Add(lLsa)
                        End If

                        'put the LSA in the datatbase
                        lArea.ProcessInterAreaAndExternalLsas(lNssaList)
                    End If
                Next
            ElseIf lIndex <> -1 Then                     'the route is being removed
                'take all existing type 5 LSAs out of the array and put the poisoned version in the flood array
                'remove the route from the array which list all of the Type-5 LSAs
                If IsType5Allowed() Then
                    ' Only this router's own type-5 LSA for the prefix is looked up and poisoned.
                    lLsa = GetLsaFromLSID(pRoute.NetworkAddress.Address, mRouterID, pRoute.NetworkAddress.Mask.Slash)
                    If lLsa IsNot Nothing Then
                        lLsa.LsaHeader.PoisonLsa()
                        mExternalLSAsToFlood.Add(lLsa)
                        'put the LSA in the database
                        mExternalLSAs.Remove(lLsa, True)
                        mMyExternalLSAs.Remove(lLsa, True)
                    End If
                End If
                'in all NSSA areas original a number 7 LSA with an empty route
                lLsa = Nothing
                lNssaList = New OrderedList
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)

                    If IsType7AllowedForArea(lArea) Then
                        'originate external LSAs if it has not already been originated while processing this new route
                        If lLsa Is Nothing Then
                            ' The type-7 lookup searches the NSSA list and happens once; every
                            ' NSSA area then processes the same, possibly empty, list.
                            lLsa = GetLsaFromLSID(pRoute.NetworkAddress.Address, mRouterID, pRoute.NetworkAddress.Mask.Slash, mMyNssaExternalLSAs)
                            If lLsa IsNot Nothing Then
                                lLsa.LsaHeader.PoisonLsa()
                                'put the LSA in the datatbase
                                mMyNssaExternalLSAs.Remove(lLsa, True)
                                lNssaList.Add(lLsa)
                            End If
                        End If

                        lArea.ProcessInterAreaAndExternalLsas(lNssaList)
                    End If
                Next
                ' The ASBR flag stays set while any redistributed route remains.
                If mMyRedistributedRoutes.Count = 0 Then mIsAsbr = False
            End If

            ' Flooding is skipped only for batch members; the last caller floods the whole queue.
            If Not pDelayFlood Then FloodExternalLsas()
        End Sub

        ''' <summary>
        ''' Builds a type-5 LSA whose LSID is the route's address, advertised by this router, with
        ''' "SELF" as the learned-on name. When an equal own LSA exists its sequence plus 1 is used
        ''' and the old entry replaced (e.g. 5 becomes 6); otherwise the history's last sequence
        ''' plus 1. The result is kept in mMyExternalLSAs; callers add it to mExternalLSAs
        ''' themselves.
        ''' </summary>
        Private Function OriginateExternalLsa(pRoute As OspfRedistributedRoute) As OspfExternalLsa
            Dim lLsa As OspfExternalLsa
            Dim lPeerLsa As OspfExternalLsa
            Dim lIndex As Integer

            lLsa = New OspfExternalLsa
            lLsa.LsaHeader = New OspfLsaHeader
            lLsa.LsaHeader.Initialize(pRoute.NetworkAddress.Address, mRouterID,
                       OspfLsaHeader.eOspfLsaType.emExternal, 0, "")
            lLsa.LsaHeader.LsaLearnedOn = "SELF"
            lLsa.Mask = pRoute.NetworkAddress.Mask
            lLsa.Metric = pRoute.Metric
            lLsa.MetricType = pRoute.MetricType
            ' The tag is optional and copied only when the route has one.
            If pRoute.Tag IsNot Nothing Then lLsa.Tag = pRoute.Tag.Value
            lLsa.ExternalMetric = pRoute.ExternalMetric

            ' IndexOf with True compares by value, so a rebuilt LSA finds its earlier version.
            lIndex = mMyExternalLSAs.IndexOf(lLsa, True)
            If lIndex = -1 Then
                lLsa.LsaHeader.LSSequenceNumber = mLsaHistory.GetLastLsaSequence(lLsa) + 1
            Else
                lPeerLsa = mMyExternalLSAs.Item(lIndex)
                lLsa.LsaHeader.LSSequenceNumber = lPeerLsa.LsaHeader.LSSequenceNumber + 1
                mMyExternalLSAs.RemoveAt(lIndex)
            End If

            'put it in the array
            mMyExternalLSAs.Add(lLsa)

            'return the routine
            OriginateExternalLsa = lLsa
        End Function

        ''' <summary>
        ''' Same construction as OriginateExternalLsa for a type-7 LSA stored in
        ''' mMyNssaExternalLSAs; when an earlier version exists the shared history is also moved to
        ''' the new sequence number.
        ''' </summary>
        Private Function OriginateNssaExternalLsa(pRoute As OspfRedistributedRoute) As OspfExternalLsa
            Dim lLsa As OspfExternalLsa
            Dim lPeerLsa As OspfExternalLsa
            Dim lIndex As Integer

            lLsa = New OspfExternalLsa
            lLsa.LsaHeader = New OspfLsaHeader
            lLsa.LsaHeader.Initialize(pRoute.NetworkAddress.Address, mRouterID,
                       OspfLsaHeader.eOspfLsaType.emNssaExternal, 0, "")
            lLsa.LsaHeader.LsaLearnedOn = "SELF"
            lLsa.Mask = pRoute.NetworkAddress.Mask
            lLsa.Metric = pRoute.Metric
            lLsa.MetricType = pRoute.MetricType
            If pRoute.Tag IsNot Nothing Then lLsa.Tag = pRoute.Tag.Value
            lLsa.ExternalMetric = pRoute.ExternalMetric

            lIndex = mMyNssaExternalLSAs.IndexOf(lLsa, True)
            If lIndex = -1 Then
                lLsa.LsaHeader.LSSequenceNumber = mLsaHistory.GetLastLsaSequence(lLsa) + 1
            Else
                lPeerLsa = mMyNssaExternalLSAs.Item(lIndex)
                lLsa.LsaHeader.LSSequenceNumber = lPeerLsa.LsaHeader.LSSequenceNumber + 1
                mLsaHistory.UpdateLsaSequence(lPeerLsa, lLsa.LsaHeader.LSSequenceNumber)
                mMyNssaExternalLSAs.RemoveAt(lIndex)
            End If

            'put it in the array
            mMyNssaExternalLSAs.Add(lLsa)

            'return the routine
            OriginateNssaExternalLsa = lLsa
        End Function

        ''' <summary>
        ''' The list holds external LSAs; the check is on the advertising router only. Returns False
        ''' when none matches.
        ''' </summary>
        Private Function IsDestinationInList(pList As IList, pID As IIPAddress) As Boolean
            'returns true if the specified destination (router ID) is in the list
            Dim lLsa As OspfExternalLsa
            Dim lIndex As Integer

            For lIndex = 0 To pList.Count - 1
                lLsa = pList.Item(lIndex)
                If (lLsa.LsaHeader.AdvertisingRouter.CompareTo(pID) = 0) Then
                    IsDestinationInList = True
                    Exit For
                End If
            Next
        End Function

        ''' <summary>
        ''' Each redistributed route inside the new summary is recorded in RoutesCovered (once) and
        ''' a clone with metric -1 goes through RedistributedRouteChanged, which withdraws that
        ''' route's own LSAs. All calls but the last delay flooding, so one flood covers the batch.
        ''' </summary>
        Private Sub ExternalSummaryAdded(pSummary As OspfSummary)
            Dim lIndex As Integer
            Dim lRedistributedRoute As OspfRedistributedRoute

            Dim lChangedPrefixes As New OrderedList
            'for each redistributed route, see if it is summarized
            For lIndex = 0 To mMyRedistributedRoutes.Count - 1
                lRedistributedRoute = mMyRedistributedRoutes.Item(lIndex)
                If pSummary.Covers(lRedistributedRoute.NetworkAddress) Then
                    'route is covered by summary
                    If Not pSummary.RoutesCovered.Contains(lRedistributedRoute, True) Then
                        pSummary.RoutesCovered.Add(lRedistributedRoute)
                    End If
                    lRedistributedRoute = lRedistributedRoute.Clone()
                    lRedistributedRoute.Metric = -1
                    lChangedPrefixes.Add(lRedistributedRoute)
                End If
            Next
            If lChangedPrefixes.Count > 0 Then
                ' After the loop the counter is Count-1. Example: 3 prefixes run indexes 0 and 1
                ' delayed, then index 2 floods; with 1 prefix the loop runs zero times and index 0
                ' floods.
                For lIndex = 0 To lChangedPrefixes.Count - 2
                    RedistributedRouteChanged(DirectCast(lChangedPrefixes.Item(lIndex), OspfRedistributedRoute), True)
                Next
                RedistributedRouteChanged(DirectCast(lChangedPrefixes.Item(lIndex), OspfRedistributedRoute), False)
            End If
        End Sub

        ''' <summary>
        ''' Resubmits the routes the summary covered, which keep their original metrics, so each
        ''' one's LSAs are originated again; the same delay-all-but-last pattern floods once.
        ''' RoutesCovered is not cleared.
        ''' </summary>
        Private Sub ExternalSummaryRemoved(pSummary As OspfSummary)
            Dim lIndex As Integer
            If pSummary.RoutesCovered.Count > 0 Then
                For lIndex = 0 To pSummary.RoutesCovered.Count - 2
                    RedistributedRouteChanged(DirectCast(pSummary.RoutesCovered.Item(lIndex), OspfRedistributedRoute), True)
                Next
                RedistributedRouteChanged(DirectCast(pSummary.RoutesCovered.Item(lIndex), OspfRedistributedRoute), False)
            End If
        End Sub

        ''' <summary>
        ''' For any area type except stub and totally stubby, sends one LS Update per interface that
        ''' has neighbors, built from the 1-based Collection pList. Own LSAs always go in; others
        ''' only when not learned on that interface. On an ABR in a normal area, advertising routers
        ''' the area cannot reach are collected, one LSA each, and given ASBR summary routes after
        ''' sending.
        ''' </summary>
        Private Sub IOspfAreaEventHandler_SendRequestedExternalLsas(pArea As OspfArea, pList As Collection) Implements IOspfAreaEventHandler.SendRequestedExternalLsas
            Dim lLsa As OspfExternalLsa
            Dim lIndex As Integer
            Dim lIndex2 As Integer
            Dim lInterface As IOspfInterface
            Dim lVirtualAdv As IPv4Address
            Dim lPacket As OspfLSUpdate
            Dim lDestinationList As UnorderedList
            Dim lRoute As OspfRoute
            Dim lNewRoutes As OrderedList

            ' Every update built here goes to this one fixed destination address.
            lVirtualAdv = New IPv4Address("224.0.0.5")
            lDestinationList = New UnorderedList

            ' An empty request list sends nothing.
            If pList.Count = 0 Then
            ElseIf pArea.StubType <> OspfArea.AreaStubType.emStub AndAlso Not pArea.StubType = OspfArea.AreaStubType.emTotallyStubby Then
                If pArea.Interfaces.Count > 0 Then
                    For lIndex = 0 To pArea.Interfaces.Count - 1
                        lInterface = pArea.Interfaces.Item(lIndex)
                        If lInterface.NeighborCount > 0 Then
                            'build the LSA
                            lPacket = New OspfLSUpdate
                            lPacket.Initialize()
                            lPacket.DestinationAddress = lVirtualAdv
                            lPacket.SourceAddress = lInterface.Address
                            For lIndex2 = 1 To pList.Count
                                lLsa = pList.Item(lIndex2)
                                'check to see it is not advertised from this router to the link (RFC 2328, 13.4.)
                                If (lLsa.LsaHeader.AdvertisingRouter.CompareTo(mRouterID) = 0) Then
                                    ' Clones are sent so packet handling cannot change the stored
                                    ' LSAs.
                                    lPacket.LsaList.Add(lLsa.Clone())
                                    ' And evaluates all three parts; only a normal area on an ABR
                                    ' that cannot reach the advertising router records it.
                                    If Not pArea.IsNodeReachable(lLsa.LsaHeader.AdvertisingRouter) And
                                                                        Me.IsAbr And pArea.StubType = OspfArea.AreaStubType.emNone Then
                                        'If This Router Sends a Link State OR a Link State Request Packet To A Neighbor Enclosing a
                                        'Type-5 AS External LSA in that Link State Packet OR Link State Request Packet, This Router
                                        'Also Must Possess A Valid Route To The Advertising Router of the AS External LSA
                                        If (Not IsDestinationInList(lDestinationList, lLsa.LsaHeader.AdvertisingRouter)) Then
                                            If mDebug.DebugAll Then mOutputStream.OutputDebug("creating type 4 for " & lLsa.LsaHeader.AdvertisingRouter.ToString_Renamed & "  on " & mRouterID.ToString_Renamed & " for area " & pArea.AreaID)
                                            lDestinationList.Add(lLsa)
                                        End If
                                    End If
                                Else
                                    ' An LSA is not sent back out the interface it was learned on.
                                    If (lLsa.LsaHeader.LsaLearnedOn <> lInterface.Name) Then
                                        lPacket.LsaList.Add(lLsa.Clone)
                                        If Not pArea.IsNodeReachable(lLsa.LsaHeader.AdvertisingRouter) And
                                                                               Me.IsAbr And pArea.StubType = OspfArea.AreaStubType.emNone Then
                                            'If This Router Sends a Link State OR a Link State Request Packet To A Neighbor Enclosing a
                                            'Type-5 AS External LSA in that Link State Packet OR Link State Request Packet, This Router
                                            'Also Must Possess A Valid Route To The Advertising Router of the AS External LSA
                                            If (Not IsDestinationInList(lDestinationList, lLsa.LsaHeader.AdvertisingRouter)) Then
                                                If mDebug.DebugAll Then mOutputStream.OutputDebug("creating type 4 for " & lLsa.LsaHeader.AdvertisingRouter.ToString_Renamed & "  on " & mRouterID.ToString_Renamed & " for area " & pArea.AreaID)
                                                lDestinationList.Add(lLsa)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            If (lPacket.LsaList.Count > 0) Then
                                ' The header and authentication are filled in by
                                ' IOspfAreaEventHandler_SendPacket.
                                IOspfAreaEventHandler_SendPacket(pArea, lInterface, lPacket)
                            End If
                        End If
                    Next

                    ' The ASBR summaries are created after all packets are sent, and only for a
                    ' normal area.
                    If pArea.StubType = OspfArea.AreaStubType.emNone Then
                        'create array of summary routes or null summaries
                        If lDestinationList.Count > 0 Then
                            lNewRoutes = New OrderedList
                            For lIndex = 0 To lDestinationList.Count - 1
                                lLsa = lDestinationList.Item(lIndex)
                                lRoute = GetAsbrSummaryRoute(lLsa)
                                lNewRoutes.Add(lRoute)
                            Next
                            pArea.SummarizeRoutes(lNewRoutes, True)
                        End If
                    End If

                End If
            End If
        End Sub

        Private Function GetAsbrSummaryRoute(pLsa As OspfExternalLsa) As OspfRoute
            Dim lRoute As OspfRoute

            Dim lMask As New IPv4Mask(32)
            Dim lAddress As New IPv4Subnet(pLsa.LsaHeader.AdvertisingRouter, lMask)

            lRoute = New OspfRoute
            Call lRoute.Initialize(lAddress, Nothing, "", 0, OspfRoute.eOspfRouteType.O)
            lRoute.IsAsbr = True

            GetAsbrSummaryRoute = lRoute
        End Function

        ''' <summary>
        ''' Sends the pending batch to the backbone and to every non-backbone area whose stub type
        ''' is emNone, then starts a new Collection so sent LSAs are not flooded twice. An empty
        ''' queue returns at once.
        ''' </summary>
        Private Sub FloodExternalLsas()
            'if the number of new external LSAS is one then 
            '   flood the external LSAS
            'if there is more than one LSA to announce, 
            '   then build a pseudo network and add all of the LSAs


            Dim lArea As OspfArea
            Dim lIndex As Integer

            'if there are no new LSAs just exit
            If mExternalLSAsToFlood.Count = 0 Then Exit Sub

            'flood the array out all of the appropriate LSAs
            Call FloodExternalLsaListOutArea(mBackbone, mExternalLSAsToFlood)
            For lIndex = 0 To mAreas.Count - 1
                lArea = mAreas.Item(lIndex)
                If lArea.StubType = OspfArea.AreaStubType.emNone Then
                    Call FloodExternalLsaListOutArea(lArea, mExternalLSAsToFlood)
                End If
            Next

            'remove and initialize the external LSAs
            mExternalLSAsToFlood = New Collection
        End Sub

        ''' <summary>
        ''' With pSummary a table header and one summary line per external LSA are produced;
        ''' otherwise one detailed block per LSA. The header is prepended only when a line was
        ''' produced, so an empty database returns Nothing.
        ''' </summary>
        Private Function ShowExternalDatabase(Optional pIndention As String = "", Optional pSummary As Boolean = True,
                                    Optional pSpecific As String = "",
                                    Optional pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String
            Dim lIndex As Integer
            Dim lRetString As String
            Dim lHeader As String
            Dim lLsa As IOspfLsa

            lHeader = vbCrLf & OspfUtilities.FactoryGetDatabaseHeader("external", pOspfVersion, OspfProtocol.eOspfVersion.Version2) & vbCrLf

            If pSummary Then
                lHeader = lHeader & vbCrLf & OspfUtilities.FactoryGetDatabaseTableHeader("external", pOspfVersion) & vbCrLf
                For lIndex = 0 To mExternalLSAs.Count - 1
                    lLsa = mExternalLSAs.Item(lIndex)
                    lRetString = lRetString & lLsa.ShowSummary(pIndention, OspfProtocol.eOspfVersion.Version2) & vbCrLf
                Next
            ElseIf Not pSummary And Len(pSpecific) = 0 Then
                For lIndex = 0 To mExternalLSAs.Count - 1
                    lLsa = mExternalLSAs.Item(lIndex)
                    lRetString = lRetString & lLsa.ShowDetail(pIndention & "  ", OspfProtocol.eOspfVersion.Version2) & vbCrLf
                Next
            Else
                For lIndex = 0 To mExternalLSAs.Count - 1
                    lLsa = mExternalLSAs.Item(lIndex)
                    lRetString = lRetString & lLsa.ShowDetail(pIndention & "  ", OspfProtocol.eOspfVersion.Version2) & vbCrLf
                Next
            End If

            If Len(lRetString) > 0 Then lRetString = lHeader & lRetString

            ShowExternalDatabase = lRetString
        End Function

        '1:421
        Public Function ShowNeighbors(Optional pIndention As String = "", Optional pAreaID As Double = -1, Optional pInterfaceName As String = "", _
                                      Optional pDetail As Boolean = False) As String
            ' Area -1 shows the backbone and then every other area, 0 only the backbone, any other
            ' ID only the matching area; an unknown ID returns Nothing.
            Dim lArea As OspfArea
            Dim lIndex As Integer
            Dim lString As String


            If pAreaID = -1 Then
                'display all areas

                'start with the backbone
                lString = mBackbone.ShowNeighbors(pIndention, pInterfaceName, pDetail)
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    lString = lString & lArea.ShowNeighbors(pIndention, pInterfaceName, pDetail)
                Next
            ElseIf pAreaID = 0 Then
                lString = mBackbone.ShowNeighbors(pIndention, pInterfaceName, pDetail)
            Else
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    If lArea.AreaID = pAreaID Then
                        lString = lArea.ShowNeighbors(pIndention, pInterfaceName, pDetail)
                        Exit For
                    End If
                Next
            End If

            ShowNeighbors = lString
        End Function


        '1:1426
        Public Function ShowDatabase(Optional pIndention As String = "", Optional pAreaID As Double = -1,
                                    Optional pLsaType As String = "", Optional pSpecific As String = "",
                                    Optional pLinkID As String = "", Optional pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String
            ' LSA type "external" shows only the external database, in detail, whatever the area
            ' ID. Otherwise the same -1/0/other-ID selection as ShowNeighbors is used, and the
            ' all-areas view also appends the external summary table. The router-ID header is
            ' added only when some text was produced.
            Dim lArea As OspfArea
            Dim lIndex As Integer
            Dim lRetString As String
            Dim lHeader As String
            Dim lOspfProtocol As String

            If pOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
                lOspfProtocol = "OSPF"
            Else
                lOspfProtocol = "OSPFv3"
            End If

            lHeader = vbCrLf & "            " & lOspfProtocol & " Router with ID (" & mRouterID.ToString_Renamed & ") (Process ID " & mProcessID & ")" & vbCrLf


            ' The external database is shown only when it holds at least one LSA.
            If pLsaType = "external" Then
                'check for valid stub settings
                If mExternalLSAs.Count > 0 Then
                    lRetString = lRetString & ShowExternalDatabase(pIndention, False, pSpecific, pOspfVersion)
                End If
            ElseIf pAreaID = -1 Then
                'display all areas

                'start with the backbone
                lRetString = mBackbone.ShowDatabase(pIndention, pLsaType, pSpecific, pLinkID, pOspfVersion)
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    lRetString = lRetString & lArea.ShowDatabase(pIndention, pLsaType, pSpecific, pLinkID, pOspfVersion)
                Next
                If mExternalLSAs.Count > 0 Then
                    lRetString = lRetString & ShowExternalDatabase(pIndention, True, pSpecific, pOspfVersion)
                End If
            ElseIf pAreaID = 0 Then
                lRetString = mBackbone.ShowDatabase(pIndention, pLsaType, pSpecific, pLinkID, pOspfVersion)
            Else
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    If lArea.AreaID = pAreaID Then
                        lRetString = lArea.ShowDatabase(pIndention, pLsaType, pSpecific, pLinkID, pOspfVersion)
                        Exit For
                    End If
                Next
            End If

            If Len(lRetString) > 0 Then lRetString = lHeader & lRetString

            ShowDatabase = lRetString
        End Function


        '1:423
        Public Function ShowInterface(Optional pIndention As String = "", Optional pAreaID As Double = -1,
                                    Optional pInterfaceType As String = "", Optional pBrief As Boolean = False) As String
            ' Same area selection as ShowNeighbors; the process ID is passed through to each area.
            Dim lArea As OspfArea
            Dim lIndex As Integer
            Dim lString As String

            If pAreaID = -1 Then
                'display all areas

                'start with the backbone
                lString = mBackbone.ShowInterface(mProcessID, pIndention, pInterfaceType, pBrief)
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    lString = lString & lArea.ShowInterface(mProcessID, pIndention, pInterfaceType, pBrief)
                Next
            ElseIf pAreaID = 0 Then
                lString = mBackbone.ShowInterface(mProcessID, pIndention, pInterfaceType, pBrief)
            Else
                For lIndex = 0 To mAreas.Count - 1
                    lArea = mAreas.Item(lIndex)
                    If lArea.AreaID = pAreaID Then
                        lString = lArea.ShowInterface(mProcessID, pIndention, pInterfaceType, pBrief)
                        Exit For
                    End If
                Next
            End If

            ShowInterface = lString
        End Function

        ''' <summary>
        ''' Starts from the backbone's list of sources and appends each other area's sources that
        ''' are not already present by value, so every address appears once.
        ''' </summary>
        Private Function GetRoutingInformationSources() As OrderedList
            Dim lArea As OspfArea
            Dim lRoutingInformationSources As OrderedList
            Dim lAreaSources As OrderedList
            Dim lIndex As Integer
            Dim lIndex2 As Integer
            Dim lSource As IPv4Address


            'returns the list of IP addresses that have been learnt about via the OSPF protocol
            '   from another router not directly attached to a network on an interface
            'The equivalent data is the destination of ospf routing table learnt from another process
            '   not directly attached to the network

            'to do this collect the list of routing information from each area, then roll them into a list

            lRoutingInformationSources = mBackbone.GetRoutingInformationSources()
            For lIndex = 0 To mAreas.Count - 1
                lArea = mAreas.Item(lIndex)
                lAreaSources = lArea.GetRoutingInformationSources()
                For lIndex2 = 0 To lAreaSources.Count - 1
                    lSource = lAreaSources.Item(lIndex2)
                    If lRoutingInformationSources.Contains(lSource, True) = False Then
                        lRoutingInformationSources.Add(lSource)
                    End If
                Next
            Next

            GetRoutingInformationSources = lRoutingInformationSources
        End Function

        Public Function ShowIPV6Protocol(Optional pIndention As String = "") As String
            Dim lString As String
            Dim lArea As OspfArea
            Dim lIndex As Integer
            Dim lInterfaces As OrderedList
            Dim lIndex2 As Integer
            Dim lInterface As IInterfaceMask

            ' Process line, router ID and area counts are followed by the explicitly configured
            ' interfaces of the backbone and each other area.
            lString = pIndention & "IPV6 Routing Protocol is ""ospf " & mProcessID & """" & vbCrLf
            ' A router ID that is Nothing is printed as 0.0.0.0.
            If mRouterID IsNot Nothing Then
                lString = lString & pIndention & String.Format("  Router ID {0}", mRouterID) & vbCrLf
            Else
                lString = lString & pIndention & "  Router ID 0.0.0.0" & vbCrLf
            End If

            lString = lString & pIndention & String.Format("  Number of areas: {0} normal, {1} stub, {2} nssa", NormalAreaCount, StubAreaCount, NssaAreaCount) & vbCrLf

            'display the list of interfaces running in the area
            lInterfaces = mBackbone.InterfacesConfiguredExplicitly
            If lInterfaces.Count > 0 Then
                lString = lString & pIndention & "  Interfaces (Area " & mBackbone.AreaID & "):" & vbCrLf
                For lIndex2 = 0 To lInterfaces.Count - 1
                    lInterface = lInterfaces.Item(lIndex2)
                    lString = lString & lInterface.Show(pIndention & "    ") & vbCrLf
                Next
            End If

            For lIndex = 0 To mAreas.Count - 1
                lArea = mAreas.Item(lIndex)
                lInterfaces = lArea.InterfacesConfiguredExplicitly
                If lInterfaces.Count > 0 Then
                    lString = lString & pIndention & "  Interfaces (Area " & lArea.AreaID & "):" & vbCrLf
                    For lIndex2 = 0 To lInterfaces.Count - 1
                        lInterface = lInterfaces.Item(lIndex2)
                        lString = lString & lInterface.Show(pIndention & "    ") & vbCrLf
                    Next
                End If
            Next

            ' The redistribution part of this output is fixed text.
            lString = lString & "  Redistribution:" & vbCrLf
            lString = lString & "    None" & vbCrLf
            ShowIPV6Protocol = lString
        End Function


        '1:420
        Public Function ShowProtocol(Optional pIndention As String = "") As String
            ' Builds protocol status text: router ID, roles, configured redistributions, area
            ' counts, network statements, explicit interfaces and routing information sources.
            Dim lString As String
            Dim lArea As OspfArea
            Dim lIndex As Integer
            Dim lInterfaces As OrderedList
            Dim lIndex2 As Integer
            Dim lInterface As IInterfaceMask

            Dim lRoutingInformationSources As OrderedList
            Dim lAdv As IPv4Address

            Dim lRedistData As RedistributionData

            lString = pIndention & "Routing Protocol is ""ospf " & mProcessID & """" & vbCrLf
            lString = lString & pIndention & "  Outgoing update filter list for all interfaces is not set" & vbCrLf
            lString = lString & pIndention & "  Incoming update filter list for all interfaces is not set" & vbCrLf
            lString = lString & pIndention & "  Router ID " & mRouterID.ToString_Renamed & vbCrLf
            If mIsAbr Then lString = lString & pIndention & "  It is an area border router" & vbCrLf
            ' The ASBR lines appear when the flag is set or any redistribution is configured, even
            ' before a route was redistributed.
            If (mIsAsbr OrElse mRedistributionsConfigured.Count > 0) Then
                lString = lString & pIndention & "  It is an autonomous system boundary router" & vbCrLf
                lString = lString & pIndention & " Redistributing External Routes from," & vbCrLf
                For lIndex = 0 To mRedistributionsConfigured.Count - 1
                    lRedistData = mRedistributionsConfigured.Item(lIndex)
                    lString = lString & String.Format("   {0} {1}", LCase(lRedistData.DestinationProtocol), lRedistData.DestinationAS)
                    If lRedistData.IsSubnets Then lString = lString & ", includes subnets in redistribution"
                    lString = lString & vbCrLf
                Next lIndex
            End If
            lString = lString & pIndention & "  Number of areas in this router is " & AreaCount & ". " & NormalAreaCount & " normal " & StubAreaCount & " stub " & NssaAreaCount & " nssa " & vbCrLf
            lString = lString & pIndention & "  Maximum path: 4" & vbCrLf
            lString = lString & pIndention & "  Routing for Networks:" & vbCrLf

            'display the list of interfaces running on backbone area
            If mBackbone.InterfaceMasks.Count > 0 Then
                ' Only interface masks flagged IsProcessConfig are listed as network statements.
                For lIndex2 = 0 To mBackbone.InterfaceMasks.Count - 1
                    lInterface = mBackbone.InterfaceMasks.Item(lIndex2)
                    If lInterface.IsProcessConfig Then
                        lString = lString & lInterface.Show(pIndention & "    ") & vbCrLf
                    End If
                Next
            End If

            'display the list of interfaces running in each area
            For lIndex = 0 To mAreas.Count - 1
                lArea = mAreas.Item(lIndex)
                For lIndex2 = 0 To lArea.InterfaceMasks.Count - 1
                    lInterface = lArea.InterfaceMasks.Item(lIndex2)
                    If lInterface.IsProcessConfig Then
                        lString = lString & lInterface.Show(pIndention & "    ") & vbCrLf
                    End If
                Next
            Next


            'display the list of interfaces running in the area
            lInterfaces = mBackbone.InterfacesConfiguredExplicitly
            If lInterfaces.Count > 0 Then
                lString = lString & pIndention & "  Routing for Interfaces Configured Explicitly (Area 0):" & vbCrLf
                For lIndex2 = 0 To lInterfaces.Count - 1
                    lInterface = lInterfaces.Item(lIndex2)
                    lString = lString & lInterface.Show(pIndention & "    ") & vbCrLf
                Next
            End If

            For lIndex = 0 To mAreas.Count - 1
                lArea = mAreas.Item(lIndex)
                lInterfaces = lArea.InterfacesConfiguredExplicitly
                If lInterfaces.Count > 0 Then
                    lString = lString & pIndention & "  Routing for Interfaces Configured Explicitly (Area " & lArea.AreaID & "):" & vbCrLf
                    For lIndex2 = 0 To lInterfaces.Count - 1
                        lInterface = lInterfaces.Item(lIndex2)
                        lString = lString & lInterface.Show(pIndention & "    ") & vbCrLf
                    Next
                End If
            Next
            lString = lString & pIndention & "  Routing Information Sources:" & vbCrLf
            lString = lString & pIndention & "    Gateway         Distance      Last Update" & vbCrLf
            lRoutingInformationSources = GetRoutingInformationSources()

            For lIndex = 0 To lRoutingInformationSources.Count - 1
                lAdv = lRoutingInformationSources.Item(lIndex)
                ' Every source is printed with the current intra-area distance, padded to fixed
                ' column widths.
                lString = lString & pIndention & "    " & CommonString.FormatString(lAdv.ToString_Renamed, 16, "Left", " ") &
                                    CommonString.FormatString(CStr(mRouteDistances.IntraAreaDistance), 8, "Right", " ") & "      " & vbCrLf

            Next
            lString = lString & pIndention & "  Distance: (default is 110)" & vbCrLf

            ShowProtocol = lString
        End Function

        ''' <summary>
        ''' Builds one area's block of ShowOspf output: name, interface count, stub-type lines (with
        ''' ABR-only extras), SPF count, ranges, LSA counts and flood list length.
        ''' </summary>
        Public Function ShowOspfArea(pArea As OspfArea, Optional pIndention As String = "   ") As String
            Dim lIndex As Integer
            Dim lString As String
            Dim lSummary As OspfSummary

            If pArea.AreaID = 0 Then
                lString = lString & pIndention & "Area BACKBONE(0)" & vbCrLf
            Else
                lString = lString & pIndention & "Area " & pArea.AreaID & vbCrLf
            End If
            lString = lString & pIndention & "   Number of interfaces in this area is " & pArea.Interfaces.Count & vbCrLf
            If pArea.StubType = OspfArea.AreaStubType.emStub Then
                lString = lString & pIndention & "   It is a stub area" & vbCrLf
                If IsAbr Then
                    lString = lString & pIndention & "     generates stub default route with cost 1" & vbCrLf
                End If
            ElseIf pArea.StubType = OspfArea.AreaStubType.emTotallyStubby Then
                lString = lString & pIndention & "   It is a stub area, no summary LSA in this area" & vbCrLf
                If IsAbr Then
                    lString = lString & pIndention & "     generates stub default route with cost 1" & vbCrLf
                End If
            ElseIf pArea.StubType = OspfArea.AreaStubType.emNssa Then
                lString = lString & pIndention & "   It is a NSSA area" & vbCrLf
                If IsAbr Then
                    lString = lString & pIndention & "     Perform type-7/type-5 LSA translation" & vbCrLf
                End If
            ElseIf pArea.StubType = OspfArea.AreaStubType.emNssaTotallyStub Then
                lString = lString & pIndention & "   It is a NSSA area" & vbCrLf
                If IsAbr Then
                    lString = lString & pIndention & "     Perform type-7/type-5 LSA translation" & vbCrLf
                End If
            End If
            lString = lString & pIndention & "   Area has no authentication" & vbCrLf
            lString = lString & pIndention & "   SPF algorithm last executed 00:00:00 ago" & vbCrLf
            lString = lString & pIndention & "   SPF algorithm executed " & pArea.SpfCalculationCount & " times" & vbCrLf
            lString = lString & pIndention & "   Area ranges are" & vbCrLf
            For lIndex = 0 To pArea.InternalSummaries.Count - 1
                lSummary = pArea.InternalSummaries.Item(lIndex)
                lString = lString & pIndention & "      " & lSummary.SummaryAddress.Address.ToString_Renamed & "/" & lSummary.SummaryAddress.PrefixLength & vbCrLf
            Next

            ' The LSA count adds up router, network, summary, ASBR summary and external LSAs held
            ' by the area.
            lString = lString & pIndention & "   Number of LSA " & pArea.RouterLSAs.Count + pArea.NetworkLSAs.Count + pArea.SummaryLSAs.Count + pArea.AsbSummaryLsas.Count + pArea.ExternalLsas.Count & ". Checksum Sum " & pArea.Checksum & vbCrLf
            lString = lString & pIndention & "   Number of opaque link LSA 0. Checksum Sum 0x000000" & vbCrLf
            lString = lString & pIndention & "   Number of DCbitless LSA 0" & vbCrLf
            lString = lString & pIndention & "   Number of indication LSA 0" & vbCrLf
            lString = lString & pIndention & "   Number of DoNotAge LSA 0" & vbCrLf
            lString = lString & pIndention & "   Flood list length " & pArea.FloodListLength & vbCrLf

            ShowOspfArea = lString
        End Function

        ''' <summary>
        ''' Builds the process-level summary: router ID, ABR/ASBR role, configured redistributions,
        ''' external LSA and area counts, the pending external flood length, and then one
        ''' ShowOspfArea block per area.
        ''' </summary>
        Public Function ShowOspf(Optional pIndention As String = " ") As String
            Dim lArea As OspfArea
            Dim lIndex As Integer
            Dim lString As String
            Dim lData As RedistributionData

            lString = pIndention & "Routing Process ""ospf " & mProcessID & """ with ID " & mRouterID.ToString_Renamed & vbCrLf
            lString = lString & pIndention & "Supports only single TOS(TOS0) routes" & vbCrLf
            ' The role line depends on both flags; with neither set no role line is printed.
            If IsAbr And Not IsAsbr Then
                lString = lString & pIndention & "It is an area border router" & vbCrLf
            ElseIf Not IsAbr And IsAsbr Then
                lString = lString & pIndention & "It is an autonomous system boundary router" & vbCrLf
            ElseIf IsAbr And IsAsbr Then
                lString = lString & pIndention & "It is an area border and autonomous system boundary router" & vbCrLf
            End If
            If IsAsbr Then
                lString = lString & pIndention & "Redistributing External Routes" & vbCrLf
                For lIndex = 0 To mRedistributionsConfigured.Count - 1
                    lData = mRedistributionsConfigured.Item(lIndex)
                    lString = lString & pIndention & "   " & LCase(lData.DestinationProtocol)
                    ' A DestinationAS of -1 is left out of this output.
                    If lData.DestinationAS <> -1 Then lString = lString & " " & lData.DestinationAS
                    If lData.IsSubnets Then lString = lString & ", includes subnets in redistribution"
                    lString = lString & vbCrLf
                Next
            End If
            lString = lString & pIndention & "Supports opaque LSA" & vbCrLf
            lString = lString & pIndention & "Supports Link-local Signaling (LLS)" & vbCrLf
            lString = lString & pIndention & "Supports area transit capability" & vbCrLf
            lString = lString & pIndention & "Initial SPF schedule delay 5000 msecs" & vbCrLf
            lString = lString & pIndention & "Minimum hold time between two consecutive SPFs 10000 msecs" & vbCrLf
            lString = lString & pIndention & "Maximum wait time between two consecutive SPFs 10000 msecs" & vbCrLf
            lString = lString & pIndention & "Incremental-SPF disabled" & vbCrLf
            lString = lString & pIndention & "Minimum LSA interval 5 secs" & vbCrLf
            lString = lString & pIndention & "Minimum LSA arrival 1000 msecs" & vbCrLf
            lString = lString & pIndention & "LSA group pacing timer 240 secs" & vbCrLf
            lString = lString & pIndention & "Interface flood pacing timer 33 msecs" & vbCrLf
            lString = lString & pIndention & "Retransmission pacing timer 66 msecs" & vbCrLf
            lString = lString & pIndention & "Number of external LSA " & mExternalLSAs.Count & ". Checksum Sum 0x000000" & vbCrLf
            lString = lString & pIndention & "Number of opaque AS LSA 0. Checksum Sum 0x000000" & vbCrLf
            lString = lString & pIndention & "Number of DCbitless external and opaque AS LSA 0" & vbCrLf
            lString = lString & pIndention & "Number of DoNotAge external and opaque AS LSA 0" & vbCrLf
            lString = lString & pIndention & "Number of areas in this router is " & AreaCount & ". " & NormalAreaCount & " normal " & StubAreaCount & " stub " & NssaAreaCount & " nssa " & vbCrLf
            lString = lString & pIndention & "Number of areas transit capable is 0" & vbCrLf
            lString = lString & pIndention & "External flood list length " & mExternalLSAsToFlood.Count & vbCrLf

            'show the 0 area if there are any interfaces configured
            If mBackbone.Interfaces.Count > 0 Then
                lString = lString & ShowOspfArea(mBackbone, pIndention & "   ")
            End If

            For lIndex = 0 To mAreas.Count - 1
                'Show the next area
                lArea = mAreas.Item(lIndex)
                lString = lString & ShowOspfArea(lArea, pIndention & "   ")
            Next

            ShowOspf = lString
        End Function

        Public Function GetDefaultRoute() As OspfRoute
            'return a route instance
            Dim lDefaultRouteAddress As IPv4Subnet
            Dim lRoute As OspfRoute
            Dim lMask As New IPv4Mask(0)
            Dim lAddress As New IPv4Address("0.0.0.0")

            lDefaultRouteAddress = New IPv4Subnet(lAddress, lMask)
            lRoute = New OspfRoute
            lRoute.Initialize(lDefaultRouteAddress, Nothing, "Null", 1, OspfRoute.eOspfRouteType.O)
            lRoute.AreaID = 0
            GetDefaultRoute = lRoute
        End Function

        ''' <summary>
        ''' Applies a released batch from the 1-based Collection. Unknown LSAs are added and queued
        ''' unless poisoned or claiming this router's ID. A newer copy of one of our own LSAs makes
        ''' our copy's sequence jump past it and re-floods ours. A newer copy of another router's
        ''' LSA replaces the stored one, or removes it when poisoned. The batch ends with one flood
        ''' and one external route calculation.
        ''' </summary>
        Private Sub mLsaPacer_LsasReleased(pLsaList As Collection) Handles mLsaPacer.LsasReleased
            Dim lNewLsa As OspfExternalLsa
            Dim lExistingLsa As OspfExternalLsa
            Dim lIndex As Integer


            For lIndex = 1 To pLsaList.Count
                lNewLsa = pLsaList.Item(lIndex)

                lExistingLsa = GetLsaFromLSID(lNewLsa.LsaHeader.LSID, lNewLsa.LsaHeader.AdvertisingRouter, lNewLsa.Mask.Slash, Nothing)
                If lExistingLsa Is Nothing Then
                    If Not lNewLsa.LsaHeader.IsPoisoned Then
                        ' An unknown LSA that claims this router as advertiser is skipped.
                        If lNewLsa.LsaHeader.AdvertisingRouter.CompareTo(mRouterID) = 0 Then Continue For

                        mExternalLSAs.Add(lNewLsa)

                        mExternalLSAsToFlood.Add(lNewLsa)
                    End If
                ElseIf lNewLsa.LsaHeader.AdvertisingRouter.CompareTo(mRouterID) = 0 Then
                    If lNewLsa.LsaHeader.IsNewerThan(lExistingLsa.LsaHeader) Then
                        ' Example: our copy at 5, incoming at 9 gives ours 10; if the incoming one
                        ' is newer without a higher sequence, ours goes to 6.
                        If lNewLsa.LsaHeader.LSSequenceNumber > lExistingLsa.LsaHeader.LSSequenceNumber Then
                            lExistingLsa.LsaHeader.LSSequenceNumber = lNewLsa.LsaHeader.LSSequenceNumber + 1
                        Else
                            lExistingLsa.LsaHeader.LSSequenceNumber = lExistingLsa.LsaHeader.LSSequenceNumber + 1
                        End If
                        mExternalLSAsToFlood.Add(lExistingLsa)
                    End If
                Else
                    'lNewLsa newer than existing LSA from lExistingLsa database
                    If lNewLsa.LsaHeader.IsNewerThan(lExistingLsa.LsaHeader) Then
                        'remove from links database
                        mExternalLSAs.Remove(lExistingLsa, True)
                        ' A poisoned newer copy deletes the entry but is still queued, so the
                        ' withdrawal is passed on.
                        If Not lNewLsa.LsaHeader.IsPoisoned Then
                            mExternalLSAs.Add(lNewLsa)
                        End If

                        mExternalLSAsToFlood.Add(lNewLsa)
                    End If
                End If

            Next
            FloodExternalLsas()
            CalculateExternalRoutes()
        End Sub

        ''' <summary>
        ''' Finds this router's type-5 LSA by LSID alone (the mask is not compared) or originates
        ''' one. When no Exit For happens the counter ends at Count: with 3 non-matching LSAs it is
        ''' 3, which triggers origination.
        ''' </summary>
        Private Function GetMyLsaForRedistributedRoute(pRoute As OspfRedistributedRoute) As IOspfLsa
            Dim lLsa As IOspfLsa
            Dim lIndex As Integer

            'see if the LSA already exists
            For lIndex = 0 To mMyExternalLSAs.Count - 1
                lLsa = mMyExternalLSAs.Item(lIndex)
                If lLsa.OspfLsaHeader.LSID.CompareTo(pRoute.NetworkAddress.Address) = 0 Then
                    Exit For
                End If
            Next lIndex

            If lIndex = mMyExternalLSAs.Count Then
                lLsa = OriginateExternalLsa(pRoute)
            End If

            GetMyLsaForRedistributedRoute = lLsa
        End Function

        ''' <summary>
        ''' Same lookup for the type-7 list, originating through OriginateNssaExternalLsa when no
        ''' LSID matches.
        ''' </summary>
        Private Function GetMyNssaLsaForRedistributedRoute(pRoute As OspfRedistributedRoute) As IOspfLsa
            Dim lLsa As IOspfLsa
            Dim lIndex As Integer

            'see if the LSA already exists
            For lIndex = 0 To mMyNssaExternalLSAs.Count - 1
                lLsa = mMyNssaExternalLSAs.Item(lIndex)
                If lLsa.OspfLsaHeader.LSID.CompareTo(pRoute.NetworkAddress.Address) = 0 Then
                    Exit For
                End If
            Next lIndex

            If lIndex = mMyNssaExternalLSAs.Count Then
                lLsa = OriginateNssaExternalLsa(pRoute)
            End If

            GetMyNssaLsaForRedistributedRoute = lLsa
        End Function

        ''' <summary>
        ''' Only normal areas receive the external database, and they get the live list; every stub
        ''' or NSSA type gets Nothing.
        ''' </summary>
        Public Function GetExternalLsas(pArea As OspfArea) As OrderedList Implements IOspfAreaEventHandler.GetExternalLsas
            If (pArea.StubType = OspfArea.AreaStubType.emNone) Then
                GetExternalLsas = mExternalLSAs
            Else
                GetExternalLsas = Nothing
            End If
        End Function


        ''' <summary>
        ''' Compares the stored settings with the new ones. Enabling injects the default LSA when
        ''' Always is set or a default route exists. Disabling removes it. Setting Always on an
        ''' enabled process injects. Clearing Always removes it when no default route exists. The
        ''' two flags are then copied into the stored object.
        ''' </summary>
        Public Sub DefaultInformationConfigured(pConfigured As DefaultOriginate)
            If Not mDefaultInformation.IsEnabled AndAlso pConfigured.IsEnabled Then
                'Default information will be generated according to the settings defined in the configuration
                If pConfigured.AlwaysAdvertise OrElse DefaultRoutesExists() Then
                    InjectDefaultRouteLsa()
                End If
            ElseIf mDefaultInformation.IsEnabled AndAlso Not pConfigured.IsEnabled Then
                'Default information should no longer be generated
                RemoveDefaultRouteLsa()
            ElseIf mDefaultInformation.IsEnabled AndAlso Not mDefaultInformation.AlwaysAdvertise AndAlso pConfigured.AlwaysAdvertise Then
                InjectDefaultRouteLsa()
            ElseIf mDefaultInformation.IsEnabled AndAlso mDefaultInformation.AlwaysAdvertise AndAlso Not pConfigured.AlwaysAdvertise AndAlso Not DefaultRoutesExists() Then
                RemoveDefaultRouteLsa()
            End If

            ' Flags are copied field by field, so the stored object does not refer to the caller's
            ' instance.
            mDefaultInformation.IsEnabled = pConfigured.IsEnabled
            mDefaultInformation.AlwaysAdvertise = pConfigured.AlwaysAdvertise
        End Sub

        ''' <summary>
        ''' Asks the callback whether a default route exists; without a callback the answer is
        ''' False.
        ''' </summary>
        Private Function DefaultRoutesExists() As Boolean
            If mCallback IsNot Nothing Then
                Return mCallback.DefaultRouteExists()
            Else
                Return False
            End If
        End Function

        Private Function IsDefaultLsaInjected() As Boolean
            Dim lIndex As Integer
            Dim lLsa As IOspfLsa
            Try
                For lIndex = 0 To mMyExternalLSAs.Count - 1
                    lLsa = mMyExternalLSAs.Item(lIndex)
                    If lLsa.OspfLsaHeader.LSID.ToString_Renamed = "0.0.0.0" Then
                        Return True
                    End If
                Next lIndex
            Catch
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Only while default information is enabled: a default route that appeared is injected if
        ''' not already, and one that vanished is withdrawn unless Always is set.
        ''' </summary>
        Public Sub DefaultRoutesConfiguredChanged()
            'Default information will be generated according to the settings defined in the configuration
            If DefaultInformation.IsEnabled Then
                Dim lDefaultRoutesExists As Boolean = Me.DefaultRoutesExists
                If lDefaultRoutesExists AndAlso Not IsDefaultLsaInjected() Then
                    InjectDefaultRouteLsa()
                ElseIf Not lDefaultRoutesExists AndAlso Not DefaultInformation.AlwaysAdvertise Then
                    'Default information should no longer be generated
                    RemoveDefaultRouteLsa()
                End If
            End If
        End Sub

        Private Sub InjectDefaultRouteLsa()
            ' To add the default route, the OSPF routing process must have a default route configured in the routing table, 
            ' and you must also enter the default-information originate route-map or default-information originate command for the command to add the default route to the process
            Dim lLsa As IOspfLsa
            Dim lRedistributedRoute = New OspfRedistributedRoute(OspfUtilities.FactoryGetIPSubnet("0.0.0.0", 0), 1, RouteCode.Static,
                OspfRedistributedRoute.RedistributedMetricType.Type2)
            lLsa = OriginateExternalLsa(lRedistributedRoute)
            mExternalLSAsToFlood.Add(lLsa)

            'put the LSA in the database
            If mExternalLSAs.Contains(lLsa, True) Then
                mExternalLSAs.Remove(lLsa, True)
            End If
            mExternalLSAs.Add(lLsa)

            FloodExternalLsas()
            CalculateExternalRoutes() 'add null route
        End Sub

        Private Sub RemoveDefaultRouteLsa()
            Dim lLsa As IOspfLsa
            Dim lIndex As Integer

            'see if the LSA already exists
            For lIndex = 0 To mMyExternalLSAs.Count - 1
                lLsa = mMyExternalLSAs.Item(lIndex)
                If lLsa.OspfLsaHeader.LSID.ToString_Renamed = "0.0.0.0" Then 'default route
                    Exit For
                End If
            Next lIndex

            If lIndex <> mMyExternalLSAs.Count Then
                lLsa.OspfLsaHeader.PoisonLsa()
                'the advertisement has been poisoned by the originator
                mExternalLSAsToFlood.Add(lLsa)
                mExternalLSAs.Remove(lLsa, True)
                mMyExternalLSAs.Remove(lLsa, True)
                FloodExternalLsas()
                CalculateExternalRoutes() 'add null route
            End If
        End Sub

        ''' <summary>
        ''' Replaces every route with a clone carrying the distance for its type (OIA inter-area, O
        ''' intra-area, anything else external) and adds every clone to pChangedRoutes, even when
        ''' its distance did not change. The list is cleared and refilled, so its owners keep the
        ''' same list object.
        ''' </summary>
        Private Sub UpdateAdminDistance(pRoutes As OrderedList, pChangedRoutes As OrderedList)
            Dim lRoute As OspfRoute
            Dim lRoutes As New OrderedList
            Dim lIndex As Integer

            For lIndex = 0 To pRoutes.Count - 1
                lRoute = DirectCast(pRoutes.Item(lIndex), OspfRoute).Clone
                If lRoute.OspfRouteType = OspfRoute.eOspfRouteType.OIA Then
                    lRoute.AdministrativeDistance = mRouteDistances.InterAreaDistance
                ElseIf lRoute.OspfRouteType <> OspfRoute.eOspfRouteType.O Then
                    lRoute.AdministrativeDistance = mRouteDistances.ExternalDistance
                Else
                    lRoute.AdministrativeDistance = mRouteDistances.IntraAreaDistance
                End If
                pChangedRoutes.Add(lRoute)
                lRoutes.Add(lRoute)
            Next

            pRoutes.Clear()
            pRoutes.AddList(lRoutes)

        End Sub

        ''' <summary>
        ''' Shared lock for IOspfAreaEventHandler_UpdateRoutes; it is set by the field initializer,
        ''' so it exists before Initialize runs.
        ''' </summary>
        Private mUpdateRouteLockObject As New Object

    End Class

End Namespace
