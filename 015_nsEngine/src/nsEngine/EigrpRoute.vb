' Keeps the topology entry for one EIGRP destination: every link learned toward it, which of those
' links are successors and feasible successors, and the resulting feasible and reported distances.
' Links enter through AddLink or AddLink2, which run an incremental DUAL pass. They change through
' UpdateLink or UpdateLink2, which rerun the full PerformDual, drop links, or move the route into
' the active state and back. The successor and feasible successor lists hold positions into
' mAllLinks, so removing a link means renumbering or rebuilding them, as RemoveLinkByIndex2 does.
' The remaining properties read the first successor's values, and the GetShow functions format the
' state as topology text.
Option Strict Off
Option Explicit On
Namespace nsEngine
''' <summary>
''' Common.LONGMAX serves throughout as the infinite distance: a route with no usable link carries
''' it as both feasible and reported distance, and a link advertising it is treated as unreachable.
''' The route code is "P" while passive and "A" while active, and several members branch only on
''' these two values.
''' </summary>
Friend Class EigrpRoute
    '
    '*****************************************************************************************************************************
    '*     PURPOSE   :   Represents an eigrp route.                                                                              *
    '*****************************************************************************************************************************
    '
    Private mCode As String
    ''' <summary>
    ''' Network address text; ClassCode derives its cached value from it the first time it is read
    ''' while non-empty.
    ''' </summary>
    Private mNetwork As String
    ''' <summary>
    ''' Subnet mask text, passed through Return_Subnet_Slash when the topology output prints the
    ''' prefix length.
    ''' </summary>
    Private mSubnet As String
    Private mWildcard As String
    ''' <summary>
    ''' Successor links as 0-based indexes into mAllLinks, held at 1-based positions in the
    ''' LongCollection as every loop here reads them. Equal-cost successors are ordered by ascending
    ''' advertised distance, so position 1 is the link whose values HopCount, Delay, NextHop and the
    ''' other first-successor properties report. Stays Nothing until a DUAL pass creates it.
    ''' </summary>
    Private mSuccessorsIndexes As LongCollection
    ''' <summary>
    ''' Lowest total distance among the links, or Common.LONGMAX when none is usable. AddLink2
    ''' compares each new link's advertised distance with it before running DUAL, and UpdateLink2
    ''' compares it before and after PerformDual to decide whether to set mIsNew.
    ''' </summary>
    Private mFeasibleDistance As Integer
    ''' <summary>
    ''' Advertised distance of the first successor, the value IsConnectedRoute tests against zero.
    ''' </summary>
    Private mFeasibleReportedDistance As Integer
    ''' <summary>
    ''' Feasible successor list with the same index scheme as mSuccessorsIndexes. PerformDual builds
    ''' it with the successors first and the remaining entries in ascending feasible distance, and
    ''' the topology output walks it in this order.
    ''' </summary>
    Private mFeasibleSuccessorsIndexes As LongCollection
    ''' <summary>
    ''' Set when a DUAL pass changes the feasible distance or installs a new first successor; inside
    ''' the class only the move to the active state sets it back to False, so clearing it after a
    ''' change is left to the setter.
    ''' </summary>
    Private mIsNew As Boolean
    ''' <summary>
    ''' Every link learned for this route, in insertion order; its 0-based positions are what both
    ''' index collections store. Created lazily by the first AddLink2 call.
    ''' </summary>
    Private mAllLinks As System.Collections.Generic.List(Of EigrpRouteLink)
    Private mQuerySent As Boolean
    ''' <summary>
    ''' Reading ReplySent while this is True also clears the query origin fields.
    ''' </summary>
    Private mReplySent As Boolean
    ''' <summary>
    ''' Krang_Time value recorded when UpdateLink2 moved the route to active; ActiveTime subtracts
    ''' it from the current Krang_Time.
    ''' </summary>
    Private mTimeWentActive As Integer
    ''' <summary>
    ''' True when the active state began at this router because the lost successor was learned as
    ''' "connected" or "redistributed"; the topology output then prints "Local origin".
    ''' </summary>
    Private mQueryOriginatedByMe As Boolean
    ''' <summary>
    ''' Learned-from address of the successor whose loss made the route active, when that address is
    ''' anything other than the two local values.
    ''' </summary>
    Private mQueryOrigin As String
    ''' <summary>
    ''' Cache for ClassCode, filled on a read made while a network is set.
    ''' </summary>
    Private mClassCode As String
    ''' <summary>
    ''' Stored only while IsSummary holds; see IsManualSummary.
    ''' </summary>
    Private mIsManualSummary As Boolean
    ''' <summary>
    ''' Sets the passive starting state. Both distances start at Common.LONGMAX, so a first link
    ''' with a finite advertised distance passes the feasibility check in AddLink2 and goes through
    ''' DUAL. The link list and both index collections are left Nothing until then.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        Try

            mCode = "P"
            mNetwork = ""
            mSubnet = ""
            mWildcard = ""
            mFeasibleDistance = Common.LONGMAX
            mFeasibleReportedDistance = Common.LONGMAX
            mIsNew = False
            mQuerySent = False
            mReplySent = False
            mTimeWentActive = 0
            mQueryOriginatedByMe = False

        Catch ex As Exception

            Call NetSimLogError("EigrpRoute::Class_Initialize(...)", ex.ToString)

        End Try

    End Sub
    ''' <summary>
    ''' The constructor delegates all field setup to Class_Initialize_Renamed.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        Class_Initialize_Renamed()

    End Sub
    ''' <summary>
    ''' Drops the references to the link list and both index collections; On Error Resume Next lets
    ''' each assignment run even if an earlier one fails.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        On Error Resume Next

        mSuccessorsIndexes = Nothing
        mFeasibleSuccessorsIndexes = Nothing
        mAllLinks = Nothing

    End Sub

    ''' <summary>
    ''' Setting Code directly skips the state changes UpdateLink2 makes when it switches between "P"
    ''' and "A", such as resetting the query flags and recording the active time.
    ''' </summary>
    Public Property Code() As String
        Get
            '**********************************************************************************************
            '*     PURPOSE   :   route type (e.g., "P" or "A").                                           *
            '**********************************************************************************************
            Code = mCode
        End Get
        Set(ByVal Value As String)
            '**********************************************************************************************
            '*     PURPOSE   :   route type (e.g., "P" or "A").                                           *
            '**********************************************************************************************
            mCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Changing the network after ClassCode has been read leaves the cached class unchanged,
    ''' because ClassCode recomputes only while its cache is empty.
    ''' </summary>
    Public Property network() As String
        Get
            '******************************************************************************************************************************
            '*     PURPOSE   :   Network portion.                                                                                         *
            '******************************************************************************************************************************
            network = mNetwork
        End Get
        Set(ByVal Value As String)

            mNetwork = Value

        End Set
    End Property

    Public Property subnet() As String
        Get
            '******************************************************************************************************************************
            '*     PURPOSE   :   Subnet portion.                                                                                          *
            '******************************************************************************************************************************
            subnet = mSubnet
        End Get
        Set(ByVal Value As String)
            '******************************************************************************************************************************
            '*     PURPOSE   :   Subnet portion.                                                                                          *
            '******************************************************************************************************************************
            mSubnet = Value
        End Set
    End Property

    Public Property Wildcard() As String
        Get
            '******************************************************************************************************************************
            '*     PURPOSE   :   Wilcard mask.                                                                                            *
            '******************************************************************************************************************************
            Wildcard = mWildcard
        End Get
        Set(ByVal Value As String)
            '******************************************************************************************************************************
            '*     PURPOSE   :   Wilcard mask.                                                                                            *
            '******************************************************************************************************************************
            mWildcard = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new list holding the result of Clone for each stored link, in stored order, so
    ''' adding to or removing from the returned list does not change mAllLinks. Returns an empty
    ''' list before any link has been added.
    ''' </summary>
    Public ReadOnly Property AllLinks() As System.Collections.Generic.List(Of EigrpRouteLink)
        Get
            '***********************************************************************************************************************************
            '*    PURPOSE    :   Returns copies of all the links.                                                                             *
            '***********************************************************************************************************************************
            '
            Dim lReturn As System.Collections.Generic.List(Of EigrpRouteLink)
            Dim lIndex As Integer
            '
            Dim lResults As New System.Collections.Generic.List(Of EigrpRouteLink) '                      The results of the query.
            '
            If mAllLinks IsNot Nothing Then

                For lIndex = 0 To mAllLinks.Count - 1

                    lResults.Add(mAllLinks(lIndex).Clone)

                Next

            End If

            lReturn = lResults
            '
            AllLinks = lReturn

        End Get
    End Property

    ''' <summary>
    ''' Counts links without cloning them, and yields 0 while the list has not been created.
    ''' </summary>
    Public ReadOnly Property AllLinksCount() As Integer
        Get
            If mAllLinks IsNot Nothing Then

                AllLinksCount = mAllLinks.Count

            Else

                AllLinksCount = 0

            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the cloned successor links in successor order, so item 0 is the link the
    ''' first-successor properties read. The loop runs from 1 because LongCollection positions are
    ''' 1-based here, while the stored values index the 0-based mAllLinks. Yields an empty list
    ''' before the first DUAL pass.
    ''' </summary>
    Public ReadOnly Property Successors() As System.Collections.Generic.List(Of EigrpRouteLink)
        Get
            '***********************************************************************************************************************************
            '*    PURPOSE    :   Returns the list of successors.                                                                             *
            '***********************************************************************************************************************************
            '
            Dim lIndex As Integer
            '
            Dim lResults As New System.Collections.Generic.List(Of EigrpRouteLink) '                      The results of the query.
            '
            If mSuccessorsIndexes IsNot Nothing And mAllLinks IsNot Nothing Then

                For lIndex = 1 To mSuccessorsIndexes.Count

                    lResults.Add(mAllLinks(mSuccessorsIndexes.Item(lIndex)).Clone)

                Next

            End If

            Successors = lResults

        End Get
    End Property

    ''' <summary>
    ''' 0 before any DUAL pass; a value above 1 means equal-cost paths, which also makes IsSuccessor
    ''' return False for every link.
    ''' </summary>
    Public ReadOnly Property SuccessorsCount() As Integer
        Get
            If mSuccessorsIndexes IsNot Nothing Then

                SuccessorsCount = mSuccessorsIndexes.Count

            Else

                SuccessorsCount = 0

            End If
        End Get
    End Property

    ''' <summary>
    ''' Read-only: it changes only through the DUAL passes and the active-state transition in
    ''' UpdateLink2.
    ''' </summary>
    Public ReadOnly Property FeasibleDistance() As Integer
        Get
            '**********************************************************************************************
            '*     PURPOSE   :   The distance to the network using all links.                             *
            '**********************************************************************************************
            FeasibleDistance = mFeasibleDistance
        End Get
    End Property

    Public ReadOnly Property FeasibleReportedDistance() As Integer
        Get
            '**********************************************************************************************
            '*     PURPOSE   :   The intrinsic distance to the network.                                   *
            '**********************************************************************************************
            FeasibleReportedDistance = mFeasibleReportedDistance
        End Get
    End Property

    ''' <summary>
    ''' A reported distance of zero counts as connected unless IsSummary holds. Example: reported
    ''' distance 0 through any interface other than Null0 gives True; the same distance through
    ''' Null0 gives False, as does any non-zero distance.
    ''' </summary>
    Public ReadOnly Property IsConnectedRoute() As Boolean
        Get
            '***********************************************************************************************************************************
            '*    PURPOSE    :   Determines if the route is a connected route.                                                               *
            '*                                                                                                                                *
            '*    PARAMETERS :   NONE                                                                                                         *
            '*                                                                                                                                *
            '*    RETURNS    :   TRUE if connected route is present; FALSE otherwise.                                                        *
            '*                                                                                                                                *
            '***********************************************************************************************************************************
            '
            If mFeasibleReportedDistance = 0 And Not IsSummary Then

                IsConnectedRoute = True

            Else

                IsConnectedRoute = False

            End If

        End Get
    End Property

    ''' <summary>
    ''' Lists the ViaInterface name of each successor in successor order, read directly from the
    ''' stored links without cloning. Yields an empty list before the first DUAL pass.
    ''' </summary>
    Public ReadOnly Property SuccessorsViaInterfaceNames() As System.Collections.Generic.IList(Of String)
        Get
            '***********************************************************************************************************************************
            '*    PURPOSE    :   Returns the list of successor names.                                                                        *
            '*                                                                                                                                *
            '*    PARAMETERS :   NONE                                                                                                         *
            '*                                                                                                                                *
            '*    RETURNS    :   Successor names.                                                                                             *
            '*                                                                                                                                *
            '***********************************************************************************************************************************
            '
            Dim lIndex As Integer                                       '   Index of successor names.
            '
            Dim lReturn As System.Collections.Generic.IList(Of String) '                Successors names.
            Dim lResults As New System.Collections.Generic.List(Of String) '                 The results of the query.
            '
            If mSuccessorsIndexes IsNot Nothing And mAllLinks IsNot Nothing Then

                For lIndex = 1 To mSuccessorsIndexes.Count

                    lResults.Add(mAllLinks(mSuccessorsIndexes.Item(lIndex)).ViaInterface)

                Next

            End If

            lReturn = lResults
            '
            SuccessorsViaInterfaceNames = lReturn

        End Get
    End Property

    ''' <summary>
    ''' Returns cloned links in the order of mFeasibleSuccessorsIndexes, so the successors normally
    ''' come first. Example: with links 0, 1 and 2 and a feasible list holding 1 then 0, the result
    ''' is the clone of link 1 followed by the clone of link 0, and link 2 is absent.
    ''' </summary>
    Public ReadOnly Property FeasibleSuccessors() As System.Collections.Generic.List(Of EigrpRouteLink)
        Get
            '***********************************************************************************************************************************
            '*    PURPOSE    :   Returns the list of feasible successors derived from last DUAL run.                                         *
            '*                                                                                                                                *
            '*    PARAMETERS :   NONE                                                                                                         *
            '*                                                                                                                                *
            '*    RETURNS    :   Feasible successors.                                                                                         *
            '*                                                                                                                                *
            '***********************************************************************************************************************************
            '
            Dim lIndex As Integer  '                                    Index of link.
            Dim lPointer As Integer '                               Index of all links.
            '
            Dim lReturn As System.Collections.Generic.List(Of EigrpRouteLink) '                      Successors list.
            Dim lResults As New System.Collections.Generic.List(Of EigrpRouteLink) '                      The results of the query.
            '
            If mFeasibleSuccessorsIndexes IsNot Nothing And mAllLinks IsNot Nothing Then

                For lIndex = 1 To mFeasibleSuccessorsIndexes.Count

                    lPointer = mFeasibleSuccessorsIndexes.Item(lIndex)
                    lResults.Add(mAllLinks(lPointer).Clone)

                Next

            End If
            '
            lReturn = lResults
            FeasibleSuccessors = lReturn

        End Get
    End Property

    ''' <summary>
    ''' The count includes the successors too, since they are stored in the feasible list as well;
    ''' IsFeasibleSuccessors treats a count of 1 next to a single successor as meaning that only the
    ''' successor is present.
    ''' </summary>
    Public ReadOnly Property FeasibleSuccessorsCount() As Integer
        Get
            If mFeasibleSuccessorsIndexes IsNot Nothing Then

                FeasibleSuccessorsCount = mFeasibleSuccessorsIndexes.Count

            Else

                FeasibleSuccessorsCount = 0

            End If
        End Get
    End Property

    ''' <summary>
    ''' UpdateLink2 and both DUAL passes set this when the route changes, and only the active-state
    ''' transition clears it internally.
    ''' </summary>
    Public Property IsNew() As Boolean
        Get
            '**********************************************************************************************
            '*     PURPOSE   :   Whether a change occured to the route or not.                            *
            '**********************************************************************************************
            IsNew = mIsNew
        End Get
        Set(ByVal Value As Boolean)
            '**********************************************************************************************
            '*     PURPOSE   :   Whether a change occured to the route or not.                            *
            '**********************************************************************************************
            mIsNew = Value
        End Set
    End Property

    ''' <summary>
    ''' A route is a summary when its first successor leaves through the Null0 interface. AndAlso
    ''' stops before reading mAllLinks when there is no successor. The property then falls back to
    ''' the Boolean default False, because no Else branch assigns it.
    ''' </summary>
    Public ReadOnly Property IsSummary() As Boolean
        Get
            If mSuccessorsIndexes IsNot Nothing AndAlso mSuccessorsIndexes.Count > 0 AndAlso mAllLinks(mSuccessorsIndexes.Item(1)).ViaInterface = "Null0" Then
                IsSummary = True
            End If

        End Get
    End Property

    ''' <summary>
    ''' The setter keeps the new value only while IsSummary is True, so the route's links and DUAL
    ''' results must be in place before the flag is set. A set on a non-summary route is ignored,
    ''' and a later loss of the summary does not clear a flag already stored.
    ''' </summary>
    Public Property IsManualSummary() As Boolean
        Get
            Return mIsManualSummary
        End Get
        Set(ByVal value As Boolean)

            If IsSummary Then

                mIsManualSummary = value

            End If

        End Set
    End Property

    ''' <summary>
    ''' Reads the first successor's hop count. With the collection created but empty the result is
    ''' Common.LONGMAX. Before any DUAL pass, when the collection is Nothing, neither branch
    ''' assigns, so the Integer default 0 is returned.
    ''' </summary>
    Public ReadOnly Property HopCount() As Integer
        Get
            If mSuccessorsIndexes IsNot Nothing Then

                If mSuccessorsIndexes.Count > 0 Then

                    Dim lIndex As Integer = mSuccessorsIndexes.Item(1)

                    HopCount = mAllLinks.Item(lIndex).HopCount

                Else

                    HopCount = Common.LONGMAX

                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same first-successor pattern as HopCount: Common.LONGMAX with an empty successor list, and 0
    ''' when the successor collection does not exist yet.
    ''' </summary>
    Public ReadOnly Property Delay() As Integer
        Get
            '
            If mSuccessorsIndexes IsNot Nothing Then

                If mSuccessorsIndexes.Count > 0 Then

                    Dim lIndex As Integer = mSuccessorsIndexes.Item(1)

                    Delay = mAllLinks.Item(lIndex).Delay

                Else

                    Delay = Common.LONGMAX

                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' Unlike HopCount and Delay, an empty successor list gives 0 here rather than Common.LONGMAX,
    ''' so both the empty and the uncreated states read as zero bandwidth.
    ''' </summary>
    Public ReadOnly Property Bandwidth() As Integer
        Get
            '
            If mSuccessorsIndexes IsNot Nothing Then

                If mSuccessorsIndexes.Count > 0 Then

                    Dim lIndex As Integer = mSuccessorsIndexes.Item(1)

                    Bandwidth = mAllLinks.Item(lIndex).Bandwidth

                Else

                    Bandwidth = 0

                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' Taken from the first successor; AddLink fills it only from its optional external arguments,
    ''' which default to 0.
    ''' </summary>
    Public ReadOnly Property OriginatingAS() As Integer
        Get
            If mSuccessorsIndexes IsNot Nothing Then

                If mSuccessorsIndexes.Count > 0 Then

                    Dim lIndex As Integer = mSuccessorsIndexes.Item(1)

                    OriginatingAS = mAllLinks.Item(lIndex).OriginatingAS

                Else

                    OriginatingAS = 0

                End If
            End If
        End Get

    End Property

    ''' <summary>
    ''' Taken from the first successor, which AddLink fills from pOriginatingRouter, an empty string
    ''' by default.
    ''' </summary>
    Public ReadOnly Property OriginatingRouter() As String
        Get
            If mSuccessorsIndexes IsNot Nothing Then

                If mSuccessorsIndexes.Count > 0 Then

                    Dim lIndex As Integer = mSuccessorsIndexes.Item(1)

                    OriginatingRouter = mAllLinks.Item(lIndex).OriginatingRouter

                Else

                    OriginatingRouter = 0

                End If
            End If
        End Get

    End Property

    ''' <summary>
    ''' First successor's external metric, or 0 with no successor. UpdateLink2 never copies this
    ''' field into the stored link, so it keeps the value given when the link was added.
    ''' </summary>
    Public ReadOnly Property ExternalMetric() As Integer
        Get

            If mSuccessorsIndexes IsNot Nothing Then

                If mSuccessorsIndexes.Count > 0 Then

                    Dim lIndex As Integer = mSuccessorsIndexes.Item(1)

                    ExternalMetric = mAllLinks.Item(lIndex).ExternalMetric

                Else

                    ExternalMetric = 0

                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' Empty string when the successor list is empty, and Nothing when the list has not been
    ''' created.
    ''' </summary>
    Public ReadOnly Property ExternalProtocol() As String
        Get
            If mSuccessorsIndexes IsNot Nothing Then

                If mSuccessorsIndexes.Count > 0 Then

                    Dim lIndex As Integer = mSuccessorsIndexes.Item(1)

                    ExternalProtocol = mAllLinks.Item(lIndex).ExternalProtocol

                Else

                    ExternalProtocol = ""

                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' Both checks are joined with AndAlso, so Tag returns 0 before any DUAL pass as well as with
    ''' an empty successor list. UpdateLink2 does not copy Tag into the stored link, so the value
    ''' given at add time remains.
    ''' </summary>
    Public ReadOnly Property Tag() As Integer
        Get
            '
            If mSuccessorsIndexes IsNot Nothing AndAlso mSuccessorsIndexes.Count > 0 Then

                Tag = mAllLinks.Item(mSuccessorsIndexes.Item(1)).Tag

            Else

                Tag = 0

            End If

        End Get
    End Property

    ''' <summary>
    ''' Reading this property has a side effect: when a reply has been sent, the read also clears
    ''' QueryOriginatedByMe and QueryOrigin, so the active topology output afterwards prints
    ''' "Successor Origin".
    ''' </summary>
    Public Property ReplySent() As Boolean
        Get
            ReplySent = mReplySent
            If mReplySent Then

                mQueryOriginatedByMe = False
                mQueryOrigin = ""

            End If

        End Get
        Set(ByVal Value As Boolean)

            mReplySent = Value

        End Set
    End Property
    ''' <summary>
    ''' Short field; QuerySent stores Krang_Time into it through the implicit narrowing that Option
    ''' Strict Off permits.
    ''' </summary>
    Private _QuerySentTime As Short
    Public Property QuerySentTime() As Short
        Get
            Return _QuerySentTime
        End Get
        Set(ByVal value As Short)
            _QuerySentTime = value
        End Set
    End Property
    ''' <summary>
    ''' Setting True also stamps QuerySentTime with the current Krang_Time; setting False leaves the
    ''' last stamp in place.
    ''' </summary>
    Public Property QuerySent() As Boolean
        Get
            QuerySent = mQuerySent
        End Get
        Set(ByVal Value As Boolean)
            mQuerySent = Value

            If Value Then

                QuerySentTime = Krang_Time

            End If

        End Set
    End Property

    ''' <summary>
    ''' Example: if UpdateLink2 recorded 120 in mTimeWentActive and Krang_Time now reads 150, an
    ''' active route reports 30. A passive route reports 0 whatever value was recorded.
    ''' </summary>
    Public ReadOnly Property ActiveTime() As Integer
        Get
            '*************************************************************************************************************
            '*  PURPOSE    : Returns the active time since since network went active.                                    *
            '*                                                                                                           *
            '*  PARAMETERS : NONE.                                                                                       *
            '*                                                                                                           *
            '*  RETURNS    : Active time of the network in seconds.                                                      *
            '*                                                                                                           *
            '*************************************************************************************************************
            '
            If mCode = "A" Then

                ActiveTime = Krang_Time - mTimeWentActive

            Else

                ActiveTime = 0

            End If
        End Get
    End Property

    ''' <summary>
    ''' Counts links that were queried and have not yet replied. UpdateLink2 marks every link
    ''' queried when the route goes active and marks each updated link as replied, and this count
    ''' reaching 0 is what returns the route to passive. Example: three links queried with one reply
    ''' so far gives 2.
    ''' </summary>
    Public ReadOnly Property RepliesLeftCount() As Integer
        Get
            Dim lIndex As Integer
            Dim lResult As Integer = 0
            '
            If mAllLinks IsNot Nothing Then

                For lIndex = 0 To mAllLinks.Count - 1

                    If mAllLinks(lIndex).QuerySent And Not mAllLinks(lIndex).ReplyReceived Then

                        lResult = lResult + 1

                    End If

                Next

            End If

            RepliesLeftCount = lResult

        End Get
    End Property

    Public Property QueryOriginatedByMe() As Boolean
        Get
            Return mQueryOriginatedByMe
        End Get
        Set(ByVal value As Boolean)

            mQueryOriginatedByMe = value

        End Set
    End Property

    ''' <summary>
    ''' Nothing until the route first goes active through a successor learned from a neighbour, and
    ''' empty after a ReplySent read clears it.
    ''' </summary>
    Public ReadOnly Property QueryOrigin() As String
        Get

            QueryOrigin = mQueryOrigin
        End Get

    End Property

    ''' <summary>
    ''' Computed lazily: Return_Class runs on the first read made while a network is set, and the
    ''' result is cached in mClassCode. With no network the cache stays empty, and later reads try
    ''' again.
    ''' </summary>
    Public ReadOnly Property ClassCode() As String
        Get
            '***********************************************************************************************************************************
            '*    PURPOSE    :   Calculates and returns the class associated to the network.                                                 *
            '***********************************************************************************************************************************
            '
            If isStringEmpty(mClassCode) AndAlso Not isStringEmpty(mNetwork) Then

                mClassCode = Return_Class(mNetwork)

            End If

            ClassCode = mClassCode

        End Get
    End Property

    ''' <summary>
    ''' Walks the successors in order and keeps the IsExternal value of the last link examined,
    ''' stopping at the first internal one, so the result is True only when every successor is
    ''' external. Example: successors external, internal, external stop at the second and give
    ''' False. An empty successor list gives False, and a missing collection gives the Boolean
    ''' default False.
    ''' </summary>
    Public ReadOnly Property IsExternal() As Boolean
        Get
            '***********************************************************************************************************************************
            '*    PURPOSE    :   To determine if the route is external.                                                                      *
            '***********************************************************************************************************************************
            '
            Dim lIndex As Integer
            Dim lLinkPointer As Integer
            '

            If mSuccessorsIndexes IsNot Nothing Then

                IsExternal = False
                '
                For lIndex = 0 To mSuccessorsIndexes.Count - 1

                    ' LongCollection positions start at 1, hence the +1 on the 0-based loop
                    ' counter.
                    lLinkPointer = mSuccessorsIndexes.Item(lIndex + 1)
                    IsExternal = mAllLinks(lLinkPointer).IsExternal

                    If Not mAllLinks(lLinkPointer).IsExternal Then Exit For

                Next

            End If
        End Get

    End Property

    Private _NextHop As String
    ''' <summary>
    ''' Next hop address of the first successor, refreshed by each DUAL pass that picks a successor;
    ''' it is not cleared when the successor list empties.
    ''' </summary>
    Public Property NextHop As String
        Get
            Return _NextHop
        End Get
        Set(value As String)
            _NextHop = value
        End Set
    End Property

    ''' <summary>
    ''' Packs the arguments into a new EigrpRouteLink and passes it to AddLink2. Mind the argument
    ''' order: this method takes pReportedBandwidth before pReportedDelay, while UpdateLink takes
    ''' pReportedDelay before pReportedBandwidth. Only this method accepts the external-route
    ''' fields.
    ''' </summary>
    Public Sub AddLink(pNextHopAddress As String, pInterface As String, pHopCount As Integer, pDelay As Integer, pBandwidth As Integer, pAdvertisedDistance As Integer, pFeasibleDistance As Integer, pReportedBandwidth As Integer, pReportedDelay As Integer, pLearnedFromAddress As String, Optional pIsExternal As Boolean = False, Optional pOriginatingAS As Integer = 0, Optional pOriginatingRouter As String = "", Optional pExternalMetric As Integer = 0, Optional pExternalProtocol As String = "", Optional pTag As Integer = 0)
        '***********************************************************************************************************************************
        '*    PURPOSE    :   Creates a new link from the specified parameters and adds it.                                                *
        '*                                                                                                                                *
        '*    PARAMETERS :   ByVal pNextHopAddress As String                                                                              *
        '*                       - Link's next hop address.                                                                               *
        '*                   ByVal pInterface As String                                                                                   *
        '*                       - Link's NetSim Interface Name.                                                                          *
        '*                   ByVal pHopCount As Integer                                                                                   *
        '*                       - Link's Hop Count.                                                                                      *
        '*                   ByVal pDelay As Integer                                                                                      *
        '*                       - Link's Delay.                                                                                          *
        '*                   ByVal pBandwidth As Integer                                                                                  *
        '*                       - Link's Bandwidth.                                                                                      *
        '*                   ByVal pAdvertisedDistance As Integer                                                                         *
        '*                       - Link's Advertised Distance.                                                                            *
        '*                   ByVal pFeasibleDistance As Integer                                                                           *
        '*                       - Link's Feasible Distance.                                                                              *
        '*                   ByVal pReportedBandwidth As Integer                                                                          *
        '*                       - Link's Reported Bandwidth.                                                                             *
        '*                   ByVal pReportedDelay As Integer                                                                              *
        '*                       - Link's Reported Delay.                                                                                 *
        '*                   ByVal pLearnedFromAddress As String                                                                          *
        '*                       - Link's Learned From Address.                                                                           *
        '*                                                                                                                                *
        '*    RETURNS    :   NONE.                                                                                                        *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim lNewLink As New EigrpRouteLink


        lNewLink.AdvertisedDistance = pAdvertisedDistance
        lNewLink.Bandwidth = pBandwidth
        lNewLink.Delay = pDelay
        lNewLink.FeasibleDistance = pFeasibleDistance
        lNewLink.HopCount = pHopCount
        lNewLink.NextHopAddress = pNextHopAddress
        lNewLink.ViaInterface = pInterface
        lNewLink.ReportedBandwidth = pReportedBandwidth
        lNewLink.ReportedDelay = pReportedDelay
        lNewLink.LearnedFromAddress = pLearnedFromAddress
        lNewLink.Tag = pTag

        lNewLink.IsExternal = pIsExternal
        lNewLink.ExternalMetric = pExternalMetric
        lNewLink.ExternalProtocol = pExternalProtocol
        lNewLink.OriginatingAS = pOriginatingAS
        lNewLink.OriginatingRouter = pOriginatingRouter

        AddLink2(lNewLink)

    End Sub
    ''' <summary>
    ''' Appends the link to mAllLinks and, when its advertised distance does not exceed the current
    ''' feasible distance, hands it to PerformDualAfterAdd for an incremental update rather than a
    ''' full PerformDual. A link failing that check is stored but appears in neither index list
    ''' until a later full pass includes it. A Nothing link is ignored.
    ''' </summary>
    Public Sub AddLink2(ByRef pLink As EigrpRouteLink)
        '***********************************************************************************************************************************
        '*    PURPOSE    : Adds a link and runs DUAL for it when its advertised distance does not exceed the feasible distance.          *
        '*                                                                                                                                *
        '*    PARAMETERS : ByRef pLink As EigrpRouteLink                                                                                  *
        '*                     - Link to add.                                                                                             *
        '*                                                                                                                                *
        '*    RETURNS    :   NONE.                                                                                                        *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        If pLink IsNot Nothing Then

            ' The list is created on the first add, which is why several readers check it for
            ' Nothing.
            If mAllLinks Is Nothing Then

                mAllLinks = New System.Collections.Generic.List(Of EigrpRouteLink)

            End If

            ' The link is appended even if one with the same interface and learned-from address is
            ' already stored; UpdateLink2 then finds only the first such match.
            mAllLinks.Add(pLink)

            ' Example: with a feasible distance of 200, a link advertising 150 goes to DUAL and
            ' one advertising 250 does not. An equal value passes here, but PerformDualAfterAdd
            ' requires strictly less, so a link advertising exactly 200 is stored without entering
            ' the lists.
            If pLink.AdvertisedDistance <= mFeasibleDistance Then

                PerformDualAfterAdd(pLink)

            End If

        End If
    End Sub
    ''' <summary>
    ''' Treats a Nothing collection as not containing the value, so UpdateLink2 can test membership
    ''' before any DUAL pass has created the successor list.
    ''' </summary>
    Private Function LongCollectionContains(ByRef pCollection As LongCollection, pValue As Integer) As Boolean
        '
        Dim lResult As Integer = 0
        '
        If pCollection IsNot Nothing Then

            If pCollection.Contains(pValue) Then lResult = 1

        End If

        LongCollectionContains = Not (lResult = 0)

    End Function
    ''' <summary>
    ''' Builds a link from the arguments and passes it to UpdateLink2, which matches it to a stored
    ''' link by ViaInterface and LearnedFromAddress. External-route fields are not set here.
    ''' UpdateLink2 copies only distance, bandwidth, delay and hop count values, so the stored
    ''' link's external fields stay as they were.
    ''' </summary>
    Sub UpdateLink(pNextHop As String, pInterface As String, pHopCount As Integer, pDelay As Integer, pBandwidth As Integer, pReportedDelay As Integer, pReportedBandwidth As Integer, pAdvertisedDistance As Integer, pFeasibleDistance As Integer, pLearnedFromAddress As String, Optional pTag As Integer = 0)
        '***********************************************************************************************************************************
        '*    PURPOSE    : Updates a link's parameters.                                                                                   *
        '*                                                                                                                                *
        '*    PARAMETERS : ByVal pNextHop As String                                                                                       *
        '*                     - Link's next hop address.                                                                                 *
        '*                 ByVal pInterface As String                                                                                     *
        '*                     - Link's NetSim Interface Name.                                                                            *
        '*                 ByVal pHopCount As Integer                                                                                     *
        '*                     - Link's Hop Count.                                                                                        *
        '*                 ByVal pDelay As Integer                                                                                        *
        '*                     - Link's Delay.                                                                                            *
        '*                 ByVal pBandwidth As Integer                                                                                    *
        '*                     - Link's Bandwidth.                                                                                        *
        '*                 ByVal pReportedDelay As Integer                                                                                *
        '*                     - Link's Reported Delay.                                                                                   *
        '*                 ByVal pReportedBandwidth As Integer                                                                            *
        '*                     - Link's Reported Bandwidth.                                                                               *
        '*                 ByVal pAdvertisedDistance As Integer                                                                           *
        '*                     - Link's advertised distance.                                                                              *
        '*                 ByVal pFeasibleDistance As Integer                                                                             *
        '*                     - Link's Feasible Distance.                                                                                *
        '*                 ByVal pLearnedFromAddress As String                                                                            *
        '*                     - Neighbor address from which this link was learned from.                                                  *
        '*                                                                                                                                *
        '*    RETURNS    :   NONE.                                                                                                        *
        '*                                                                                                                                *
        '*    CALLS TO   :   UpdateLink2                                                                                                  *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Try

            Dim lNewLink As New EigrpRouteLink

            lNewLink.AdvertisedDistance = pAdvertisedDistance
            lNewLink.Bandwidth = pBandwidth
            lNewLink.ReportedBandwidth = pReportedBandwidth
            lNewLink.Delay = pDelay
            lNewLink.ReportedDelay = pReportedDelay
            lNewLink.FeasibleDistance = pFeasibleDistance
            lNewLink.HopCount = pHopCount
            lNewLink.NextHopAddress = pNextHop
            lNewLink.ViaInterface = pInterface
            lNewLink.LearnedFromAddress = pLearnedFromAddress
            lNewLink.Tag = pTag

            UpdateLink2(lNewLink)

        Catch ex As Exception

            Call NetSimLogError("EigrpRoute::UpdateLink(...)", ex.ToString)

        End Try

    End Sub
    ''' <summary>
    ''' Applies a neighbour's update to the stored link with the same ViaInterface and
    ''' LearnedFromAddress; an update with no such link is ignored. A passive route takes one of
    ''' four paths. A finite advertised distance reruns PerformDual when the link is feasible or was
    ''' the successor. An infinite one on the sole successor with nothing else feasible makes the
    ''' route active. On another successor it removes or updates the link and reruns DUAL, and on
    ''' any other link it does so without DUAL. An active route records a reply and returns to
    ''' passive once RepliesLeftCount reaches 0.
    ''' </summary>
    Public Sub UpdateLink2(link As EigrpRouteLink)
        '***********************************************************************************************************************************
        '*    PURPOSE    : Updates a link's parameters.                                                                                   *
        '*                                                                                                                                *
        '*    PARAMETERS : ByVal link As EigrpRouteLink                                                                                   *
        '*                     - New Link.                                                                                                *
        '*                                                                                                                                *
        '*    RETURNS    :   NONE.                                                                                                        *
        '*                                                                                                                                *
        '*    CALLS TO   :   GetIndexOfLinkByViaInterfaceAndAddress                                                                       *
        '*                   IsSuccessor                                                                                                  *
        '*                   IsFeasibleSuccessors                                                                                         *
        '*                   PerformDual                                                                                                  *
        '*                   RemoveLinkByIndex2                                                                                           *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim link2 As EigrpRouteLink = link.Clone

        Dim lIndex As Integer                                   '   Generic index.
        Dim lLinkIndex As Integer                                   '   Index of link.
        Dim lIsSuccessor As Boolean
        Dim lCurrentFeasibleDistance As Integer

        Try

            ' The lookup matches on interface and learned-from address, not next hop, so an update
            ' whose next hop differs still finds its link. Only values from link2 are copied into
            ' the stored link, and neither link nor link2 is inserted into mAllLinks.
            lLinkIndex = GetIndexOfLinkByViaInterfaceAndAddress(link2.ViaInterface, link2.LearnedFromAddress)
            If lLinkIndex <> -1 Then 'If there is a link for this next hop via this interface and it was learned from this address, then . . .

                ' Passive route; the outer Else branch handles an active route.
                If mCode = "P" Then

                    ' Common.LONGMAX as advertised distance is the unreachable marker; anything
                    ' smaller is a normal metric change.
                    If link2.AdvertisedDistance < Common.LONGMAX Then

                        'THIS IS THE NORMAL CASE, NOTHING GOES TO ACTIVE STATE OR WAITING STATE AND NO INFINITE METRIC RECEIVED.

                        With mAllLinks(lLinkIndex)

                            ' Only distance, bandwidth, delay and hop count values change;
                            ' NextHopAddress and Tag keep their stored values in the passive
                            ' branches.
                            .AdvertisedDistance = link2.AdvertisedDistance
                            .Bandwidth = link2.Bandwidth
                            .ReportedBandwidth = link2.ReportedBandwidth
                            .Delay = link2.Delay
                            .ReportedDelay = link2.ReportedDelay
                            .FeasibleDistance = link2.FeasibleDistance
                            .HopCount = link2.HopCount

                        End With

                        ' IsSuccessor is read before the link leaves the index lists, since
                        ' afterwards the sole successor could no longer be found there.
                        lIsSuccessor = IsSuccessor(link2.NextHopAddress, link2.ViaInterface)

                        ' The link leaves both lists so that it re-enters them only if PerformDual
                        ' finds that it still qualifies with its new values; when DUAL does not
                        ' run, the link stays out of both lists.
                        mSuccessorsIndexes.Remove(lLinkIndex)

                        mFeasibleSuccessorsIndexes.Remove(lLinkIndex)

                        lCurrentFeasibleDistance = mFeasibleDistance

                        ' Example: with a feasible distance of 200, an update advertising 180
                        ' reruns DUAL. One advertising 250 reruns it only when the link was the
                        ' sole successor, whose worse metric may now lose to another link.
                        If link2.AdvertisedDistance <= mFeasibleDistance Or lIsSuccessor Then

                            PerformDual()

                            ' mIsNew rises only when the distance itself changes; a different
                            ' successor at the same distance leaves it as it was.
                            If lCurrentFeasibleDistance <> mFeasibleDistance Then

                                mIsNew = True

                            End If


                        End If

                    Else 'SO THIS IS AN INFINITE METRIC UPDATE.

                        '
                        '                       it has become infeasible but it is a successor and becomes active because there is no successor available
                        If IsSuccessor(link2.NextHopAddress, link2.ViaInterface) Then 'If the next hop is the successor, then . . .

                            ' IsFeasibleSuccessors is False only when the successor list and the
                            ' feasible list each hold exactly one link, so losing the sole
                            ' successor with nothing else feasible makes the route active.
                            If Not IsFeasibleSuccessors() Then  't2. "prompts an active state"

                                'CHANGE OF ROUTE CODE AND VARIOUS FLAGS.
                                mCode = "A"

                                ' Going active resets the change and query flags, and the query
                                ' origin is chosen from how the lost link was learned.
                                mIsNew = False
                                mQuerySent = False
                                mReplySent = False

                                ' A learned-from value of "connected" or "redistributed", compared
                                ' in lower case, counts as a query originated here; any other
                                ' value is kept as the query origin.
                                If LCase(link2.LearnedFromAddress) = "connected" Then

                                    mQueryOriginatedByMe = True 't3: origin is this router

                                ElseIf LCase(link2.LearnedFromAddress) = "redistributed" Then

                                    mQueryOriginatedByMe = True 't3: origin is this router

                                Else

                                    mQueryOriginatedByMe = False
                                    mQueryOrigin = link2.LearnedFromAddress
                                    'origin is the dead next hop
                                End If

                                ' Starts the active timer. Both distances become infinite while
                                ' active, and PerformDual computes them again once all replies are
                                ' in.
                                mTimeWentActive = Krang_Time
                                mFeasibleDistance = Common.LONGMAX
                                mFeasibleReportedDistance = Common.LONGMAX

                                'MARK ALL LINKS AS QUERIED.
                                For lIndex = 0 To mAllLinks.Count - 1

                                    ' Every link, including the lost one, now waits for a reply;
                                    ' RepliesLeftCount counts these until each is marked received.
                                    mAllLinks(lIndex).QuerySent = True
                                    mAllLinks(lIndex).ReplyReceived = False

                                Next

                                ' Zero bandwidth removes the link outright without DUAL, so
                                ' RemoveLinkByIndex2 only drops it from the lists and renumbers
                                ' them. Otherwise the link stays with its infinite metrics and is
                                ' marked as already replied, so it is not counted among the
                                ' pending replies.
                                If link2.Bandwidth = 0 Then

                                    RemoveLinkByIndex2(lLinkIndex, True) 't2 "prompts an active state"

                                Else

                                    'THIS PUTS THE LINK BACK UP IN IT AND NOT JUST DEAD AND FINISHED. 

                                    With mAllLinks(lLinkIndex)

                                        .AdvertisedDistance = link2.AdvertisedDistance
                                        .Bandwidth = link2.Bandwidth
                                        .ReportedBandwidth = link2.ReportedBandwidth
                                        .Delay = link2.Delay
                                        .ReportedDelay = link2.ReportedDelay
                                        .FeasibleDistance = link2.FeasibleDistance
                                        .HopCount = link2.HopCount

                                        .ReplyReceived = True

                                    End With

                                End If

                            Else 'JUST REMOVES THE SUCCESSOR AND PERFORMS DUAL, LEADING TO AN ALL NEW SUCCESSOR.

                                ' A feasible successor exists, so the route stays passive: the
                                ' dead successor is removed without DUAL, and PerformDual then
                                ' rebuilds both lists from the remaining links.
                                RemoveLinkByIndex2(lLinkIndex, True)

                                lCurrentFeasibleDistance = mFeasibleDistance

                                'REDO DUAL.
                                PerformDual()

                                If lCurrentFeasibleDistance <> mFeasibleDistance Then

                                    mIsNew = True

                                End If

                            End If

                        ElseIf LongCollectionContains(mSuccessorsIndexes, lLinkIndex) Then
                            '
                            '                       not the only successor, but one of the successors that became infeasible because it is not reachable
                            If link2.Bandwidth = 0 Then

                                ' Reached when IsSuccessor is False yet the link index is in the
                                ' successor list, as with several equal-cost successors, for which
                                ' IsSuccessor always returns False. Zero bandwidth removes the
                                ' link; otherwise it keeps infinite metrics and leaves both lists
                                ' before DUAL reruns below.
                                RemoveLinkByIndex2(lLinkIndex, True) 't2 "prompts an active state"

                            Else

                                With mAllLinks(lLinkIndex)

                                    .AdvertisedDistance = link2.AdvertisedDistance
                                    .Bandwidth = link2.Bandwidth
                                    .ReportedBandwidth = link2.ReportedBandwidth
                                    .Delay = link2.Delay
                                    .ReportedDelay = link2.ReportedDelay
                                    .FeasibleDistance = link2.FeasibleDistance
                                    .HopCount = link2.HopCount

                                End With

                                ' The link leaves both lists before DUAL is rerun below.
                                mSuccessorsIndexes.Remove(lLinkIndex)

                                mFeasibleSuccessorsIndexes.Remove(lLinkIndex)

                            End If 't4

                            ' Both lists are rebuilt from the remaining links, and the route stays
                            ' passive even when the lost link was one of several successors.
                            lCurrentFeasibleDistance = mFeasibleDistance

                            PerformDual()

                            If lCurrentFeasibleDistance <> mFeasibleDistance Then

                                mIsNew = True

                            End If

                        Else

                            ' Not a successor: the link is removed, or updated and kept out of
                            ' both lists, without rerunning DUAL, so the successors and feasible
                            ' distance stay as they are.
                            If link2.Bandwidth = 0 Then

                                RemoveLinkByIndex2(lLinkIndex, True) 't2 "prompts an active state"

                            Else

                                With mAllLinks(lLinkIndex)

                                    .AdvertisedDistance = link2.AdvertisedDistance
                                    .Bandwidth = link2.Bandwidth
                                    .ReportedBandwidth = link2.ReportedBandwidth
                                    .Delay = link2.Delay
                                    .ReportedDelay = link2.ReportedDelay
                                    .FeasibleDistance = link2.FeasibleDistance
                                    .HopCount = link2.HopCount

                                End With

                                mSuccessorsIndexes.Remove(lLinkIndex)

                                mFeasibleSuccessorsIndexes.Remove(lLinkIndex)

                            End If

                        End If

                    End If

                Else 'SO THE CODE ROUTE MUST EQUAL ACTIVE (A)

                    ' Active route: every update counts as a reply, so all values including
                    ' NextHopAddress are copied and ReplyReceived is set, whatever the advertised
                    ' distance.
                    With mAllLinks(lLinkIndex)

                        .AdvertisedDistance = link2.AdvertisedDistance
                        .Bandwidth = link2.Bandwidth
                        .ReportedBandwidth = link2.ReportedBandwidth
                        .Delay = link2.Delay
                        .ReportedDelay = link2.ReportedDelay
                        .FeasibleDistance = link2.FeasibleDistance
                        .HopCount = link2.HopCount
                        .NextHopAddress = link2.NextHopAddress

                        .ReplyReceived = True

                    End With

                    ' When the last outstanding reply arrives, PerformDual recomputes from all
                    ' links, the route returns to "P", and the query flags on every link are
                    ' cleared for the next active period. Example: with two links queried, the
                    ' first reply leaves 1 pending and the second leaves 0, which triggers this
                    ' block. mIsNew rises only if a finite distance was found.
                    If RepliesLeftCount = 0 Then

                        PerformDual()

                        If mFeasibleDistance <> Common.LONGMAX Then

                            mIsNew = True

                        End If

                        mCode = "P"

                        For lIndex = 0 To mAllLinks.Count - 1

                            mAllLinks(lIndex).QuerySent = False
                            mAllLinks(lIndex).ReplyReceived = False

                        Next

                    End If
                End If

            End If
        Catch ex As Exception

            LogError(ex.ToString, "EigrpRoute::UpdateLink2")
        End Try

    End Sub
    ''' <summary>
    ''' Removes the link at a 0-based position and keeps both index lists consistent with the shift
    ''' that RemoveAt causes. A link found in the feasible list is dropped from it, and from the
    ''' successor list if it is there too; in that case, unless pSkipDual is set, PerformDual
    ''' rebuilds both lists from scratch. In every other case the stored indexes above pIndex are
    ''' decremented. An out-of-range position is ignored.
    ''' </summary>
    Private Sub RemoveLinkByIndex2(pIndex As Integer, pSkipDual As Boolean)
        '***********************************************************************************************************************************
        '*    PURPOSE    : Removes a link based on the specified link index.                                                              * 
        '*                                                                                                                                *                   
        '*    PARAMETERS : ByVal pIndex As Integer                                                                                        *
        '*                     - Link's index.                                                                                            *
        '*             ByVal pSkipDual As Boolean                                                                                        *
        '*                     - Skip the DUAL Process?                                                                                   *
        '*                                                                                                                                *
        '*    RETURNS    :   NONE.                                                                                                        *
        '*                                                                                                                                *
        '*    CALLS TO   :   LongCollection.Contains                                                                                      *
        '*                   LongCollection.Remove                                                                                        *
        '*                   LongCollection.ReplaceAt                                                                                     *
        '*                   PerformDual                                                                                                  *
        '*                                                                                                                                *
        '*    CALLED BY  :   UpdateLink2                                                                                                  *
        '*                                                                                                                                *
        '*                Only called in the same class.                                                                                  *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim lIndex As Integer
        Dim lPerformedDual As Boolean
        Dim lValue As Integer
        '
        Try

            ' Out-of-range positions, including the -1 that the lookup functions return when
            ' nothing matches, are ignored.
            If pIndex >= 0 And pIndex < mAllLinks.Count Then

                mAllLinks.RemoveAt(pIndex)

                lPerformedDual = False

                ' The successor list is checked only for a link found in the feasible list, since
                ' the DUAL passes keep every successor there as well.
                If mFeasibleSuccessorsIndexes.Contains(pIndex) Then

                    mFeasibleSuccessorsIndexes.Remove(pIndex)

                    If mSuccessorsIndexes.Contains(pIndex) Then

                        mSuccessorsIndexes.Remove(pIndex)

                        If Not pSkipDual Then

                            PerformDual()

                            lPerformedDual = True

                        End If

                    End If

                End If

                ' Example: with links at positions 0 to 3 and a feasible list holding 3 then 0,
                ' removing position 1 leaves the feasible list holding 2 then 0, because the old
                ' link 3 moved down to position 2 of mAllLinks.
                If Not lPerformedDual Then
                    '
                    '           Decrementing because we removed an existing link.
                    '
                    For lIndex = 1 To mFeasibleSuccessorsIndexes.Count

                        If mFeasibleSuccessorsIndexes.Item(lIndex) > pIndex Then

                            lValue = mFeasibleSuccessorsIndexes.Item(lIndex) - 1

                            mFeasibleSuccessorsIndexes.ReplaceAt(lIndex, lValue)

                        End If

                    Next

                    For lIndex = 1 To mSuccessorsIndexes.Count

                        If mSuccessorsIndexes.Item(lIndex) > pIndex Then

                            lValue = mSuccessorsIndexes.Item(lIndex) - 1

                            mSuccessorsIndexes.ReplaceAt(lIndex, lValue)

                        End If

                    Next

                End If

            End If

        Catch ex As Exception

            Call NetSimLogError("RemoveLinkByIndex2(...)", ex.ToString)

        End Try

    End Sub
    ''' <summary>
    ''' Returns the 0-based position of the first link whose LearnedFromAddress equals the address,
    ''' or -1 when none matches. Exit Function returns the value already assigned to the function
    ''' name, while falling out of the loop reaches MyFooter. If mAllLinks is Nothing, reading Count
    ''' throws, the error is logged, and -1 is returned.
    ''' </summary>
    Public Function GetIndexOfLinkLearnedByAddress(address As String) As Integer
        '***********************************************************************************************************************************
        '*    PURPOSE    :   Returns a link's index based on the address it was learned from.                                             *
        '*                                                                                                                                *
        '*    PARAMETERS :   ByVal address As String                                                                                      *
        '*                       - Address used to find the link.                                                                         *
        '*                                                                                                                                *
        '*    RETURNS    :   Link's index if found; -1 otherwise.                                                                         *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim lIndex As Integer

        Try

            For lIndex = 0 To mAllLinks.Count - 1

                If address = mAllLinks.Item(lIndex).LearnedFromAddress Then

                    GetIndexOfLinkLearnedByAddress = lIndex

                    Exit Function

                End If

            Next

        Catch ex As Exception

            Call NetSimLogError("GetIndexOfLinkByViaAddress(...)", ex.ToString)

            GoTo MyFooter

        End Try
