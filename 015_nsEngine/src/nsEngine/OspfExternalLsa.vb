' Represents an OSPF external LSA, either type 5 (emExternal) or NSSA type 7 (emNssaExternal). It
' carries a mask, metric, metric type and tag beside its header. LSAs are ordered first by LS
' type, then by link state id, advertising router and mask. ToType5 and ToType7 convert between
' the two types by cloning and re-initializing the clone's header. GetRoutes turns the LSA into a
' single OSPF route. ShowDetail and ShowSummary produce the show-command text.
Namespace nsEngine
<System.Runtime.InteropServices.ProgId("OspfExternalLsa_NET.OspfExternalLsa")> Friend Class OspfExternalLsa
    Implements IComparable
    Implements IOspfLsa
    Implements IOspfRouteProvider

    Private mLsaHeader As OspfLsaHeader
    Private mMask As IIPSubnetMask
    Private mMetric As Integer
    Private mMetricType As OspfRedistributedRoute.RedistributedMetricType
    Private mTag As Integer

    ''' <summary>
    ''' Copied by Clone but never read anywhere in the class. It is separate from the ExternalMetric
    ''' that GetRoutes sets on the route.
    ''' </summary>
    Private _ExternalMetric As Integer

    Private Sub Class_Initialize_Renamed()
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Property LsaHeader() As OspfLsaHeader
        Get
            LsaHeader = mLsaHeader
        End Get
        Set(ByVal value As OspfLsaHeader)
            mLsaHeader = value
        End Set
    End Property

    Public Property Mask() As IIPSubnetMask
        Get
            Mask = mMask
        End Get
        Set(ByVal Value As IIPSubnetMask)
            mMask = Value
        End Set
    End Property

    Public Property Metric() As Integer
        Get
            Metric = mMetric
        End Get
        Set(ByVal Value As Integer)
            mMetric = Value
        End Set
    End Property

    Public Property MetricType() As OspfRedistributedRoute.RedistributedMetricType
        Get
            MetricType = mMetricType
        End Get
        Set(ByVal Value As OspfRedistributedRoute.RedistributedMetricType)
            mMetricType = Value
        End Set
    End Property

    Public Property Tag() As Integer
        Get
            Tag = mTag
        End Get
        Set(ByVal Value As Integer)
            mTag = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns -1 no matter what the LSA contains. ShowDetail prints its own fixed length of 36.
    ''' </summary>
    Private ReadOnly Property IOspfLsa_Length() As Integer Implements IOspfLsa.Length
        Get
            IOspfLsa_Length = -1
        End Get
    End Property

    Private ReadOnly Property IOspfLsa_LinkCount() As Integer Implements IOspfLsa.LinkCount
        Get
            IOspfLsa_LinkCount = 0
        End Get
    End Property

    ''' <summary>
    ''' Builds a new empty Collection on each read, so items added to the result are not kept by the
    ''' LSA.
    ''' </summary>
    Private ReadOnly Property IOspfLsa_Links() As Collection Implements IOspfLsa.Links
        Get
            IOspfLsa_Links = New Collection
        End Get
    End Property

    ''' <summary>
    ''' Backed by the same field as LsaHeader, so setting either property replaces the header the
    ''' other one returns.
    ''' </summary>
    Private Property IOspfLsa_OspfLsaHeader() As OspfLsaHeader Implements IOspfLsa.OspfLsaHeader
        Get
            IOspfLsa_OspfLsaHeader = mLsaHeader
        End Get
        Set(ByVal Value As OspfLsaHeader)
            mLsaHeader = Value
        End Set
    End Property

    Public Property ExternalMetric() As Integer
        Get
            ExternalMetric = _ExternalMetric
        End Get
        Set(ByVal Value As Integer)
            _ExternalMetric = Value
        End Set
    End Property


    ''' <summary>
    ''' Only the header goes through its own Clone. Mask, metric, metric type, tag and
    ''' ExternalMetric are assigned as they are, so the copy's header can be re-initialized without
    ''' touching this LSA's header.
    ''' </summary>
    Public Function Clone() As OspfExternalLsa
        Dim ReturnValue As New OspfExternalLsa
        ReturnValue.LsaHeader = mLsaHeader.Clone()
        ReturnValue.Mask = mMask
        ReturnValue.Metric = mMetric
        ReturnValue.MetricType = mMetricType
        ReturnValue.Tag = mTag

        ReturnValue.ExternalMetric = ExternalMetric

        Clone = ReturnValue
    End Function

    Private Function IOspfLsa_Clone() As IOspfLsa Implements IOspfLsa.Clone
        IOspfLsa_Clone = Clone()
    End Function

    ''' <summary>
    ''' Decides on LSID first, then advertising router, then mask, each compared by ToDecimal. Only
    ''' a tie on all three returns 0. For example, equal LSIDs with this advertising router's
    ''' decimal smaller gives -1, and the masks are never looked at.
    ''' </summary>
    Public Function CompareTo(ByVal pObject As OspfExternalLsa) As Integer
        'Compares this Lsa to the paremeter Lsa.  Link state id is most significant, advertising router is second most significant.
        If (mLsaHeader.LSID.ToDecimal() < pObject.LsaHeader.LSID.ToDecimal()) Then
            CompareTo = -1
        ElseIf (mLsaHeader.LSID.ToDecimal() > pObject.LsaHeader.LSID.ToDecimal()) Then
            CompareTo = 1
        ElseIf (mLsaHeader.AdvertisingRouter.ToDecimal() < pObject.LsaHeader.AdvertisingRouter.ToDecimal()) Then
            CompareTo = -1
        ElseIf (mLsaHeader.AdvertisingRouter.ToDecimal() > pObject.LsaHeader.AdvertisingRouter.ToDecimal()) Then
            CompareTo = 1
        ElseIf (mMask.ToDecimal() < pObject.Mask.ToDecimal()) Then
            CompareTo = -1
        ElseIf (mMask.ToDecimal() > pObject.Mask.ToDecimal()) Then
            CompareTo = 1
        Else
            CompareTo = 0
        End If
    End Function

    Private Function IComparable_CompareTo(ByVal pObject As Object) As Integer Implements IComparable.CompareTo
        ' CType throws InvalidCastException when the object is not an OspfExternalLsa.
        IComparable_CompareTo = CompareTo(CType(pObject, OspfExternalLsa))
    End Function

    ''' <summary>
    ''' LSAs of different types are ordered by type number alone. For example, this type 5 against a
    ''' type 7 gives -1. Only LSAs of the same type reach the field comparison, which casts the
    ''' argument to OspfExternalLsa.
    ''' </summary>
    Private Function IOspfLsa_CompareTo(ByVal pLsa As IOspfLsa) As Integer Implements IOspfLsa.CompareTo
        If (mLsaHeader.LSType = pLsa.OspfLsaHeader.LSType) Then
            IOspfLsa_CompareTo = CompareTo(CType(pLsa, OspfExternalLsa))
        ElseIf (mLsaHeader.LSType < pLsa.OspfLsaHeader.LSType) Then
            IOspfLsa_CompareTo = -1
        Else
            IOspfLsa_CompareTo = 1
        End If
    End Function


    ''' <summary>
    ''' Always returns a copy. When this LSA is NSSA, the copy's header is rebuilt as emExternal,
    ''' keeping its LSID, advertising router and age. Any other type comes back unchanged in type.
    ''' </summary>
    Public Function ToType5() As OspfExternalLsa

        ToType5 = CType(IOspfLsa_Clone(), OspfExternalLsa)
        If (LsaHeader.LSType = OspfLsaHeader.eOspfLsaType.emNssaExternal) Then
            ToType5.LsaHeader.Initialize(ToType5.LsaHeader.LSID, ToType5.LsaHeader.AdvertisingRouter, OspfLsaHeader.eOspfLsaType.emExternal, ToType5.LsaHeader.LSAge, "")
        End If
    End Function

    ''' <summary>
    ''' Mirror of ToType5. An emExternal LSA becomes an emNssaExternal copy, and other types are
    ''' copied as they are.
    ''' </summary>
    Public Function ToType7() As OspfExternalLsa
        ToType7 = CType(IOspfLsa_Clone(), OspfExternalLsa)
        If (LsaHeader.LSType = OspfLsaHeader.eOspfLsaType.emExternal) Then
            ToType7.LsaHeader.Initialize(ToType7.LsaHeader.LSID, ToType7.LsaHeader.AdvertisingRouter, OspfLsaHeader.eOspfLsaType.emNssaExternal, ToType7.LsaHeader.LSAge, "")
        End If
    End Function

    Private Function IOspfLsa_ToString() As String Implements IOspfLsa.ToString_Renamed
        ' Produces text such as "LSID/mask advertising-router Type 5: IsPoisoned? False", for
        ' example.
        Return mLsaHeader.LSID.ToString_Renamed() & "/" & mMask.ToString_Renamed() & " " & mLsaHeader.AdvertisingRouter.ToString_Renamed() & " Type " & mLsaHeader.LSType & ": IsPoisoned? " & mLsaHeader.IsPoisoned
    End Function

    ''' <summary>
    ''' Returns a list holding exactly one route for the subnet made of LSID and mask. Type 1
    ''' metrics add the cost to the advertising node, while type 2 metrics use the LSA metric alone.
    ''' For example, with pCostToNode 10 and metric 20, Type1 gives cost 30 and Type2 gives 20.
    ''' </summary>
    Private Function IOspfRouteProvider_GetRoutes(ByVal pCostToNode As Integer, ByVal pNextHopAddress As IIPAddress, ByVal pOutInterfaceName As String) As UnorderedList Implements IOspfRouteProvider.GetRoutes
        Dim ReturnValue As IPv4Subnet
        Dim Cost As Integer
        Dim Val As Object
        Dim ReturnList As UnorderedList
        Dim mRoute As OspfRoute
        Dim RouteType As OspfRoute.eOspfRouteType

        ReturnValue = New IPv4Subnet(mLsaHeader.LSID, mMask)
        ' Any LS type other than emExternal is treated as NSSA and gets an ON1 or ON2 route.
        If (LsaHeader.LSType = OspfLsaHeader.eOspfLsaType.emExternal) Then
            If (MetricType = OspfRedistributedRoute.RedistributedMetricType.Type1) Then
                RouteType = OspfRoute.eOspfRouteType.OE1
                Cost = pCostToNode + mMetric
            Else
                RouteType = OspfRoute.eOspfRouteType.OE2
                Cost = mMetric
            End If
        Else
            If (MetricType = OspfRedistributedRoute.RedistributedMetricType.Type1) Then
                RouteType = OspfRoute.eOspfRouteType.ON1
                Cost = pCostToNode + mMetric
            Else
                RouteType = OspfRoute.eOspfRouteType.ON2
                Cost = mMetric
            End If
        End If
        mRoute = New OspfRoute()
        mRoute.Initialize(ReturnValue, pNextHopAddress, pOutInterfaceName, Cost, RouteType)
        mRoute.Tag = mTag

        ' The route's ExternalMetric holds the cost to the advertising node, not the LSA's own
        ' metric, so the node's distance stays on the route even for type 2 costs.
        mRoute.ExternalMetric = pCostToNode

        ReturnList = New UnorderedList
        Val = mRoute
        ReturnList.Add(Val)
        mRoute = CType(Val, OspfRoute)
        Return ReturnList
    End Function

    ''' <summary>
    ''' Every line starts with pIndention and ends with vbCrLf. Only the Options line depends on the
    ''' LS type. "LS Type: AS External Link" and "Length: 36" are fixed text.
    ''' </summary>
    Private Function IOspfLsa_ShowDetail(Optional ByVal pIndention As String = "", Optional pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String Implements IOspfLsa.ShowDetail
        Dim ReturnString As String

        ReturnString = pIndention & "LS age: " & mLsaHeader.LSAge & vbCrLf

        If mLsaHeader.LSType = OspfLsaHeader.eOspfLsaType.emNssaExternal Then
            ReturnString = ReturnString & pIndention & "Options: (No TOS-capability, Type 7/5 translation, DC)" & vbCrLf
        Else
            ReturnString = ReturnString & pIndention & "Options: (No TOS-capability, DC)" & vbCrLf
        End If

        ReturnString = ReturnString & pIndention & "LS Type: AS External Link" & vbCrLf
        ReturnString = ReturnString & pIndention & "Link State ID: " & mLsaHeader.LSID.ToString_Renamed() & vbCrLf
        ReturnString = ReturnString & pIndention & "Advertising Router: " & mLsaHeader.AdvertisingRouter.ToString_Renamed() & vbCrLf
        ReturnString = ReturnString & pIndention & "LS Seq Number: " & mLsaHeader.SequenceNumberToString() & vbCrLf
        ReturnString = ReturnString & pIndention & "Checksum: " & mLsaHeader.Checksum & vbCrLf

        ReturnString = ReturnString & pIndention & "Length: 36" & vbCrLf
        ' The mask is printed in its Slash form, not dotted.
        ReturnString = ReturnString & pIndention & "Network Mask: " & mMask.Slash & vbCrLf
        ' Any metric type other than Type1 is described as type 2.
        If (mMetricType = OspfRedistributedRoute.RedistributedMetricType.Type1) Then
            ReturnString = ReturnString & pIndention & "      Metric Type: 1 (Comparable directly to link state metric)" & vbCrLf
        Else
            ReturnString = ReturnString & pIndention & "      Metric Type: 2 (Larger than any link state path)" & vbCrLf
        End If
        ReturnString = ReturnString & pIndention & "      TOS: 0" & vbCrLf
        ReturnString = ReturnString & pIndention & "      Metric: " & mMetric & vbCrLf
        ReturnString = ReturnString & pIndention & "      External Route Tag: " & mTag & vbCrLf

        Return ReturnString

    End Function

    Private Function IOspfLsa_ShowSummary(Optional ByVal pIndention As String = "", Optional pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String Implements IOspfLsa.ShowSummary
        ' Version 2 rows have columns of LSID 16, advertising router 16, age 12 and sequence 11,
        ' followed by checksum and tag. Other versions drop the LSID, checksum and tag columns.
        If pOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
            Return pIndention & FormatString(LsaHeader.LSID.ToString_Renamed(), 16, "Left", " ") & FormatString(LsaHeader.AdvertisingRouter.ToString_Renamed(), 16, "Left", " ") & FormatString(LsaHeader.LSAge, 12, "Left", " ") & FormatString(LsaHeader.SequenceNumberToString(), 11, "Left", " ") & LsaHeader.Checksum & " " & Tag
        Else
            Return pIndention & FormatString(LsaHeader.AdvertisingRouter.ToString_Renamed(), 16, "Left", " ") & FormatString(LsaHeader.LSAge, 12, "Left", " ") & FormatString(LsaHeader.SequenceNumberToString(), 11, "Left", " ") & ""
        End If

    End Function

End Class
End Namespace
