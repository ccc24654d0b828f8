Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Namespace nsEngine
''' <summary>
''' One link in a router LSA. Transit and point-to-point links also act as Dijkstra edges.
''' </summary>
<ProgId("OspfRouterLsaLink_NET.OspfRouterLsaLink")>
Friend Class OspfRouterLsaLink
    Implements ICloneable
    Implements IDijkstraEdge
    Implements IOspfLsaLink

    ''' <summary>
    ''' The link's ID address. LinkID and IOspfLsaLink.ID return this object, and its
    ''' ToString_Renamed text forms the Dijkstra edge ID.
    ''' </summary>
    Private mID_Renamed As IIPAddress
    ''' <summary>
    ''' The meaning of LinkData depends on the link type. Transit and point-to-point links parse it
    ''' as an address for the next hop. IPv4 stub links read it as an integer mask. A ":" in it
    ''' makes Clone and the edge ID use InterfaceID.
    ''' </summary>
    Private mData As String
    ''' <summary>
    ''' Chooses the branch taken by the edge ID, the next hop and ShowDetail.
    ''' </summary>
    Private mType As OspfRouterLsa.eOspfRouterLsaType
    ''' <summary>
    ''' One value serves as the Dijkstra cost, the LSA metric and the printed metric.
    ''' </summary>
    Private mMetric As Integer

    Private Sub Class_Initialize_Renamed()


    End Sub
    ''' <summary>
    ''' The constructor leaves every field at its default, so Initialize must run before Clone,
    ''' ShowDetail or the edge ID are used. Each of these calls a method on mData or mID_Renamed,
    ''' which raises NullReferenceException while they are still Nothing.
    ''' </summary>
    Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Stores the four values as given, with no checks. Calling it again overwrites them, and it
    ''' leaves InterfaceID untouched.
    ''' </summary>
    Public Sub Initialize(ByVal pID As IIPAddress, ByVal pData As String, ByVal pType As OspfRouterLsa.eOspfRouterLsaType, ByVal pMetric As Integer)
        mID_Renamed = pID
        mData = pData
        mType = pType
        mMetric = pMetric
    End Sub

    ''' <summary>
    ''' Returns a typed copy. The ICloneable path wraps this method, so both give the same result.
    ''' </summary>
    Public Function Clone() As OspfRouterLsaLink
        Dim lLink As OspfRouterLsaLink = New OspfRouterLsaLink
        ' The copy shares the same LinkID object as this link.
        lLink.Initialize(mID_Renamed, mData, mType, mMetric)
        ' InterfaceID is copied only when LinkData contains ":". For any other link the copy keeps
        ' InterfaceID at 0.
        If mData.Contains(":") Then
            lLink.InterfaceID = Me.InterfaceID
        End If
        Clone = lLink
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        ICloneable_Clone = Me.Clone()
    End Function

    Public ReadOnly Property LinkID() As IIPAddress
        Get
            LinkID = mID_Renamed
        End Get
    End Property

    Public ReadOnly Property LinkData() As String
        Get
            LinkData = mData
        End Get
    End Property

    Public ReadOnly Property LinkType() As OspfRouterLsa.eOspfRouterLsaType
        Get
            LinkType = mType
        End Get
    End Property

    Public ReadOnly Property LinkMetric() As Integer
        Get
            LinkMetric = mMetric
        End Get
    End Property

    ''' <summary>
    ''' Auto-property that starts at 0 and is set apart from Initialize. The edge ID reads it only
    ''' for transit links whose LinkData has ":". Version 3 output always prints it.
    ''' </summary>
    Public Property InterfaceID As Integer

    'Implements IDijkstraEdge.Cost
    Private ReadOnly Property IDijkstraEdge_Cost() As Integer Implements IDijkstraEdge.Cost
        Get
            ' A link with metric 10 costs 10 as an edge, the same value that IOspfLsaLink.Metric
            ' reports.
            IDijkstraEdge_Cost = mMetric
        End Get
    End Property


    'Implements IDijkstraEdge.ID
    Private ReadOnly Property IDijkstraEdge_ID() As String Implements IDijkstraEdge.ID
        Get
            ' Transit links point at a network vertex ("N"), and point-to-point links point at a
            ' router vertex ("R"). Stub and virtual links return Nothing.
            If mType = OspfRouterLsa.eOspfRouterLsaType.emTransitNetwork Then

                If mData.Contains(":") Then
                    IDijkstraEdge_ID = "N" & Me.mID_Renamed.ToString_Renamed() & "-" & Me.InterfaceID
                Else
                    ' Without ":", the ID is "N" plus LinkID only, so every such transit link with
                    ' the same LinkID yields the same ID string.
                    IDijkstraEdge_ID = "N" & Me.mID_Renamed.ToString_Renamed()
                End If
            ElseIf mType = OspfRouterLsa.eOspfRouterLsaType.emPointToPoint Then
                ' The "R" prefix keeps a router ID apart from a network ID, even when both come
                ' from the same address text.
                IDijkstraEdge_ID = "R" & Me.mID_Renamed.ToString_Renamed()
            End If
        End Get
    End Property

    'Implements IDijkstraEdge.NextHopAddress
    Private ReadOnly Property IDijkstraEdge_NextHopAddress() As IIPAddress Implements IDijkstraEdge.NextHopAddress
        Get
            ' Both branches make the same call, so the next hop is whatever FactoryGetIPAddress
            ' builds from the LinkData text.
            If mType = OspfRouterLsa.eOspfRouterLsaType.emTransitNetwork Then
                ' LinkData is read as an address here. Stub and virtual links return Nothing.
                IDijkstraEdge_NextHopAddress = OspfUtilities.FactoryGetIPAddress(mData)
            ElseIf mType = OspfRouterLsa.eOspfRouterLsaType.emPointToPoint Then
                IDijkstraEdge_NextHopAddress = OspfUtilities.FactoryGetIPAddress(mData)
            End If
        End Get
    End Property

    'Implements IOspfLsaLink.ID
    Private ReadOnly Property IOspfLsaLink_ID() As IIPAddress Implements IOspfLsaLink.ID
        Get
            ' Returns the same object as LinkID, not a copy.
            IOspfLsaLink_ID = mID_Renamed
        End Get
    End Property

    'Implements IOspfLsaLink.Metric
    Private ReadOnly Property IOspfLsaLink_Metric() As Integer Implements IOspfLsaLink.Metric
        Get
            IOspfLsaLink_Metric = mMetric
        End Get
    End Property

    ''' <summary>
    ''' By default the output has no indentation and uses Version 2. The indentation string is put
    ''' before every line, and each line ends with vbCrLf. Version 2 handles point-to-point, stub
    ''' and transit links, and other types return Nothing.
    ''' </summary>
    Public Function ShowDetail(Optional ByVal pIndention As String = "", Optional ByVal pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String
        ' The result stays Nothing when no branch below matches, and that Nothing is returned.
        Dim lResult As String
        If pOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
            If mType = OspfRouterLsa.eOspfRouterLsaType.emPointToPoint Then
                lResult = pIndention & "Link connected to: another Router (point-to-point)" & vbCrLf
                lResult = lResult & pIndention & " (Link ID) Neighbor Router ID: " & mID_Renamed.ToString_Renamed() & vbCrLf
                lResult = lResult & pIndention & " (Link Data) Router Interface address: " & mData & vbCrLf
                ' The TOS count is always printed as 0, and the metric appears only as the TOS 0
                ' metric.
                lResult = lResult & pIndention & "  Number of TOS metrics: 0" & vbCrLf
                lResult = lResult & pIndention & "   TOS 0 Metrics: " & mMetric & vbCrLf
            ElseIf mType = OspfRouterLsa.eOspfRouterLsaType.emStubNetwork Then
                Dim lMaskString As String
                ' For IPv4 stub links, LinkData holds an integer that is turned into a dotted
                ' mask. Other address families print LinkData as it stands.
                If TypeOf mID_Renamed Is IPv4Address Then
                    ' LinkData must be numeric text here. Otherwise CInt raises
                    ' InvalidCastException before any line is built.
                    Dim lMask As IPv4Mask = New IPv4Mask(CInt(mData))
                    lMaskString = lMask.ToString_Renamed()
                Else
                    lMaskString = mData
                End If
                lResult = pIndention & "Link connected to: a Stub Network" & vbCrLf
                lResult = lResult & pIndention & " (Link ID) Network/subnet number: " & mID_Renamed.ToString_Renamed() & vbCrLf
                lResult = lResult & pIndention & " (Link Data) Network Mask: " & lMaskString & vbCrLf
                lResult = lResult & pIndention & "  Number of TOS metrics: 0" & vbCrLf
                lResult = lResult & pIndention & "   TOS 0 Metrics: " & mMetric & vbCrLf
            ElseIf mType = OspfRouterLsa.eOspfRouterLsaType.emTransitNetwork Then
                lResult = pIndention & "Link connected to: a Transit Network" & vbCrLf
                lResult = lResult & pIndention & " (Link ID) Designated Router address: " & mID_Renamed.ToString_Renamed() & vbCrLf
                lResult = lResult & pIndention & " (Link Data) Router Interface address: " & mData & vbCrLf
                lResult = lResult & pIndention & "  Number of TOS metrics: 0" & vbCrLf
                lResult = lResult & pIndention & "   TOS 0 Metrics: " & mMetric & vbCrLf
            End If
        Else
            ' Version 3 output covers only point-to-point and transit links. Any other type leaves
            ' the result as Nothing.
            If mType = OspfRouterLsa.eOspfRouterLsaType.emPointToPoint Then
                lResult = pIndention & "Link connected to: another Router (point-to-point)" & vbCrLf
                lResult = lResult & pIndention & " Link Metric: " & CStr(mMetric) & vbCrLf
                ' The local and neighbor interface lines both print this link's single
                ' InterfaceID.
                lResult = lResult & pIndention & " Local Interface ID: " & CStr(Me.InterfaceID) & vbCrLf
                lResult = lResult & pIndention & " Neighbor Interface ID: " & CStr(Me.InterfaceID) & vbCrLf
                lResult = lResult & pIndention & " Neighbor Router ID: " & mID_Renamed.ToString_Renamed() & vbCrLf
            ElseIf mType = OspfRouterLsa.eOspfRouterLsaType.emTransitNetwork Then
                lResult = pIndention & "Link connected to: a Transit Network" & vbCrLf
                lResult = lResult & pIndention & " Link Metric: " & CStr(mMetric) & vbCrLf
                lResult = lResult & pIndention & " Local Interface ID: " & CStr(Me.InterfaceID) & vbCrLf
                lResult = lResult & pIndention & " Neighbor (DR) Interface ID: " & CStr(Me.InterfaceID) & vbCrLf
                lResult = lResult & pIndention & " Neighbor (DR) Router ID: " & mID_Renamed.ToString_Renamed() & vbCrLf
            End If
        End If
        ' The caller receives the joined text, or Nothing for a type the chosen version does not
        ' print.
        ShowDetail = lResult
    End Function
End Class
End Namespace
