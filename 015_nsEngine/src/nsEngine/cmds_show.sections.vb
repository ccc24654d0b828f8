Option Strict Off
Option Explicit On

Imports System.Text

Namespace nsEngine
''' <summary>
''' Running-configuration sections that Build_Running_Config joins in the order the device shows
''' them. Each returns "" when the device holds nothing for its section.
''' </summary>
Partial Friend Module cmds_show

    ''' <summary>
    ''' "ip dhcp excluded-address" ranges and the IPv4 "ip dhcp pool" blocks.
    ''' </summary>
    Friend Function RunningConfigDhcp(ByRef r As router_type) As String
        Dim sb As New StringBuilder
        For i As Integer = 1 To r.dhcp_excluded_num_of
            With r.dhcp_excluded_address(i)
                sb.Append("ip dhcp excluded-address " & .low)
                If Not String.IsNullOrEmpty(.high) AndAlso .high <> .low Then sb.Append(" " & .high)
                sb.Append(vbCrLf)
            End With
        Next
        If sb.Length > 0 Then sb.Append("!" & vbCrLf)
        For i As Integer = 1 To r.dhcp_number_of
            With r.Dhcp_Pool(i)
                If String.IsNullOrEmpty(.pool_name) OrElse .ipv6 Then Continue For
                sb.Append("ip dhcp pool " & .pool_name & vbCrLf)
                If Not String.IsNullOrEmpty(.network_start_add) Then sb.Append("   network " & .network_start_add & " " & .network_submask & vbCrLf)
                If Not String.IsNullOrEmpty(.host_add) Then sb.Append("   host " & .host_add & If(String.IsNullOrEmpty(.host_mask), "", " " & .host_mask) & vbCrLf)
                If Not String.IsNullOrEmpty(.client_identifier) Then sb.Append("   client-identifier " & .client_identifier & vbCrLf)
                If .default_routers IsNot Nothing Then
                    Dim routers As String = String.Join(" ", .default_routers.Where(Function(a) Not String.IsNullOrEmpty(a)))
                    If routers <> "" Then sb.Append("   default-router " & routers & vbCrLf)
                End If
                If Not String.IsNullOrEmpty(.dns_server) Then sb.Append("   dns-server " & .dns_server & vbCrLf)
                If Not String.IsNullOrEmpty(.domain_name) Then sb.Append("   domain-name " & .domain_name & vbCrLf)
                If Not String.IsNullOrEmpty(.netbios_name_server) Then sb.Append("   netbios-name-server " & .netbios_name_server & vbCrLf)
                If .import_all Then sb.Append("   import all" & vbCrLf)
                If .is_infinite Then
                    sb.Append("   lease infinite" & vbCrLf)
                ElseIf .lease IsNot Nothing AndAlso (.lease(0) <> 1 OrElse .lease(1) <> 0 OrElse .lease(2) <> 0) AndAlso (.lease(0) <> 0 OrElse .lease(1) <> 0 OrElse .lease(2) <> 0) Then
                    sb.Append("   lease " & .lease(0) & " " & .lease(1) & " " & .lease(2) & vbCrLf)
                End If
                sb.Append("!" & vbCrLf)
            End With
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' "vlan N" blocks of a switch in VTP transparent mode (in server and client mode the VLANs are
    ''' kept in the VLAN database, not in the running configuration). VLAN 1 is not written, and a
    ''' name only when it differs from the default VLANnnnn.
    ''' </summary>
    Friend Function RunningConfigVlans(ByRef r As router_type) As String
        Dim sb As New StringBuilder
        If Microsoft.VisualBasic.Left(UCase(r.Device_Type), 6) <> "SWITCH" OrElse r.Switch.vtp_mode <> "Transparent" OrElse r.Switch.vlans Is Nothing Then Return ""
        For i As Integer = 1 To r.Switch.Vlan_number_of
            With r.Switch.vlans(i)
                If .vlan_number <= 1 Then Continue For
                sb.Append("vlan " & .vlan_number & vbCrLf)
                If Not String.IsNullOrEmpty(.vlan_name) AndAlso .vlan_name <> "VLAN" & Format(.vlan_number, "0000") Then sb.Append(" name " & .vlan_name & vbCrLf)
                sb.Append("!" & vbCrLf)
            End With
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The EIGRP processes: each named process ("router eigrp NAME") through the address-family
    ''' writer of EigrpRouting.ConfigWriter, then each autonomous system configured in the classic
    ''' form ("router eigrp AS", "ipv6 router eigrp AS") as its address family writes it.
    ''' </summary>
    Friend Function RunningConfigEigrp(ByRef r As router_type) As String
        Dim sb As New StringBuilder
        If r.rtr.eigrp_AS Is Nothing Then Return ""
        Dim named As New List(Of EigrpRouting.IRouterConfigurator)
        If r.rtr.eigrp_named_configurations IsNot Nothing Then
            For Each process As EigrpRouting.RoutingProcess In r.rtr.eigrp_named_configurations
                sb.Append("router eigrp " & process.Name & vbCrLf)
                sb.Append(" !" & vbCrLf)
                For Each family As EigrpRouting.IRouterConfigurator In process.AddressFamilies
                    named.Add(family)
                    Dim index As Integer = r.rtr.eigrp_AS.IndexOf(family)
                    If index >= 0 Then sb.Append(EigrpRouting.ConfigWriter.FormatProcessConfig(r, New EigrpRouting.EigrpProcessView(r, index)))
                Next
                sb.Append("!" & vbCrLf)
            Next
        End If
        For index As Integer = 0 To r.rtr.eigrp_AS.Count - 1
            If named.Contains(r.rtr.eigrp_AS(index)) Then Continue For
            sb.Append(r.rtr.eigrp_AS(index).GetConfigLine(r, index))
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The "router bgp" block, written by the BGP process's own configuration writer.
    ''' </summary>
    Friend Function RunningConfigBgp(ByRef r As router_type) As String
        If r.rtr.BgpProcess Is Nothing Then Return ""
        Dim output As New Api.ConfigBuilder
        r.rtr.BgpProcess.GetOutputBuilderFactory().GetDefaultRoute().WriteRoutes(output)
        Return output.ToString().TrimStart(ControlChars.Cr, ControlChars.Lf) & vbCrLf & "!" & vbCrLf
    End Function

    ''' <summary>
    ''' The access lists: with pNumbered False the named ones as "ip access-list standard|extended
    ''' NAME" blocks, with pNumbered True the numbered ones as "access-list N" lines, each list's
    ''' remarks before its entries. The entry text is the line as stored when it was configured.
    ''' </summary>
    Friend Function RunningConfigAccessLists(ByRef r As router_type, ByVal pNumbered As Boolean) As String
        Dim sb As New StringBuilder
        If r.access_lists Is Nothing Then Return ""
        For Each acl As AccessList In r.access_lists
            If IsNumeric(acl.AclName) <> pNumbered Then Continue For
            If pNumbered Then
                For i As Integer = 1 To r.access_list_remarks_num_of
                    If CStr(r.access_list_remarks(i).acl_number) = acl.AclName Then sb.Append("access-list " & acl.AclName & " remark " & r.access_list_remarks(i).Text & vbCrLf)
                Next
                For Each entry As AccessListEntry In acl.Entries
                    sb.Append("access-list " & acl.AclName & " " & entry.FullList & vbCrLf)
                Next
            Else
                sb.Append("ip access-list " & If(acl.AclRemark = "EXTENDED", "extended ", "standard ") & acl.AclName & vbCrLf)
                For Each entry As AccessListEntry In acl.Entries
                    sb.Append(" " & entry.FullList & vbCrLf)
                Next
            End If
        Next
        If sb.Length > 0 Then sb.Append("!" & vbCrLf)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The IPv4 prefix lists through PrefixFilters.PrefixListFormatter.
    ''' </summary>
    Friend Function RunningConfigPrefixLists(ByRef r As router_type) As String
        Dim sb As New StringBuilder
        If r.IPv4PrefixLists Is Nothing Then Return ""
        For Each prefixList As PrefixFilters.IPv4PrefixList In r.IPv4PrefixLists
            sb.Append(PrefixFilters.PrefixListFormatter.FormatConfig(prefixList))
        Next
        If sb.Length > 0 Then sb.Append("!" & vbCrLf)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The route maps, one block per entry through RouteFilters.RouteMapFormatter.
    ''' </summary>
    Friend Function RunningConfigRouteMaps(ByRef r As router_type) As String
        Dim sb As New StringBuilder
        If r.RouteMaps Is Nothing Then Return ""
        For Each map As RouteFilters.RouteMap In r.RouteMaps
            For Each entry As RouteFilters.IRouteOptions In map.EntryList
                sb.Append(RouteFilters.RouteMapFormatter.ToConfigText(entry).TrimStart(ControlChars.Cr, ControlChars.Lf) & vbCrLf & "!" & vbCrLf)
            Next
        Next
        Return sb.ToString()
    End Function

End Module
End Namespace
