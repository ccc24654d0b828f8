Namespace nsEngine
Partial Module Route_Summarization

    Public Sub Remove_Auto_Summaries(ByRef router As router_type, ByRef Protocol As String)
        '------------------------------------------------------------------------
        'Function will Remove any and all auto-summaries from local databases
        'of a given protocol . 
        'Return: Nothing
        '------------------------------------------------------------------------
        Dim x As Short
        Dim y, z As Integer
        Dim End_Of_Summary_Array As Short
        Dim Num_Of_Summaries_Removed As Short

        ' With On Error Resume Next, a failing statement is skipped and the loop goes on with the
        ' next one.
        On Error Resume Next

        ' Protocol is passed by reference, so the caller's value is lowercased too and "eigrp" or
        ' "rip" is replaced by its letter. Other names stay lowercased.
        Protocol = LCase(Protocol)
        If Protocol = "eigrp" Then
            Protocol = "D"
        ElseIf Protocol = "rip" Then
            Protocol = "R"
        End If

        ' Interfaces and summary entries are counted from 1, so slot 0 of each summary array is
        ' never checked.
        For x = 1 To router.number_of_interfaces
            Num_Of_Summaries_Removed = 0

            If router.interface(x).Summaries Is Nothing Then
                End_Of_Summary_Array = 0
            Else
                Select Case UBound(router.interface(x).Summaries)
                Case Else
                    End_Of_Summary_Array = UBound(router.interface(x).Summaries)
                End Select
            End If

            For y = 1 To End_Of_Summary_Array
                If y > End_Of_Summary_Array - Num_Of_Summaries_Removed Then Exit For

                If router.interface(x).Summaries(y).autoSummary = True Then
                    If router.interface(x).Summaries(y).Protocol = Protocol Then
                        ' Removing an entry shifts every later entry down one place. The array is
                        ' trimmed once per interface afterwards.
                        For z = y To UBound(router.interface(x).Summaries) - 1
                            router.interface(x).Summaries(z) = router.interface(x).Summaries(z + 1)
                        Next z
                        Num_Of_Summaries_Removed = Num_Of_Summaries_Removed + 1
                        y = y - 1
                    End If
                End If

            Next y

            If End_Of_Summary_Array > 0 Then
                ' For example, an upper bound of 5 with 2 removals is shrunk to 3.
                ReDim Preserve router.interface(x).Summaries(End_Of_Summary_Array - Num_Of_Summaries_Removed)
            End If

        Next x

    End Sub


    ''' <summary>
    ''' If omitted, autoSummary arrives as False and metric and Num_Of_Children arrive as 0.
    ''' </summary>
    Public Function Add_Summary_To_Interface(ByRef SummaryArray() As interface_summary, ByRef ip As String, ByRef Mask As String, ByRef Protocol As String, ByRef router As router_type, Optional ByRef AS_Number As String = "0", Optional ByRef autoSummary As Boolean = Nothing, Optional ByRef metric As Integer = Nothing, Optional ByRef Num_Of_Children As Integer = Nothing) As Boolean
        '----------------------------------------------------------------
        'Function will Add a summary to the passed summary array
        '----------------------------------------------------------------
        Dim x, count As Integer
        Dim Protocol_Letter As String = String.Empty

        'First before we add the summary to the array we must make sure that we will
        'not be adding a summary of another direct summary. Routers are allowed to
        'summarize other summaries as long as it is not itself. The first level of
        'summaries are considered static directs, as far as summarization goes. For 
        'Example: A Class A directly connected network of 12.0.0.0/8 may only be 
        'summarized by a summary of either class A,B,C. It may not be summarized by
        'a summary of any of its subnets created by entering custom summaries. The
        'are automatically added as static directs which can not be summarized. 
        'This applies to same-protocol summarization only. Cross protocol summarization
        'is not restricted in this way.

        On Error Resume Next

        ' Any protocol other than "rip" or "eigrp" gets an empty letter.
        If Protocol = "rip" Then
            Protocol_Letter = "R"
        ElseIf Protocol = "eigrp" Then
            Protocol_Letter = "D"
        End If

        ' AS_Number is passed by reference, so the caller's value is rewritten as the converted
        ' integer text. Text that CInt cannot read fails, and the assignment is skipped under
        ' Resume Next.
        AS_Number = CInt(AS_Number)
        For count = 1 To UBound(SummaryArray)
            ' Error 9 is a subscript out of range, raised when the array has not been allocated
            ' yet.
            If Err.Number = 9 Then Exit For
            ' If an entry with the same subnet, protocol letter and AS number already exists,
            ' nothing is added and False is returned.
            If SummaryArray(count).ip = Return_IP_Subnet(ip, Mask) Then
                If SummaryArray(count).Protocol = Protocol_Letter Then
                    If SummaryArray(count).AS_Number = AS_Number Then GoTo Already_Summary
                End If
            End If
        Next count

        ReDim Preserve SummaryArray(UBound(SummaryArray) + 1)

        ' For an unallocated array the grow above also fails, so the array is created with its
        ' first used slot at index 1.
        If Err.Number = 9 Then
            ReDim Preserve SummaryArray(1)
        End If

        On Error GoTo Problem

        x = UBound(SummaryArray)

        With SummaryArray(x)
            .autoSummary = autoSummary
            .ip = Return_IP_Subnet(ip, Mask)
            .Protocol = Protocol_Letter
            .Mask = Mask
            .metric = metric
            .AS_Number = CInt(AS_Number)
            If .Num_Of_Children > 0 Then
                .Enabled = True
            End If
        End With

        ' Children are collected before the properties are set, because the properties are copied
        ' from the lowest-metric child.
        Call Collect_Child_Routes(SummaryArray(x), router)
        ' The outgoing interface comes from the router's current interface number, not from
        ' SummaryArray.
        Call Set_Summary_Route_Properties(SummaryArray(x), router, router.current_interface_number)

        Add_Summary_To_Interface = True

        Exit Function
Already_Summary:
        Add_Summary_To_Interface = False
        Exit Function
Problem:
        Add_Summary_To_Interface = False
    End Function


    Public Function Summary_Major_Net_Already_Exists(ByRef SummaryArray() As interface_summary, ByRef ip As String) As String
        '------------------------------------------------------------------------
        '   This function searches through a given routers interface summaries
        '   and returns the summary if found that covers ip for the given cli
        'for auto summaries
        '   Return: the summary as ip/slash, or an empty string if none is found
        '------------------------------------------------------------------------
        Dim x As Integer

        Summary_Major_Net_Already_Exists = ""

        On Error Resume Next

        ' LBound is used here, so slot 0 is included if the array has one.
        For x = LBound(SummaryArray) To UBound(SummaryArray)
            If Err.Number = 9 Then
                Summary_Major_Net_Already_Exists = ""
                Exit Function
            End If
            ' From here on, any error jumps to No_Summary and returns an empty string.
            On Error GoTo No_Summary
            ' Matching uses only the classful network, and the scan does not stop, so the last
            ' matching entry is returned.
            If get_classful_network(SummaryArray(x).ip) = get_classful_network(ip) Then
                Summary_Major_Net_Already_Exists = SummaryArray(x).ip & "/" & Return_Subnet_Slash(SummaryArray(x).Mask)
            End If
        Next x

        Exit Function
No_Summary:
        Summary_Major_Net_Already_Exists = ""
    End Function


    Public Function Summary_Mask_Is_Supernet(ByRef ip As String, ByRef Mask As String) As Boolean
        Dim Subnet_Class As String
        Dim Subnet_Class_Real_Slash, Summary_Mask As Short

        Summary_Mask_Is_Supernet = False

        Subnet_Class = Return_Class(get_classful_network(ip))
        Summary_Mask = Return_Subnet_Slash(Mask)

        Select Case Subnet_Class
        Case "A"
            Subnet_Class_Real_Slash = 8
        Case "B"
            Subnet_Class_Real_Slash = 16
        Case "C"
            Subnet_Class_Real_Slash = 24
        End Select

        ' For example, a class B network has a classful length of 16, so a /12 summary is a
        ' supernet and a /16 is not. Classes other than A, B and C leave the length at 0 and never
        ' count.
        If Summary_Mask < Subnet_Class_Real_Slash Then
            Summary_Mask_Is_Supernet = True
        End If

    End Function


    Public Function Is_Route_Child_Of_Summary(ByRef Summary As interface_summary, ByRef route As routing_table_mail_type, ByRef router As router_type) As Boolean
        '-------------------------------------------------------------------------
        'Fucntion will determine of the given route is a route that is contained
        'within the passed summary. This is used to break away from stupid
        'classful summarization that Cisco does. Routes are compared using their
        'classful version. Example network 100.2.2.2/8 and 100.3.2.2/8 would
        'have 2 separate summary routes even thoug they match up within the same
        'classful address.
        '-------------------------------------------------------------------------
        Dim X As Short
        Dim is_a_child_route As Boolean
        Dim route_classful_network As String

        Try

            Is_Route_Child_Of_Summary = False
            route_classful_network = get_classful_network(route.route)

            ' Only RIP ("R") and IS-IS (a protocol starting with "i") summaries can make a route a
            ' candidate. RIP also requires the route's classful network to be among the configured
            ' RIP networks.
            If Summary.Protocol = "R" Then
                For X = 1 To router.rtr.rip_number_of_networks
                    If router.rtr.rip_networks(X) = get_classful_network(route.route) Then
                        is_a_child_route = True
                    End If
                Next X
            End If

            If Left(Summary.Protocol, 1) = "i" Then
                If router.rtr.isis_enabled = True Then
                    is_a_child_route = True
                End If
            End If

            ' A child needs a prefix at least as long as the summary's and an address inside the
            ' summary. An equal length is accepted.
            If is_a_child_route = True Then
                'This confirms that this route is infact a lower subnet of the
                'current summary that is passed to it.
                If route.Mask >= Return_Subnet_Slash(Summary.Mask) Then
                    If Is_IP_Covered_In_subnet(route.route, Summary.ip, Summary.Mask) = True Then
                        Is_Route_Child_Of_Summary = True
                    End If
                End If
            End If

        Catch ex As Exception
            NetSimLogError("Route_Summarization::Is_Route_Child_Of_Summary()", ex.ToString)
            Is_Route_Child_Of_Summary = False
        End Try
    End Function


    Public Sub Set_Summary_Route_Properties(ByRef Summary As interface_summary, ByRef router As router_type, ByRef interface_number As Object)
        Dim X As Integer
        Dim lowest_metric As Integer
        Dim lowest_metric_pointer As Short = 0

        Try

            ' The RIP, EIGRP and IS-IS branches apply the same lowest-metric choice. Any other
            ' protocol leaves the pointer at 0.
            Select Case Left(Summary.Protocol, 1)
            Case "R"
                'If an RIP summary has child routes then follow the below actions
                If Summary.Num_Of_Children > 0 Then

                    'The first child here is always the Lowest metric route.
                    lowest_metric = Summary.child_routes(1).metric1

                    ' The >= test lets a later child with an equal metric win, so among ties the
                    ' highest index is used.
                    For X = 1 To Summary.Num_Of_Children

                        'Althoug we already have set the value, it may still be
                        'the lowest metric value in which case we will leave 
                        'The pointer to 1
                        If lowest_metric >= Summary.child_routes(X).metric1 Then
                            lowest_metric = Summary.child_routes(X).metric1
                            lowest_metric_pointer = X
                        End If

                    Next X

                End If
            Case "D"
                If Summary.Num_Of_Children > 0 Then

                    lowest_metric = Summary.child_routes(1).metric1

                    For X = 1 To Summary.Num_Of_Children
                        If lowest_metric >= Summary.child_routes(X).metric1 Then
                            lowest_metric = Summary.child_routes(X).metric1
                            lowest_metric_pointer = X
                        End If
                    Next X

                End If

            Case "i"
                If Summary.Num_Of_Children > 0 Then

                    lowest_metric = Summary.child_routes(1).metric1

                    For X = 1 To Summary.Num_Of_Children
                        If lowest_metric >= Summary.child_routes(X).metric1 Then
                            lowest_metric = Summary.child_routes(X).metric1
                            lowest_metric_pointer = X
                        End If
                    Next X

                End If

            End Select

            ' With no children, the admin distance, age and metric keep their earlier values.
            If lowest_metric_pointer > 0 Then
                With Summary.child_routes(lowest_metric_pointer)
                    Summary.route_properties.admin_distance = .admin_distance
                    Summary.route_properties.age_timer = .age_timer
                    ' A child metric of 1 gives the summary a metric of 0. Any other metric is
                    ' copied as is, so 3 stays 3.
                    If .metric1 = 1 Then
                        Summary.route_properties.metric1 = .metric1 - 1
                    Else
                        Summary.route_properties.metric1 = .metric1
                    End If
                End With
            End If

            ' Route, mask and protocol are set whether or not any child exists.
            Summary.route_properties.route = Summary.ip
            Summary.route_properties.Mask = Return_Subnet_Slash(Summary.Mask)
            Summary.route_properties.Protocol = Summary.Protocol

            ' IS-IS summaries get no outgoing interface. Other summaries go out the given
            ' interface, with that interface's own address as next hop.
            If Left(Summary.Protocol, 1) <> "i" Then
                Summary.route_properties.outgoing_interface = router.interface(interface_number).interface_name_pretty
                Summary.route_properties.outgoing_interface_ip = router.interface(interface_number).ip_Address
                Summary.route_properties.outgoing_interface_number = interface_number
                Summary.route_properties.next_hop = router.interface(interface_number).ip_Address

            End If

        Catch ex As Exception
            NetSimLogError("Route_Summarization::Set_Summary_Route_Properties()", ex.ToString)
        End Try
    End Sub


    Public Function is_Route_Child_of_Isis_Summary(ByRef route As routing_table_mail_type, ByRef router As router_type) As Boolean
        '-------------------------------------------------------------------------
        'Fucntion will determine of the passed route is a child of one of the
        'summaries contained within the local isis database.
        '-------------------------------------------------------------------------
        Dim X, Y As Integer

        For X = 1 To router.rtr.isis_summary_num_of
            If router.rtr.isis_Summary(X).Num_Of_Children > 0 Then
                For Y = 1 To router.rtr.isis_Summary(X).Num_Of_Children
                    ' Only the route address is compared, not the mask. False is returned when no
                    ' summary lists the route.
                    If route.route = router.rtr.isis_Summary(X).child_routes(Y).route Then
                        Return True
                    End If
                Next Y
            End If
        Next X

    End Function


    ''' <summary>
    ''' Omitting autoSummary makes it False, so by default the search is for a manual summary.
    ''' </summary>
    Public Function Is_Route_Child_of_Int_Summary(ByRef route As routing_table_mail_type, ByRef router As router_type, ByRef InterfaceNumber As Short, Optional ByRef autoSummary As Boolean = Nothing) As Boolean
        '-------------------------------------------------------------------------
        'Fucntion will determine of the given route is a route that is contained
        'within the passed summary. If it is then it will check if the summary is
        'a manual or auto-summary. It will return true only if the mode of summary is the same
        'as the passed mode. If it does match is will return false.
        '-------------------------------------------------------------------------
        Dim x, TotalSummariesForInt As Short
        Dim y, TotalChildrenForSummary As Short

        On Error Resume Next

        Is_Route_Child_of_Int_Summary = False

        'Lets check to see if even any summaries are configured on the interface
        If router.interface(InterfaceNumber).Summaries Is Nothing Then
            Exit Function
        End If

        'Total amount of active summary routes we have to check for.
        TotalSummariesForInt = UBound(router.interface(InterfaceNumber).Summaries)

        For x = 1 To TotalSummariesForInt

            'Before we can loop through the children of the current sum we
            'will need to make sure it actually has any 
            If router.interface(InterfaceNumber).Summaries(x).Num_Of_Children > 0 Then
                TotalChildrenForSummary = router.interface(InterfaceNumber).Summaries(x).Num_Of_Children
            Else
                GoTo SkipToNextSummary
            End If

            ' Children are compared by route address only.
            For y = 1 To TotalChildrenForSummary
                'We have our route and the children of the current summary being
                'checked so just see of the route we are checking in the locals
                'routing table matches up with a child of the summary passed.
                If route.route = router.interface(InterfaceNumber).Summaries(x).child_routes(y).route Then

                    'Lets check to see if the caller cares about it being auto or 
                    'not auto-manual. We will return true only if the summary mode 
                    'of the found parent is equal to the variable autoSummary. if 
                    'autoSummary is true then we are checking for an auto summary
                    'and will return true only if the parent is auto summary.
                    'Else we check for manual which is false.
                    If autoSummary = True Then
                        If router.interface(InterfaceNumber).Summaries(x).autoSummary = False Then
                            Is_Route_Child_of_Int_Summary = False
                        Else
                            Is_Route_Child_of_Int_Summary = True
                        End If
                    Else
                        If router.interface(InterfaceNumber).Summaries(x).autoSummary = True Then
                            Is_Route_Child_of_Int_Summary = False
                        Else
                            Is_Route_Child_of_Int_Summary = True
                        End If
                    End If
                    ' The first summary that lists the route decides the result. When its mode
                    ' differs from autoSummary, False is returned and the other summaries are not
                    ' checked.
                    Exit Function
                End If
            Next y
