' Represents an OSPF network (type 2) LSA: a header, a subnet mask and a Collection of
' OspfNetworkLsaLink objects naming the attached routers, plus an optional IPv6 prefix and
' interface ID for OSPFv3. The same object serves the shortest-path code as a network vertex whose
' edges are its links. It also acts as a route provider yielding at most one route to the network
' itself, and as a sortable, printable LSA. A new instance starts with an empty link collection,
' and AddLinksForInterface swaps in the interface's collection. Whether V3Network is set switches
' the vertex ID, the comparison tiebreak and the route's destination address.
Option Explicit On

Imports System.Runtime.InteropServices

Namespace nsEngine

<ProgId("OspfNetworkLsa_NET.OspfNetworkLsa")> _
Partial Friend Class OspfNetworkLsa

    '=======================================================================
    '= Implements IComparable
    '-----------------------------------------------------------------------
    Implements IComparable


    Implements IDijkstraVertex

    Implements IOspfLsa

    Implements IOspfRouteProvider


    '** LSA Header: 20 bytes
    Private mLsaHeader As OspfLsaHeader


    '** Network Mask: 32 bits
    '   The IP subnet mask for this network
    Private mMask As IIPSubnetMask


    '** List of attached routers.
    '   This collection contains OspfNetworkLsaLink objects
    Private mLinks As Collection


    '============================================================================
    ' IPv6
    '----------------------------------------------------------------------------
    Private mV3Network As IPv6Address

    '** If we are associated to a multi-interace Broadcast Interface
    '   => We must have a InterfaceID to identify the NetworkLSA
    Public Property InterfaceID As Integer


    '=======================================================================
    '= Description of this property
    '-----------------------------------------------------------------------
    Public Property LsaHeader() As OspfLsaHeader
        Get
            LsaHeader = mLsaHeader
        End Get
        Set(ByVal pLsaHeader As OspfLsaHeader)
            mLsaHeader = pLsaHeader
        End Set
    End Property

    '=======================================================================
    '= Description of this property
    '-----------------------------------------------------------------------
    Public Property Mask() As IIPSubnetMask
        Get
            Mask = mMask
        End Get
        Set(ByVal pMask As IIPSubnetMask)
            mMask = pMask
        End Set
    End Property

    '=======================================================================
    '= Description of this property
    '-----------------------------------------------------------------------
    Public ReadOnly Property Links() As Collection
        Get
            Links = mLinks
        End Get
    End Property

    '** IPv6 Field
    Public Property V3Network As IPv6Address
        Get
            V3Network = mV3Network
        End Get
        Set(value As IPv6Address)
            mV3Network = value
        End Set
    End Property

    Private ReadOnly Property IDijkstraVertex_Edges() As IDijkstraEdge() Implements IDijkstraVertex.Edges
        Get
            ' The Collection is 1-based while the array is 0-based, hence Item(vIndex + 1); with
            ' no links the upper bound is -1, so an empty array is returned rather than an error.
            Dim vArray(mLinks.Count - 1) As IDijkstraEdge
            Dim vIndex As Integer

            For vIndex = 0 To mLinks.Count - 1
                vArray(vIndex) = CType(mLinks.Item(vIndex + 1), IDijkstraEdge)
            Next

            ' Clone copies the array only, so the caller gets a fresh array holding the same link
            ' objects; reordering or overwriting its slots cannot disturb mLinks.
            Return CType(vArray.Clone, IDijkstraEdge())
        End Get
    End Property

    Private ReadOnly Property IDijkstraVertex_ID() As String Implements IDijkstraVertex.ID
        Get
            ' For IPv6 the interface ID is appended because several network LSAs may share one
            ' LSID; e.g. LSID text X with InterfaceID 3 gives "NX-3", while the IPv4 form is just
            ' "NX". The "N" prefix sets these IDs apart from the "R" IDs that the links carry.
            If (mV3Network Is Nothing) Then
                Return "N" & mLsaHeader.LSID.ToString_Renamed
            Else
                Return "N" & mLsaHeader.LSID.ToString_Renamed & "-" & InterfaceID
            End If
        End Get
    End Property

    Private ReadOnly Property IDijkstraVertex_IsRouter() As Boolean Implements IDijkstraVertex.IsRouter
        Get
            ' Always False: this vertex stands for a network, not a router.
            Return False
        End Get
    End Property

    Public ReadOnly Property Length() As Integer
        Get
            ' Byte length is the 20-byte header, plus the 4-byte mask, plus 4 bytes per attached
            ' router; three links give 24 + 12 = 36. ShowDetail prints this value for both OSPF
            ' versions.
            Return 24 + (4 * mLinks.Count)
        End Get
    End Property


    Private ReadOnly Property IOspfLsa_Length() As Integer Implements IOspfLsa.Length
        Get
            ' Callers going through IOspfLsa receive -1, not the byte count; only the public
            ' Length property computes it.
            Return -1
        End Get
    End Property


    Private ReadOnly Property IOspfLsa_LinkCount() As Integer Implements IOspfLsa.LinkCount
        Get
            IOspfLsa_LinkCount = mLinks.Count
        End Get
    End Property


    Private ReadOnly Property IOspfLsa_Links() As Microsoft.VisualBasic.Collection Implements IOspfLsa.Links
        Get
            IOspfLsa_Links = mLinks
        End Get
    End Property


    Private Property IOspfLsa_OspfLsaHeader() As OspfLsaHeader Implements IOspfLsa.OspfLsaHeader
        Get
            IOspfLsa_OspfLsaHeader = mLsaHeader
        End Get
        Set(ByVal pOspfLsaHeader As OspfLsaHeader)
            mLsaHeader = pOspfLsaHeader
        End Set
    End Property


    Private Sub Class_Terminate_Renamed()

    End Sub

    Private Sub Class_Initialize_Renamed()
        ' Every instance starts with an empty, non-null link collection, so the Count-based
        ' members work before any link is added.
        mLinks = New Collection()
    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub


    '=======================================================================
    ' Clone
    ' This function will return a deep copy of this object.
    '=======================================================================
    Private Function IOspfLsa_Clone() As IOspfLsa Implements IOspfLsa.Clone
        Dim pNewLsa As New OspfNetworkLsa
        ' The header gets its own copy through Clone, while Mask and V3Network are assigned
        ' directly to the new LSA.
        pNewLsa.LsaHeader = mLsaHeader.Clone
        pNewLsa.Mask = mMask
        pNewLsa.V3Network = mV3Network
        pNewLsa.InterfaceID = InterfaceID


        Dim vIndex As Int32
        ' Each link object is added by reference, so the copy and the original share every
        ' OspfNetworkLsaLink even though the copy's Collection is new.
        For vIndex = 1 To mLinks.Count
            Dim vLink As OspfNetworkLsaLink
            vLink = CType(mLinks.Item(vIndex), OspfNetworkLsaLink)
            pNewLsa.Links.Add(vLink)
        Next


        IOspfLsa_Clone = pNewLsa
    End Function

    ''' <summary>
    ''' Orders first by the numeric value of the LSID, then by the advertising router's value; e.g.
    ''' equal LSIDs where this LSA's advertising router is lower return -1 without looking further.
    ''' </summary>
    Public Function CompareTo(ByVal pObject As OspfNetworkLsa) As Integer
        '** Compare Link State IDs
        If mLsaHeader.LSID.ToDecimal < pObject.LsaHeader.LSID.ToDecimal Then
            Return -1
        ElseIf mLsaHeader.LSID.ToDecimal > pObject.LsaHeader.LSID.ToDecimal Then
            Return 1
        End If

        '** Compare Advertising Routers
        If mLsaHeader.AdvertisingRouter.ToDecimal < pObject.LsaHeader.AdvertisingRouter.ToDecimal Then
            Return -1
        ElseIf mLsaHeader.AdvertisingRouter.ToDecimal > pObject.LsaHeader.AdvertisingRouter.ToDecimal Then
            Return 1
        End If


        '** IPv6 - IDs are equals, we must lookat InterfaceID
        If Not (mV3Network Is Nothing) Then
            ' Only IPv6 LSAs break ties on InterfaceID, matching the vertex ID; two IPv4 LSAs with
            ' the same LSID and advertising router compare equal.
            Return InterfaceID.CompareTo(pObject.InterfaceID)
        Else
            '** If we arrive here, it is really Equals.
            Return 0
        End If
    End Function

    'UPGRADE_NOTE: Visibility of the interface member System_IComparable_CompareTo was changed from Public to Private. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="ECC8916C-273F-476D-9B7D-C02FBD8A8310"'
    Private Function System_IComparable_CompareTo(ByVal pObject As Object) As Integer Implements IComparable.CompareTo
        ' An argument of another class makes the cast throw, and Nothing passes the cast but fails
        ' on pObject.LsaHeader in CompareTo.
        Return CompareTo(CType(pObject, OspfNetworkLsa))
    End Function

    Private Function IOspfLsa_CompareTo(ByVal pLsa As IOspfLsa) As Integer Implements IOspfLsa.CompareTo

        ' LSAs of different LS types sort by type number alone; only when the types match is pLsa
        ' cast to OspfNetworkLsa, so another class reporting the same type would fail that cast.
        If mLsaHeader.LSType = pLsa.OspfLsaHeader.LSType Then
            '** Compare Type 2 to Type 2
            Return CompareTo(CType(pLsa, OspfNetworkLsa))
        ElseIf mLsaHeader.LSType < pLsa.OspfLsaHeader.LSType Then
            Return -1
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' Replaces rather than extends the current links: anything added earlier is dropped, and the
    ''' LSA then holds whatever collection GetNetworkLinks returns.
    ''' </summary>
    Public Sub AddLinksForInterface(ByVal pInterface As OspfBroadcastInterface)
        '** Copy the neighbours from pInterface to this network LSA.
        '** Other LSAs interface OspfNetworkLsaLink objects.
        '** A multi-interface OspfBroadcastInterface can have only one network LSA.
        '   => We don't need to clone all neighbors. Just copy the pointer into the network LSA.
        mLinks = pInterface.GetNetworkLinks
    End Sub

    Private Function IOspfLsa_ToString() As String Implements IOspfLsa.ToString_Renamed

        Dim vString As String

        vString = mLsaHeader.LSID.ToString_Renamed & "/" & mMask.ToString_Renamed & " " & _
                  mLsaHeader.AdvertisingRouter.ToString_Renamed & " Type 2; " & _
                  CStr(mLinks.Count) & " Links: IsPoisoned? " & CStr(mLsaHeader.IsPoisoned)

        IOspfLsa_ToString = vString
    End Function

    Private Function IOspfRouteProvider_GetRoutes(ByVal pCostToNode As Integer, ByVal pNextHopAddress As IIPAddress, ByVal pOutInterfaceName As String) As UnorderedList Implements IOspfRouteProvider.GetRoutes
        Dim vList As New UnorderedList
        Dim vDestination As IIPSubnet

        ' vDestination stays Nothing for an IPv4 mask longer than 32 bits, which yields an empty
        ' list. Otherwise the LSID (IPv4) or V3Network (IPv6) combined with the mask's prefix
        ' length forms the destination.
        If mV3Network Is Nothing Then
            If mMask.Slash <= 32 Then
                vDestination = OspfUtilities.FactoryGetIPSubnet(mLsaHeader.LSID.ToString_Renamed, mMask.Slash)
            End If
        Else
            vDestination = OspfUtilities.FactoryGetIPSubnet(mV3Network.ToString_Renamed, mMask.Slash)
        End If

        If Not (vDestination Is Nothing) Then
            Dim vRoute As New OspfRoute
            ' The single route is marked type O and carries the caller's cost, next hop and
            ' outgoing interface unchanged.
            vRoute.Initialize(vDestination, pNextHopAddress, pOutInterfaceName, pCostToNode, OspfRoute.eOspfRouteType.O)
            vList.Add(vRoute)
        End If


        '** Return
        IOspfRouteProvider_GetRoutes = vList
    End Function

    Private Function IOspfLsa_ShowDetail(Optional ByVal pIndention As String = "", Optional pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String Implements IOspfLsa.ShowDetail
        Dim vReturn As String
        Dim vIndex As Integer
        Dim vLink As OspfNetworkLsaLink

        ' Any version other than Version2 takes the OSPFv3 branch, which prints InterfaceID as the
        ' Link State ID and omits the network mask; the option strings are fixed text, not read
        ' from the header.
        If pOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
            '** OSPF v2
            vReturn = pIndention & "LS age: " & mLsaHeader.LSAge & vbCrLf
            vReturn = vReturn & pIndention & "Options: (No TOS-capability, DC)" & vbCrLf
            vReturn = vReturn & pIndention & "LS Type: Network Links" & vbCrLf
            vReturn = vReturn & pIndention & "Link State ID: " & mLsaHeader.LSID.ToString_Renamed & vbCrLf
            vReturn = vReturn & pIndention & "Advertising Router: " & mLsaHeader.AdvertisingRouter.ToString_Renamed & vbCrLf
            vReturn = vReturn & pIndention & "LS Seq Number: " & mLsaHeader.SequenceNumberToString & vbCrLf
            vReturn = vReturn & pIndention & "Checksum: " & mLsaHeader.Checksum & vbCrLf
            vReturn = vReturn & pIndention & "Length: " & Length & vbCrLf
            vReturn = vReturn & pIndention & "Network Mask: " & mMask.Slash & vbCrLf
        Else
            '** OSPF v3
            vReturn = pIndention & "LS age: " & mLsaHeader.LSAge & vbCrLf
            vReturn = vReturn & pIndention & "Options: (V6-Bit E-Bit R-bit DC-Bit)" & vbCrLf
            vReturn = vReturn & pIndention & "LS Type: Network Links" & vbCrLf
            vReturn = vReturn & pIndention & "Link State ID: " & InterfaceID & " (Interface ID of Designated Router)" & vbCrLf
            vReturn = vReturn & pIndention & "Advertising Router: " & mLsaHeader.AdvertisingRouter.ToString_Renamed & vbCrLf
            vReturn = vReturn & pIndention & "LS Seq Number: " & mLsaHeader.SequenceNumberToString & vbCrLf
            vReturn = vReturn & pIndention & "Checksum: " & mLsaHeader.Checksum & vbCrLf
            vReturn = vReturn & pIndention & "Length: " & Length & vbCrLf
        End If

        ' Both versions end with one Attached Router line per link, in collection order.
        For vIndex = 1 To mLinks.Count
            vLink = CType(mLinks.Item(vIndex), OspfNetworkLsaLink)
            vReturn = vReturn & pIndention & "      Attached Router:" & vLink.LinkID.ToString_Renamed & vbCrLf
        Next

        '** Return
        IOspfLsa_ShowDetail = vReturn
    End Function


End Class

End Namespace
