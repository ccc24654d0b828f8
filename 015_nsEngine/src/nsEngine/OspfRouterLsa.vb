' Models an OSPF router LSA: a header plus a Collection of OspfRouterLsaLink entries. Together
' these serve as a router vertex for a Dijkstra shortest-path run, as a source of routes, and as
' text for detail and summary displays. Callers create it with New, call Initialize to create the
' link collection, assign LsaHeader, and then add links with AddLinkForInterface or through Links.
' Most other members depend on both mLinks and mLsaHeader being set. Edges exposes only
' point-to-point links and transit links with a non-zero link ID, while GetRoutes turns only stub
' links into routes.
Option Explicit On
Imports System.Runtime.InteropServices

Namespace nsEngine
<ProgId("OspfRouterLsa_NET.OspfRouterLsa")>
Friend Class OspfRouterLsa
    Implements IComparable
    Implements IDijkstraVertex
    Implements IOspfLsa
    Implements IOspfRouteProvider

    Public Enum eOspfRouterLsaType
        emPointToPoint = 1
        emTransitNetwork = 2
        emStubNetwork = 3
        emVirtual = 4
    End Enum

    Private mLsaHeader As OspfLsaHeader
    ''' <summary>
    ''' Links are kept in a VB Collection, so indexes start at 1. The loops below use Item(I)
    ''' counting from 1 or Item(L + 1) counting from 0.
    ''' </summary>
    Private mLinks As Collection

    Private Sub Class_Initialize_Renamed()


    End Sub
    Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Initialize replaces mLinks with a new empty Collection, so calling it again drops every link
    ''' already added.
    ''' </summary>
    Public Sub Initialize()
        mLinks = New Collection
    End Sub

    Public Property LsaHeader() As OspfLsaHeader
        Get
            LsaHeader = mLsaHeader
        End Get
        Set(value As OspfLsaHeader)
            mLsaHeader = value
        End Set
    End Property

    'Implements IDijkstraVertex.Edges
    Private ReadOnly Property IDijkstraVertex_Edges() As IDijkstraEdge() Implements IDijkstraVertex.Edges
        Get
            Dim lCount As Integer = 0
            Dim lArray(mLinks.Count - 1) As IDijkstraEdge
            For L = 0 To mLinks.Count - 1
                Dim lLink As OspfRouterLsaLink = mLinks.Item(L + 1)
                If lLink.LinkType = eOspfRouterLsaType.emPointToPoint Then
                    lArray(lCount) = lLink
                    lCount = lCount + 1
                ElseIf lLink.LinkType = eOspfRouterLsaType.emTransitNetwork AndAlso (lLink.LinkID.ToString_Renamed() <> "0.0.0.0") Then
                    lArray(lCount) = lLink
                    lCount = lCount + 1
                End If
            Next L
            'eliminate the "Nothings" at the end of the array
            If lCount = 0 Then
                lArray = Nothing
            ElseIf lCount < mLinks.Count Then
                ReDim Preserve lArray(lCount - 1)
            End If
            If lArray Is Nothing Then
                IDijkstraVertex_Edges = Nothing
            Else
                IDijkstraVertex_Edges = CType(lArray.Clone, IDijkstraEdge())
            End If
        End Get
    End Property

    'Implements IDijkstraVertex.ID
    Private ReadOnly Property IDijkstraVertex_ID() As String Implements IDijkstraVertex.ID
        Get
            IDijkstraVertex_ID = "R" & mLsaHeader.LSID.ToString_Renamed()
        End Get
    End Property

    'Implements IDijkstraVertex.IsRouter
    Private ReadOnly Property IDijkstraVertex_IsRouter() As Boolean Implements IDijkstraVertex.IsRouter
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Length() As Integer
        Get
            ' Length is a fixed 24 plus 12 per link, so three links give 24 + 36 = 60.
            Length = 24 + (mLinks.Count * 12)
        End Get
    End Property

    'Implements IOspfLsa.Length
    Private ReadOnly Property IOspfLsa_Length() As Integer Implements IOspfLsa.Length
        Get
            IOspfLsa_Length = Length
        End Get
    End Property

    'Implements IOspfLsa.LinkCount
    Private ReadOnly Property IOspfLsa_LinkCount() As Integer Implements IOspfLsa.LinkCount
        Get
            IOspfLsa_LinkCount = mLinks.Count
        End Get
    End Property

    'Implements IOspfLsa.Links
    Private ReadOnly Property IOspfLsa_Links() As Collection Implements IOspfLsa.Links
        Get
            ' Returns the live collection rather than a copy, so adding through it changes this
            ' LSA. IOspfLsa_Clone relies on that to fill the copy.
            IOspfLsa_Links = mLinks
        End Get
    End Property

    'Implements IOspfLsa.OspfLsaHeader
    Private Property IOspfLsa_OspfLsaHeader() As OspfLsaHeader Implements IOspfLsa.OspfLsaHeader
        Get
            IOspfLsa_OspfLsaHeader = LsaHeader
        End Get
        Set(value As OspfLsaHeader)
            mLsaHeader = value
        End Set
    End Property

    Public ReadOnly Property LinkCount() As Integer
        Get
            LinkCount = mLinks.Count()
        End Get
    End Property

    Public ReadOnly Property Links() As Collection
        Get
            Links = mLinks
        End Get
    End Property

    'Implements IOspfLsa.Clone
    Private Function IOspfLsa_Clone() As IOspfLsa Implements IOspfLsa.Clone
        ' Gives the copy its own collection, filled with clones of each link, plus a clone of the
        ' header. mLsaHeader must be set or the header clone fails.
        Dim lRouterLsa As OspfRouterLsa = New OspfRouterLsa
        lRouterLsa.Initialize()
        lRouterLsa.LsaHeader = mLsaHeader.Clone()
        For I As Integer = 1 To mLinks.Count
            Dim lLink As OspfRouterLsaLink = mLinks.Item(I)
            lRouterLsa.Links.Add(lLink.Clone)
        Next I
        IOspfLsa_Clone = lRouterLsa
    End Function

    'Implements IOspfLsa.CompareTo
    Private Function IOspfLsa_CompareTo(ByVal pLsa As IOspfLsa) As Integer Implements IOspfLsa.CompareTo
        ' Orders first by LSType, and LSAs of the same type are then ordered by LSID. The second
        ' step needs pLsa to really be an OspfRouterLsa, since DirectCast throws
        ' InvalidCastException for any other class with the same type.
        If mLsaHeader.LSType = pLsa.OspfLsaHeader.LSType Then
            IOspfLsa_CompareTo = Me.CompareTo(DirectCast(pLsa, OspfRouterLsa))
        ElseIf mLsaHeader.LSType < pLsa.OspfLsaHeader.LSType Then
            IOspfLsa_CompareTo = -1
        Else
            IOspfLsa_CompareTo = 1
        End If
    End Function

    ''' <summary>
    ''' Appends the interface's router links in their list order, reading the UnorderedList from
    ''' index 0. Links are not checked for duplicates, so calling this twice for one interface adds
    ''' its links twice.
    ''' </summary>
    Public Sub AddLinkForInterface(ByVal pInterface As IOspfInterface)
        Dim lLinks As UnorderedList = pInterface.GetRouterLinks()

        For I As Integer = 0 To lLinks.Count - 1
            Dim lLink As OspfRouterLsaLink = lLinks.Item(I)
            mLinks.Add(lLink)
        Next
    End Sub
    Public Function CompareTo(ByVal pObject As OspfRouterLsa) As Integer
        CompareTo = mLsaHeader.LSID.CompareTo(pObject.LsaHeader.LSID)
    End Function

    Private Function IComparable_CompareTo(pObject As Object) As Integer Implements IComparable.CompareTo
        IComparable_CompareTo = Me.CompareTo(CType(pObject, OspfRouterLsa))
    End Function

    'Implements IOspfLsa.ToString_Renamed
    Private Function IOspfLsa_ToString() As String Implements IOspfLsa.ToString_Renamed
        ' Builds a one-line debug text of LSID, advertising router, LS type, link count and the
        ' header's IsPoisoned flag.
        IOspfLsa_ToString = mLsaHeader.LSID.ToString_Renamed() + " " + mLsaHeader.AdvertisingRouter.ToString_Renamed() + " Type " + CStr(mLsaHeader.LSType) + " " + CStr(mLinks.Count) + " Links: IsPoisoned? " + CStr(mLsaHeader.IsPoisoned)
    End Function

    'Implements IOspfRouteProvider.GetRoutes
    Private Function IOspfRouteProvider_GetRoutes(ByVal pCostToNode As Integer, ByVal pNextHopAddress As IIPAddress, ByVal pOutInterface As String) As UnorderedList Implements IOspfRouteProvider.GetRoutes
        Dim lRoutes As UnorderedList = New UnorderedList

        ' A cost exactly equal to Integer.MaxValue - 179 returns an empty list, so this LSA yields
        ' no routes.
        If pCostToNode = Integer.MaxValue - 179 Then
            Return lRoutes
        End If

        For I As Integer = 1 To mLinks.Count
            Dim lLink As OspfRouterLsaLink = mLinks.Item(I)
            ' Only stub links become routes. Each gets type O, the caller's next hop and
            ' interface, and metric pCostToNode plus the link metric. A node at cost 20 with a
            ' stub of metric 10 therefore gives a route of metric 30.
            If lLink.LinkType = eOspfRouterLsaType.emStubNetwork Then
                ' The subnet is built from the LinkID text and from LinkData converted with CInt.
                Dim lNetworkAddress As IIPSubnet = OspfUtilities.FactoryGetIPSubnet(lLink.LinkID.ToString_Renamed(), CInt(lLink.LinkData))
                Dim lRoute As OspfRoute = New OspfRoute
                lRoute.Initialize(lNetworkAddress, pNextHopAddress, pOutInterface, pCostToNode + lLink.LinkMetric, OspfRoute.eOspfRouteType.O)
                lRoutes.Add(lRoute)
            End If
        Next

        Return lRoutes
    End Function

    'Implements IOspfLsa.ShowDetail
    Private Function IOspfLsa_ShowDetail(Optional ByVal pIndention As String = "", Optional ByVal pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String Implements IOspfLsa.ShowDetail
        Dim lResult As String

        ' Version2 prints the real LSID and version 2 link lines. Any other version prints Link
        ' State ID as a fixed 0, a different options line, and version 3 link lines.
        If pOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
            lResult = pIndention & "LS age: " & CStr(mLsaHeader.LSAge) & vbCrLf
            lResult = lResult & pIndention & "Options: (No TOS-capability, DC)" & vbCrLf
            lResult = lResult & pIndention & "LS Type: Router Links" & vbCrLf
            lResult = lResult & pIndention & "Link State ID: " & mLsaHeader.LSID.ToString_Renamed() & vbCrLf
            lResult = lResult & pIndention & "Advertising Router: " & mLsaHeader.AdvertisingRouter.ToString_Renamed() & vbCrLf
            lResult = lResult & pIndention & "LS Seq Number: " & mLsaHeader.SequenceNumberToString() & vbCrLf
            lResult = lResult & pIndention & "Checksum: " & mLsaHeader.Checksum & vbCrLf
            lResult = lResult & pIndention & "Length: " & CStr(Length) & vbCrLf
            lResult = lResult & pIndention & "Number of Links: " & CStr(mLinks.Count()) & vbCrLf & vbCrLf

            For I As Integer = 1 To mLinks.Count
                Dim lLink As OspfRouterLsaLink = CType(mLinks.Item(I), OspfRouterLsaLink)
                ' Each link is indented two spaces more than the header block, and a blank line
                ' separates the header from the first link.
                lResult = lResult & lLink.ShowDetail(pIndention & "  ", OspfProtocol.eOspfVersion.Version2) & vbCrLf
            Next I
        Else
            lResult = pIndention & "LS age: " & CStr(mLsaHeader.LSAge) & vbCrLf
            lResult = lResult & pIndention & "Options: (V6-Bit E-Bit R-bit DC-Bit)" & vbCrLf
            lResult = lResult & pIndention & "LS Type: Router Links" & vbCrLf
            lResult = lResult & pIndention & "Link State ID: 0" & vbCrLf
            lResult = lResult & pIndention & "Advertising Router: " & mLsaHeader.AdvertisingRouter.ToString_Renamed() & vbCrLf
            lResult = lResult & pIndention & "LS Seq Number: " & mLsaHeader.SequenceNumberToString() & vbCrLf
            lResult = lResult & pIndention & "Checksum: " & mLsaHeader.Checksum & vbCrLf
            lResult = lResult & pIndention & "Length: " & CStr(Length) & vbCrLf
            lResult = lResult & pIndention & "Number of Links: " & CStr(mLinks.Count()) & vbCrLf & vbCrLf
            For I As Integer = 1 To mLinks.Count
                Dim lLink As OspfRouterLsaLink = CType(mLinks.Item(I), OspfRouterLsaLink)
                lResult = lResult & lLink.ShowDetail(pIndention & "  ", OspfProtocol.eOspfVersion.Version3) & vbCrLf
            Next I
        End If

        IOspfLsa_ShowDetail = lResult
    End Function

    'Implements IOspfLsa.ShowSummary
    Private Function IOspfLsa_ShowSummary(Optional ByVal pIndention As String = "", Optional ByVal pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String Implements IOspfLsa.ShowSummary
        Dim lResult As String
        ' Both layouts use fixed column widths passed to CommonString.FormatString. The
        ' non-Version2 row drops the LSID and adds a fixed 0 column, the link count and the text
        ' None.
        If pOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
            lResult = pIndention &
                CommonString.FormatString(LsaHeader.LSID.ToString_Renamed(), 16, "Left", " ") &
                CommonString.FormatString(LsaHeader.AdvertisingRouter.ToString_Renamed(), 16, "Left", " ") &
                CommonString.FormatString(CType(LsaHeader.LSAge, String), 12, "Left", " ") &
                CommonString.FormatString(LsaHeader.SequenceNumberToString(), 11, "Left", " ") &
                LsaHeader.Checksum & " " &
                CType(LinkCount(), String)
        Else
            lResult = pIndention &
                CommonString.FormatString(LsaHeader.AdvertisingRouter.ToString_Renamed(), 16, "Left", " ") &
                CommonString.FormatString(CType(LsaHeader.LSAge, String), 12, "Left", " ") &
                CommonString.FormatString(LsaHeader.SequenceNumberToString(), 11, "Left", " ") &
                CommonString.FormatString("0", 13, "Left", " ") &
                CommonString.FormatString(CType(LinkCount(), String), 12, "Left", " ") &
                "None"
        End If
        IOspfLsa_ShowSummary = lResult
    End Function

End Class
End Namespace