SkipToNextSummary:
        Next x

    End Function


    Public Function Is_Route_An_Active_Summary(ByRef route As routing_table_mail_type, ByRef router As router_type) As Boolean

        '-------------------------------------------------------------------------
        'This function will Determine if the given route is a currently
        'active aggreagate route on any of the given routers interfaces
        'This should only be called when creating SIA's or CQ updates.
        '-------------------------------------------------------------------------
        Dim x, z As Short
        Dim y As Integer

        On Error Resume Next

        Is_Route_An_Active_Summary = False

        For x = 1 To router.number_of_interfaces

            If router.interface(x).Summaries Is Nothing Then GoTo skip_to_next

            For y = 1 To UBound(router.interface(x).Summaries)
                If router.interface(x).Summaries(y).Num_Of_Children > 0 Then
                    ' An active summary must match both the route address and the mask.
                    If router.interface(x).Summaries(y).route_properties.route = route.route Then
                        If router.interface(x).Summaries(y).route_properties.Mask = route.Mask Then
                            Is_Route_An_Active_Summary = True
                            Exit Function
                        Else
                            Continue For
                        End If
                    End If
                Else
                    Continue For
                End If
            Next y

skip_to_next:

        Next

    End Function

    Public Function is_Route_An_Active_Isis_Summary(ByRef route As routing_table_mail_type, ByRef router As router_type) As Boolean
        '-------------------------------------------------------------------------
        'Function will search all isis summary entries for one matching the
        'passed route and if it has child routes. If it matches the route
        'and has children then it will return true, else false.
        '-------------------------------------------------------------------------
        Dim X As Short

        is_Route_An_Active_Isis_Summary = False

        For X = 1 To router.rtr.isis_summary_num_of
            If router.rtr.isis_Summary(X).Num_Of_Children > 0 Then
                ' Only the route address is compared, not the mask, and only summaries with
                ' children count.
                If router.rtr.isis_Summary(X).route_properties.route = route.route Then
                    is_Route_An_Active_Isis_Summary = True
                End If
            End If
        Next X
    End Function

End Module
End Namespace
