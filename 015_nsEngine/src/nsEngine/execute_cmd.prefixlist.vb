Namespace nsEngine
''' <summary>IPv4 prefix lists: "ip prefix-list" and "show ip prefix-list".</summary>
Partial Module execute_cmd

    ''' <summary>
    ''' ip prefix-list NAME [seq N] permit|deny A.B.C.D/LEN [ge N] [le N], ip prefix-list NAME
    ''' description TEXT; the "no" forms remove the entry or the description, "no ip prefix-list
    ''' NAME" the whole list.
    ''' </summary>
    Private Function Ip_Prefix_List() As Boolean
        Dim name As String = curr.cmds_with_case(3)
        If name = "" Or temp_router.IPv4PrefixLists Is Nothing Then Return False
        Dim list As PrefixFilters.IPv4PrefixList = PrefixFilters.FindPrefixListByName(temp_router.IPv4PrefixLists, name)
        If curr.foundcmds(4) = "" Then
            If Not curr.a_NO_command Then Return False
            If list IsNot Nothing Then temp_router.IPv4PrefixLists.Remove(list)
            Return True
        End If
        If list Is Nothing Then
            If curr.a_NO_command Then Return True
            list = New PrefixFilters.IPv4PrefixList(name)
            temp_router.IPv4PrefixLists.Add(list)
        End If
        If curr.foundcmds(4) = "description" Then
            list.ConfigureDescription(New PrefixFilters.DescriptionParameters With {.Negated = curr.a_NO_command, .Description = Rest_Of_Line(5)})
            Return True
        End If
        Dim at As Integer = 4
        Dim entry As New PrefixFilters.PrefixEntryParameters With {.Negated = curr.a_NO_command}
        If curr.foundcmds(4) = "seq" And IsNumeric(curr.cmds(5)) Then
            entry.SequenceNumber = CInt(curr.cmds(5))
            at = 6
        End If
        Dim prefix() As String = Split(curr.cmds(at + 1), "/")
        If UBound(prefix) <> 1 OrElse Not Ip_Routines.Is_Ip_Valid(prefix(0)) OrElse Not IsNumeric(prefix(1)) Then
            Invalid_Input()
            Return True
        End If
        entry.Network = New IPv4Address(prefix(0))
        entry.Length = CInt(prefix(1))
        For i As Integer = at + 2 To at + 4 Step 2
            If curr.foundcmds(i) = "ge" Then entry.MinimumPrefix = CInt(Val(curr.cmds(i + 1)))
            If curr.foundcmds(i) = "le" Then entry.MaximumPrefix = CInt(Val(curr.cmds(i + 1)))
        Next
        Dim done As Boolean
        If curr.foundcmds(at) = "permit" Then
            done = list.ConfigurePrefixToForward(entry)
        ElseIf curr.foundcmds(at) = "deny" Then
            done = list.ConfigurePrefixToReject(entry)
        Else
            Return False
        End If
        If Not done And Not curr.a_NO_command Then Invalid_Input()
        Return True
    End Function

    ''' <summary>show ip prefix-list [detail | summary] [NAME].</summary>
    Private Function Show_Ip_Prefix_List() As String
        Dim at As Integer = If(curr.foundcmds(4) = "detail" Or curr.foundcmds(4) = "summary", 5, 4)
        Dim lists As New List(Of PrefixFilters.IPrefixList)
        If temp_router.IPv4PrefixLists IsNot Nothing Then lists.AddRange(temp_router.IPv4PrefixLists)
        If curr.cmds(at) <> "" Then lists.RemoveAll(Function(l) l.Name <> curr.cmds_with_case(at))
        If lists.Count = 0 Then Return ""
        Select Case curr.foundcmds(4)
            Case "detail"
                Return PrefixFilters.FormatDetail(lists) & vbCrLf
            Case "summary"
                Return PrefixFilters.FormatHeader(lists) & vbCrLf
            Case Else
                Return PrefixFilters.FormatSummary(lists) & vbCrLf
        End Select
    End Function

End Module
End Namespace
