' Helpers for the engine that work on router_type records and their arrays, which are searched
' from index 1. They compare two routing tables to list lost and new routes, and build the OSPF
' interface object that matches an interface's type. They also count and find interfaces, static
' routes and tunnels, and clear ARP entries from a local_router. Thin wrappers over Dir, DateDiff
' and Format keep the Visual Basic runtime behaviour. ThreadSafeTextbox lets any thread read and
' write a WPF text box by sending each access through its Dispatcher.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System.Text

Namespace nsEngine
Partial Friend Module Various_Functions
    ''' <summary>
    ''' Groups an id and a description with one text column per language.
    ''' </summary>
    Private Structure DB_LAYOUT
        Public id As String
        Public Description As String
        Public English As String
        Public Spanish As String
        Public Portuguese As String
        Public Korean() As Byte ' For Future Added Languages
        Public Japanese() As Byte ' For Future Added Languages
    End Structure


    ''' <summary>
    ''' Has the same parameters and result as IRouterConfigurator.MatchesWildcard, so that method
    ''' can be bound to this delegate with AddressOf.
    ''' </summary>
    Friend Delegate Function WildcardMatchHandler(ByVal address As String, ByVal wildcardAddress As String, ByVal wildcard As String) As Boolean


    ''' <summary>
    ''' Compares two 1-based route arrays with CompareRoutes, where 0 means equal. pLostRoutes gets
    ''' the routes found only before, and pNewRoutes gets those found only after, both 0-based. The
    ''' result is True when either list is non-empty. Example: before holds A, B, C at 1 to 3 and
    ''' after holds B, C, D. The max is 3, lost becomes {A}, new becomes {D}, and the result is
    ''' True.
    ''' </summary>
    Public Function CalculateRouteTableDifference(ByRef pBeforeRoutes() As routing_table_mail_type, ByRef pAfterRoutes() As routing_table_mail_type, ByRef pNewRoutes() As routing_table_mail_type, ByRef pLostRoutes() As routing_table_mail_type) As Boolean
        Try
            Dim before_num_routes As Integer
            If (pBeforeRoutes Is Nothing) Then
                before_num_routes = 0
            Else
                ' UBound serves as the route count because element 0 is skipped; a Nothing table
                ' counts as zero routes.
                before_num_routes = UBound(pBeforeRoutes)
            End If
            Dim after_num_routes As Integer
            If (pAfterRoutes Is Nothing) Then
                after_num_routes = 0
            Else
                after_num_routes = UBound(pAfterRoutes)
            End If
            Dim max_num_routes As Integer
            max_num_routes = System.Math.Max(after_num_routes, before_num_routes)

            ' Both outputs start at the larger count, which is enough because neither list can
            ' outgrow its own table. Two empty tables give zero-length arrays here.
            ReDim pNewRoutes(max_num_routes - 1)
            ReDim pLostRoutes(max_num_routes - 1)

            Dim lost_index As Integer
            Dim new_index As Integer

            Dim i As Integer
            For i = 1 To before_num_routes
                Dim found_it As Boolean
                found_it = False
                Dim i2 As Integer
                i2 = 1
                ' The scan stops at the first equal route. A before route that is missing is
                ' reported once for each copy of it.
                While i2 <= after_num_routes And Not found_it
                    If (CompareRoutes(pBeforeRoutes(i), pAfterRoutes(i2)) = 0) Then
                        found_it = True
                    End If
                    i2 = i2 + 1
                End While
                If (found_it = False) Then
                    pLostRoutes(lost_index) = pBeforeRoutes(i)
                    lost_index = lost_index + 1
                End If
            Next i
            ' The list is trimmed to its used length, and an unused list becomes Nothing rather
            ' than an empty array, so callers must test for Nothing.
            If ((lost_index <> max_num_routes) And (lost_index <> 0)) Then
                ReDim Preserve pLostRoutes(lost_index - 1)
            ElseIf (lost_index = 0) Then
                pLostRoutes = Nothing
            End If

            For i = 1 To after_num_routes
                Dim found_it As Boolean
                found_it = False
                Dim i2 As Integer
                i2 = 1
                While i2 <= before_num_routes And Not found_it
                    If (CompareRoutes(pAfterRoutes(i), pBeforeRoutes(i2)) = 0) Then
                        found_it = True
                    End If
                    i2 = i2 + 1
                End While
                If (found_it = False) Then
                    pNewRoutes(new_index) = pAfterRoutes(i)
                    new_index = new_index + 1
                End If
            Next i
            If ((new_index <> max_num_routes) And (new_index <> 0)) Then
                ReDim Preserve pNewRoutes(new_index - 1)
            ElseIf (new_index = 0) Then
                pNewRoutes = Nothing
            End If
            Return (new_index <> 0 Or lost_index <> 0)
        Catch ex As Exception
            ' After a failure the output arrays may already be resized or partly filled, yet False
            ' is returned.
            NetSimLogError("Various_Functions::CalculateRouteTableDifference", ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Picks the OSPF interface class from the first letter of the interface type. The letters f,
    ''' e, g, p and v give broadcast, l gives loopback, and s, b, d, t and m give point-to-point;
    ''' any other letter throws NotImplementedException. A SUBINT uses its parent's type but keeps
    ''' its own index, name and MAC. Example: a subinterface under a parent whose type starts with F
    ''' becomes an OspfBroadcastInterface named after the subinterface.
    ''' </summary>
    Public Function GetIOspfInterfaceObject(ByRef pRouter As router_type, ByRef pOspf As OspfProtocol, ByVal pInterfaceID As Integer, ByRef pOutputStream As Routing.OutputStream) As IOspfInterface
        ' pInterfaceID is ByVal, so this redirect to the parent changes only the local index. That
        ' index is also the InterfaceID stored on the result.
        If pRouter.interface(pInterfaceID).interface_type = "IPV6" Then
            pInterfaceID = pRouter.interface(pInterfaceID).Parent_int_number
        End If

        Dim tString As String
        If pRouter.interface(pInterfaceID).interface_type = "SUBINT" Then
            tString = pRouter.interface(pRouter.interface(pInterfaceID).Parent_int_number).interface_type
        Else
            tString = pRouter.interface(pInterfaceID).interface_type
        End If

        Dim retVal As IOspfInterface
        Select Case LCase(Left(tString, 1))
            Case "f", "e", "g", "p" : retVal = New OspfBroadcastInterface(pRouter.interface(pInterfaceID).interface_name_pretty, pOspf.OspfVersion, pOspf.Debugging, pOutputStream)
            Case "l" : retVal = New OspfLoopbackInterface(pRouter.interface(pInterfaceID).interface_name_pretty, pOspf.OspfVersion, pOspf.Debugging, pOutputStream)
            Case "s", "b", "d", "t", "m" : retVal = New OspfPointToPointInterface(pRouter.interface(pInterfaceID).interface_name_pretty, pOspf.OspfVersion, pOspf.Debugging, pOutputStream)
            Case "v" : retVal = New OspfBroadcastInterface(pRouter.interface(pInterfaceID).interface_name_pretty, pOspf.OspfVersion, pOspf.Debugging, pOutputStream)
            Case Else : Throw New NotImplementedException("Invalid interface type")
        End Select

        retVal.Bandwidth = GetBandwidthByInterface(pRouter, pInterfaceID)
        ' A multilink that reports no bandwidth falls back to 1544, while other types keep 0.
        If retVal.Bandwidth = 0 AndAlso pRouter.interface(pInterfaceID).interface_type = "MULTILINK" Then
            retVal.Bandwidth = 1544
        End If

        retVal.LinkLocal = MacToLinkLocalEui64(pRouter.interface(pInterfaceID).mac_address)

        retVal.InterfaceID = pInterfaceID

        GetIOspfInterfaceObject = retVal
    End Function
    ''' <summary>
    ''' Counts interfaces whose pretty name starts with the case-sensitive text Vlan. The scan runs
    ''' from index number_of_interfaces through the last created interface.
    ''' </summary>
    Public Function Return_Vlan_Interface_Count(ByRef pRouter As router_type) As Integer
        Const C_VLAN_NAME As String = "Vlan"

        Dim vlan_interface_count As Integer
        Dim i As Integer
        For i = pRouter.number_of_interfaces To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            If (Left(pRouter.interface(i).interface_name_pretty, 4) = C_VLAN_NAME) Then
                vlan_interface_count = vlan_interface_count + 1
            End If
        Next i
        Return vlan_interface_count
    End Function
    ''' <summary>
    ''' A linear search that returns the 1-based index of the first static route with the same
    ''' network, subnet and next hop, or -1 when none matches.
    ''' </summary>
    Public Function StaticRouteIndexOf(ByRef pRouter As router_type, ByVal pNetwork As String, ByVal pSubnet As String, ByVal pNextHop As String, ByVal pAD As String) As Integer
        For i As Integer = 1 To pRouter.static_routes_number_of
            If (pRouter.static_routes(i).network = pNetwork And pRouter.static_routes(i).Subnet = pSubnet) And _
                (pRouter.static_routes(i).next_hop = pNextHop) Then
                Return i
            End If
        Next
        Return -1
    End Function
    Public Function GetDefaultPCHostsFile() As String
        Dim sb As New StringBuilder
        sb.AppendLine("# Copyright (c) 1998-" & COPYRIGHT & " Selnero Software.")
        sb.AppendLine("#")
        sb.AppendLine("# This is a sample HOSTS file used by Selnero TCP/IP for NetSim.")
        sb.AppendLine("#")
        sb.AppendLine("# This file contains the mappings of IP addresses to host names. Each")
        sb.AppendLine("# entry should be kept on an individual line. The IP address should")
        sb.AppendLine("# be placed in the first column followed by the corresponding host name.")
        sb.AppendLine("# The IP address and the host name should be separated by at least one")
        sb.AppendLine("# space.")
        sb.AppendLine("#")
        sb.AppendLine("# Additionally, comments (such as these) may be inserted on individual")
        sb.AppendLine("# lines or following the machine name denoted by a '#' symbol.")
        sb.AppendLine("#")
        sb.AppendLine("# For example:")
        sb.AppendLine("#")
        sb.AppendLine("#      102.54.94.97     rhino.acme.com          # source server")
        sb.AppendLine("#       38.25.63.10     x.acme.com              # x client host")
        sb.AppendLine("")
        sb.AppendLine("# localhost name resolution is handled within DNS itself.")
        sb.AppendLine("#" & vbTab & "127.0.0.1       localhost")
        sb.AppendLine("#" & vbTab & "::1             localhost")
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Dir keeps its search state between calls: a call with a path starts a listing, and later
    ''' calls without one return the next matches. NoOptimization keeps the JIT from optimizing or
    ''' inlining this wrapper.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
Public Function NewDir(Optional ByVal pPath As String = "", Optional ByVal pAttributes As FileAttribute = FileAttribute.Normal) As String
        Return Dir(pPath, pAttributes)
    End Function

    ''' <summary>
    ''' The interval string goes to DateDiff unchanged. The Long result comes back as text and is
    ''' negative when pDate2 is earlier than pDate1.
    ''' </summary>
    Public Function NewDateDiff(ByVal pInterval As String, ByVal pDate1 As Date, ByVal pDate2 As Date, _
       Optional ByVal pFirstDayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday, _
             Optional ByVal pFirstWeekOfYear As FirstWeekOfYear = FirstWeekOfYear.Jan1) As String
        Return CStr(DateDiff(pInterval, pDate1, pDate2, pFirstDayOfWeek, pFirstWeekOfYear))
    End Function

#Region "Extensions"
    ''' <summary>
    ''' Tries to clone source array if the source isn't Nothing
    ''' </summary>
    ''' <param name="sourceArray">Array to clone</param>
    ''' <returns>Cloned array if the source isn't Nothing, Nothing otherwise</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Friend Function TryClone(ByVal sourceArray As System.Array) As System.Array
        ' Array.Clone is shallow, so elements of a reference type are shared with the source.
        If sourceArray IsNot Nothing Then
            Return CType(sourceArray.Clone(), System.Array)
        Else
            Return Nothing
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Friend Function TryFormat(ByVal expression As Object, ByVal pattern As String) As String
        ' The pattern follows VB Format rules, not .NET format strings.
        Return Format(expression, pattern)
    End Function

    ''' <summary>
    ''' Looks for the tunnel interface whose Tunnel.Lifetime equals the packet's Key and whose
    ''' matched entry address equals the packet destination text. Index 0 is skipped. Only a unique
    ''' match is returned; no match or several matches give Nothing, so an ambiguous key and address
    ''' pair is dropped rather than guessed.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Friend Function FindTunnelInterfaceByPacket(ByVal interfaces() As int_type, ByVal packet As Forwarding.DataPacket) As Ipsec.IpsecTunnel
        ' CType throws InvalidCastException when packet.Data is not a TunnelPacket.
        Dim tunnelPacket = CType(packet.Data, Ipsec.TunnelPacket)
        Dim suitableTunnels As New System.Collections.Generic.List(Of Ipsec.IpsecTunnel)

        For i As Integer = 1 To interfaces.Length - 1
            If interfaces(i).interface_type = "TUNNEL" AndAlso interfaces(i).Tunnel.Lifetime = tunnelPacket.Key Then
                ' The address comparison is between strings, so both sides must use the same text
                ' form of the address.
                If interfaces(i).Tunnel.FindMatchingEntry(interfaces).ip_Address = packet.Destination.ToString Then
                    suitableTunnels.Add(interfaces(i).Tunnel)
                End If
            End If
        Next

        If suitableTunnels.Count = 1 Then
            Return suitableTunnels(0)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Uses the same unique-match rule as FindTunnelInterfaceByPacket, but takes the key and the
    ''' destination address text directly.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Friend Function FindTunnelInterfaceByKeyAndAddress(ByVal interfaces() As int_type, ByVal key As Integer, ByVal address As String) As Ipsec.IpsecTunnel
        Dim suitableTunnels As New System.Collections.Generic.List(Of Ipsec.IpsecTunnel)

        For i As Integer = 1 To interfaces.Length - 1
            If interfaces(i).interface_type = "TUNNEL" AndAlso interfaces(i).Tunnel.Lifetime = key Then
                If interfaces(i).Tunnel.FindMatchingEntry(interfaces).ip_Address = address Then
                    suitableTunnels.Add(interfaces(i).Tunnel)
                End If
            End If
        Next

        If suitableTunnels.Count = 1 Then
            Return suitableTunnels(0)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' An exact, case-sensitive search of physical and created interfaces by pretty name.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Friend Function FindInterfaceIndexByName(ByVal router As router_type, ByVal name As String) As Integer
        For interfaceIndex As Integer = 1 To router.number_of_interfaces + router.number_of_Created_Interfaces
            If router.interface(interfaceIndex).interface_name_pretty = name Then
                Return interfaceIndex
            End If
        Next

        ' 0 means not found, because the scan starts at 1 and never returns it.
        Return 0
    End Function
#End Region 'Extensions

    Friend Sub DebugBgpPacket(router As router_type, packet As packet_type, where As String)
        Dim bgpPacket = CType(CType(packet.protocolPacket, Forwarding.DataPacket).Data, BgpMessages.BgpMessage)
        If TypeOf bgpPacket Is BgpMessages.OpenMessage Then
        ElseIf TypeOf bgpPacket Is BgpMessages.KeepaliveMessage Then
        ElseIf TypeOf bgpPacket Is BgpMessages.UpdateMessage Then
        ElseIf TypeOf bgpPacket Is BgpMessages.AckMessage Then
        ElseIf TypeOf bgpPacket Is BgpMessages.CloseMessage Then
        ElseIf TypeOf bgpPacket Is BgpMessages.RefreshMessage Then
        ElseIf TypeOf bgpPacket Is BgpMessages.OpenConfirmMessage Then
        Else
        End If
    End Sub

    ''' <summary>
    ''' Resets every ARP slot to its default value and the entry count to 0, and the array keeps its
    ''' length.
    ''' </summary>
    Public Sub ClearArpCache(ByRef rlocal As local_router)

        Array.Clear(rlocal.arp_table, 0, rlocal.arp_table.Length)
        rlocal.number_arp_entries = 0
    End Sub

    ''' <summary>
    ''' Removes every ARP entry whose address equals ipAddress, pads the table back to indices 0 to
    ''' 100, and lowers the count by the number removed. Example: 101 slots with 2 matches leave 99
    ''' items, so number_arp_entries drops by 2. The decrement equals the removed count only when
    ''' the table held exactly 101 slots beforehand.
    ''' </summary>
    Public Sub ClearArpCache(ByRef rlocal As local_router, ByVal ipAddress As String)
        Dim ListOfArpRecords = rlocal.arp_table.ToList()
        If ListOfArpRecords IsNot Nothing Then

            Try
                ListOfArpRecords.RemoveAll(Function(x) x.ip_Address = ipAddress)

                rlocal.arp_table = ListOfArpRecords.ToArray()
                ' ReDim Preserve refills the shortened table to 101 slots with default entries, so
                ' indices up to 100 stay valid.
                ReDim Preserve rlocal.arp_table(100)
                If ListOfArpRecords.Count <> 101 Then
                    rlocal.number_arp_entries -= (101 - ListOfArpRecords.Count)
                End If

            Catch ex As Exception
                LogError(ex.Message, "ClearArpCache(ipAddress)")
            End Try

        End If


    End Sub
End Module

''' <summary>
''' A WPF TextBox whose text and caret position can be used from any thread. Each accessor runs
''' directly on the dispatcher's thread; otherwise it calls itself again through Dispatcher.Invoke,
''' which blocks the caller until the UI thread has run it and returns the result. Text and
''' SelectionStart are Shadows, so the marshalling applies only through a ThreadSafeTextbox
''' reference; a TextBox-typed reference reaches the base properties directly.
''' </summary>
Public Class ThreadSafeTextbox
    Inherits System.Windows.Controls.TextBox

    Delegate Sub SetTextDelegate(ByVal pText As String)
    Private Sub SetText(ByVal pText As String)
        ' Comparing managed thread ids shows whether this thread owns the control, and the
        ' re-invoked call then takes this direct branch.
        If Me.Dispatcher.Thread.ManagedThreadId = Threading.Thread.CurrentThread.ManagedThreadId Then
            MyBase.Text = pText
        Else
            Me.Dispatcher.Invoke(New SetTextDelegate(AddressOf SetText), New Object() {pText})
        End If
    End Sub
    Public Sub ScrollToEnd()
        If Me.Dispatcher.Thread.ManagedThreadId = Threading.Thread.CurrentThread.ManagedThreadId Then
            MyBase.ScrollToEnd()
        Else
            Me.Dispatcher.Invoke(New Action(AddressOf Me.ScrollToEnd), New Object() {})
        End If
    End Sub

    Delegate Function GetTextDelegate() As String
    Public Function GetText() As String
        If Me.Dispatcher.Thread.ManagedThreadId = Threading.Thread.CurrentThread.ManagedThreadId Then
            Return MyBase.Text
        Else
            Return CStr(Me.Dispatcher.Invoke(New GetTextDelegate(AddressOf GetText), New Object() {}))
        End If
    End Function

    Delegate Function GetSelectionDelegate() As Integer
    Public Function GetSelection() As Integer
        If Me.Dispatcher.Thread.ManagedThreadId = Threading.Thread.CurrentThread.ManagedThreadId Then
            Return MyBase.SelectionStart
        Else
            Return CInt(Me.Dispatcher.Invoke(New GetSelectionDelegate(AddressOf GetSelection), New Object() {}))
        End If
    End Function

    Delegate Sub SetSelectionDelegate(ByVal pStart As Integer)
    Private Sub SetSelection(ByVal pStart As Integer)
        If Me.Dispatcher.Thread.ManagedThreadId = Threading.Thread.CurrentThread.ManagedThreadId Then
            MyBase.SelectionStart = pStart
        Else
            Me.Dispatcher.Invoke(New SetSelectionDelegate(AddressOf SetSelection), New Object() {pStart})
        End If
    End Sub

    Public Shadows Property Text() As String
        Get
            Return Me.GetText
        End Get
        Set(ByVal value As String)
            Me.SetText(value)
        End Set
    End Property
    Public Shadows Property SelectionStart() As Integer
        Get
            Return Me.GetSelection
        End Get
        Set(ByVal value As Integer)
            Me.SetSelection(value)
        End Set
    End Property
End Class
End Namespace
