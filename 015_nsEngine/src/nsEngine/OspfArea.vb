' Keeps one OSPF area's link-state database and drives its routing. Interface, adjacency and
' designated-router events make the area queue a new router LSA on mFloodList, plus a network LSA
' when it is the designated router, before FloodChangedLsas and TreeChangingEventOccured run. LSAs
' from neighbors enter through UpdateLsas into mLsaPacer, and only its LsasReleased event applies
' them through UpdateLsa. A Dijkstra pass leaves distances, parents and next hops in fields that
' GetNextHop, GetCostToNode and IsNodeReachable read. Initialize must run first, because New
' creates no lists, and owner notifications go through mCallback only when it is set.
Option Explicit On

Imports nsEngine.OspfLsaHeader

Namespace nsEngine

    Partial Friend Class OspfArea
        Implements System.IComparable
        ' <summary>
        ' Implements the IOspfAreaDBProvider interface, which the sub class OspfExchangeState uses
        ' to share its db summary.
        ' </summary>
        Implements IOspfAreaDBProvider
        ' <summary>
        ' Implements the IOspfInterfaceEventHandler interface, which sub-class OspfInterface calls
        ' into this class on its state change events.
        ' </summary>
        Implements IOspfInterfaceEventHandler

        ''' <summary>
        ''' Stored as a Double so the whole unsigned 32-bit range fits; IsValidAreaID accepts 0
        ''' through 4294967295 inclusive, and CompareTo orders areas by this value.
        ''' </summary>
        Private mAreaID As Double
        ''' <summary>
        ''' Interfaces currently taking part in the area. InterfaceProtocolUp adds them and
        ''' InterfaceProtocolDown removes them. A count that rises to 1 raises AreaUp and a count
        ''' that falls to 0 raises AreaDown, while Clear empties the list without either callback.
        ''' </summary>
        Private mInterfaces As OrderedList
        ''' <summary>
        ''' Latest router LSA this area originated. It is replaced on every up, down, cost,
        ''' bandwidth, FULL-adjacency and DR event. Clear poisons it, and it is Nothing whenever the
        ''' area has no interfaces, in which case Checksum returns an empty string.
        ''' </summary>
        Private mMyRouterLsa As OspfRouterLsa
        Private mMyRouterID As IPv4Address
        ''' <summary>
        ''' The five database lists below are picked by FactoryGetLsaList from an LSA's LS type.
        ''' Type-5 externals are not kept here; they come from mCallback.GetExternalLsas, and
        ''' mExternalLSAs holds the NSSA-external type.
        ''' </summary>
        Private mRouterLSAs As OrderedList
        Private mNetworkLSAs As OrderedList
        Private mSummaryLSAs As OrderedList
        Private mAsbSummaryLSAs As OrderedList
        Private mExternalLSAs As OrderedList
        ''' <summary>
        ''' LSAs waiting to be flooded. Each event handler adds to it and then calls
        ''' FloodChangedLsas. InterfaceProtocolDown, when the last interface leaves, and Clear
        ''' replace it with a new Collection rather than emptying it.
        ''' </summary>
        Private mFloodList As Collection
        ''' <summary>
        ''' Configured interface masks. ConfigureInterfaceMask refuses duplicates,
        ''' IsInterfaceCovered tests each in turn, and InterfacesConfiguredExplicitly filters out
        ''' those marked as process configuration.
        ''' </summary>
        Private mInterfaceMasks As OrderedList
        Private mDebug As OspfDebug
        Private mOutputStream As Routing.OutputStream
        ''' <summary>
        ''' Owner of the area. It may be Nothing, so every call through it is guarded, and with no
        ''' owner, FactoryGetLsaList has no type-5 list to return.
        ''' </summary>
        Private mCallback As IOspfAreaEventHandler
        ''' <summary>
        ''' Intra-area routes, searched by exact address and mask text in IsDestinationDescribed and
        ''' emptied by Clear.
        ''' </summary>
        Private mRoutes As OrderedList
        ' <summary>
        ' List of routes summarized on behalf of this area.
        ' </summary>
        Private mSummaryRoutes As OrderedList
        Private mStubType As AreaStubType
        ''' <summary>
        ''' Declared WithEvents so that mLsaPacer_LsasReleased receives the batches this pacer
        ''' releases after UpdateLsas hands it incoming LSAs.
        ''' </summary>
        Private WithEvents mLsaPacer As OspfLsaPacer
        ''' <summary>
        ''' Set from the shared OspfLsaHistory.GetInstance in Initialize rather than created per
        ''' area.
        ''' </summary>
        Private mLsaHistory As OspfLsaHistory
        ' <summary>
        ' Internal area summaries.
        ' </summary>
        Private mInternalSummaries As OrderedList
        ' <summary>
        ' Maintains a list of Summary-Net LSAs that router is actually generating.
        ' </summary>
        Private mMySummaries As OrderedList
        ''' <summary>
        ''' True only while Clear is calling InterfaceDown on each interface, and reset to False as
        ''' soon as the lists are emptied.
        ''' </summary>
        Private mIfBeingCleared As Boolean

        ''' <summary>
        ''' emNone is the default set by Initialize. IsStub1 folds emStub and emTotallyStubby
        ''' together, and IsNssa1 folds emNssa and emNssaTotallyStub together, for the database
        ''' exchange.
        ''' </summary>
        Public Enum AreaStubType
            emNone
            emStub
            emTotallyStubby
            emNssa
            emNssaTotallyStub
        End Enum

        ''' <summary>
        ''' One vertex of the shortest-path tree. mEdges holds, for each entry of mEdgeData, the
        ''' neighbor's index in the vertex array, or -1 when that neighbor is not among the
        ''' candidates. mEdgeData keeps every reported edge so that positions line up for
        ''' GetAddressForEdge. mIsRouter decides whether edge costs are added when leaving this
        ''' vertex.
        ''' </summary>
        Private Structure DijkstraNode
            Dim mID_Renamed As String
            Dim mLsa As IOspfRouteProvider
            Dim mEdges() As Integer
            Dim mEdgesCount As Integer
            Dim mEdgeData() As IDijkstraEdge
            Dim mIsRouter As Boolean
        End Structure

        ''' <summary>
        ''' Results of the last successful CalculateTree, indexed like mTreeNodes. mNextHops is
        ''' filled by CalculateNextHops, and mCalculations is reset by Clear and reported by
        ''' SpfCalculationCount.
        ''' </summary>
        Private mDistances() As Integer
        Private mTreeNodes() As DijkstraNode
        Private mTreeNodesCount As Integer
        Private mParents() As List(Of Integer)
        Private mRootNode As Integer
        Private mNextHops() As List(Of IIPAddress)
        Private mCalculations As Integer


        Private Sub Class_Initialize_Renamed()

        End Sub

        ''' <summary>
        ''' Builds no lists; Initialize must be called before any property or method that touches
        ''' the database, or those fields are still Nothing.
        ''' </summary>
        Public Sub New()

            Class_Initialize_Renamed()
        End Sub

        ''' <summary>
        ''' Releases everything through Terminate when the object is torn down.
        ''' </summary>
        Private Sub Class_Terminate_Renamed()

            Terminate()
        End Sub

        ''' <summary>
        ''' Validates all three arguments first, raising error 5 with the method name, so a failed
        ''' call leaves earlier state unchanged. A successful call replaces every list with a new
        ''' empty one and resets the stub type to emNone, so calling it again discards the database.
        ''' </summary>
        Public Sub Initialize(ByVal pAreaID As Double, ByVal pDebugSettings As OspfDebug, ByVal pOutputStream As Routing.OutputStream)

            If Not IsValidAreaID(pAreaID) Then Err.Raise(5, "OspfArea::Initialize()", "Parameter pAreaID is not valid.")
            If pDebugSettings Is Nothing Then Err.Raise(5, "OspfArea::Initialize()", "Parameter pDebugSettings must be set to an instance of an Object.")
            If pOutputStream Is Nothing Then Err.Raise(5, "OspfArea::Initialize()", "Parameter pOutputStream must be set to an instance of an Object.")

            mAreaID = pAreaID
            mInterfaces = New OrderedList
            mRouterLSAs = New OrderedList
            mNetworkLSAs = New OrderedList
            mSummaryLSAs = New OrderedList
            mAsbSummaryLSAs = New OrderedList
            mExternalLSAs = New OrderedList
            mFloodList = New Collection
            mInterfaceMasks = New OrderedList
            mDebug = pDebugSettings
            mOutputStream = pOutputStream
            mRoutes = New OrderedList
            mSummaryRoutes = New OrderedList
            mMySummaries = New OrderedList
            mLsaPacer = New OspfLsaPacer
            mLsaHistory = OspfLsaHistory.GetInstance
            mInternalSummaries = New OrderedList

            mStubType = AreaStubType.emNone

        End Sub

        ''' <summary>
        ''' Drops every reference, including the callback. After this call, any member that touches
        ''' a list or the flood collection would dereference Nothing, so the object must not be used
        ''' again.
        ''' </summary>
        Public Sub Terminate()

            mInterfaces = Nothing
            mMyRouterID = Nothing
            mMyRouterLsa = Nothing
            mRouterLSAs = Nothing
            mNetworkLSAs = Nothing
            mSummaryLSAs = Nothing
            mAsbSummaryLSAs = Nothing
            mExternalLSAs = Nothing
            mFloodList = Nothing
            mInterfaceMasks = Nothing
            mRoutes = Nothing
            mSummaryRoutes = Nothing
            mMySummaries = Nothing
            mLsaPacer = Nothing
            mLsaHistory = Nothing
            mInternalSummaries = Nothing
            mDebug = Nothing
            mOutputStream = Nothing
            mCallback = Nothing

        End Sub

        Public ReadOnly Property AreaID() As Double
            Get
                AreaID = mAreaID
            End Get
        End Property

        Public ReadOnly Property Interfaces() As OrderedList
            Get
                Interfaces = mInterfaces
            End Get
        End Property

        Friend ReadOnly Property InterfaceMasks() As OrderedList
            Get
                InterfaceMasks = mInterfaceMasks
            End Get
        End Property

        Public ReadOnly Property RouterLSAs() As OrderedList
            Get
                RouterLSAs = mRouterLSAs
            End Get
        End Property

        Public ReadOnly Property NetworkLSAs() As OrderedList
            Get
                NetworkLSAs = mNetworkLSAs
            End Get
        End Property

        Public ReadOnly Property SummaryLSAs() As OrderedList
            Get
                SummaryLSAs = mSummaryLSAs
            End Get
        End Property

        Public ReadOnly Property AsbSummaryLsas() As OrderedList
            Get
                AsbSummaryLsas = mAsbSummaryLSAs
            End Get
        End Property

        Public ReadOnly Property ExternalLsas() As OrderedList
            Get
                ExternalLsas = mExternalLSAs
            End Get
        End Property

        Public WriteOnly Property Callback() As IOspfAreaEventHandler
            Set(ByVal pValue As IOspfAreaEventHandler)
                mCallback = pValue
            End Set
        End Property

        Public ReadOnly Property IsStub() As Boolean
            Get
                IsStub = (mStubType = AreaStubType.emStub)
            End Get
        End Property

        Public ReadOnly Property IsTotallyStub() As Boolean
            Get
                IsTotallyStub = (mStubType = AreaStubType.emTotallyStubby)
            End Get
        End Property

        Public ReadOnly Property IsNssa() As Boolean
            Get
                IsNssa = (mStubType = AreaStubType.emNssa)
            End Get
        End Property

        Public ReadOnly Property IsNssaTotallyStub() As Boolean
            Get
                IsNssaTotallyStub = (mStubType = AreaStubType.emNssaTotallyStub)
            End Get
        End Property

        Public ReadOnly Property StubType() As AreaStubType
            Get
                StubType = mStubType
            End Get
        End Property

        Public ReadOnly Property SummarizedRoutes() As OrderedList
            Get
                SummarizedRoutes = mSummaryRoutes
            End Get
        End Property

        Public ReadOnly Property SpfCalculationCount() As Integer
            Get
                SpfCalculationCount = mCalculations
            End Get
        End Property

        ''' <summary>
        ''' Read from the current self-originated router LSA; an empty string means no router LSA
        ''' has been originated or its header is missing.
        ''' </summary>
        Public ReadOnly Property Checksum() As String
            Get

                If Not mMyRouterLsa Is Nothing AndAlso _
                  Not mMyRouterLsa.LsaHeader Is Nothing Then
                    Checksum = mMyRouterLsa.LsaHeader.Checksum
                Else
                    Checksum = String.Empty
                End If

            End Get
        End Property

        Public ReadOnly Property FloodListLength() As Integer
            Get
                FloodListLength = mFloodList.Count()
            End Get
        End Property

        Public ReadOnly Property InternalSummaries() As OrderedList
            Get
                InternalSummaries = mInternalSummaries
            End Get
        End Property

        Public ReadOnly Property IntraAreaRoutes() As OrderedList
            Get
                IntraAreaRoutes = mRoutes
            End Get
        End Property

        ''' <summary>
        ''' Builds a new list on each call with the masks whose IsProcessConfig is False. Adding to
        ''' or removing from the result does not change mInterfaceMasks, but the mask objects are
        ''' shared.
        ''' </summary>
        Public ReadOnly Property InterfacesConfiguredExplicitly() As OrderedList
            Get

                Dim lIM As IInterfaceMask

                Dim lList As OrderedList
                Dim liIndex As Integer

                lList = New OrderedList

                For liIndex = 0 To mInterfaceMasks.Count - 1
                    lIM = mInterfaceMasks.Item(liIndex)
                    If Not lIM.IsProcessConfig() Then
                        lList.Add(lIM)
                    End If
                Next

                InterfacesConfiguredExplicitly = lList

            End Get
        End Property

        Private ReadOnly Property AreaID1() As Double Implements IOspfAreaDBProvider.AreaID
            Get
                AreaID1 = mAreaID
            End Get
        End Property

        ''' <summary>
        ''' The exchange side sees NSSA as one case, so both emNssa and emNssaTotallyStub answer
        ''' True here.
        ''' </summary>
        Private ReadOnly Property IsNssa1() As Boolean Implements IOspfAreaDBProvider.IsNssa
            Get
                IsNssa1 = (IsNssa Or IsNssaTotallyStub)
            End Get
        End Property

        ''' <summary>
        ''' Likewise, both emStub and emTotallyStubby answer True here, while emNone and the NSSA
        ''' kinds answer False.
        ''' </summary>
        Private ReadOnly Property IsStub1() As Boolean Implements IOspfAreaDBProvider.IsStub
            Get
                IsStub1 = (IsStub Or IsTotallyStub)
            End Get
        End Property

        ''' <summary>
        ''' Acts only for an interface that is Down or Loopback and not yet in the area; otherwise
        ''' the call does nothing. The order matters: the interface joins mInterfaces and gets this
        ''' area as its callback before InterfaceUp, so events it raises during start-up reach this
        ''' class, and the router LSA is originated only after the interface is listed.
        ''' </summary>
        Friend Sub InterfaceProtocolUp(ByVal pInterface As IOspfInterface, ByVal pProcessID As Double, ByVal pRouterID As IPv4Address)

            If (pInterface.State = OspfBaseInterface.eOspfInterfaceState.emDown Or pInterface.State = OspfBaseInterface.eOspfInterfaceState.emLoopback) And Not mInterfaces.Contains(pInterface, True) Then

                If mMyRouterID Is Nothing OrElse mMyRouterID.ToString_Renamed() = "0.0.0.0" Then
                    mMyRouterID = pRouterID.Clone()
                End If

                mInterfaces.Add(pInterface)
                pInterface.Callback = Me
                pInterface.InterfaceUp(Me, pProcessID, pRouterID)

                mMyRouterLsa = OriginateRouterLsa(Nothing)

                mFloodList.Add(mMyRouterLsa)
                Me.FloodChangedLsas()

                ' A count of exactly 1 means this is the first interface, so the owner hears
                ' AreaUp once per transition from empty.
                If mInterfaces.Count = 1 Then
                    If Not mCallback Is Nothing Then mCallback.AreaUp(Me)
                End If

                TreeChangingEventOccured()

            End If

        End Sub

        ''' <summary>
        ''' Does nothing for an interface that is not in the area. The router LSA is originated with
        ''' pInterface passed in while it is still listed, then flooded, and only then is the
        ''' interface removed and told to go down before the tree is recomputed.
        ''' </summary>
        Friend Sub InterfaceProtocolDown(ByVal pInterface As IOspfInterface)

            If mInterfaces.Contains(pInterface, True) Then

                mMyRouterLsa = OriginateRouterLsa(pInterface)

                mFloodList.Add(mMyRouterLsa)
                Me.FloodChangedLsas()
                mInterfaces.Remove(pInterface, True)
                pInterface.InterfaceDown()
                TreeChangingEventOccured()

                ' When the last interface leaves, the router, network, summary and NSSA-external
                ' lists are emptied, the flood queue and router LSA are dropped, and AreaDown is
                ' raised after the router ID is cleared.
                If mInterfaces.Count = 0 Then
                    mRouterLSAs.Clear()
                    mNetworkLSAs.Clear()
                    mSummaryLSAs.Clear()
                    mExternalLSAs.Clear()
                    mFloodList = New Collection
                    mMyRouterLsa = Nothing
                    ' Clear the MyRouterID as it is possible that when this area comes back online
                    '   a new interface will become prioritized to be the router.
                    '   If this were the case another area can come to be the MyRouterID.
                    mMyRouterID = Nothing
                    If Not mCallback Is Nothing Then mCallback.AreaDown(Me)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Inclusive bounds: 0 and 4294967295 pass, while -1 and 4294967296 fail.
        ''' </summary>
        Public Function IsValidAreaID(ByVal pAreaID As Double) As Boolean

            If pAreaID >= 0 And pAreaID <= 4294967295.0# Then
                IsValidAreaID = True
            Else
                IsValidAreaID = False
            End If

        End Function

        ''' <summary>
        ''' Returns True only when the mask was added; a mask the list already contains leaves the
        ''' list untouched and returns False.
        ''' </summary>
        Public Function ConfigureInterfaceMask(ByVal pInterfaceMask As IInterfaceMask) As Boolean

            Dim lReturnValue As Boolean

            If Not mInterfaceMasks.Contains(pInterfaceMask, True) Then
                mInterfaceMasks.Add(pInterfaceMask)
                lReturnValue = True
            End If

            ConfigureInterfaceMask = lReturnValue

        End Function

        ''' <summary>
        ''' Four cases: a known summary being disabled is removed and a null route marked for
        ''' removal is pushed to the owner; an unknown summary being enabled is added and a null
        ''' route is pushed; enabling a known summary or disabling an unknown one does nothing.
        ''' </summary>
        Friend Sub ConfigureSummary(ByVal pSummary As OspfSummary, ByVal pValue As Boolean)

            Dim lRoute As OspfRoute
            Dim lRoutes As OrderedList


            If mInternalSummaries.Contains(pSummary, True) Then
                If Not pValue Then
                    'The metric is not tied to the summary link, so just need to
                    '   remove the summary from the database.

                    If Not mCallback Is Nothing Then
                        ' Passes the stored instance, not the argument, and does so before the
                        ' Remove below, which would otherwise leave nothing to report.
                        mCallback.SummaryRemoved(Me, mInternalSummaries.Item(mInternalSummaries.IndexOf(pSummary, True)))
                    End If

                    mInternalSummaries.Remove(pSummary, True)

                    lRoute = OspfUtilities.GetNullSummaryRoute(pSummary)
                    lRoute.MarkForRemoval()
                    lRoutes = New OrderedList
                    lRoutes.Add(lRoute)

                    If Not mCallback Is Nothing Then mCallback.UpdateRoutes(Me, lRoutes)

                End If
            ElseIf pValue Then
                mInternalSummaries.Add(pSummary)
                If Not mCallback Is Nothing Then mCallback.SummaryAdded(Me, pSummary)
                lRoute = OspfUtilities.GetNullSummaryRoute(pSummary)
                lRoutes = New OrderedList
                lRoutes.Add(lRoute)
                If Not mCallback Is Nothing Then mCallback.UpdateRoutes(Me, lRoutes)
            End If

        End Sub

        ''' <summary>
        ''' Setting the current type again is a no-op. Any change empties the ASBR-summary list and
        ''' notifies the owner. Interfaces are reset only when moving to or from emNone: emNone to
        ''' emNssa resets every interface, while emStub to emTotallyStubby does not.
        ''' </summary>
        Public Sub ConfigureStub(ByVal pValue As AreaStubType)

            Dim lIFace As IOspfInterface
            Dim lIdx As Integer
            Dim lRunSpfCalc As Boolean

            If mStubType <> pValue Then
                If mStubType = AreaStubType.emNone Or pValue = AreaStubType.emNone Then lRunSpfCalc = True
                mStubType = pValue
                mAsbSummaryLSAs.Clear()
                If Not mCallback Is Nothing Then mCallback.StubChangedState(Me)
                If lRunSpfCalc Then
                    For lIdx = 0 To mInterfaces.Count - 1
                        lIFace = mInterfaces.Item(lIdx)
                        lIFace.ResetInterface()
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns True at the first mask that covers the interface; with no masks configured the
        ''' result is False.
        ''' </summary>
        Public Function IsInterfaceCovered(ByVal pInterface As IOspfInterface) As Boolean

            Dim lMask As IInterfaceMask
            Dim lIdx As Integer

            For lIdx = 0 To mInterfaceMasks.Count - 1
                lMask = mInterfaceMasks.Item(lIdx)
                If lMask.Covers(pInterface) Then
                    IsInterfaceCovered = True
                    Exit For
                End If
            Next

        End Function

        ''' <summary>
        ''' Looks only at the first summary with the same LSID and mask text. The result is True
        ''' only when pLsa's advertising router compares as exactly -1 against the stored one; an
        ''' equal router, a higher router or no match gives False.
        ''' </summary>
        Public Function BetterSummaryExists(ByVal pLsa As OspfSummaryNetLsa) As Boolean

            Dim lIP As Integer
            Dim lSummaryLsa As OspfSummaryNetLsa

            For lIP = 0 To mSummaryLSAs.Count - 1
                lSummaryLsa = mSummaryLSAs.Item(lIP)
                If lSummaryLsa.LsaHeader.LSID.ToString_Renamed() = pLsa.LsaHeader.LSID.ToString_Renamed() AndAlso _
                   lSummaryLsa.Mask.ToString_Renamed() = pLsa.Mask.ToString_Renamed() Then
                    If pLsa.LsaHeader.AdvertisingRouter.CompareTo(lSummaryLsa.LsaHeader.AdvertisingRouter) = -1 Then
                        BetterSummaryExists = True
                    End If
                    Exit For
                End If
            Next

        End Function

        ''' <summary>
        ''' Linear search of the list chosen by LS type, returning the first entry whose CompareTo
        ''' gives 0. The result is Nothing when nothing matches or when the type-5 list is
        ''' unavailable because there is no callback, and an unknown type throws from
        ''' FactoryGetLsaList.
        ''' </summary>
        Public Function GetLsa(ByVal pLsa As IOspfLsa) As IOspfLsa

            Dim lList As OrderedList
            Dim lLsa As IOspfLsa
            Dim lIdx As Integer

            lList = FactoryGetLsaList(pLsa.OspfLsaHeader.LSType)

            If Not lList Is Nothing Then
                For lIdx = 0 To lList.Count - 1
                    lLsa = lList.Item(lIdx)
                    If lLsa.CompareTo(pLsa) = 0 Then
                        GetLsa = lLsa
                        Exit For
                    End If
                Next
            Else
                GetLsa = Nothing
            End If

        End Function

        ''' <summary>
        ''' Matches on LSID and advertising router. The V3 link ID is compared only when both
        ''' headers carry one; if either lacks it, the first LSID and router match is returned. For
        ''' example, a v2 header with no link ID matches the first entry with the same pair.
        ''' </summary>
        Public Function GetLsaFromHeader(ByVal pLsaHeader As OspfLsaHeader) As IOspfLsa

            Dim lList As OrderedList
            Dim lLsa As IOspfLsa
            Dim lIdx As Integer

            lList = FactoryGetLsaList(pLsaHeader.LSType)

            If Not lList Is Nothing Then
                For lIdx = 0 To lList.Count - 1
                    lLsa = lList.Item(lIdx)
                    If lLsa.OspfLsaHeader.LSID.CompareTo(pLsaHeader.LSID) = 0 And lLsa.OspfLsaHeader.AdvertisingRouter.CompareTo(pLsaHeader.AdvertisingRouter) = 0 Then
                        If Not pLsaHeader.V3LinkID Is Nothing AndAlso Not lLsa.OspfLsaHeader.V3LinkID Is Nothing Then
                            If lLsa.OspfLsaHeader.V3LinkID.ToString_Renamed() = pLsaHeader.V3LinkID.ToString_Renamed() Then
                                GetLsaFromHeader = lLsa
                                Exit For
                            End If
                        Else
                            GetLsaFromHeader = lLsa
                            Exit For
                        End If
                    End If
                Next
            Else
                GetLsaFromHeader = Nothing
            End If

        End Function

        ''' <summary>
        ''' Orders areas numerically by ID, so an OrderedList of areas places area 0 before area 10.
        ''' </summary>
        Public Function CompareTo(ByVal pObject As OspfArea) As Integer

            If mAreaID < pObject.mAreaID Then
                CompareTo = -1
            ElseIf mAreaID > pObject.mAreaID Then
                CompareTo = 1
            Else
                CompareTo = 0
            End If

        End Function

        ''' <summary>
        ''' Casts the argument with CType, so passing anything other than an OspfArea raises
        ''' InvalidCastException.
        ''' </summary>
        Private Function CompareTo1(ByVal pObject As Object) As Integer Implements System.IComparable.CompareTo

            CompareTo1 = CompareTo(CType(pObject, OspfArea))

        End Function

        Private Function GetDatabaseSummary() As UnorderedList Implements IOspfAreaDBProvider.GetDatabaseSummary
            GetDatabaseSummary = GetLsaDatabaseSummary()
        End Function

        Private Function GetLsa1(ByVal pLsaHeader As OspfLsaHeader) As IOspfLsa Implements IOspfAreaDBProvider.GetLsa
            GetLsa1 = GetLsaFromHeader(pLsaHeader)
        End Function

        ''' <summary>
        ''' Type-5 requests are answered by the owner, because those LSAs are not kept in this area.
        ''' </summary>
        Private Sub SendRequestedExternalLsas(ByVal pLsaList As Collection) Implements IOspfAreaDBProvider.SendRequestedExternalLsas
            If Not mCallback Is Nothing Then mCallback.SendRequestedExternalLsas(Me, pLsaList)
        End Sub

        Private Sub UpdateExternalLsas(ByVal pLsaList As UnorderedList) Implements IOspfAreaDBProvider.UpdateExternalLsas

            If Not mCallback Is Nothing Then mCallback.UpdateExternalLsas(pLsaList)

        End Sub

        ''' <summary>
        ''' The Collection is 1-based. Each LSA from an update packet is handed to the pacer instead
        ''' of being applied at once; mLsaPacer_LsasReleased applies them later in batches.
        ''' </summary>
        Private Sub UpdateLsas(ByVal pLsaList As Collection) Implements IOspfAreaDBProvider.UpdateLsas
            Dim lLsa As IOspfLsa
            Dim lIndex As Integer

            'Need to look at the lsas that are on the update packet and pace those out as well.

            For lIndex = 1 To pLsaList.Count
                lLsa = pLsaList(lIndex)
                mLsaPacer.PaceLsa(lLsa)
            Next

        End Sub

        'to generate event on Interface Change execute on exchange start
        Private Sub AdjacencyChange1(ByVal pInterface As IOspfInterface, ByVal pNeighbor As String, ByVal pFrom As String, ByVal pTo As String, ByVal pReason As String) Implements IOspfInterfaceEventHandler.AdjacencyChange
            AdjacencyChange(pInterface, pNeighbor, pFrom, pTo, pReason)
        End Sub

        ''' <summary>
        ''' Unlike the up and down paths, the tree is recomputed here before FloodChangedLsas runs.
        ''' </summary>
        Private Sub BandwidthChanged(ByVal pInterface As IOspfInterface) Implements IOspfInterfaceEventHandler.BandwidthChanged

            mMyRouterLsa = OriginateRouterLsa(Nothing)

            mFloodList.Add(mMyRouterLsa)
            TreeChangingEventOccured()
            Me.FloodChangedLsas()

        End Sub

        Private Sub CostChanged(ByVal pInterface As IOspfInterface) Implements IOspfInterfaceEventHandler.CostChanged

            mMyRouterLsa = OriginateRouterLsa(Nothing)
            mFloodList.Add(mMyRouterLsa)
            TreeChangingEventOccured()
            Me.FloodChangedLsas()

        End Sub

        Private Sub DRChanged(ByVal pInterface As IOspfInterface, ByVal pOldValue As String) Implements IOspfInterfaceEventHandler.DRChanged

            InterfaceDRChanged(pInterface, pOldValue)

        End Sub

        ''' <summary>
        ''' Every state change is forwarded to the owner, but only moves into or out of "FULL"
        ''' reoriginate LSAs. For example, "2WAY" to "EXSTART" is forwarded and nothing else
        ''' happens. A network LSA is added only when this interface is DR and has at least one full
        ''' neighbor. Exceptions are logged rather than raised to the interface.
        ''' </summary>
        Private Sub AdjacencyChange(ByVal pInterface As IOspfInterface, ByVal pNeighbor As String, ByVal pFrom As String, ByVal pTo As String, ByVal pReason As String)

            Try

                If Not mCallback Is Nothing Then mCallback.AdjacencyChange(pInterface, pNeighbor, pFrom, pTo, pReason)

                If pFrom = "FULL" Or pTo = "FULL" Then

                    mMyRouterLsa = OriginateRouterLsa(Nothing)
                    mFloodList.Add(mMyRouterLsa)

                    If pInterface.IsDesignatedRouter() Then
                        If pInterface.FullNeighborsExist() Then
                            Dim lNetLsa As IOspfLsa
                            lNetLsa = OriginateNetworkLsa(pInterface)
                            mFloodList.Add(lNetLsa)
                        ElseIf mDebug.DebugAll Or mDebug.DatabaseTimers Then
                            mOutputStream.OutputDebug(OspfDebugMessages.GetNoFullNbrs(pInterface.Name))
                        End If
                    End If

                    TreeChangingEventOccured()
                    FloodChangedLsas()

                End If

            Catch ex As Exception
                Common.NetSimLogError("OspfArea::AdjacencyChange", ex.ToString())
            End Try

        End Sub

        ''' <summary>
        ''' The poisoned router LSA is flooded while the interfaces are still listed, before each
        ''' interface is told to go down. The lists are then emptied, including ASBR summaries, own
        ''' summaries and routes, and the SPF counter is reset. No AreaDown callback is raised and
        ''' no per-interface router LSA is originated.
        ''' </summary>
        Friend Sub Clear()

            Dim lIdx As Integer
            Dim lIFace As IOspfInterface

            If mDebug.DebugAll Or mDebug.Events Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetFlushLinkStates(CInt(mAreaID)))
            End If

            If Not mMyRouterLsa Is Nothing Then mMyRouterLsa.LsaHeader.PoisonLsa()

            mFloodList.Add(mMyRouterLsa)
            FloodChangedLsas()

            mIfBeingCleared = True

            For lIdx = 0 To mInterfaces.Count - 1
                lIFace = mInterfaces.Item(lIdx)
                lIFace.InterfaceDown()
            Next

            mInterfaces.Clear()
            mRouterLSAs.Clear()
            mNetworkLSAs.Clear()
            mSummaryLSAs.Clear()
            mAsbSummaryLSAs.Clear()
            mExternalLSAs.Clear()
            mMySummaries.Clear()
            mRoutes.Clear()
            mFloodList = New Collection
            mMyRouterLsa = Nothing
            mMyRouterID = Nothing
            mCalculations = 0

            mIfBeingCleared = False

        End Sub

        ''' <summary>
        ''' True at the first interface in the area that reports full neighbors, and False when
        ''' there are none. An exception is logged and the value set so far is returned.
        ''' </summary>
        Private Function FullNeighborsExist() As Boolean

            Dim lIdx As Integer
            Dim lIFace As IOspfInterface

            Try

                For lIdx = 0 To mInterfaces.Count - 1
                    lIFace = mInterfaces.Item(lIdx)
                    If lIFace.FullNeighborsExist() Then
                        FullNeighborsExist = True
                        Exit For
                    End If
                Next

            Catch ex As Exception
                Common.NetSimLogError("OspfArea::FullNeighborsExist()", ex.ToString())
            End Try

        End Function

        ''' <summary>
        ''' With full neighbors anywhere in the area, a new router LSA is queued, and a network LSA
        ''' too if this interface is DR with any neighbor. If this interface was the old DR, the
        ''' network LSA whose LSID equals its address is poisoned, flooded and removed. Without full
        ''' neighbors, only the old-DR cleanup runs, matching by advertising router; the queued LSAs
        ''' wait for the next FloodChangedLsas call.
        ''' </summary>
        Private Sub InterfaceDRChanged(ByVal pInterface As IOspfInterface, ByVal pOldValue As String)

            Try

                Dim lNetLsa As IOspfLsa
                Dim lNet As Integer

                If FullNeighborsExist() Then

                    mMyRouterLsa = OriginateRouterLsa(Nothing)

                    mFloodList.Add(mMyRouterLsa)

                    If pInterface.IsDesignatedRouter And pInterface.NeighborCount > 0 Then
                        lNetLsa = OriginateNetworkLsa(pInterface)
                        If mDebug.DebugAll Then
                            mOutputStream.OutputDebug(pInterface.RouterID.ToString_Renamed() & ": dr changed creating net lsa " & pInterface.Address.ToString_Renamed())
                        End If
                        mFloodList.Add(lNetLsa)
                    End If

                    If pOldValue = pInterface.Address.ToString_Renamed() Then
                        ' Need to poison the network connected to this interface, since this is
                        '   no longer the Designated Router and it is unknown who is.
                        For lNet = 0 To mNetworkLSAs.Count - 1
                            lNetLsa = mNetworkLSAs.Item(lNet)
                            If lNetLsa.OspfLsaHeader.LSID.ToString_Renamed() = pInterface.Address.ToString_Renamed() Then
                                ' Found the network connected to this interface.
                                If mDebug.DebugAll Then
                                    mOutputStream.OutputDebug(pInterface.RouterID.ToString_Renamed() & ": dr change poisoning net lsa " & pInterface.Address.ToString_Renamed())
                                End If
                                lNetLsa.OspfLsaHeader.PoisonLsa()
                                mFloodList.Add(lNetLsa)
                                ' Removing inside the For loop is followed immediately by Exit
                                ' For, so the shifted indexes are never read.
                                mNetworkLSAs.Remove(lNetLsa, True)
                                Exit For
                            End If
                        Next
                    End If

                    TreeChangingEventOccured()

                    FloodChangedLsas()

                Else
                    'This section of the routine should keep the device from receiving
                    '   network link state advertisements when it is not the designated
                    '   router and it recognizes that the old designated router has
                    '   gone down.
                    If pOldValue = pInterface.Address.ToString_Renamed() Then
                        ' Need to find the network that was connected to the interface.
                        For lNet = 0 To mNetworkLSAs.Count - 1
                            lNetLsa = mNetworkLSAs.Item(lNet)
                            If lNetLsa.OspfLsaHeader.AdvertisingRouter.ToString_Renamed() = pInterface.RouterID.ToString_Renamed() Then
                                ' Poison the network connected to the interface
                                lNetLsa.OspfLsaHeader.PoisonLsa()
                                mFloodList.Add(lNetLsa)
                                ' Matches the first network LSA advertised by this interface's
                                ' router ID, not by interface address as in the other branch, and
                                ' stops after one.
                                mNetworkLSAs.Remove(lNetLsa, True)
                                Exit For
                            End If
                        Next
                    ElseIf pInterface.IsDesignatedRouter() Then
                        If mDebug.DebugAll Or mDebug.DatabaseTimers Then
                            mOutputStream.OutputDebug(OspfDebugMessages.GetNoFullNbrs(pInterface.Name))
                        End If
                    End If
                End If

            Catch ex As Exception
                Common.NetSimLogError("OspfArea::InterfaceDRChanged()", ex.ToString())

            End Try

        End Sub

        Private Sub SendPacket(ByVal pInterface As IOspfInterface, ByVal pPacket As IOspfPacket) Implements IOspfInterfaceEventHandler.SendPacket

            If Not mCallback Is Nothing Then mCallback.SendPacket(Me, pInterface, pPacket)

        End Sub

        ''' <summary>
        ''' Existing entry absent: a poisoned LSA is dropped, a self-originated one is ignored, and
        ''' anything else is stored and flooded. Existing entry from this router: if the received
        ''' copy is newer, our stored copy's sequence number is pushed past it and reflooded.
        ''' Existing entry from another router: if newer, it replaces the old one, but a poisoned
        ''' one is flooded without being stored. With no router ID set, an existing entry is left
        ''' alone.
        ''' </summary>
        Private Sub UpdateLsa(ByVal pLsa As IOspfLsa)
            ' <summary>
            ' This routine processes the updates mLsaPacer component overwise known
            ' as "LSA pacing".
            ' </summary>
            ' <remarks>
            ' We are processing the link state requests this way to prevent the condition
            ' where a large volume of routes/LSAs will cause the device to not respond to 
            ' successive OSPF hellos.
            ' </remarks>

            Dim lList As OrderedList
            Dim lOldLsa As IOspfLsa

            lList = FactoryGetLsaList(pLsa.OspfLsaHeader.LSType)

            lOldLsa = GetLsa(pLsa)

            If lOldLsa Is Nothing Then
                If Not pLsa.OspfLsaHeader.IsPoisoned Then
                    If Not mMyRouterID Is Nothing AndAlso pLsa.OspfLsaHeader.AdvertisingRouter.CompareTo(mMyRouterID) = 0 Then
                        ' Do nothing.  Match found.
                    Else
                        lList.Add(pLsa)
                        mFloodList.Add(pLsa)

                        ' A received summary with the same LSID as one of ours, where our
                        ' advertising router compares lower, makes us flush our own: a poisoned
                        ' clone is removed from the database and flooded, while the unpoisoned
                        ' original stays in mMySummaries.
                        If pLsa.OspfLsaHeader.LSType = OspfLsaHeader.eOspfLsaType.emSummary Then
                            Dim lSumNet As OspfSummaryNetLsa
                            Dim lIndex As Integer
                            ' When receiving Summary LSAs, need to override the
                            '   route if the route is to be poisoned and the Summary originates
                            '   from a router with a higher ID than my own.
                            For lIndex = 0 To mMySummaries.Count - 1
                                lSumNet = mMySummaries.Item(lIndex)
                                If lSumNet.LsaHeader.LSID.CompareTo(pLsa.OspfLsaHeader.LSID) = 0 Then
                                    If lSumNet.LsaHeader.AdvertisingRouter.CompareTo(pLsa.OspfLsaHeader.AdvertisingRouter) < 0 Then
                                        ' Rogue summary found
                                        lSumNet = lSumNet.Clone()
                                        lSumNet.LsaHeader.PoisonLsa()
                                        If lList.Contains(lSumNet, True) Then
                                            lList.Remove(lSumNet, True)
                                        End If
                                        mFloodList.Add(lSumNet)
                                    End If
                                    Exit For
                                End If
                            Next lIndex
                        End If
                    End If
                End If
            ElseIf Not mMyRouterID Is Nothing Then
                If mMyRouterID.ToString_Renamed() = pLsa.OspfLsaHeader.AdvertisingRouter.ToString_Renamed() Then
                    'The lsa that is received is originated by this same router. It is
                    '   not an lsa to update.  Need to check the sequence number and
                    '   determine if the originating router needs to override it.
                    If pLsa.OspfLsaHeader.IsNewerThan(lOldLsa.OspfLsaHeader) Then
                        ' Worked example: received sequence 7 against our 5 sets ours to 8; if the
                        ' received copy counts as newer with a sequence not above ours, for
                        ' example 5 against 5, ours simply becomes 6.
                        If pLsa.OspfLsaHeader.LSSequenceNumber > lOldLsa.OspfLsaHeader.LSSequenceNumber Then
                            lOldLsa.OspfLsaHeader.LSSequenceNumber = _
                                pLsa.OspfLsaHeader.LSSequenceNumber + 1
                        Else
                            lOldLsa.OspfLsaHeader.LSSequenceNumber = _
                                lOldLsa.OspfLsaHeader.LSSequenceNumber + 1
                        End If
                        mFloodList.Add(lOldLsa)
                    End If
                ElseIf pLsa.OspfLsaHeader.IsNewerThan(lOldLsa.OspfLsaHeader) Then
                    'A new LS is found that is newer, so need to remove the old from the database
                    '   then add the new lsa.
                    lList.Remove(lOldLsa, True)
                    If Not pLsa.OspfLsaHeader.IsPoisoned Then lList.Add(pLsa)
                    mFloodList.Add(pLsa)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Collects clones of every stored header, in the order router, network, summary,
        ''' ASBR-summary and NSSA-external, followed by the owner's type-5 headers when a callback
        ''' exists. The exchange state works on these clones, not on the stored headers.
        ''' </summary>
        Private Function GetLsaDatabaseSummary() As UnorderedList

            Dim lList As UnorderedList
            Dim liIndex As Int32
            Dim lLsa As IOspfLsa

            lList = New UnorderedList

            For liIndex = 0 To mRouterLSAs.Count - 1
                lLsa = mRouterLSAs.Item(liIndex)
                lList.Add(lLsa.OspfLsaHeader.Clone)
            Next

            For liIndex = 0 To mNetworkLSAs.Count - 1
                lLsa = mNetworkLSAs.Item(liIndex)
                lList.Add(lLsa.OspfLsaHeader.Clone)
            Next

            For liIndex = 0 To mSummaryLSAs.Count - 1
                lLsa = mSummaryLSAs.Item(liIndex)
                lList.Add(lLsa.OspfLsaHeader.Clone)
            Next

            For liIndex = 0 To mAsbSummaryLSAs.Count - 1
                lLsa = mAsbSummaryLSAs.Item(liIndex)
                lList.Add(lLsa.OspfLsaHeader.Clone)
            Next

            For liIndex = 0 To mExternalLSAs.Count - 1
                lLsa = mExternalLSAs.Item(liIndex)
                lList.Add(lLsa.OspfLsaHeader.Clone)
            Next

            If Not mCallback Is Nothing Then
                Dim lExtLsas As OrderedList
                lExtLsas = mCallback.GetExternalLsas(Me)
                If Not lExtLsas Is Nothing Then
                    For liIndex = 0 To lExtLsas.Count - 1
                        lLsa = lExtLsas.Item(liIndex)
                        lList.Add(lLsa.OspfLsaHeader.Clone)
                    Next
                End If
            End If

            GetLsaDatabaseSummary = lList

        End Function

        ''' <summary>
        ''' A non-empty interface name returns the output of the first interface whose name matches
        ''' exactly, or an empty string if none does. Otherwise the outputs of all interfaces are
        ''' concatenated in list order.
        ''' </summary>
        Public Function ShowNeighbors(Optional ByVal pIndention As String = "", Optional ByVal pInterfaceName As String = "", Optional ByVal pDetail As Boolean = False) As String

            ' CRLF has to be in the individual interfaces
            ' or you have different header information for each
            ' neighbor.

            Dim liIFace As Int32
            Dim lReturnString As String
            Dim lIface As IOspfInterface
            Dim lTmp As String

            lReturnString = String.Empty

            If Len(pInterfaceName) Then
                For liIFace = 0 To mInterfaces.Count - 1
                    lIface = mInterfaces.Item(liIFace)
                    If lIface.Name = pInterfaceName Then
                        lReturnString = lIface.ShowNeighbors(pIndention, pDetail)
                        Exit For
                    End If
                Next
            Else
                For liIFace = 0 To mInterfaces.Count - 1
                    lIface = mInterfaces.Item(liIFace)

                    'Add the interface head here so we can show the area information.
                    '   Dont add a blank line to the return string, as the blank line
                    '   already has a CRLF attached to it.

                    ' Now time to check to see if any of this interfaces neighbors are
                    '   interacting with the router.

                    lTmp = lIface.ShowNeighbors(pIndention, pDetail)
                    lReturnString += lTmp

                Next liIFace
            End If

            ShowNeighbors = lReturnString

        End Function

        ''' <summary>
        ''' Only the summary form produces rows; pSpecific and pLinkID are not read, and pSummary
        ''' False gives an empty string. Each network LSA yields one row whose link ID is its
        ''' interface ID times 1024 and whose referenced LS ID is the interface ID; interface ID 5
        ''' gives link ID 5120. Sequence number and referenced type are fixed text.
        ''' </summary>
        Private Function FudgeIntraAreaPrefixDatabaseType(Optional ByVal pIndention As String = "", Optional ByVal pSummary As Boolean = True, Optional ByVal pSpecific As String = "", Optional ByVal pLinkID As String = "") As String

            Dim lIndex As Int32
            Dim lReturnString As String
            Dim lLsa As OspfNetworkLsa
            Dim lHeader As String

            Dim ivNet As New List(Of PrefixSummaryRow)

            Dim netR As PrefixSummaryRow
            Dim newnet As PrefixSummaryRow


            lReturnString = String.Empty

            lHeader = vbCrLf & OspfUtilities.FactoryGetDatabaseHeader("intra-area-prefix", mAreaID, OspfProtocol.eOspfVersion.Version3) & vbCrLf


            If pSummary Then
                ' Display the summary database entires for network LSAs in this area
                lHeader = lHeader & vbCrLf & OspfUtilities.FactoryGetDatabaseTableHeader("intra-area-prefix", OspfProtocol.eOspfVersion.Version3) & vbCrLf

                'IntraAreaPrefix is new LSA in OSPF version3. 
                ' Since frame is not available for intraAreaPrefix, It had been produced by copying portion 
                ' of data from existing networkLSA, due to following assumtion mentioned below.
                ' (INTRA AREA PREFIX and NETWORK LSA both covers same subnet)
                For lIndex = 0 To mNetworkLSAs.Count - 1
                    lLsa = mNetworkLSAs.Item(lIndex)
                    newnet = New PrefixSummaryRow
                    newnet.AdvertisingRouter = lLsa.LsaHeader.AdvertisingRouter
                    newnet.Age = lLsa.LsaHeader.LSAge
                    newnet.SequenceNumber = "0x8000001"
                    newnet.LinkId = lLsa.InterfaceID * 1024
                    newnet.RefLsType = "0x2002"
                    newnet.RefLsId = lLsa.InterfaceID

                    ivNet.Add(newnet)

                Next lIndex
                For Each netR In ivNet
                    ' Columns are left-aligned at widths 15, 11, 10, 10 and 11, with the
                    ' referenced LS ID last and unpadded.
                    lReturnString = lReturnString & pIndention & String.Format("{0,-15} {1,-11} {2,-10} {3,-10} {4,-11} {5}", netR.AdvertisingRouter, netR.Age, netR.SequenceNumber, netR.LinkId, netR.RefLsType, netR.RefLsId) & vbCrLf

                Next
            End If

            ' The header is prepended only when rows exist, so an area without network LSAs
            ' contributes nothing to the v3 output.
            If Len(lReturnString) > 0 Then
                lReturnString = lHeader & lReturnString
            End If

            FudgeIntraAreaPrefixDatabaseType = lReturnString

        End Function


        ''' <summary>
        ''' Summary form: for each interface, one row from our router LSA when one exists, plus one
        ''' row per neighbor showing the neighbor ID, our router LSA's age and the neighbor's
        ''' interface ID. Filtered form: "adv-router" takes its ID from pLinkID, "self-originate"
        ''' takes it from our router LSA, and only rows whose ID matches are kept; any other
        ''' non-empty pSpecific gives an empty string.
        ''' </summary>
        Private Function FudgeLinkDatabaseType(Optional ByVal pIndention As String = "", Optional ByVal pSummary As Boolean = True, Optional ByVal pSpecific As String = "", Optional ByVal pLinkID As String = "") As String

            Dim lIndex As Int32
            Dim lReturnString As String
            Dim lIntf As IOspfInterface
            Dim lHeader As String
            Dim lNeighbor As OspfNeighbor
            Dim lPrt As Int32

            lReturnString = String.Empty

            lHeader = vbCrLf & OspfUtilities.FactoryGetDatabaseHeader("link", mAreaID, OspfProtocol.eOspfVersion.Version3) & vbCrLf

            If pSummary Then
                ' Display the summary database entires for network LSAs in this area
                lHeader = lHeader & vbCrLf & OspfUtilities.FactoryGetDatabaseTableHeader("link", OspfProtocol.eOspfVersion.Version3) & vbCrLf
                For lIndex = 0 To mInterfaces.Count - 1
                    lIntf = mInterfaces.Item(lIndex)
                    'display ospfRLSA link state for that interface
                    If Not mMyRouterLsa Is Nothing Then
                        lReturnString = lReturnString & pIndention & CommonString.FormatString(mMyRouterLsa.LsaHeader.LSID.ToString_Renamed(), 16, "Left", " ") & CommonString.FormatString(CStr(mMyRouterLsa.LsaHeader.LSAge), 12, "Left", " ") & "0x8000001  " & CommonString.FormatString(CStr(lIntf.InterfaceID), 11, "Left", " ") & lIntf.Name & vbCrLf
                    End If
                    ' display nbrs for link state for that interface
                    For lPrt = 0 To lIntf.Neighbors.Count - 1
                        lNeighbor = lIntf.Neighbors.Item(lPrt)
                        lReturnString = lReturnString & pIndention & CommonString.FormatString(lNeighbor.NeighborID.ToString_Renamed(), 16, "Left", " ") & CommonString.FormatString(CStr(mMyRouterLsa.LsaHeader.LSAge), 12, "Left", " ") & "0x8000001  " & CommonString.FormatString(CStr(lNeighbor.NeighborInterfaceID), 11, "Left", " ") & lIntf.Name & vbCrLf
                    Next
                Next lIndex
            Else
                ' Display the full database entires for all other LSA types in this area
                If Len(pSpecific) = 0 Then Return lReturnString
                If pSpecific = "self-originate" Or pSpecific = "adv-router" Then
                    If pSpecific = "adv-router" Then
                        pSpecific = pLinkID
                    Else
                        If Not mMyRouterLsa Is Nothing Then
                            pSpecific = mMyRouterLsa.LsaHeader.AdvertisingRouter.ToString_Renamed()
                        Else
                            pSpecific = ""
                        End If
                    End If

                    lHeader = lHeader & vbCrLf & OspfUtilities.FactoryGetDatabaseTableHeader("link", OspfProtocol.eOspfVersion.Version3) & vbCrLf
                    For lIndex = 0 To mInterfaces.Count - 1
                        lIntf = mInterfaces.Item(lIndex)
                        'display ospfRLSA link state for that interface if its adv rtr matches
                        If Not mMyRouterLsa Is Nothing Then
                            If mMyRouterLsa.LsaHeader.LSID.ToString_Renamed() = pSpecific Then
                                lReturnString = lReturnString & pIndention & CommonString.FormatString(mMyRouterLsa.LsaHeader.LSID.ToString_Renamed(), 16, "Left", " ") & CommonString.FormatString(CStr(mMyRouterLsa.LsaHeader.LSAge), 12, "Left", " ") & "0x8000001  " & CommonString.FormatString(CStr(lIntf.InterfaceID), 11, "Left", " ") & lIntf.Name & vbCrLf
                            End If
                        End If
                        ' display nbrs for link state for that interface if its adv rtr matches
                        For lPrt = 0 To lIntf.Neighbors.Count - 1
                            lNeighbor = lIntf.Neighbors.Item(lPrt)
                            If lNeighbor.NeighborID.ToString_Renamed() = pSpecific Then
                                lReturnString = lReturnString & pIndention & CommonString.FormatString(lNeighbor.NeighborID.ToString_Renamed(), 16, "Left", " ") & CommonString.FormatString(CStr(mMyRouterLsa.LsaHeader.LSAge), 12, "Left", " ") & "0x8000001  " & CommonString.FormatString(CStr(lNeighbor.NeighborInterfaceID), 11, "Left", " ") & lIntf.Name & vbCrLf
                            End If
                        Next
                    Next lIndex
                End If
            End If

            ' As elsewhere, an empty result stays empty instead of showing a bare header.
            If Len(lReturnString) > 0 Then lReturnString = lHeader & lReturnString

            FudgeLinkDatabaseType = lReturnString

        End Function

        ''' <summary>
        ''' An empty type shows every table in summary form in the order router, network, summary,
        ''' then for version 3 the link and intra-area-prefix rows, then asbr-summary and
        ''' nssa-external. A named type shows detail or filtered output through ShowDatabaseType
        ''' with pSummary False. "link" is always the summary table, and an unrecognized type
        ''' returns Nothing.
        ''' </summary>
        Public Function ShowDatabase(Optional ByVal pIndention As String = "", Optional ByVal pLsaType As String = "", Optional ByVal pSpecific As String = "", Optional ByVal pLinkID As String = "", Optional ByVal pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String

            Dim lReturnString As String

            If Len(pLsaType) = 0 Then 'Show all

                lReturnString = ShowDatabaseType("router", mRouterLSAs, pIndention, True, pSpecific, pLinkID, pOspfVersion)
                lReturnString = lReturnString & ShowDatabaseType("network", mNetworkLSAs, pIndention, True, pSpecific, pLinkID, pOspfVersion)
                lReturnString = lReturnString & ShowDatabaseType("summary", mSummaryLSAs, pIndention, True, pSpecific, pLinkID, pOspfVersion)
                ' Fudge record up to database for ver 3.
                If pOspfVersion = OspfProtocol.eOspfVersion.Version3 Then
                    lReturnString = lReturnString & FudgeLinkDatabaseType(pIndention, True, "", "")
                    lReturnString = lReturnString & FudgeIntraAreaPrefixDatabaseType(pIndention, True, "", "")
                End If
                lReturnString = lReturnString & ShowDatabaseType("asbr-summary", mAsbSummaryLSAs, pIndention, True, pSpecific, pLinkID, pOspfVersion)
                lReturnString = lReturnString & ShowDatabaseType("nssa-external", mExternalLSAs, pIndention, True, pSpecific, pLinkID, pOspfVersion)

            ElseIf pLsaType = "router" Then

                lReturnString = ShowDatabaseType("router", mRouterLSAs, pIndention, False, pSpecific, pLinkID, pOspfVersion)

            ElseIf pLsaType = "network" Then

                lReturnString = ShowDatabaseType("network", mNetworkLSAs, pIndention, False, pSpecific, pLinkID, pOspfVersion)

            ElseIf pLsaType = "summary" Then

                lReturnString = ShowDatabaseType("summary", mSummaryLSAs, pIndention, False, pSpecific, pLinkID, pOspfVersion)

            ElseIf pLsaType = "asbr-summary" Then

                lReturnString = ShowDatabaseType("asbr-summary", mAsbSummaryLSAs, pIndention, False, pSpecific, pLinkID, pOspfVersion)
            ElseIf pLsaType = "nssa-external" Then
                lReturnString = ShowDatabaseType("nssa-external", mExternalLSAs, pIndention, False, pSpecific, pLinkID, pOspfVersion)

            ElseIf pLsaType = "link" Then
                ' Fudge record up to database for ver 3.
                lReturnString = FudgeLinkDatabaseType(pIndention, True, "", "")

            End If

            ShowDatabase = lReturnString

        End Function

        ''' <summary>
        ''' Three modes: summary rows for every LSA; full detail for every LSA when pSpecific is
        ''' empty; otherwise a filter. "self-originate" resolves to our router ID and "adv-router"
        ''' to pLinkID, both matched against the advertising router, while any other value is
        ''' matched against the LSID. The header appears only when something matched.
        ''' </summary>
        Private Function ShowDatabaseType(ByVal pType As String, ByVal pData As IList, Optional ByVal pIndention As String = "", Optional ByVal pSummary As Boolean = True, Optional ByVal pSpecific As String = "", Optional ByVal pLinkID As String = "", Optional ByVal pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String

            Dim lIndex As Int32
            Dim lReturnString As String
            Dim lHeader As String
            Dim lLsa As IOspfLsa

            lHeader = vbCrLf & OspfUtilities.FactoryGetDatabaseHeader(pType, mAreaID, pOspfVersion) & vbCrLf

            If pSummary Then
                lHeader = lHeader & vbCrLf & OspfUtilities.FactoryGetDatabaseTableHeader(pType, pOspfVersion) & vbCrLf
                For lIndex = 0 To pData.Count - 1
                    lLsa = pData.Item(lIndex)
                    lReturnString += lLsa.ShowSummary(pIndention, pOspfVersion) & vbCrLf
                Next
            ElseIf Len(pSpecific) = 0 Then
                For lIndex = 0 To pData.Count - 1
                    lLsa = pData.Item(lIndex)
                    lReturnString += lLsa.ShowDetail("  ", pOspfVersion) & vbCrLf
                Next
            Else
                ' Resolve pSpecific
                If pSpecific = "self-originate" Or pSpecific = "adv-router" Then
                    If pSpecific = "adv-router" Then
                        pSpecific = pLinkID
                    Else
                        If Not mMyRouterID Is Nothing Then
                            pSpecific = mMyRouterID.ToString_Renamed()
                        Else
                            pSpecific = ""
                        End If
                    End If
                    For lIndex = 0 To pData.Count - 1
                        lLsa = pData.Item(lIndex)
                        If lLsa.OspfLsaHeader.AdvertisingRouter.ToString_Renamed() = pSpecific Then
                            lReturnString += lLsa.ShowDetail("  ", OspfProtocol.eOspfVersion.Version2) & vbCrLf
                        End If
                    Next
                Else
                    ' pSpecific is actual link ID
                    For lIndex = 0 To pData.Count - 1
                        lLsa = pData.Item(lIndex)
                        If lLsa.OspfLsaHeader.LSID.ToString_Renamed() = pSpecific Then
                            lReturnString += lLsa.ShowDetail("  ", OspfProtocol.eOspfVersion.Version2) & vbCrLf
                        End If
                    Next
                End If
            End If

            If Len(lReturnString) > 0 Then lReturnString = lHeader & lReturnString

            ShowDatabaseType = lReturnString

        End Function

        ''' <summary>
        ''' A named interface is always shown in the non-brief form and only the first match is
        ''' used; with no name, every interface is shown using pBrief.
        ''' </summary>
        Public Function ShowInterface(ByVal pProcessID As Double, Optional ByVal pIndention As String = "", Optional ByVal pInterfaceType As String = "", Optional ByVal pBrief As Boolean = False) As String

            Dim liIFace As Int32
            Dim lReturnString As String
            Dim lIface As IOspfInterface

            lReturnString = String.Empty

            If Len(pInterfaceType) Then
                For liIFace = 0 To mInterfaces.Count - 1
                    lIface = mInterfaces.Item(liIFace)
                    If lIface.Name = pInterfaceType Then
                        lReturnString = lIface.ShowInterface(pProcessID, pIndention, False)
                        Exit For
                    End If
                Next
            Else
                For liIFace = 0 To mInterfaces.Count - 1
                    lIface = mInterfaces.Item(liIFace)
                    lReturnString += lIface.ShowInterface(pProcessID, pIndention, pBrief)
                Next
            End If

            ShowInterface = lReturnString

        End Function

        ''' <summary>
        ''' Dijkstra from pRoot with a Collection as the unsettled set. A vertex can be queued more
        ''' than once, since RelaxNeighbors re-adds it whenever it finds a shorter path, so the loop
        ''' is capped at the vertex count squared; 4 vertices allow 16 extractions. If entries
        ''' remain after the cap, error 5 is raised before any field is touched, leaving the
        ''' previous tree in place.
        ''' </summary>
        Private Function CalculateTree(ByRef pVertices() As DijkstraNode, ByRef pEdges(,) As Integer, ByVal pRoot As Integer) As Boolean

            Dim lVertexCount As Integer

            lVertexCount = UBound(pVertices) + 1

            Dim lUnsettled As Collection
            Dim lLoopCount As Double
            Dim lMaxLoops As Double

            Dim lDistances() As Integer
            Dim lParents() As List(Of Integer)
            Dim lSettled() As Boolean

            lUnsettled = New Collection
            lLoopCount = 0
            lMaxLoops = lVertexCount * lVertexCount

            InitializeDistances(lDistances, lVertexCount)
            InitializeParents(lParents, lVertexCount)
            InitializeSettled(lSettled, lVertexCount)

            lUnsettled.Add(pRoot)
            lDistances(pRoot) = 0

            While lUnsettled.Count() > 0 And lLoopCount < lMaxLoops

                Dim lCurrentIndex As Integer

                lCurrentIndex = ExtractMinimum(lDistances, lUnsettled)
                lSettled(lCurrentIndex) = True

                RelaxNeighbors(lDistances, lSettled, pEdges, lUnsettled, lParents, pVertices, lCurrentIndex)

                lLoopCount += 1

            End While

            If lUnsettled.Count() > 0 Then
                Err.Raise(5, "OspfArea::CalculateTree", "Exited Dijkstra algorithm prematurely.")
            End If

            ' Only a completed run copies its distances, parents and vertices into the shared
            ' fields used by GetNextHop, GetCostToNode and IsNodeReachable.
            mParents = lParents.Clone()
            mDistances = lDistances.Clone()
            mTreeNodes = pVertices.Clone()
            mTreeNodesCount = lVertexCount

            mRootNode = pRoot

            Return (True)

        End Function

        ''' <summary>
        ''' pSize is the highest index, not the count, so pSize 2 fills all 9 cells with -1, the
        ''' marker for "no edge".
        ''' </summary>
        Private Sub InitializeEdges(ByRef pEdges(,) As Integer, ByVal pSize As Integer)

            Dim liX, liY As Integer

            For liY = 0 To pSize
                For liX = 0 To pSize
                    pEdges(liY, liX) = -1
                Next
            Next

        End Sub

        ''' <summary>
        ''' Every distance starts at 2147483468. ExtractMinimum starts its minimum at the same
        ''' value, so a vertex still at this value is never preferred over one that has been
        ''' reached.
        ''' </summary>
        Private Sub InitializeDistances(ByRef pDistances() As Integer, ByVal pCount As Integer)

            ReDim pDistances(pCount - 1)
            Dim liIndex As Integer

            For liIndex = 0 To pCount - 1
                ' Calculation for tree allows up to a maximum of a 15 hop network
                ' less the cost of the initial system
                pDistances(liIndex) = 2147483468
            Next

        End Sub

        Private Sub InitializeParents(ByRef pParents() As List(Of Integer), ByVal pCount As Integer)

            ReDim pParents(pCount - 1)
            Dim liIndex As Integer

            For liIndex = 0 To pCount - 1
                pParents(liIndex) = New List(Of Integer)
            Next

        End Sub

        Private Sub InitializeSettled(ByRef pSettled() As Boolean, ByVal pCount As Integer)

            ReDim pSettled(pCount - 1)

            ' Booleans are initialized to false by default.

        End Sub

        ''' <summary>
        ''' Scans the 1-based Collection for the smallest distance. Strict less-than keeps the
        ''' earliest of equal entries, and if every entry is still at the initial value, the first
        ''' entry is taken. The chosen entry is removed by position and its vertex index returned.
        ''' </summary>
        Private Function ExtractMinimum(ByVal pDistances() As Integer, ByRef pVertices As Collection) As Integer

            ' Return the index of element in pVertices with the
            ' minimum value in pDistances.

            Dim liIndex, liMinIndex As Integer
            Dim llMinValue, llValue, llVertexIndex As Integer

            llMinValue = 2147483468

            For liIndex = 0 To pVertices.Count - 1
                ' Ordinal value starts from 1 in Collection object and not from 0.
                llVertexIndex = CInt(pVertices(liIndex + 1))
                llValue = pDistances(llVertexIndex)
                If llValue < llMinValue Then
                    liMinIndex = liIndex
                    llMinValue = llValue
                End If
            Next

            Dim liVertexIndex As Int32
            liVertexIndex = CInt(pVertices(liMinIndex + 1))
            pVertices.Remove(liMinIndex + 1)
            ExtractMinimum = liVertexIndex

        End Function

        ''' <summary>
        ''' Leaving a router vertex adds the matrix cost of the edge, while leaving a network vertex
        ''' adds nothing. For example, router A at 10 with cost 5 to network N puts N at 15, and N
        ''' then puts router B at 15. An equal-cost path adds another parent without requeueing the
        ''' vertex, which keeps multiple next hops.
        ''' </summary>
        Private Sub RelaxNeighbors(ByRef pDistances() As Integer, ByRef pSettled() As Boolean, ByRef pEdges(,) As Integer, ByRef pUnsettled As Collection, ByRef pParent() As List(Of Integer), ByRef pVertices() As DijkstraNode, ByVal pCurrentIndex As Integer)

            Dim liNeighbor As Integer
            Dim llValue As Integer
            Dim liEdge As Integer

            For liEdge = 0 To pVertices(pCurrentIndex).mEdgesCount - 1
                liNeighbor = pVertices(pCurrentIndex).mEdges(liEdge)
                ' Edges to IDs that were not among the candidates carry -1 here and are skipped.
                If liNeighbor <> -1 Then
                    If pVertices(pCurrentIndex).mIsRouter Then
                        llValue = pDistances(pCurrentIndex) + pEdges(pCurrentIndex, liNeighbor)
                    Else
                        llValue = pDistances(pCurrentIndex)
                    End If
                    ' An edge is used only when the matrix has an entry in both directions, so a
                    ' link reported by one side alone is ignored. A strictly shorter path replaces
                    ' the recorded parents and queues the vertex again.
                    If Not pSettled(liNeighbor) And pDistances(liNeighbor) > llValue And Not pEdges(pCurrentIndex, liNeighbor) = -1 And Not pEdges(liNeighbor, pCurrentIndex) = -1 Then
                        pDistances(liNeighbor) = llValue
                        pParent(liNeighbor).Clear()
                        pParent(liNeighbor).Add(pCurrentIndex)
                        pUnsettled.Add(liNeighbor)
                    ElseIf pDistances(liNeighbor) = llValue And Not pEdges(pCurrentIndex, liNeighbor) = -1 And Not pEdges(liNeighbor, pCurrentIndex) = -1 Then
                        pParent(liNeighbor).Add(pCurrentIndex)
                    End If

                End If
            Next
        End Sub

        ''' <summary>
        ''' Candidates are read from a 1-based Collection; an empty one returns at once and leaves
        ''' the arrays untouched. A first pass maps each candidate ID to its index, and
        ''' Hashtable.Add throws on a duplicate ID. A second pass records neighbor indexes and
        ''' writes each cost into this vertex's row of the matrix only.
        ''' </summary>
        Private Sub InitializeTreeData(ByRef pNode() As DijkstraNode, ByRef pEdges(,) As Integer, ByRef pCandidates As Collection)

            Dim lCnt, liIndex1, liIndex2 As Integer
            Dim lCandidate As IDijkstraVertex
            Dim lCandidateEdge() As IDijkstraEdge
            Dim lIndexHash As Hashtable
            Dim lEdgeIndex As Integer
            Dim liNeighborIndex As Integer

            lCnt = pCandidates.Count() - 1

            If lCnt < 0 Then Return

            ReDim pNode(lCnt)
            ReDim pEdges(lCnt, lCnt)
            InitializeEdges(pEdges, lCnt)

            lIndexHash = New Hashtable()

            ' Fill in the node data structure
            For liIndex1 = 0 To lCnt
                lCandidate = pCandidates(liIndex1 + 1)
                lIndexHash.Add(lCandidate.ID, liIndex1)
                pNode(liIndex1).mID_Renamed = lCandidate.ID
                pNode(liIndex1).mIsRouter = lCandidate.IsRouter
                pNode(liIndex1).mLsa = lCandidate
            Next

            For liIndex1 = 0 To lCnt

                lCandidate = pCandidates(liIndex1 + 1)
                lCandidateEdge = lCandidate.Edges
                pNode(liIndex1).mEdgeData = lCandidateEdge

                If lCandidateEdge Is Nothing Then
                    pNode(liIndex1).mEdgesCount = 0
                Else
                    pNode(liIndex1).mEdgesCount = UBound(lCandidateEdge) + 1
                End If

                If pNode(liIndex1).mEdgesCount > 0 Then
                    ReDim pNode(liIndex1).mEdges(pNode(liIndex1).mEdgesCount - 1)
                    For liIndex2 = 0 To pNode(liIndex1).mEdgesCount - 1
                        If lIndexHash.Contains(lCandidateEdge(liIndex2).ID) Then
                            lEdgeIndex = liIndex1
                            liNeighborIndex = CInt(lIndexHash.Item(lCandidateEdge(liIndex2).ID))
                            pNode(liIndex1).mEdges(liIndex2) = liNeighborIndex
                            ' Only the reporting side's row is written, so RelaxNeighbors uses the
                            ' edge only after the neighbor reports it back. When one vertex lists
                            ' the same neighbor twice, the later cost overwrites the earlier one.
                            pEdges(lEdgeIndex, liNeighborIndex) = lCandidateEdge(liIndex2).Cost
                        Else
                            ' The position is kept with -1 so mEdges stays aligned with mEdgeData.
                            pNode(liIndex1).mEdges(liIndex2) = -1
                        End If

                    Next
                End If
            Next

        End Sub

        ''' <summary>
        ''' Walks the parent lists upward recursively. Each router step replaces the hop with the
        ''' parent's edge address toward it, so the value that survives is set nearest the root. For
        ''' the chain root, network N, router B, router C, C's hop becomes N's edge address for B; a
        ''' router attached directly to the root gets the root's edge address. Equal-cost parents
        ''' give several hops, and a vertex with no parents gives an empty list.
        ''' </summary>
        Private Function ReturnNextHopsForParent(ByVal pParents() As List(Of Integer), ByVal pNodes() As DijkstraNode, ByVal pPreNode As Integer, ByVal pCurrentNextHop As IIPAddress) As List(Of IIPAddress)

            Dim liNewNode As Integer
            Dim lNewNextHops As List(Of IIPAddress)

            ' Pre condition: pParents lists the parent of each node.  For all nodes, there is a parent
            ' list.

            lNewNextHops = New List(Of IIPAddress)

            For Each liNewNode In pParents(pPreNode)
                Dim lHop As IIPAddress = pCurrentNextHop
                If Not liNewNode = mRootNode Then
                    If pNodes(pPreNode).mIsRouter Then
                        lHop = GetAddressForEdge(pNodes(liNewNode), pNodes(pPreNode).mID_Renamed)
                    End If
                    lNewNextHops.AddRange(ReturnNextHopsForParent(pParents, pNodes, liNewNode, lHop))
                Else
                    If pNodes(pPreNode).mIsRouter Then
                        lHop = GetAddressForEdge(pNodes(mRootNode), pNodes(pPreNode).mID_Renamed)
                    End If
                    lNewNextHops.Add(lHop)
                End If
            Next

            ReturnNextHopsForParent = lNewNextHops

        End Function

        ''' <summary>
        ''' Starts every vertex with a Nothing hop. The root and unreached vertices therefore end
        ''' with empty lists, because they have no parents.
        ''' </summary>
        Private Sub CalculateNextHops(ByVal pParents() As List(Of Integer), ByVal pNodes() As DijkstraNode, ByVal pNodeCount As Integer, ByRef pNextHops() As List(Of IIPAddress))

            Dim liIndex As Integer

            ReDim pNextHops(pNodeCount - 1)

            For liIndex = 0 To pNodeCount - 1
                pNextHops(liIndex) = ReturnNextHopsForParent(pParents, pNodes, liIndex, Nothing)
            Next

        End Sub

        ''' <summary>
        ''' Returns the next-hop address of the first edge whose ID matches, or Nothing when the
        ''' loop runs off the end without a match.
        ''' </summary>
        Private Function GetAddressForEdge(ByVal pNode As DijkstraNode, ByVal pEdgeID As String) As IIPAddress

            Dim liIndex As Integer

            For liIndex = 0 To pNode.mEdgesCount - 1
                If pNode.mEdgeData(liIndex).ID = pEdgeID Then Exit For
            Next
            If liIndex = pNode.mEdgesCount Then
                GetAddressForEdge = Nothing
            Else
                GetAddressForEdge = pNode.mEdgeData(liIndex).NextHopAddress()
            End If

        End Function

        ''' <summary>
        ''' Next hops whose text contains ":" are treated as version 3 and matched exactly against
        ''' each neighbor's address. Other addresses pick the first interface whose subnet, built
        ''' from its address and mask length, covers the hop. No match, or an exception that is then
        ''' logged, gives an empty string.
        ''' </summary>
        Friend Function GetOutInterfaceName(ByVal nextHopAddress As IIPAddress) As String
            '   Should only be called once the routing trees have been recalculated 
            Try

                Dim liIFace As Int32
                Dim lCurrentRouter As IOspfInterface
                If nextHopAddress.ToString_Renamed().Contains(":") Then
                    ' use neighbors to find out which interface name this is out of in OSPFv3
                    For liIFace = 0 To mInterfaces.Count - 1
                        lCurrentRouter = CType(mInterfaces.Item(liIFace), IOspfInterface)
                        For lNbrIndex As Int32 = 0 To lCurrentRouter.NeighborCount - 1
                            Dim lNbr As OspfNeighbor
                            lNbr = CType(lCurrentRouter.Neighbors.Item(lNbrIndex), OspfNeighbor)
                            If lNbr.NeighborIPAddress.ToString_Renamed() = nextHopAddress.ToString_Renamed() Then Return lCurrentRouter.Name
                        Next
                    Next
                    Return String.Empty
                End If
                For liIFace = 0 To mInterfaces.Count - 1
                    lCurrentRouter = CType(mInterfaces.Item(liIFace), IOspfInterface)
                    Dim lNeighborAddress As IIPSubnet = OspfUtilities.FactoryGetIPSubnet(lCurrentRouter.Address.ToString_Renamed(), lCurrentRouter.Mask.Slash)
                    If lNeighborAddress.CoversAddress(nextHopAddress) Then Return lCurrentRouter.Name
                Next
            Catch ex As Exception
                LogError(ex.ToString(), "OspfArea::GetOutInterfaceName()")
            End Try
            Return String.Empty

        End Function

        ''' <summary>
        ''' Both summary helpers resolve a summary through its advertising router in the last
        ''' calculated tree.
        ''' </summary>
        Private Function GetSummaryNextHop(ByVal pSummary As OspfSummaryNetLsa) As IIPAddress

            GetSummaryNextHop = GetNextHop(pSummary.LsaHeader.AdvertisingRouter)

        End Function

        Private Function GetSummaryCostToNode(ByVal pSummary As OspfSummaryNetLsa) As Integer

            GetSummaryCostToNode = GetCostToNode(pSummary.LsaHeader.AdvertisingRouter)

        End Function

        ''' <summary>
        ''' A vertex matches when its ID text, after dropping its first character, equals the router
        ''' ID text. It returns the first of possibly several equal-cost hops. An absent vertex or
        ''' one with no hops gives Nothing, and with an empty tree the loop leaves the index at 0,
        ''' which equals the count.
        ''' </summary>
        Friend Function GetNextHop(ByVal pNodeID As IPv4Address) As IIPAddress

            Dim liIndex As Integer

            For liIndex = 0 To mTreeNodesCount - 1
                If Right(mTreeNodes(liIndex).mID_Renamed, Len(mTreeNodes(liIndex).mID_Renamed) - 1) = pNodeID.ToString_Renamed() Then Exit For
            Next

            If liIndex = mTreeNodesCount Then
                GetNextHop = Nothing
            ElseIf mNextHops(liIndex).Count = 0 Then
                GetNextHop = Nothing
            Else
                GetNextHop = mNextHops(liIndex).Item(0)
            End If

        End Function

        ''' <summary>
        ''' Returns 2147483468 both for an absent vertex and for a vertex the last run never
        ''' reached, since its distance stays at that initial value.
        ''' </summary>
        Friend Function GetCostToNode(ByVal pNodeID As IPv4Address) As Integer

            Dim lCost As Integer
            Dim liIndex As Integer

            ' This will be updated if shortest path to node exists
            ' Calculation for tree allows up to a maximum of a 15 hop network
            ' less the cost of the initial system
            lCost = 2147483468

            For liIndex = 0 To mTreeNodesCount - 1
                If Right(mTreeNodes(liIndex).mID_Renamed, Len(mTreeNodes(liIndex).mID_Renamed) - 1) = pNodeID.ToString_Renamed() Then Exit For
            Next

            If Not liIndex = mTreeNodesCount Then
                lCost = mDistances(liIndex)
            End If

            GetCostToNode = lCost

        End Function

        Private Sub DebugEdgeCost(ByVal pEdges(,) As Integer, ByVal pCount As Integer)

            Dim liX, liY As Integer
            Dim lStr As String

            ' Dump the pCount by pCount edge array.  For troubleshooting.

            For liY = 0 To pCount - 1
                lStr = CStr(liY) & ":"
                For liX = 0 To pCount - 1
                    lStr = lStr & Right("                         " & CStr(pEdges(liY, liX)), 10)
                Next
                lStr = ""
            Next

        End Sub

        Private Sub DebugTreeNodes(ByVal pNodes() As DijkstraNode, ByVal pCount As Integer)

            ' Check returned tree
            Dim liIndex1, liIndex2 As Integer
            Dim lStr As String

            For liIndex1 = 0 To pCount - 1
                lStr = ""
                For liIndex2 = 0 To pNodes(liIndex1).mEdgesCount - 1
                    If pNodes(liIndex1).mEdges(liIndex2) = -1 Then
                        lStr = lStr & "unreachable,"
                    Else
                        lStr = lStr & pNodes(pNodes(liIndex1).mEdges(liIndex2)).mID_Renamed & ","
                    End If
                Next
            Next

        End Sub

        Private Sub DebugNextHops(ByVal pNextHops() As List(Of IIPAddress))

            Dim liIndex1, liIndex2 As Integer

            ' Debug: Check returned tree

            For liIndex1 = 0 To UBound(pNextHops)

                If Not pNextHops(liIndex1) Is Nothing Then
                    For liIndex2 = 0 To pNextHops(liIndex1).Count - 1
                    Next
                End If
            Next

        End Sub

        Private Sub DebugCalculatedRoutes(ByVal pRoutes As OrderedList)

            Dim lStr As String
            Dim liIndex As Integer
            Dim lSummary As OspfRoute

            lStr = ""

            For liIndex = 0 To pRoutes.Count - 1
                lSummary = pRoutes.Item(liIndex)
            Next

        End Sub

        ''' <summary>
        ''' The type-5 case asks the owner each time and yields Nothing without a callback; every
        ''' other known type maps to one field, and an unknown type throws ArgumentException.
        ''' </summary>
        Private Function FactoryGetLsaList(ByVal pLsaType As OspfLsaHeader.eOspfLsaType) As OrderedList

            Dim lReturnValue As OrderedList

            Select Case pLsaType
                Case OspfLsaHeader.eOspfLsaType.emRouter
                    lReturnValue = mRouterLSAs
                Case OspfLsaHeader.eOspfLsaType.emNetwork
                    lReturnValue = mNetworkLSAs
                Case OspfLsaHeader.eOspfLsaType.emSummary
                    lReturnValue = mSummaryLSAs
                Case OspfLsaHeader.eOspfLsaType.emAsbrSummary
                    lReturnValue = mAsbSummaryLSAs
                Case OspfLsaHeader.eOspfLsaType.emExternal
                    If Not mCallback Is Nothing Then lReturnValue = mCallback.GetExternalLsas(Me)
                Case OspfLsaHeader.eOspfLsaType.emNssaExternal
                    lReturnValue = mExternalLSAs
                Case Else
                    Throw New ArgumentException("Unknown eOspfLsaType")
            End Select

            Return (lReturnValue)

        End Function

        ''' <summary>
        ''' An empty list does nothing. Each LSA is put in its type's list: poisoned ones are
        ''' removed, and others replace an existing match or are added. Every LSA is queued for
        ''' flooding, poisoned or not, and summary routes are recomputed once before a single flood.
        ''' </summary>
        Public Sub ProcessInterAreaAndExternalLsas(ByVal pNewLsas As OrderedList)
            ' Purpose:  To process the summary routes after placing them in their appropriate location. Then the routes can be summarized so that they may be propogated to the other OSPF areas.

            Dim lList As OrderedList
            Dim liIndex As Integer
            Dim lLsa As IOspfLsa
            Dim lPos As Integer

            If pNewLsas.Count > 0 Then
                For liIndex = 0 To pNewLsas.Count - 1
                    lLsa = pNewLsas.Item(liIndex)
                    lList = FactoryGetLsaList(lLsa.OspfLsaHeader.LSType)
                    If lLsa.OspfLsaHeader.IsPoisoned Then
                        lList.Remove(lLsa, True)
                    Else
                        lPos = lList.IndexOf(lLsa, True)
                        If lPos <> -1 Then
                            lList.RemoveAt(lPos)
                            lList.Add(lLsa)
                        Else
                            lList.Add(lLsa)
                        End If
                    End If
                    mFloodList.Add(lLsa)
                Next

                Me.CalculateSummaryRoutes()
                FloodChangedLsas()
            End If

        End Sub

        ''' <summary>
        ''' Does nothing while the area has no interfaces, and also does nothing for an empty route
        ''' list. Each route is turned into a summary LSA and reconciled with the database.
        ''' CalculateSummaryRoutes and FloodChangedLsas then run once, and any exception is logged
        ''' rather than raised.
        ''' </summary>
        Friend Sub SummarizeRoutes(ByVal pRoutes As IList, Optional ByVal pSummarizingAsbrs As Boolean = False)


            Dim lSameRoute As Boolean
            Dim lSummaryIndex As Integer
            Dim lValidCreated As Integer
            ' <summary>
            ' This will be used to create a copy of the summary to board the
            ' flood list.
            ' </summary>
            ' <remarks>
            ' There are two interviews that show rogue summaries.  The
            ' first is using an l2 modem and will only show this rogue summary
            ' if super high speed is employed.  Otherwise there are multiple
            ' interfaces in this area that if it is at the lower speed and 
            ' this rogue summary is sent over sonet, it will show and then
            ' be flushed by the correct summary.  This will also be a high
            ' speed condition.
            ' The second is found with type-1 routers in Sequence 3, where
            ' the summaries that are not being generated by the router are
            ' shown for a few moments in the database.
            ' </remarks>
            Dim lNewSum As OspfSummaryNetLsa
            Dim lExistingSum As OspfSummaryNetLsa
            Dim lRoute As OspfRoute
            Dim lExistingSummary As Integer
            Dim lAreaList As OrderedList

            Try
                ' If there are no active interfaces in the area, exit sub.
                If Me.Interfaces.Count = 0 Then
                    Exit Sub
                End If

                ' ASBR summaries and network summaries are reconciled against separate lists,
                ' chosen once for the whole batch.
                If pSummarizingAsbrs Then
                    lAreaList = mAsbSummaryLSAs
                Else
                    lAreaList = mSummaryLSAs
                End If

                If pRoutes.Count > 0 Then
                    For lValidCreated = 0 To pRoutes.Count - 1
                        lRoute = pRoutes.Item(lValidCreated)
                        ' When area goes down and comes back up, a rogue summary can arrive
                        ' with address 0.0.0.0/255.255.255.0 where
                        ' 0.0.0.0/0.0.0.0 is correct.  Since the mysteries of addressing in OSPF
                        ' are not understood, I need to approach this by looking directly at
                        ' the route when it comes into this system in order to stop any that 
                        ' mysteriously have 255.255.255.0 masks when comming in on area 0.
                        If (mAreaID <> 0) Or _
                          (mAreaID = 0 And Not lRoute.NetworkAddress.Address.ToString_Renamed() = "0.0.0.0") Then
                            lNewSum = OriginateSummaryNetLsa(lRoute, pSummarizingAsbrs)
                            ' Found means the list already holds a matching summary. A poisoned
                            ' new one removes it and is flooded; otherwise the old entry is
                            ' replaced by the new one and flooded.
                            lSummaryIndex = lAreaList.IndexOf(lNewSum, True)

                            If lSummaryIndex <> -1 Then
                                ' The new summary link state is found in the database.
                                ' Check if lsa is poisoned or not
                                If lNewSum.LsaHeader.IsPoisoned Then
                                    ' rogue summary with 0 age is removed as if was not there.
                                    lAreaList.RemoveAt(lSummaryIndex)
                                    mFloodList.Add(lNewSum)
                                Else
                                    If lNewSum.V3Network Is Nothing Then
                                        lSameRoute = True
                                        For lExistingSummary = 0 To lAreaList.Count - 1
                                            lExistingSum = lAreaList.Item(lExistingSummary)
                                            If lNewSum.LsaHeader.LSID.CompareTo(lExistingSum.LsaHeader.LSID) = 0 Then
                                                If lNewSum.LsaHeader.AdvertisingRouter.CompareTo(lExistingSum.LsaHeader.AdvertisingRouter) < 0 Then
                                                    lSameRoute = False
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        lSameRoute = True
                                        For lExistingSummary = 0 To lAreaList.Count - 1
                                            lExistingSum = lAreaList.Item(lExistingSummary)
                                            If lNewSum.V3Network.ToString_Renamed() = lExistingSum.V3Network.ToString_Renamed() Then
                                                If lNewSum.LsaHeader.AdvertisingRouter.CompareTo(lExistingSum.LsaHeader.AdvertisingRouter) < 0 Then
                                                    lSameRoute = False
                                                End If
                                                Exit For
                                            End If
                                        Next

                                    End If

                                    lAreaList.RemoveAt(lSummaryIndex)
                                    lAreaList.Add(lNewSum)
                                    mFloodList.Add(lNewSum)
                                End If
                            Else
                                ' New summary is not found in the database, so we need to add it now.
                                If lNewSum.V3Network Is Nothing Then
                                    lSameRoute = True
                                    For lExistingSummary = 0 To lAreaList.Count - 1
                                        lExistingSum = lAreaList.Item(lExistingSummary)
                                        If lNewSum.LsaHeader.LSID.CompareTo(lExistingSum.LsaHeader.LSID) = 0 Then
                                            If lNewSum.LsaHeader.AdvertisingRouter.CompareTo(lExistingSum.LsaHeader.AdvertisingRouter) < 0 Then
                                                lSameRoute = False
                                            End If
                                            Exit For
                                        End If
                                    Next
                                Else
                                    lSameRoute = True
                                    For lExistingSummary = 0 To lAreaList.Count - 1
                                        lExistingSum = lAreaList.Item(lExistingSummary)
                                        If lNewSum.V3Network.ToString_Renamed() = lExistingSum.V3Network.ToString_Renamed() Then
                                            If lNewSum.LsaHeader.AdvertisingRouter.CompareTo(lExistingSum.LsaHeader.AdvertisingRouter) < 0 Then
                                                lSameRoute = False
                                            End If
                                            Exit For
                                        End If
                                    Next

                                End If
                                ' The higher metric summary with a higher router as a poisoned summary received,
                                ' it is added to flood list but not added to the tree. so the tree shows the 
                                ' higher metric summary instead of the lower. Hence it was necessary to add condition,
                                ' to not add the poisone rogue summary in the tree.
                                If Not lNewSum.LsaHeader.IsPoisoned And lSameRoute Then lAreaList.Add(lNewSum)

                                ' Outcomes: a poisoned summary is flooded but not stored; an
                                ' unpoisoned summary with no higher-ID rival is stored and
                                ' flooded; an unpoisoned summary with a higher-ID rival is neither
                                ' stored nor flooded.
                                If lNewSum.LsaHeader.IsPoisoned Or lSameRoute Then mFloodList.Add(lNewSum)
                            End If
                        End If
                    Next lValidCreated

                    CalculateSummaryRoutes()
                    FloodChangedLsas()
                End If

            Catch ex As Exception
                Common.NetSimLogError("OspfArea::SummarizeRoutes()", ex.ToString())
            End Try


        End Sub

        ''' <summary>
        ''' Lists our router ID first, then each distinct advertising router of the network LSAs.
        ''' With no router ID set, the list is empty even if network LSAs exist.
        ''' </summary>
        Friend Function GetRoutingInformationSources() As OrderedList

            Dim lList As OrderedList
            Dim liIndex As Integer
            Dim lRouter As OspfNetworkLsa

            lList = New OrderedList

            If Not mMyRouterID Is Nothing Then
                lList.Add(mMyRouterID)

                For liIndex = 0 To mNetworkLSAs.Count - 1
                    lRouter = mNetworkLSAs.Item(liIndex)
                    If Not lList.Contains(lRouter.LsaHeader.AdvertisingRouter, True) Then
                        lList.Add(lRouter.LsaHeader.AdvertisingRouter)
                    End If
                Next
            End If

            GetRoutingInformationSources = lList

        End Function

        Public Function IsLsaTypeAllowed(ByVal pLsa As IOspfLsa) As Boolean

            If IsNssa Then
                IsLsaTypeAllowed = (pLsa.OspfLsaHeader.LSType = eOspfLsaType.emRouter Or _
                                    pLsa.OspfLsaHeader.LSType = eOspfLsaType.emNetwork Or _
                                    pLsa.OspfLsaHeader.LSType = eOspfLsaType.emSummary)
            ElseIf IsNssaTotallyStub Then
                If pLsa.OspfLsaHeader.LSType = eOspfLsaType.emRouter Or _
                   pLsa.OspfLsaHeader.LSType = eOspfLsaType.emNetwork Then
                    IsLsaTypeAllowed = True
                ElseIf pLsa.OspfLsaHeader.LSType = eOspfLsaType.emSummary Then
                    IsLsaTypeAllowed = pLsa.OspfLsaHeader.LSID.ToString_Renamed() = "0.0.0.0"
                Else
                    IsLsaTypeAllowed = False
                End If
            Else
                IsLsaTypeAllowed = True
            End If

        End Function

        ''' <summary>
        ''' Compares address and mask as text against the intra-area routes and returns True at the
        ''' first exact match.
        ''' </summary>
        Public Function IsDestinationDescribed(ByVal pAddress As IIPAddress, ByVal pMask As IIPSubnetMask) As Boolean

            Dim lRoute As OspfRoute
            Dim lIndex As Integer

            For lIndex = 0 To mRoutes.Count - 1
                lRoute = mRoutes.Item(lIndex)
                If lRoute.NetworkAddress.Address.ToString_Renamed() = pAddress.ToString_Renamed() And _
                   lRoute.NetworkAddress.Mask.ToString_Renamed() = pMask.ToString_Renamed() Then
                    IsDestinationDescribed = True
                    Exit For
                End If
            Next

        End Function

        ''' <summary>
        ''' True when a vertex of the last tree has an ID that, after dropping its first character,
        ''' equals the address text. It checks membership among the vertices, not the calculated
        ''' distance.
        ''' </summary>
        Friend Function IsNodeReachable(ByVal pAddress As IIPAddress) As Boolean

            Dim liIndex As Integer

            For liIndex = 0 To mTreeNodesCount - 1
                If Right(mTreeNodes(liIndex).mID_Renamed, Len(mTreeNodes(liIndex).mID_Renamed) - 1) = pAddress.ToString_Renamed() Then _
                    Exit For
            Next

            If Not liIndex = mTreeNodesCount Then IsNodeReachable = True

        End Function

        ''' <summary>
        ''' Applies each released LSA, then floods once for the whole batch. Any router or network
        ''' LSA makes the batch recompute the tree. Otherwise summary routes are recomputed, and
        ''' AsbrSummaryChanged is raised if an ASBR summary arrived. A batch with both a router LSA
        ''' and an ASBR summary therefore triggers only the tree recomputation.
        ''' </summary>
        Private Sub mLsaPacer_LsasReleased(ByVal pLsaList As Collection) Handles mLsaPacer.LsasReleased

            Dim liIndex As Integer
            Dim lLsa As IOspfLsa
            Dim lOriginateSummaries As Boolean
            Dim lCalculateTree As Boolean

            For liIndex = 1 To pLsaList.Count
                lLsa = pLsaList(liIndex)
                UpdateLsa(lLsa)
                If lLsa.OspfLsaHeader.LSType = eOspfLsaType.emNetwork Or lLsa.OspfLsaHeader.LSType = eOspfLsaType.emRouter Then
                    lCalculateTree = True
                ElseIf lLsa.OspfLsaHeader.LSType = eOspfLsaType.emAsbrSummary Then
                    lOriginateSummaries = True
                End If
            Next

            FloodChangedLsas()

            If lCalculateTree Then
                TreeChangingEventOccured()
            Else
                CalculateSummaryRoutes()
                If lOriginateSummaries Then
                    If Not mCallback Is Nothing Then
                        mCallback.AsbrSummaryChanged(Me)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Lets the owner request the same recomputation that LSA and interface events trigger.
        ''' </summary>
        Friend Sub ForceRecalculation()
            TreeChangingEventOccured()
        End Sub

        ''' <summary>
        ''' Searches the receiving interface's neighbors for one whose router ID equals the hello
        ''' sender's but whose link-local address differs. Exiting early leaves the index below the
        ''' count, which yields True; no such neighbor, or matches that share the link-local
        ''' address, yields False.
        ''' </summary>
        Public Function DuplicateRouterIDDetected(ByVal pPacket As OspfHello, ByVal receiveInterface As IOspfInterface) As Boolean Implements IOspfInterfaceEventHandler.DuplicateRouterIDDetected

            'Router Dead Interval. If a Neighbor has an IPv6 Link-local address as an Interface Address, 
            '   this neighbor will also be kept alive (i.e., will not be incorrectly marked 'down' by the 
            '   Inactivity Timer) as long as hello packets are received from the Neighbor with the same 
            '   IPv6 Link-local address prefix. This will allow two directly connected OSPF routers to keep 
            '   each other alive even if, through configuration error, they have the same Router ID. 
            '   This situation should be rectified, but by allowing the neighbor relationship to form, 
            '   the error can be more easily discovered. 

            'If a Hello packet is received from an OSPFv3 Neighbor whose IPv6 Link-local address is different 
            '   from the IPv6 Link-local address contained in the Neighbor's database entry, the local 
            '   router should generate an error message (i.e., logging) if the local and remote routers 
            '   are attached to the same link and the difference in addresses represents a difference in 
            '   address prefixes. An error message should also be generated if the two routers are separated 
            '   by a virtual link and the IPv6 Link-local address prefix of the endpoint of the virtual 
            '   link within the Area configured locally differs from the IPv6 Link-local address prefix
            '   of the endpoint of the virtual link within the Area configured on the far side of the link. 

            Dim lNeighbor As OspfNeighbor
            Dim lIndex As Integer


            For lIndex = 0 To receiveInterface.Neighbors.Count - 1
                lNeighbor = receiveInterface.Neighbors.Item(lIndex)
                If lNeighbor.NeighborID.ToString_Renamed() = pPacket.OspfHeader.RouterID.ToString_Renamed() Then
                    If lNeighbor.NeighborLinkLocal <> pPacket.LinkLocal Then
                        Exit For
                    End If
                End If

            Next
            If lIndex = receiveInterface.Neighbors.Count Then
                DuplicateRouterIDDetected = False
            Else
                DuplicateRouterIDDetected = True
            End If


        End Function

        ' <summary>
        ' This will store the last message identifying a duplicate
        ' router ID within this area.
        ' </summary>
        Public Property LastDupeRouterIDInAreaMsg As Integer Implements IOspfInterfaceEventHandler.LastDupeRouterIDInAreaMsg

        ''' <summary>
        ''' One display row built by FudgeIntraAreaPrefixDatabaseType from a network LSA; its
        ''' properties only hold values for the formatted output.
        ''' </summary>
        Private Class PrefixSummaryRow

            Private _AdvertisingRouter As IPv4Address

            Public Property AdvertisingRouter() As IPv4Address
                Get
                    Return _AdvertisingRouter
                End Get
                Set(ByVal value As IPv4Address)
                    _AdvertisingRouter = value
                End Set
            End Property


            Private _Age As Integer

            Public Property Age() As Integer
                Get
                    Return _Age
                End Get
                Set(ByVal value As Integer)
                    _Age = value
                End Set
            End Property

            Private _SequenceNumber As String

            Public Property SequenceNumber() As String
                Get
                    Return _SequenceNumber
                End Get
                Set(ByVal value As String)
                    _SequenceNumber = value
                End Set
            End Property

            Private _LinkID As Integer

            Public Property LinkId() As Integer
                Get
                    Return _LinkID
                End Get
                Set(ByVal value As Integer)
                    _LinkID = value
                End Set
            End Property

            Private _RefLStype As String

            Public Property RefLsType() As String
                Get
                    Return _RefLStype
                End Get
                Set(ByVal value As String)
                    _RefLStype = value
                End Set
            End Property

            Private _RefLSID As Integer

            Public Property RefLsId() As Integer
                Get
                    Return _RefLSID
                End Get
                Set(ByVal value As Integer)
                    _RefLSID = value
                End Set
            End Property

        End Class

    End Class

End Namespace
