Option Strict Off
Option Explicit On

Namespace nsEngine
Partial Module newswitch

    ''' <summary>
    ''' Writes a VLAN list the way the switch shows it: numbers sorted and without repeats, runs
    ''' of three or more as "first-last", e.g. "5,1-3,,3,10,11" gives "1-3,5,10,11". Ranges in the
    ''' input are expanded first; blank and non-numeric items are dropped.
    ''' </summary>
    Public Function Create_Pretty_Vlan_List(ByVal vlanlist As String) As String
        Dim numbers As New SortedSet(Of Integer)
        For Each item As String In Split(If(vlanlist, ""), ",")
            Dim token As String = Trim(item)
            Dim bounds() As String = Split(token, "-")
            Dim first, last As Integer
            If bounds.Length = 2 AndAlso Integer.TryParse(Trim(bounds(0)), first) AndAlso Integer.TryParse(Trim(bounds(1)), last) Then
                For n As Integer = first To last
                    numbers.Add(n)
                Next
            ElseIf Integer.TryParse(token, first) Then
                numbers.Add(first)
            End If
        Next

        Dim parts As New List(Of String)
        Dim values As List(Of Integer) = numbers.ToList()
        Dim i As Integer = 0
        Do While i < values.Count
            Dim j As Integer = i
            Do While j + 1 < values.Count AndAlso values(j + 1) = values(j) + 1
                j += 1
            Loop
            If j - i >= 2 Then
                parts.Add(values(i) & "-" & values(j))
            Else
                For k As Integer = i To j
                    parts.Add(CStr(values(k)))
                Next
            End If
            i = j + 1
        Loop
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Creates VLAN pVlanNumber on the active switch, named pVlanName or "VLANnnnn" when no name
    ''' is given, keeping the VLAN table in number order; an existing VLAN only takes a new name.
    ''' </summary>
    Public Sub add_vlan(ByVal pVlanNumber As String, ByVal pVlanName As String)
        Dim number As Integer
        If Not Integer.TryParse(Trim(pVlanNumber), number) OrElse number < 1 OrElse number > 4094 Then Exit Sub
        With temp_router.Switch
            If .vlans Is Nothing Then ReDim .vlans(15)
            For i As Integer = 1 To .Vlan_number_of
                If .vlans(i).vlan_number = number Then
                    If Not String.IsNullOrEmpty(pVlanName) Then .vlans(i).vlan_name = pVlanName
                    Exit Sub
                End If
            Next
            .Vlan_number_of += 1S
            If UBound(.vlans) < .Vlan_number_of Then ReDim Preserve .vlans(.Vlan_number_of)
            .vlans(.Vlan_number_of).vlan_number = CShort(number)
            .vlans(.Vlan_number_of).vlan_name = If(String.IsNullOrEmpty(pVlanName), "VLAN" & Format(number, "0000"), pVlanName)
            Sort_Vlans(.vlans, .Vlan_number_of)
        End With
    End Sub

    ''' <summary>
    ''' "show power inline" of the active switch: the power budget and one line per FastEthernet
    ''' port. No powered device is ever attached in the simulation, so every port is off and draws
    ''' nothing, and a shut port is shown with admin state off.
    ''' </summary>
    Public Function Show_Power_Inline() As String
        Const Budget As String = "370.0"
        Dim sb As New Text.StringBuilder(vbCrLf)
        sb.Append("Available:" & Budget & "(w)  Used:0.0(w)  Remaining:" & Budget & "(w)" & vbCrLf & vbCrLf)
        sb.Append("Interface Admin  Oper       Power   Device              Class Max" & vbCrLf)
        sb.Append("                            (Watts)                            " & vbCrLf)
        sb.Append("--------- ------ ---------- ------- ------------------- ----- ----" & vbCrLf)
        For i As Integer = 1 To temp_router.number_of_interfaces
            With temp_router.interface(i)
                If Not .interface_name_pretty.StartsWith("FastEthernet", StringComparison.OrdinalIgnoreCase) Then Continue For
                sb.Append(String.Format("{0,-10}{1,-7}{2,-11}{3,-8}{4,-20}{5,-6}{6}", getInterfaceNameShort(.interface_name_pretty, 2), If(.shutdown_state, "off", "auto"), "off", "0.0", "n/a", "n/a", "15.4") & vbCrLf)
            End With
        Next
        Return sb.ToString()
    End Function

End Module
End Namespace
