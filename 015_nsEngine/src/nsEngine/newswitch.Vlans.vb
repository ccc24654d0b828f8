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

End Module
End Namespace