MyFooter:
        Return -1

    End Function
    ''' <summary>
    ''' Finds the first link matching both the interface and the learned-from address, which is how
    ''' UpdateLink2 pairs an update with its stored link. Example: two links learned from the same
    ''' neighbour on different interfaces are told apart by the interface name. Gives -1 on no match
    ''' or on error, and the position stays valid only until mAllLinks next changes.
    ''' </summary>
    Public Function GetIndexOfLinkByViaInterfaceAndAddress(pViaInterface As String, pLearnedFromAddress As String) As Integer
        '***********************************************************************************************************************************
        '*    PURPOSE    :   Returns a link's index based on the specified address and interface.                                         *
        '*                                                                                                                                *
        '*    PARAMETERS :   ByVal pLearnedFromAddress As String                                                                          *
        '*                       - Address used to find the link.                                                                         *
        '*             ByVal pViaInterface As String                                                                                     *
        '*                       - NetSim interface used to find the link.                                                                *
        '*                                                                                                                                *
        '*    RETURNS    :   Link's index if found; -1 otherwise.                                                                         *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim lIndex As Integer
        Dim lLink As EigrpRouteLink

        Try

            For lIndex = 0 To mAllLinks.Count - 1

                lLink = mAllLinks.Item(lIndex)

                'this just looks for the one in the list by address and interface name.
                If lLink.LearnedFromAddress = pLearnedFromAddress And lLink.ViaInterface = pViaInterface Then

                    GetIndexOfLinkByViaInterfaceAndAddress = lIndex

                    Exit Function

                End If

            Next

        Catch ex As Exception

            Call NetSimLogError("GetIndexOfLinkByViaInterfaceAndAddress(...)", ex.ToString)

            GoTo MyFooter

        End Try
