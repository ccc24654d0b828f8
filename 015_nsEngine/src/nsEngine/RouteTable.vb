Option Strict Off
Option Explicit On

Namespace nsEngine
''' <summary>
''' A device's IPv4 routing table. Every protocol offers candidate routes in ip_routes_possible
''' (an age_timer of 100 or more marks one as withdrawn); ip_routes holds the routes in use: for
''' each destination and mask the candidates with the lowest administrative distance, then the
''' lowest metric (equal-cost paths stay side by side). Masks are kept dotted (255.255.255.0).
''' </summary>
Friend Module RouteTable

    Public Const WithdrawnAge As Short = 100
    Private Const MaxRecursion As Integer = 8

    ''' <summary>The prefix length of a dotted mask or "/n" text, or -1 when it is neither.</summary>
    Public Function MaskLength(ByVal pMask As String) As Integer
        If String.IsNullOrEmpty(pMask) Then Return -1
        If Not pMask.Contains(".") Then
            Dim slash As Integer
            If Integer.TryParse(pMask.TrimStart("/"c), slash) AndAlso slash >= 0 AndAlso slash <= 32 Then Return slash
            Return -1
        End If
        If Not IPv4Address.IsValidAddress(pMask) AndAlso pMask <> "0.0.0.0" Then Return -1
        Dim value As UInteger = CUInt(IPv4Address.AddressToDecimal(pMask))
        Dim length As Integer = 0
        Do While length < 32 AndAlso (value And (&H80000000UI >> length)) <> 0
            length += 1
        Loop
        Return length
    End Function

    ''' <summary>The dotted mask of a prefix length.</summary>
    Public Function DottedMask(ByVal pLength As Integer) As String
        If pLength <= 0 Then Return "0.0.0.0"
        Dim value As UInteger = UInteger.MaxValue << (32 - Math.Min(pLength, 32))
        Return String.Join(".", New String() {CStr(value >> 24), CStr((value >> 16) And 255UI), CStr((value >> 8) And 255UI), CStr(value And 255UI)})
    End Function

    ''' <summary>True when pAddress lies in pNetwork/pLength (IPv4 only).</summary>
    Public Function Covers(ByVal pNetwork As String, ByVal pLength As Integer, ByVal pAddress As String) As Boolean
        If pLength < 0 OrElse Not IsIPv4(pNetwork) OrElse Not IsIPv4(pAddress) Then Return False
        If pLength = 0 Then Return True
        Dim mask As UInteger = UInteger.MaxValue << (32 - pLength)
        Return (CUInt(IPv4Address.AddressToDecimal(pNetwork)) And mask) = (CUInt(IPv4Address.AddressToDecimal(pAddress)) And mask)
    End Function

    ''' <summary>The network address of pAddress under pMask (dotted or prefix length).</summary>
    Public Function NetworkOf(ByVal pAddress As String, ByVal pMask As String) As String
        Dim length As Integer = MaskLength(pMask)
        If length < 0 OrElse Not IsIPv4(pAddress) Then Return pAddress
        Dim mask As UInteger = If(length = 0, 0UI, UInteger.MaxValue << (32 - length))
        Return IPv4Address.DecimalToAddress(CDbl(CUInt(IPv4Address.AddressToDecimal(pAddress)) And mask)).ToString_Renamed()
    End Function

    Private Function IsIPv4(ByVal pAddress As String) As Boolean
        Return Not String.IsNullOrEmpty(pAddress) AndAlso Not pAddress.Contains(":") AndAlso (pAddress = "0.0.0.0" OrElse IPv4Address.IsValidAddress(pAddress))
    End Function

    ''' <summary>
    ''' The route in use for pDestination by longest match (index into ip_routes), or 0. Routes out
    ''' of an interface that is shut down are passed over.
    ''' </summary>
    Public Function FindRoute(ByRef pRouter As router_type, ByVal pDestination As String) As Integer
        Dim best As Integer = 0
        Dim bestLength As Integer = -1
        For i As Integer = 1 To pRouter.ip_routes_number_of
            Dim through As Integer = pRouter.ip_routes(i).outgoing_interface_number
            If through > 0 AndAlso pRouter.interface IsNot Nothing AndAlso through <= UBound(pRouter.interface) AndAlso pRouter.interface(through).shutdown_state Then Continue For
            Dim length As Integer = MaskLength(pRouter.ip_routes(i).Mask)
            If length > bestLength AndAlso Covers(pRouter.ip_routes(i).route, length, pDestination) Then
                best = i
                bestLength = length
            End If
        Next
        Return best
    End Function

    ''' <summary>
    ''' Follows next hops until a route with an outgoing interface is found: that route's index,
    ''' or Nothing when the destination cannot be reached.
    ''' </summary>
    Public Function RecursiveRouteLookup(ByRef pRouter As router_type, ByVal pDestination As String) As Integer?
        Dim target As String = pDestination
        For depth As Integer = 0 To MaxRecursion
            Dim index As Integer = FindRoute(pRouter, target)
            If index = 0 Then Return Nothing
            If pRouter.ip_routes(index).outgoing_interface_number > 0 Then Return index
            Dim nextHop As String = pRouter.ip_routes(index).next_hop
            If Not IsIPv4(nextHop) OrElse nextHop = target Then Return Nothing
            target = nextHop
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The address to reach on the outgoing link for pDestination: the last next hop before a
    ''' route without one (pDestination itself when it is on a connected network).
    ''' </summary>
    Public Function NextHopAddress(ByRef pRouter As router_type, ByVal pDestination As String) As String
        Dim target As String = pDestination
        For depth As Integer = 0 To MaxRecursion
            Dim index As Integer = FindRoute(pRouter, target)
            If index = 0 Then Return target
            Dim nextHop As String = pRouter.ip_routes(index).next_hop
            If Not IsIPv4(nextHop) OrElse nextHop = target OrElse pRouter.ip_routes(index).Protocol = "C" Then Return target
            If pRouter.ip_routes(index).outgoing_interface_number > 0 Then Return nextHop
            target = nextHop
        Next
        Return target
    End Function

    ''' <summary>
    ''' Adds a candidate, or replaces the one with the same destination, mask, protocol, next hop
    ''' and interface, and rebuilds the routes in use.
    ''' </summary>
    Public Sub AddCandidateRoute(ByRef pRouter As router_type, ByVal pRoute As routing_table_mail_type)
        Dim index As Integer = 0
        For i As Integer = 1 To pRouter.ip_routes_possible_number_of
            With pRouter.ip_routes_possible(i)
                If .route = pRoute.route AndAlso .Mask = pRoute.Mask AndAlso .Protocol = pRoute.Protocol AndAlso .next_hop = pRoute.next_hop AndAlso .outgoing_interface_number = pRoute.outgoing_interface_number Then
                    index = i
                    Exit For
                End If
            End With
        Next
        If index = 0 Then
            index = pRouter.ip_routes_possible_number_of + 1
            If pRouter.ip_routes_possible Is Nothing Then
                ReDim pRouter.ip_routes_possible(index)
            ElseIf UBound(pRouter.ip_routes_possible) < index Then
                ReDim Preserve pRouter.ip_routes_possible(index)
            End If
            pRouter.ip_routes_possible_number_of = CShort(index)
        End If
        pRouter.ip_routes_possible(index) = pRoute
        RebuildRouteTable(pRouter)
    End Sub

    ''' <summary>
    ''' Withdraws the candidates matching destination and mask, and the next hop and outgoing
    ''' interface when those are given; at most pCount of them (all when pCount is 0 or less).
    ''' Returns how many were withdrawn.
    ''' </summary>
    Public Function WithdrawCandidateRoutes(ByRef pRouter As router_type, ByVal pNetwork As String, ByVal pMask As String, ByVal pNextHop As String, ByVal pCount As Integer, ByVal pInterface As String, Optional ByVal pProtocol As String = "") As Integer
        Dim removed As Integer = 0
        Dim kept As Integer = 0
        For i As Integer = 1 To pRouter.ip_routes_possible_number_of
            Dim candidate = pRouter.ip_routes_possible(i)
            Dim matches As Boolean = candidate.route = pNetwork AndAlso MaskLength(candidate.Mask) = MaskLength(pMask) _
                AndAlso (String.IsNullOrEmpty(pNextHop) OrElse candidate.next_hop = pNextHop OrElse candidate.outgoing_interface = pNextHop) _
                AndAlso (String.IsNullOrEmpty(pInterface) OrElse candidate.outgoing_interface = pInterface) _
                AndAlso (String.IsNullOrEmpty(pProtocol) OrElse candidate.Protocol = pProtocol)
            If matches AndAlso (pCount <= 0 OrElse removed < pCount) Then
                removed += 1
            Else
                kept += 1
                pRouter.ip_routes_possible(kept) = candidate
            End If
        Next
        pRouter.ip_routes_possible_number_of = CShort(kept)
        If removed > 0 Then RebuildRouteTable(pRouter)
        Return removed
    End Function

    ''' <summary>
    ''' Chooses the routes in use from the candidates and orders them by destination.
    ''' </summary>
    Public Sub RebuildRouteTable(ByRef pRouter As router_type)
        Dim selected As New List(Of routing_table_mail_type)
        For i As Integer = 1 To pRouter.ip_routes_possible_number_of
            Dim candidate = pRouter.ip_routes_possible(i)
            If candidate.age_timer >= WithdrawnAge Then Continue For
            Dim better As Boolean = False
            Dim equal As Boolean = True
            For j As Integer = 1 To pRouter.ip_routes_possible_number_of
                Dim other = pRouter.ip_routes_possible(j)
                If j = i OrElse other.age_timer >= WithdrawnAge OrElse other.route <> candidate.route OrElse MaskLength(other.Mask) <> MaskLength(candidate.Mask) Then Continue For
                If other.admin_distance < candidate.admin_distance OrElse (other.admin_distance = candidate.admin_distance AndAlso other.metric1 < candidate.metric1) Then
                    better = True
                    Exit For
                End If
            Next
            If Not better Then selected.Add(candidate)
        Next
        selected.Sort(Function(a, b) CompareRoutes(a, b))
        ReDim pRouter.ip_routes(selected.Count)
        For i As Integer = 1 To selected.Count
            pRouter.ip_routes(i) = selected(i - 1)
        Next
        pRouter.ip_routes_number_of = CShort(selected.Count)
    End Sub

    Private Function CompareRoutes(ByVal a As routing_table_mail_type, ByVal b As routing_table_mail_type) As Integer
        Dim aIs4 As Boolean = IsIPv4(a.route)
        Dim bIs4 As Boolean = IsIPv4(b.route)
        If aIs4 <> bIs4 Then Return If(aIs4, -1, 1)
        If Not aIs4 Then Return String.CompareOrdinal(a.route, b.route)
        Dim byAddress As Integer = IPv4Address.AddressToDecimal(a.route).CompareTo(IPv4Address.AddressToDecimal(b.route))
        If byAddress <> 0 Then Return byAddress
        Return MaskLength(b.Mask).CompareTo(MaskLength(a.Mask))
    End Function

    ''' <summary>
    ''' The interface whose subnet holds pAddress (only interfaces not shut down), or 0.
    ''' </summary>
    Public Function ConnectedInterfaceFor(ByRef pRouter As router_type, ByVal pAddress As String) As Integer
        For i As Integer = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            With pRouter.interface(i)
                If IsIPv4(.ip_Address) AndAlso Not .shutdown_state AndAlso Covers(.ip_Address, MaskLength(.subnet_mask), pAddress) Then Return i
            End With
        Next
        Return 0
    End Function

    ''' <summary>
    ''' The interface named pName (no spaces, any case), or 0.
    ''' </summary>
    Public Function InterfaceIndexByName(ByRef pRouter As router_type, ByVal pName As String) As Integer
        If String.IsNullOrEmpty(pName) Then Return 0
        Dim wanted As String = Replace(pName, " ", "")
        For i As Integer = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            If String.Equals(Replace(pRouter.interface(i).interface_name_pretty, " ", ""), wanted, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Fills a summary's child routes: the routes in use that fall inside the summary's network
    ''' and are more specific than it.
    ''' </summary>
    Public Sub Collect_Child_Routes(ByRef pSummary As interface_summary, ByRef pRouter As router_type)
        Dim summaryLength As Integer = MaskLength(pSummary.Mask)
        Dim children As New List(Of routing_table_mail_type)
        For i As Integer = 1 To pRouter.ip_routes_number_of
            Dim length As Integer = MaskLength(pRouter.ip_routes(i).Mask)
            If length > summaryLength AndAlso Covers(pSummary.ip, summaryLength, pRouter.ip_routes(i).route) Then children.Add(pRouter.ip_routes(i))
        Next
        ReDim pSummary.child_routes(children.Count)
        For i As Integer = 1 To children.Count
            pSummary.child_routes(i) = children(i - 1)
        Next
        pSummary.Num_Of_Children = children.Count
    End Sub

End Module
End Namespace
