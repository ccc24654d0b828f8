' Models a summary-links LSA: a header plus mask, metric, ASBR flag and an optional IPv6 network,
' exposed through IOspfLsa for database ordering and display and through IOspfRouteProvider for
' route building. GetRoutes turns the LSA into one OIA route whose cost is the caller's cost to
' the advertising node plus the metric, capped at a fixed ceiling. Ordering compares LS type
' first, then LSID, advertising router, mask and, for IPv6 entries, the network text. ShowDetail
' and ShowSummary render text for version 2 or any other version, and the non-version-2 summary
' reads V3Network, so it must be set there.
Imports System.Runtime.InteropServices
Namespace nsEngine
''' <summary>
''' ProgId registers this class for COM callers under the given programmatic identifier.
''' </summary>
<ProgId("OspfSummaryNetLsa_NET.OspfSummaryNetLsa")> _
Public Class OspfSummaryNetLsa
    Implements IComparable, IOspfLsa, IOspfRouteProvider

    '-----------------------------------------------------------------------
    '  PropertyDefs
    '    LSAHeader
    '    Mask
    '    Metric
    '    IsAsbr
    '    Length 
    '-----------------------------------------------------------------------
    '-----------------------------------------------------------------------
    '  Member Variables
    '     	mLsaHeader
    '		mMask
    '		mMetric
    '		mIsAsbr
    '-----------------------------------------------------------------------
    Private mLsaHeader As OspfLsaHeader

    ''' <summary>
    ''' Mask of the advertised network; its Slash value becomes the route prefix length and is
    ''' printed in displays, and its ToDecimal value is the third sort key.
    ''' </summary>
    Private mMask As IIPSubnetMask
    ''' <summary>
    ''' Added to the caller's cost in GetRoutes; the version 2 detail prints it only for non-ASBR
    ''' entries.
    ''' </summary>
    Private mMetric As Integer
    ''' <summary>
    ''' Selects the AS Boundary Router wording in ShowDetail and, for version 2, swaps the mask and
    ''' metric lines for a fixed /0 and metric 1.
    ''' </summary>
    Private mIsAsbr As Boolean

    '-----------------------------------------------------------------------
    '  Property: LsaHeader
    '-----------------------------------------------------------------------
    '  Abstract:
    '    Returns or sets the OSPF header
    '-----------------------------------------------------------------------
    Public Property LsaHeader() As OspfLsaHeader
        Get
            LsaHeader = mLsaHeader
        End Get
        Set(ByVal Value As OspfLsaHeader)
            ' Stores the caller's header object itself; only Clone makes a separate header copy.
            mLsaHeader = Value
        End Set
    End Property

    '-----------------------------------------------------------------------
    '  Property: Mask()
    '-----------------------------------------------------------------------
    '  Abstract:
    '    Returns or sets the Mask used to address the destination network
    '-----------------------------------------------------------------------
    Public Property Mask() As IIPSubnetMask
        Get
            Mask = mMask
        End Get
        Set(ByVal Value As IIPSubnetMask)
            mMask = Value
        End Set
    End Property

    '-----------------------------------------------------------------------
    '  Property: Metric
    '-----------------------------------------------------------------------
    '  Abstract:
    '    Return or sets the metric to a destination
    '-----------------------------------------------------------------------
    Public Property Metric() As Integer
        Get
            Metric = mMetric
        End Get
        Set(ByVal Value As Integer)
            mMetric = Value
        End Set
    End Property

    Public Property IsAsbr() As Boolean
        Get
            Return mIsAsbr
        End Get
        Set(ByVal Value As Boolean)
            mIsAsbr = Value
        End Set
    End Property
    '-----------------------------------------------------------------------
    '  Property: Length  
    '-----------------------------------------------------------------------
    '  Abstract:
    '    Returns the length shown for this LSA
    '-----------------------------------------------------------------------
    Public ReadOnly Property Length() As Integer
        Get
            ' Fixed at 28 whatever the contents; ShowDetail prints this value in both version
            ' branches.
            Length = 28
        End Get
    End Property
    
    Private ReadOnly Property IOSPFLSA_Length() As Integer Implements IOspfLsa.Length
        Get
            ' Callers going through IOspfLsa.Length get -1 rather than the 28 of the public Length
            ' property.
            Return -1
        End Get
    End Property

    Private ReadOnly Property IOSPFLSA_LinkCount() As Integer Implements IOspfLsa.LinkCount
        Get
            ' Summary LSAs carry no link records here, so the count is 0 and Links hands back an
            ' empty collection.
            Return 0
        End Get
    End Property

    Private ReadOnly Property IOSPFLSA_Links() As Collection Implements IOspfLsa.Links
        Get
            ' A new empty Collection is built on each call, so adding to it changes nothing in
            ' this LSA.
            Dim c As New Collection
            Return c
        End Get
    End Property

    Private Property IOSPFLSA_OspfLsaHeader() As OspfLsaHeader Implements IOspfLsa.OspfLsaHeader
        Get
            ' Reads and writes the same field as LsaHeader, so both access paths see one header.
            Return mLsaHeader
        End Get
        Set(ByVal value As OspfLsaHeader)
            mLsaHeader = value
        End Set
    End Property

    ''' <summary>
    ''' Optional IPv6 network; when set it replaces the LSID as the route prefix, becomes the last
    ''' sort key and is printed in the non-version-2 summary.
    ''' </summary>
    Private _V3Network As IPv6Address
    Public Property V3Network As IPv6Address
        Get
            Return Me._V3Network
        End Get
        Set(ByVal value As IPv6Address)
            Me._V3Network = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the LSA; the header and V3Network are cloned, while the mask object is assigned and
    ''' so shared with the original.
    ''' </summary>
    Friend Function Clone() As OspfSummaryNetLsa
        Dim c As New OspfSummaryNetLsa
        ' mLsaHeader must already be set, since Clone is called on it without a check.
        c.LsaHeader = mLsaHeader.Clone()
        c.Mask = mMask
        c.Metric = mMetric
        c.IsAsbr = mIsAsbr
        ' V3Network is cloned only when present, so the copy of an IPv4 entry keeps it Nothing.
        If Not V3Network Is Nothing Then
            c.V3Network = V3Network.Clone
        End If
        Clone = c
    End Function

    Private Function IOspfLsa_Clone() As IOspfLsa Implements IOspfLsa.Clone
        ' Routes IOspfLsa.Clone to the typed Clone so interface callers also receive an
        ' OspfSummaryNetLsa copy.
        IOspfLsa_Clone = Clone()
    End Function

    ''' <summary>
    ''' Orders by LSID, then advertising router, then mask, each by ToDecimal; for example two
    ''' entries with equal LSIDs are ordered by advertising router before the mask is looked at.
    ''' </summary>
    Public Function CompareTo(ByVal pObject As OspfSummaryNetLsa) As Integer
        If mLsaHeader.LSID.ToDecimal < pObject.LsaHeader.LSID.ToDecimal Then
            CompareTo = -1
        ElseIf mLsaHeader.LSID.ToDecimal > pObject.LsaHeader.LSID.ToDecimal Then
            CompareTo = 1
        ElseIf mLsaHeader.AdvertisingRouter.ToDecimal < pObject.LsaHeader.AdvertisingRouter.ToDecimal Then
            CompareTo = -1
        ElseIf mLsaHeader.AdvertisingRouter.ToDecimal > pObject.LsaHeader.AdvertisingRouter.ToDecimal Then
            CompareTo = 1
        ElseIf mMask.ToDecimal < pObject.Mask.ToDecimal Then
            CompareTo = -1
        ElseIf mMask.ToDecimal > pObject.Mask.ToDecimal Then
            CompareTo = 1
        ElseIf Not Me.V3Network Is Nothing Then
            CompareTo = String.Compare(Me.V3Network.ToString_Renamed, pObject.V3Network.ToString_Renamed)
        Else
            CompareTo = 0
        End If

    End Function

    Private Function IComparable_CompareTo(ByVal pObject As Object) As Integer Implements IComparable.CompareTo
        ' Passes the Object argument on to the typed CompareTo, which expects an
        ' OspfSummaryNetLsa.
        IComparable_CompareTo = CompareTo(pObject)
    End Function

    Private Function IOSPFLSA_CompareTo(ByVal pLsa As IOspfLsa) As Integer Implements IOspfLsa.CompareTo
        ' LSAs of different LS types sort by type number, lower first; only same-type LSAs reach
        ' the field-by-field CompareTo.
        If mLsaHeader.LSType = pLsa.OspfLsaHeader.LSType Then
            IOSPFLSA_CompareTo = CompareTo(pLsa)
        ElseIf mLsaHeader.LSType < pLsa.OspfLsaHeader.LSType Then
            IOSPFLSA_CompareTo = -1
        Else
            IOSPFLSA_CompareTo = 1
        End If
    End Function

    Private Function IOSPFLSA_ToString_Renamed() As String Implements IOspfLsa.ToString_Renamed
        Dim pString As String
        ' Builds one line of LSID/mask, advertising router, then the LS type and the header's
        ' poisoned flag.
        pString = mLsaHeader.LSID.ToString_Renamed & _
               "/" & _
               mMask.ToString_Renamed & _
               " " & _
               mLsaHeader.AdvertisingRouter.ToString_Renamed & _
               " Type " & mLsaHeader.LSType & ": IsPoisoned? " & mLsaHeader.IsPoisoned
        IOSPFLSA_ToString_Renamed = pString
    End Function

    ''' <summary>
    ''' Produces a list of exactly one route whose next hop and outgoing interface come straight
    ''' from the caller and whose prefix length is mMask.Slash.
    ''' </summary>
    Private Function IOspfRouteProvider_GetRoutes(ByVal pCostToNode As Integer, ByVal pNextHopAddress As IIPAddress, ByVal pOutInterfaceName As String) As UnorderedList Implements IOspfRouteProvider.GetRoutes
        Dim pRouteList As New UnorderedList
        Dim pNetAddress As IIPSubnet
        Dim pRoute As OspfRoute
        ' V3Network takes priority over the LSID, so IPv6 entries are routed by their IPv6 prefix
        ' and IPv4 entries by the LSID.
        If Me.V3Network Is Nothing Then
            pNetAddress = OspfUtilities.FactoryGetIPSubnet(mLsaHeader.LSID.ToString_Renamed, mMask.Slash)
        Else
            pNetAddress = OspfUtilities.FactoryGetIPSubnet(Me.V3Network.ToString_Renamed, mMask.Slash)
        End If
        pRoute = New OspfRoute

        ' Cost is the caller's cost plus mMetric, capped at 2147483468; the test subtracts instead
        ' of adding so the sum is not formed once it would pass the cap. For example cost 10 and
        ' metric 5 give 15, while cost 2147483465 and metric 5 exceed 2147483463 and get the cap.
        If pCostToNode > 2147483468 - mMetric Then
            pRoute.Initialize(pNetAddress, pNextHopAddress, pOutInterfaceName, 2147483468, OspfRoute.eOspfRouteType.OIA)
        Else
            pRoute.Initialize(pNetAddress, pNextHopAddress, pOutInterfaceName, pCostToNode + mMetric, OspfRoute.eOspfRouteType.OIA)
        End If
        pRouteList.Add(pRoute)
        IOspfRouteProvider_GetRoutes = pRouteList
    End Function
    ''' <summary>
    ''' Builds a multi-line detail view; version 2 prints the header's LSID and then mask and metric
    ''' lines, while any other version prints Link State ID 0 and stops after Length.
    ''' </summary>
    Private Function IOSPFLSA_ShowDetail(Optional ByVal pIndention As String = "", Optional ByVal pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String Implements IOspfLsa.ShowDetail
        Dim pString As String
        If pOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
            pString = pIndention & "LS age: " & mLsaHeader.LSAge & vbNewLine
            ' The options text is constant and not read from the header.
            pString = pString & pIndention & "Options: (No TOS-capability, DC)" & vbNewLine
            ' ASBR entries label the LSID as a router address, other entries as a network number.
            If mIsAsbr Then
                pString = pString & pIndention & "LS Type: Summary Links (AS Boundary Router)" & vbNewLine
                pString = pString & pIndention & "Link State ID: " & _
                      mLsaHeader.LSID.ToString_Renamed & " (AS Boundary Router address)" & vbNewLine
            Else
                pString = pString & pIndention & "LS Type: Summary Links (Network)" & vbNewLine
                pString = pString & pIndention & "Link State ID: " & _
                      mLsaHeader.LSID.ToString_Renamed & " (summary Network Number)" & vbNewLine
            End If
            pString = pString & pIndention & "Advertising Router: " & _
                  mLsaHeader.AdvertisingRouter.ToString_Renamed & vbCrLf
            pString = pString & pIndention & "LS Seq Number: " & _
                  mLsaHeader.SequenceNumberToString & vbCrLf
            pString = pString & pIndention & "Checksum: " & mLsaHeader.Checksum & vbNewLine
            pString = pString & pIndention & "Length: " & Length & vbNewLine


            ' For ASBR entries the mask and metric lines are fixed text, ignoring mMask and
            ' mMetric.
            If mIsAsbr Then
                pString = pString & pIndention & "Network Mask: /0" & vbNewLine
                pString = pString & pIndention & "      TOS: 0  Metric: 1" & vbNewLine
            Else
                pString = pString & pIndention & "Network Mask: " & mMask.Slash & vbNewLine
                pString = pString & pIndention & "      TOS: 0  Metric: " & mMetric & vbNewLine
            End If

        Else
            'ospfV3
            pString = pIndention & "LS age: " & mLsaHeader.LSAge & vbNewLine
            pString = pString & pIndention & "Options: (No TOS-capability, DC)" & vbNewLine
            If mIsAsbr Then
                pString = pString & pIndention & "LS Type: Summary Links (AS Boundary Router)" & vbNewLine
            Else
                pString = pString & pIndention & "LS Type: Summary Links (Network)" & vbNewLine
                
            End If
            ' Printed as the constant 0 here rather than taken from the header.
            pString = pString & pIndention & "Link State ID: 0" & vbNewLine
            pString = pString & pIndention & "Advertising Router: " & _
                 mLsaHeader.AdvertisingRouter.ToString_Renamed & vbCrLf
            pString = pString & pIndention & "LS Seq Number: " & _
                  mLsaHeader.SequenceNumberToString & vbCrLf
            pString = pString & pIndention & "Checksum: " & mLsaHeader.Checksum & vbNewLine
            ' No mask, metric or prefix lines follow in this branch.
            pString = pString & pIndention & "Length: " & Length & vbNewLine
        End If




        Return pString
    End Function

    ''' <summary>
    ''' Returns one table row; version 2 pads LSID and advertising router to 16 characters, age to
    ''' 12 and sequence number to 11, then appends the checksum.
    ''' </summary>
    Private Function IOSPFLSA_ShowSummary(Optional ByVal pIndention As String = "", Optional ByVal pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String Implements IOspfLsa.ShowSummary
        Dim pString As String
        ' Other versions drop the LSID column and end with V3Network, a slash and the prefix
        ' length, so V3Network must be set before this branch runs.
        If pOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
            'Link State ID Adv Router Age 	Seq    Checksum
            pString = pIndention & _
                      CommonString.FormatString(LsaHeader.LSID.ToString_Renamed, 16, "Left", " ") & _
                      CommonString.FormatString(LsaHeader.AdvertisingRouter.ToString_Renamed, 16, "Left", " ") & _
                      CommonString.FormatString(LsaHeader.LSAge, 12, "Left", " ") & _
                      CommonString.FormatString(LsaHeader.SequenceNumberToString, 11, "Left", " ") & _
                      LsaHeader.Checksum

        Else
            'show ospfv3 database link-state EGP network detail
            'LS Age: 501    Options: (V6, R, DC)
            '   LS Type: EGP network
            '	  Link State ID: 6000::
            '   Advertising Router: 2.2.2.2
            '   LS Seq Number: 80000001
            '   Checksum: 0x29D5
            '   Length: 24
            '   Address Prefix : 6000::/3

            pString = pIndention & _
                       CommonString.FormatString(LsaHeader.AdvertisingRouter.ToString_Renamed, 16, "Left", " ") & _
                        CommonString.FormatString(LsaHeader.LSAge, 12, "Left", " ") & _
                       CommonString.FormatString(LsaHeader.SequenceNumberToString, 11, "Left", " ") & _
                       Me.V3Network.ToString_Renamed & _
                       "/" & _
                       Me.Mask.Slash

        End If
        Return pString
    End Function


End Class
End Namespace