MyFooter:
        Return -1

    End Function
    ''' <summary>
    ''' Collects the 0-based positions of all links leaving through the given interface, in list
    ''' order, into a new LongCollection. An error yields an empty collection, so the caller
    ''' receives a collection in either case. The positions become stale once a link is removed.
    ''' </summary>
    Public Function GetListOfIndexesByViaInterface(ByRef pViaInterface As String) As LongCollection
        '***********************************************************************************************************************************
        '*    PURPOSE    :   Returns the indexes of the links that use a specified via interface.                                        *
        '*                                                                                                                                *
        '*    PARAMETERS :   ByVal pViaInterface As String                                                                                *
        '*                       - Via interface used to find the links.                                                                  *
        '*                                                                                                                                *
        '*    RETURNS    :   Indexes of links if found; an empty collection otherwise.                                                    *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim lIndex As Integer
        Dim lResult As LongCollection

        Try

            lResult = New LongCollection

            For lIndex = 0 To mAllLinks.Count - 1

                If mAllLinks(lIndex).ViaInterface = pViaInterface Then

                    lResult.Add(lIndex)

                End If

            Next

            GetListOfIndexesByViaInterface = lResult

            Exit Function

        Catch ex As Exception

            Call NetSimLogError("GetListOfIndexesByViaInterface(...)", ex.ToString)

            GoTo MyFooter

        End Try
MyFooter:
        Return New LongCollection

    End Function
    ''' <summary>
    ''' True only when there is exactly one successor and it matches both the next hop address and
    ''' the interface. With two or more equal-cost successors the answer is always False, which
    ''' sends such links in UpdateLink2 to the branch that checks membership in the successor list.
    ''' Errors and a missing collection give False.
    ''' </summary>
    Public Function IsSuccessor(pNextHopAddress As String, pViaInterface As String) As Boolean
        '***********************************************************************************************************************************
        '*    PURPOSE    :   Determines if the specified address and via interface is a successor.                                        *
        '*                                                                                                                                *
        '*    PARAMETERS :   ByVal pNextHopAddress As String                                                                                     *
        '*                       - Next Hop Address.                                                                                             *
        '*             ByVal pViaInterface As String                                                                                     *
        '*                       - NetSim Interface.                                                                                      *
        '*                                                                                                                                *
        '*    RETURNS    :   True is a successor is found; FALSE otherwise.                                                               *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim lLinkPointer As Integer '                                   Index in the Links collection.
        Dim lIsSuccessor As Boolean '                                   Is a successor.

        Try

            lIsSuccessor = False

            If mSuccessorsIndexes IsNot Nothing Then

                If mSuccessorsIndexes.Count = 1 Then

                    lLinkPointer = mSuccessorsIndexes.Item(1)

                    If mAllLinks(lLinkPointer).NextHopAddress = pNextHopAddress And mAllLinks(lLinkPointer).ViaInterface = pViaInterface Then

                        lIsSuccessor = True

                    End If

                End If

            End If

            IsSuccessor = lIsSuccessor

            Exit Function

        Catch ex As Exception

            Call NetSimLogError("EigrpRoute::IsSuccessor(...)", ex.ToString)

            GoTo MyFooter

        End Try

MyFooter:

        IsSuccessor = False

    End Function
    ''' <summary>
    ''' Starts from True and returns False only when both lists hold exactly one entry, meaning the
    ''' successor is the only feasible link. Missing or empty lists, or several successors, give
    ''' True. Example: successor list holding 2 with feasible list holding 2 then 0 gives True; a
    ''' feasible list holding only 2 gives False. An error also gives False.
    ''' </summary>
    Public Function IsFeasibleSuccessors() As Boolean
        '***********************************************************************************************************************************
        '*    PURPOSE    :   Determines if any feasible successors are currently present.                                                    *
        '*                                                                                                                                *
        '*    PARAMETERS :   NONE                                                                                                         *
        '*                                                                                                                                *
        '*    RETURNS    :   True is at least one feasible successor is found; FALSE otherwise.                                           *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim lHasFeasibleSuccessors As Boolean

        Try

            lHasFeasibleSuccessors = True

            If mSuccessorsIndexes IsNot Nothing AndAlso mSuccessorsIndexes.Count = 1 Then

                If mFeasibleSuccessorsIndexes IsNot Nothing AndAlso mFeasibleSuccessorsIndexes.Count = 1 Then

                    lHasFeasibleSuccessors = False

                End If
            End If

            IsFeasibleSuccessors = lHasFeasibleSuccessors

            Exit Function

        Catch ex As Exception

            Call NetSimLogError("EigrpRoute::IsFeasibleSuccessors(...)", ex.ToString)

            GoTo MyFooter

        End Try
MyFooter:
        Return False

    End Function
    ''' <summary>
    ''' Recomputes the successor and feasible successor lists from every stored link in one pass,
    ''' building them in local collections and committing them together at the end. The lowest
    ''' feasible distance wins, and ties become equal-cost successors ordered by advertised
    ''' distance. Any other link advertising less than the best distance seen so far is kept as a
    ''' feasible successor, ordered by feasible distance. The first link learned from "connected"
    ''' overrides all of this and becomes the only successor.
    ''' </summary>
    Private Sub PerformDual()
        '***********************************************************************************************************************************
        '*    PURPOSE    : Finds the successor(s) and feasible successors for this route.                                                       *
        '*                                                                                                                                *
        '*    PARAMETERS : NONE                                                                                                           *
        '*                                                                                                                                *
        '*    RETURNS    : NONE                                                                                                           *
        '*                                                                                                                                *
        '*    CALLED BY  :   RemoveLinkByIndex2                                                                                                   *
        '*                   UpdateLink2                                                                                                   *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim lHasBeenAdded As Boolean        'TRUE if successor or feasible successor has been added.
        Dim lLinkIndex As Integer          'Link index.
        Dim lLinkPointer As Integer        'Pointer in Links collection.
        Dim lNewFeasibleDistance As Integer
        Dim lNewFeasibleReportedDistance As Integer
        Dim lNewLinkIndexes As LongCollection
        Dim lNewSuccessorIndexes As LongCollection
        Dim lPointer2 As Integer
        '
        Try

            ' There is nothing to compute before the first link is added.
            If mAllLinks Is Nothing Then Exit Sub

            If mAllLinks.Count > 0 Then

                'Set feasible distance and reported distance to maximum, as though no link exists.
                lNewFeasibleDistance = Common.LONGMAX
                lNewFeasibleReportedDistance = Common.LONGMAX

                lNewLinkIndexes = New LongCollection
                lNewSuccessorIndexes = New LongCollection

                ' Worked example: links A (feasible distance 300, advertised 100), B (200, 150)
                ' and C (400, 250). A becomes successor at 300. B beats it, becomes successor at
                ' 200 and goes to the front of the feasible list, and A stays because 100 is below
                ' 200. C advertises 250, which is not below 200, so it is left out. Result:
                ' distance 200, reported distance 150, successors B, feasible list B then A.
                For lLinkIndex = 0 To mAllLinks.Count - 1

                    ' Exit For leaves lLinkIndex at the connected link's position, which the check
                    ' after the loop uses to detect it; LCase makes the test case-insensitive.
                    If LCase(mAllLinks(lLinkIndex).LearnedFromAddress) = "connected" Then

                        Exit For 'a connected link takes precedence over all other links.

                    ElseIf mAllLinks(lLinkIndex).FeasibleDistance < lNewFeasibleDistance Then

                        lNewFeasibleDistance = mAllLinks(lLinkIndex).FeasibleDistance
                        lNewFeasibleReportedDistance = mAllLinks(lLinkIndex).AdvertisedDistance
                        lNewSuccessorIndexes.Clear()
                        lNewSuccessorIndexes.Add(lLinkIndex)
                        ' A new best link goes to the front of the feasible list, and every entry,
                        ' including earlier successors, is then tested against the new best
                        ' distance.
                        lNewLinkIndexes.Insert(1, lLinkIndex)

                        'REMOVE THE LINKS THAT NO LONGER MEET THE FEASIBILITY CONDITION.
                        For lPointer2 = 1 To lNewLinkIndexes.Count
                            '   
                            If lPointer2 <= lNewLinkIndexes.Count Then

                                ' An entry stays only while its advertised distance is strictly
                                ' below the new best feasible distance.
                                If mAllLinks(lNewLinkIndexes.Item(lPointer2)).AdvertisedDistance >= lNewFeasibleDistance Then

                                    ' The For limit was fixed when the loop started, so the Count
                                    ' check above skips positions past the shrunken end, and
                                    ' decrementing the counter re-examines the entry that slid
                                    ' into the removed slot.
                                    lNewLinkIndexes.RemoveAt(lPointer2)
                                    lPointer2 -= 1

                                End If
                            End If

                        Next

                    ElseIf mAllLinks(lLinkIndex).FeasibleDistance = lNewFeasibleDistance And mAllLinks(lLinkIndex).FeasibleDistance <> Common.LONGMAX Then
                        'EQUAL COST PATH: IT IS ANOTHER SUCCESSOR, ORDERED BY ADVERTISED DISTANCE.
                        lHasBeenAdded = False

                        ' A tie is inserted before the first successor with a larger advertised
                        ' distance, at the same position in the feasible list because the
                        ' successors occupy its first positions. A tie inserted at position 1 also
                        ' sets the reported distance. Equal advertised distances keep arrival
                        ' order, since the comparison is strict.
                        For lLinkPointer = 1 To lNewSuccessorIndexes.Count

                            If mAllLinks(lLinkIndex).AdvertisedDistance < mAllLinks(lNewSuccessorIndexes.Item(lLinkPointer)).AdvertisedDistance Then

                                lNewLinkIndexes.Insert(lLinkPointer, lLinkIndex)

                                lNewSuccessorIndexes.Insert(lLinkPointer, lLinkIndex)

                                lHasBeenAdded = True

                                If lLinkPointer = 1 Then lNewFeasibleReportedDistance = mAllLinks(lLinkIndex).AdvertisedDistance

                                Exit For

                            End If

                        Next

                        ' When no successor had a larger advertised distance, the loop counter
                        ' ends one past the successor count, so the link is appended to the
                        ' successors and placed right after them in the feasible list. Example:
                        ' with successors at feasible positions 1 and 2, lLinkPointer is 3 here.
                        If Not lHasBeenAdded Then

                            lNewSuccessorIndexes.Add(lLinkIndex)
                            lNewLinkIndexes.Insert(lLinkPointer, lLinkIndex)

                        End If

                    Else

                        ' A link worse than the best is kept only if its advertised distance is
                        ' below the best distance found so far, and a later better link can still
                        ' prune it. It is placed before the first entry with a larger feasible
                        ' distance, which puts it after the successors.
                        If mAllLinks(lLinkIndex).AdvertisedDistance < lNewFeasibleDistance And mAllLinks(lLinkIndex).AdvertisedDistance <> Common.LONGMAX Then

                            lHasBeenAdded = False

                            For lLinkPointer = 1 To lNewLinkIndexes.Count

                                lPointer2 = lNewLinkIndexes.Item(lLinkPointer)

                                If mAllLinks(lLinkIndex).FeasibleDistance < mAllLinks(lPointer2).FeasibleDistance Then

                                    lNewLinkIndexes.Insert(lLinkPointer, lLinkIndex)

                                    lHasBeenAdded = True

                                    Exit For

                                End If

                            Next

                            If Not lHasBeenAdded Then lNewLinkIndexes.Add(lLinkIndex)

                        End If

                    End If
                    '
                Next
                '
                If lLinkIndex < mAllLinks.Count Then 'a connected link was found, it is the only successor.

                    ' After a loop that runs to the end, lLinkIndex equals mAllLinks.Count, so a
                    ' smaller value means Exit For stopped at a connected link; all earlier
                    ' choices are discarded and that link alone fills both lists.
                    lNewSuccessorIndexes.Clear()
                    lNewLinkIndexes.Clear()
                    lNewSuccessorIndexes.Add(lLinkIndex)
                    lNewLinkIndexes.Add(lLinkIndex)

                    lNewFeasibleDistance = mAllLinks(lLinkIndex).FeasibleDistance
                    lNewFeasibleReportedDistance = mAllLinks(lLinkIndex).AdvertisedDistance

                End If
                '
                'Commit all changes as though we were in a synchronized code block
                '*****************************************************************
                mFeasibleDistance = lNewFeasibleDistance
                ' The fields change only after the whole scan; NextHop then follows the first
                ' successor.
                mFeasibleReportedDistance = lNewFeasibleReportedDistance
                mFeasibleSuccessorsIndexes = lNewLinkIndexes
                mSuccessorsIndexes = lNewSuccessorIndexes
                NextHop = mAllLinks.Item(mSuccessorsIndexes.Item(1)).NextHopAddress
                '*****************************************************************
                '
            Else

                ' With the list emptied, both index lists and distances return to the unreachable
                ' state, while NextHop keeps its last value.
                mFeasibleSuccessorsIndexes.Clear()
                mSuccessorsIndexes.Clear()
                mFeasibleDistance = Common.LONGMAX
                mFeasibleReportedDistance = Common.LONGMAX

            End If
            '
        Catch ex As Exception

            Call NetSimLogError("PerformDual(...)", ex.ToString)

            'Reset all to maximum positive distance whether or not an error occured during the calculations
            mFeasibleSuccessorsIndexes.Clear()
            ' On any error the feasible list and both distances are reset, while the successor
            ' list and NextHop are not touched here.
            mFeasibleDistance = Common.LONGMAX
            mFeasibleReportedDistance = Common.LONGMAX

        End Try

    End Sub
    ''' <summary>
    ''' Updates the lists for one newly appended link without rescanning the others; AddLink2 calls
    ''' it instead of PerformDual. The link takes part only when its advertised distance is strictly
    ''' below the current feasible distance. It then becomes the sole successor of an empty table,
    ''' replaces everything if its next hop is "connected", takes over as successor with a lower
    ''' feasible distance, joins the successors on a tie, or is otherwise inserted as a feasible
    ''' successor.
    ''' </summary>
    Private Sub PerformDualAfterAdd(ByRef pLinkToCheck As EigrpRouteLink)
        '***********************************************************************************************************************************
        '*    PURPOSE    : Finds a successor and fills the successor list accordingly.                                                    *
        '*                                                                                                                                *
        '*    PARAMETERS : ByRef pLinkToCheck As EigrpRouteLink                                                                           *
        '*                     - Link's object reference.                                                                                 *
        '*                                                                                                                                *
        '*    RETURNS    : NONE                                                                                                           *
        '*                                                                                                                                *
        '*    CALLS TO   :   LongCollection.Add                                                                                           *
        '*                   LongCollection.Count                                                                                         *
        '*                   LongCollection.Insert                                                                                        *
        '*                   LongCollection.RemoveAt                                                                                      *
        '*                                                                                                                                *
        '*    CALLED BY  :   AddLink2()                                                                                                   *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim lHasBeenAdded As Boolean    '   TRUE is feasible successor or successor has been added.
        Dim lIndex As Integer           '   Index of successor or feasible successor.
        Dim lLinkIndex As Integer           '   Index of link.
        Dim lNextHopIndex As Integer           '   Next hop in the feasible successor list.
        '
        Try

            If pLinkToCheck IsNot Nothing Then

                If pLinkToCheck.AdvertisedDistance < mFeasibleDistance Then

                    ' IndexOf locates the link in mAllLinks; AddLink2 appended it just before this
                    ' call.
                    lIndex = mAllLinks.IndexOf(pLinkToCheck)

                    ' The index collections are created here on the first add.
                    If mFeasibleSuccessorsIndexes Is Nothing Then mFeasibleSuccessorsIndexes = New LongCollection

                    If mSuccessorsIndexes Is Nothing Then mSuccessorsIndexes = New LongCollection

                    ' When the table is empty, the link becomes the single successor, and an
                    ' active route goes back to passive.
                    If mFeasibleSuccessorsIndexes.Count = 0 Then

                        mFeasibleSuccessorsIndexes.Add(lIndex)
                        mSuccessorsIndexes.Add(lIndex)
                        NextHop = pLinkToCheck.NextHopAddress
                        mFeasibleDistance = pLinkToCheck.FeasibleDistance
                        mFeasibleReportedDistance = pLinkToCheck.AdvertisedDistance
                        mIsNew = True

                        If mCode = "A" Then

                            mCode = "P"

                        End If

                    Else

                        ' A non-empty feasible list with no successor breaks the rule that
                        ' successors also sit in the feasible list. The route is logged and reset
                        ' to unreachable with fresh empty lists, and the new link is left out
                        ' until a later DUAL pass.
                        If mSuccessorsIndexes.Count = 0 Then

                            'Log invalid state error
                            Call NetSimLogError("EigrpRoute::PerformDualAfterAdd()", "Invalid Feasibility Condition: Feasible successor exists without a successor.")
                            mFeasibleDistance = Common.LONGMAX
                            mFeasibleReportedDistance = Common.LONGMAX
                            mSuccessorsIndexes = New LongCollection
                            mFeasibleSuccessorsIndexes = New LongCollection

                            Exit Sub

                        End If

                        ' This test reads the successor's NextHopAddress, while PerformDual looks
                        ' for "connected" in LearnedFromAddress.
                        If LCase(mAllLinks(mSuccessorsIndexes.Item(1)).NextHopAddress) <> "connected" Then 'A CONNECTED SUCCESSOR IS NEVER REPLACED.

                            If LCase(pLinkToCheck.NextHopAddress) = "connected" Then

                                ' A new connected link discards all existing choices and becomes
                                ' the single successor and feasible entry.
                                mFeasibleSuccessorsIndexes.Clear()
                                mSuccessorsIndexes.Clear()
                                mFeasibleSuccessorsIndexes.Add(lIndex)
                                mSuccessorsIndexes.Add(lIndex)
                                mFeasibleDistance = pLinkToCheck.FeasibleDistance
                                mFeasibleReportedDistance = pLinkToCheck.AdvertisedDistance
                                mIsNew = True
                                NextHop = mAllLinks(mSuccessorsIndexes.Item(1)).NextHopAddress

                            ElseIf pLinkToCheck.FeasibleDistance < mFeasibleDistance Then

                                ' Example: feasible distance 200 with a feasible list holding 1
                                ' then 0, where link 1 advertises 150 and link 0 advertises 100. A
                                ' new link 2 with feasible distance 120 and advertised distance 50
                                ' removes link 1, since 150 is not below 120, leaving 0. Link 2
                                ' then becomes the only successor, and the list becomes 2 then 0,
                                ' with distance 120 and reported distance 50.
                                For lNextHopIndex = 1 To mFeasibleSuccessorsIndexes.Count

                                    If lNextHopIndex <= mFeasibleSuccessorsIndexes.Count Then

                                        If mAllLinks(mFeasibleSuccessorsIndexes.Item(lNextHopIndex)).AdvertisedDistance >= pLinkToCheck.FeasibleDistance Then

                                            ' The same loop pattern as in PerformDual: the Count
                                            ' check and the counter decrement compensate for
                                            ' removing entries from a list whose bound was fixed
                                            ' at loop start.
                                            mFeasibleSuccessorsIndexes.RemoveAt(lNextHopIndex)
                                            lNextHopIndex -= 1

                                        End If

                                    End If

                                Next

                                mSuccessorsIndexes.Clear()

                                lIndex = mAllLinks.IndexOf(pLinkToCheck)
                                mSuccessorsIndexes.Add(lIndex)
                                mFeasibleSuccessorsIndexes.Insert(1, lIndex)
                                mFeasibleDistance = pLinkToCheck.FeasibleDistance
                                mFeasibleReportedDistance = pLinkToCheck.AdvertisedDistance
                                mIsNew = True
                                NextHop = mAllLinks(mSuccessorsIndexes.Item(1)).NextHopAddress

                            ElseIf pLinkToCheck.FeasibleDistance = mFeasibleDistance Then

                                lHasBeenAdded = False

                                ' On a tie the link goes before the first successor whose
                                ' advertised distance is equal or larger, at the same position in
                                ' both lists, so an equal advertised distance puts the new link
                                ' first here. Only an insert at position 1 changes the reported
                                ' distance and NextHop and sets mIsNew.
                                For lNextHopIndex = 1 To mSuccessorsIndexes.Count

                                    lLinkIndex = mSuccessorsIndexes.Item(lNextHopIndex)

                                    If pLinkToCheck.AdvertisedDistance <= mAllLinks(lLinkIndex).AdvertisedDistance Then

                                        mSuccessorsIndexes.Insert(lNextHopIndex, lIndex)
                                        mFeasibleSuccessorsIndexes.Insert(lNextHopIndex, lIndex)
                                        lHasBeenAdded = True

                                        If lNextHopIndex = 1 Then

                                            mFeasibleReportedDistance = pLinkToCheck.AdvertisedDistance
                                            NextHop = pLinkToCheck.NextHopAddress
                                            mIsNew = True

                                        End If

                                        Exit For

                                    End If

                                Next

                                ' Appended at the end of both lists; in the feasible list it lands
                                ' after every existing entry.
                                If Not lHasBeenAdded Then
                                    mSuccessorsIndexes.Add(lIndex)
                                    mFeasibleSuccessorsIndexes.Add(lIndex)
                                End If

                            Else


                                ' Feasible distance above the current one but advertised distance
                                ' below it: the successors stay as they are, and the link becomes
                                ' a feasible successor, placed before the first entry with a
                                ' larger feasible distance or else appended.
                                lHasBeenAdded = False

                                For lNextHopIndex = 1 To mFeasibleSuccessorsIndexes.Count

                                    lLinkIndex = mFeasibleSuccessorsIndexes.Item(lNextHopIndex)

                                    If pLinkToCheck.FeasibleDistance < mAllLinks(lLinkIndex).FeasibleDistance Then

                                        mFeasibleSuccessorsIndexes.Insert(lNextHopIndex, lIndex)
                                        lHasBeenAdded = True

                                        Exit For

                                    End If

                                Next

                                If Not lHasBeenAdded Then mFeasibleSuccessorsIndexes.Add(lIndex)

                            End If

                        End If

                    End If

                End If

            End If

        Catch ex As Exception

            ' An error leaves both lists as they stood and only sets the distances to infinite.
            Call NetSimLogError("EigrpRoute::PerformDualAfterAdd(...)", ex.ToString)
            mFeasibleDistance = Common.LONGMAX
            mFeasibleReportedDistance = Common.LONGMAX

        End Try

    End Sub
    ''' <summary>
    ''' Formats this route as one entry of the topology listing. An active route shows the successor
    ''' count with an inaccessible distance, the pending reply count, the time active and the query
    ''' origin. Every link with a finite advertised distance follows, then the unreachable ones
    ''' under "Remaining replies:". A passive route shows the feasible distance, or "Unreachable" at
    ''' Common.LONGMAX, and each link of the feasible list in order. Errors return an empty string.
    ''' </summary>
    Public Function GetShowEigrpTopology(Optional pIndentation As String = "") As String
        '***********************************************************************************************************************************
        '*    PURPOSE    :   Produces 'show eigrp topology' output.                                                                      *
        '*                                                                                                                                *
        '*    PARAMETERS :   Optional pIndentation As String                                                                              *
        '*                       - Character indentation                                                                                  *
        '*                                                                                                                                *
        '*    RETURNS    :   The topology output of the route.                                                                            *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim lIndex As Integer
        Dim lLinkPointer As Integer
        Dim lResult As String
        Dim lUnreachableLinksIndexes As System.Collections.Generic.IList(Of Integer) '                Array containing all the index of all links at infinite costs for a ACTIVE route.
        '
        Try

            If mCode = "A" Then

                ' The header shows the network, a slash and the length that Return_Subnet_Slash
                ' derives from mSubnet, then the successor count and "FD is Inaccessible".
                lResult = pIndentation & mCode & " " & mNetwork & "/" & Return_Subnet_Slash(mSubnet) & ", " & mSuccessorsIndexes.Count & " successors, FD is Inaccessible" & vbCrLf
                lResult = lResult & pIndentation & "    " & RepliesLeftCount & " replies, active " & Format_Time(ActiveTime, SelectionOption.tgSEC) & ", query-origin: "

                ' A ReplySent read that returned True has already cleared this flag, switching the
                ' text to "Successor Origin".
                If mQueryOriginatedByMe Then

                    lResult = lResult & "Local origin" & vbCrLf

                Else

                    lResult = lResult & "Successor Origin" & vbCrLf

                End If

                lUnreachableLinksIndexes = New System.Collections.Generic.List(Of Integer)

                'Successors first
                For lIndex = 0 To mAllLinks.Count - 1

                    ' Links still advertising Common.LONGMAX are held back and printed after the
                    ' reachable ones, with one more space of indentation.
                    If mAllLinks(lIndex).AdvertisedDistance <> Common.LONGMAX Then

                        lResult = lResult & mAllLinks(lIndex).GetShowEigrpTopology(pIndentation & "        ") & vbCrLf

                    Else

                        lUnreachableLinksIndexes.Add(lIndex)

                    End If

                Next

                If lUnreachableLinksIndexes.Count > 0 Then

                    lResult = lResult & pIndentation & "      Remaining replies:" & vbCrLf

                    For lIndex = 0 To lUnreachableLinksIndexes.Count - 1

                        lLinkPointer = lUnreachableLinksIndexes.Item(lIndex)
                        lResult = lResult & mAllLinks(lLinkPointer).GetShowEigrpTopology(pIndentation & "         ") & vbCrLf

                    Next

                End If

            Else

                ' Only the feasible list is printed, so stored links that failed the feasibility
                ' check stay hidden here; GetShowEigrpTopologyAll adds them.
                lResult = pIndentation & mCode & " " & mNetwork & "/" & Return_Subnet_Slash(mSubnet) & ", " & mSuccessorsIndexes.Count & " successors, FD is "

                If mFeasibleDistance = Common.LONGMAX Then

                    lResult = lResult & "Unreachable" & vbCrLf

                Else

                    lResult = lResult & mFeasibleDistance & vbCrLf

                End If

                For lIndex = 1 To mFeasibleSuccessorsIndexes.Count

                    lLinkPointer = mFeasibleSuccessorsIndexes.Item(lIndex)
                    lResult = lResult & mAllLinks(lLinkPointer).GetShowEigrpTopology(pIndentation & "        ") & vbCrLf

                Next

            End If

            GetShowEigrpTopology = lResult

            Exit Function

        Catch ex As Exception

            Call NetSimLogError("EigrpRoute::GetShowEigrpTopology(...)", ex.ToString)

            GoTo MyFooter

        End Try

MyFooter:

        Return String.Empty

    End Function
    ''' <summary>
    ''' Gives the same output as GetShowEigrpTopology for active routes. For passive routes it
    ''' follows the feasible list with every other link that has a finite advertised distance, in
    ''' stored order, so only unreachable links outside the feasible list are left out.
    ''' </summary>
    Public Function GetShowEigrpTopologyAll(Optional pIndentation As String = "") As String
        '***********************************************************************************************************************************
        '*    PURPOSE    :   Produces 'show eigrp topology all' output.                                                                  *
        '*                                                                                                                                *
        '*    PARAMETERS : Optional pIndentation As String                                                                                *
        '*                     - Character indentation                                                                                    *
        '*                                                                                                                                *
        '*    RETURNS    :   The topology output of the route, including all links.                                                       *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim lIndex As Integer
        Dim lLinkPointer As Integer
        Dim lResult As String
        Dim lUnreachableLinksIndexes As System.Collections.Generic.IList(Of Integer) '                Array containing all the index of all links at infinite costs for a ACTIVE route.
        '
        Try

            If mCode = "A" Then

                lResult = pIndentation & mCode & " " & mNetwork & "/" & Return_Subnet_Slash(mSubnet) & ", " & mSuccessorsIndexes.Count & " successors, FD is Inaccessible" & vbCrLf
                lResult = lResult & pIndentation & "    " & RepliesLeftCount & " replies, active " & Format_Time(ActiveTime, SelectionOption.tgSEC) & ", query-origin: "

                If mQueryOriginatedByMe Then

                    lResult = lResult & "Local origin" & vbCrLf

                Else

                    lResult = lResult & "Successor Origin" & vbCrLf

                End If

                lUnreachableLinksIndexes = New System.Collections.Generic.List(Of Integer)

                'Successors first
                For lIndex = 0 To mAllLinks.Count - 1

                    If mAllLinks(lIndex).AdvertisedDistance <> Common.LONGMAX Then

                        lResult = lResult & mAllLinks(lIndex).GetShowEigrpTopology(pIndentation & "        ") & vbCrLf

                    Else

                        lUnreachableLinksIndexes.Add(lIndex)

                    End If

                Next

                If lUnreachableLinksIndexes.Count > 0 Then

                    lResult = lResult & pIndentation & "      Remaining replies:" & vbCrLf

                    For lIndex = 0 To lUnreachableLinksIndexes.Count - 1

                        lLinkPointer = lUnreachableLinksIndexes.Item(lIndex)
                        lResult = lResult & mAllLinks(lLinkPointer).GetShowEigrpTopology(pIndentation & "         ") & vbCrLf

                    Next

                End If

            Else

                lResult = pIndentation & mCode & " " & mNetwork & "/" & Return_Subnet_Slash(mSubnet) & ", " & mSuccessorsIndexes.Count & " successors, FD is "

                If mFeasibleDistance = Common.LONGMAX Then

                    lResult = lResult & "Unreachable" & vbCrLf

                Else

                    lResult = lResult & mFeasibleDistance & vbCrLf

                End If

                ' Records the positions already printed, so the second loop does not print a
                ' feasible link twice. Example: links 0 to 3 with a feasible list holding 2 then 0
                ' print 2 and 0 first, then 1 and 3 if their advertised distances are finite.
                Dim lLinkIndexses As LongCollection = New LongCollection

                For lIndex = 1 To mFeasibleSuccessorsIndexes.Count

                    lLinkPointer = mFeasibleSuccessorsIndexes.Item(lIndex)
                    lResult = lResult & mAllLinks(lLinkPointer).GetShowEigrpTopology(pIndentation & "        ") & vbCrLf
                    lLinkIndexses.Add(lLinkPointer)

                Next

                For lIndex = 0 To mAllLinks.Count - 1

                    If Not lLinkIndexses.Contains(lIndex) Then

                        If mAllLinks(lIndex).AdvertisedDistance <> Common.LONGMAX Then

                            lResult = lResult & mAllLinks(lIndex).GetShowEigrpTopology(pIndentation & "        ") & vbCrLf

                        End If

                    End If

                Next

            End If

            GetShowEigrpTopologyAll = lResult

            Exit Function

        Catch ex As Exception

            Call NetSimLogError("EigrpRoute::GetShowEigrpTopologyAll()", ex.ToString)

            GoTo MyFooter

        End Try

MyFooter:

        Return String.Empty

    End Function
    ''' <summary>
    ''' For a passive route, prints a state line with the successor count and feasible distance,
    ''' then the detailed text of each feasible-list link at the caller's indentation.
    ''' </summary>
    Public Function GetShowEigrpTopologyDetail(Optional pIndentation As String = "") As String
        '***********************************************************************************************************************************
        '*    PURPOSE    :   Produces 'show eigrp topology all-links' output.                                                            *
        '*                                                                                                                                *
        '*    PARAMETERS : Optional pIndentation As String                                                                                *
        '*                     - Character indentation                                                                                    *
        '*                                                                                                                                *
        '*    RETURNS    :   The detailed topology output of the route.                                                                   *
        '*                                                                                                                                *
        '*    CALLS TO   :   LongCollection.Add                                                                                           *
        '*                   LongCollection.Count                                                                                         *
        '*                                                                                                                                *
        '***********************************************************************************************************************************
        '
        Dim lIndex As Integer
        Dim lLinkPointer As Integer
        Dim lResult As String
        Dim lToAppendLinksIndexes As LongCollection
        '
        Try

            If mCode = "A" Then


            Else

                ' The state line prints Passive and a query origin flag of 1 as fixed text rather
                ' than reading mCode or mQueryOriginatedByMe.
                lResult = pIndentation & "State is Passive, Query origin flag is 1, " & mSuccessorsIndexes.Count & " Successor(s), FD is "

                If mFeasibleDistance = Common.LONGMAX Then

                    lResult = lResult & "Unreachable" & vbCrLf

                Else

                    lResult = lResult & mFeasibleDistance & vbCrLf

                End If

                lToAppendLinksIndexes = New LongCollection

                For lIndex = 1 To mFeasibleSuccessorsIndexes.Count

                    lLinkPointer = mFeasibleSuccessorsIndexes.Item(lIndex)

                    lResult = lResult & mAllLinks(lLinkPointer).GetShowEigrpTopologyDetail(pIndentation) & vbCrLf

                    lToAppendLinksIndexes.Add(lLinkPointer)

                Next

            End If

            GetShowEigrpTopologyDetail = lResult

            Exit Function

        Catch ex As Exception

            Call NetSimLogError("EigrpRoute::GetShowEigrpTopologyDetail()", ex.ToString)

            GoTo MyFooter

        End Try

MyFooter:

        Return String.Empty

    End Function

End Class
End Namespace
