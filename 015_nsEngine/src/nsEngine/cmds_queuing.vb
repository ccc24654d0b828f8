Namespace nsEngine
''' <summary>
''' Queuing state lives on the router in 1-based arrays with index 0 unused. The num_of_* counts
''' give the used length, and an array may be longer than its count.
''' </summary>
Module cmds_queuing

    ''' <summary>
    ''' Handles the class-map command in mode 4, which creates, edits or removes a map and then
    ''' enters mode 20. It also handles match lines typed in mode 20.
    ''' </summary>
    Function Class_Map_Cmd(ByRef curr As curr_type)

        ' With On Error Resume Next, a runtime error here, or one raised unhandled in a called
        ' sub, continues at the next statement without any message.
        On Error Resume Next
        Select Case temp_router.mode
            Case GlobMode 'class-map
                'remove class map config here.
                Dim classMapName As String
                ' A third word means the second word is match-any or match-all and the name
                ' follows it. Example: "class-map match-any VOICE" versus "class-map VOICE".
                ' cmds_with_case keeps the name as the user typed it.
                If curr.cmds(3) <> "" Then
                    classMapName = curr.cmds_with_case(3)
                Else
                    classMapName = curr.cmds_with_case(2)
                End If

                If curr.a_NO_command Then
                    'remove event type match class map.
                    If curr.foundcmds(2) = "match-any" Then
                        Remove_Class_Map("any", classMapName, temp_router)
                    Else
                        Remove_Class_Map("all", classMapName, temp_router)
                    End If
                Else
                    ' create the class map, if the id already exists, edit the class map instead of creating one.
                    'now see if we are setting or adding  a new Class Map.
                    If curr.foundcmds(2) = "match-any" Then
                        Edit_Class_Map("any", classMapName, temp_router)
                    Else
                        ' Without match-any, including a bare "class-map NAME", the map is stored
                        ' as match-all.
                        Edit_Class_Map("all", classMapName, temp_router)
                    End If
                    'change prompt to include class map.
                    If classMapName <> "class-default" Then
                        temp_router.mode = CmapMode
                        ' Match lines typed in mode 20 go to the map whose index Edit_Class_Map left
                        ' in curr_cmap_index.
                        temp_router.curr_prompt = prompts(CmapMode)
                    End If
                End If

            Case CmapMode 'class-map config
                If curr.a_NO_command Then
                    Select Case curr.foundcmds(1)
                        Case "match"

                    End Select
                Else
                    Select Case curr.foundcmds(1)
                        Case "match"
                            ' Add_Cmap_Match reads the words from curr and writes into the class
                            ' map at curr_cmap_index.
                            Add_Cmap_Match(curr, temp_router)
                        Case "rename"


                        Case "description"

                    End Select
                End If


        End Select

    End Function

    ''' <summary>
    ''' Removes a global class map by name, ignoring case, and shifts later maps down one place.
    ''' Every class map id shown after it, which is the array index, drops by one. The Match
    ''' argument is not used. A name that is not found changes nothing.
    ''' </summary>
    Sub Remove_Class_Map(ByRef Match As String, ByRef mapName As String, ByRef theRouter As router_type)

        Dim cmap_index As Int16 = GetClassMapIndex(mapName, theRouter.Queuing.class_maps, theRouter.Queuing.num_of_cmaps)
        Dim MapExists As Boolean 'flag to determine if map exists.
        If cmap_index > 0 Then
            MapExists = True
        End If

        If MapExists Then
            Dim x As Int16 'worker variable.
            Dim matchIndex As Integer

            'the map exists, remove it.
            'remove the map and re-shuffle the remaining mapss and update cmd_index
            For x = cmap_index To theRouter.Queuing.num_of_cmaps - 1

                theRouter.Queuing.class_maps(x) = theRouter.Queuing.class_maps(x + 1)

            Next 'x
            ' The array is not shrunk here. After the For loop, x is one past the loop's last
            ' value, which is the old last slot, now a repeat of the map shifted below it. When
            ' the removed map was the last one, the loop does not run and x is already that slot.
            ' The next ReDim Preserve in Edit_Class_Map trims the slot.
            theRouter.Queuing.num_of_cmaps -= 1

            'I think it is safe to clear this one.
            theRouter.Queuing.class_maps(x).Description = ""
            theRouter.Queuing.class_maps(x).map_name = ""
            theRouter.Queuing.class_maps(x).match_any_all = ""
            theRouter.Queuing.class_maps(x).num_of_matches = 0
            ' The copy above leaves this slot sharing its Match array with the map below it, so
            ' the slot gets an array of its own before it is cleared.
            ReDim theRouter.Queuing.class_maps(x).Match(64)
            ' This loop relies on Match having indexes 0 to 64.
            For matchIndex = 0 To 64
                theRouter.Queuing.class_maps(x).Match(matchIndex).match_what = ""
            Next

        End If
    End Sub

    ''' <summary>
    ''' Creates a global class map, or reuses one with the same name (ignoring case) and changes
    ''' only its match-any or match-all setting. The existing matches stay. class-default is refused
    ''' with a message, and curr_cmap_index is then left as it was.
    ''' </summary>
    Sub Edit_Class_Map(ByRef Match As String, ByRef mapName As String, ByRef theRouter As router_type)
        'the class map does not exists and the Current CLass Map ID is not assigned
        'already.  This should indicate we are creating a new Class Map
        '_______________________________________________
        'IF ALL ELSE FAILS, CREATE A NEW PMAP
        '_______________________________________________
        Dim cmap_index As Int16
        Dim MapExists As Boolean 'flag to determine if map exists.
        Dim ip_str As String

        If mapName = "class-default" Then
            ip_str = ip_str & vbCrLf & "% class-default is a well-known class and is not configurable under class-map"
            theRouter.show_output = ip_str
            theRouter.show_output_exist = True
        Else
            'see if we can find one of the same name.
            cmap_index = GetClassMapIndex(mapName, theRouter.Queuing.class_maps, theRouter.Queuing.num_of_cmaps)
            If cmap_index > 0 Then
                MapExists = True
            End If

            If Not MapExists Then
                'map does not exists yet, create it.
                theRouter.Queuing.num_of_cmaps += 1
                ' Resizing to exactly the new count keeps index 0 unused and drops any stale tail
                ' slot left by Remove_Class_Map.
                ReDim Preserve theRouter.Queuing.class_maps(theRouter.Queuing.num_of_cmaps)
                theRouter.Queuing.class_maps(theRouter.Queuing.num_of_cmaps).Initialize()
                cmap_index = theRouter.Queuing.num_of_cmaps
                theRouter.Queuing.class_maps(cmap_index).map_name = mapName
            End If

            'SET THE VARIABLES.
            theRouter.Queuing.curr_cmap_index = cmap_index
            ' Match arrives as "any" or "all" and is printed after "match-" in show and config
            ' output.
            theRouter.Queuing.class_maps(theRouter.Queuing.curr_cmap_index).match_any_all = Match
        End If
    End Sub

    ''' <summary>
    ''' Writes a bandwidth setting into one policy class. "kbps" fills Kbps, and "percent" or
    ''' "remaining" fill Percent. The other numeric field keeps its old value. llq and burst are
    ''' always overwritten.
    ''' </summary>
    Public Sub Set_Class_Map_Bandwidth_2(ByRef router As router_type,
                                         ByRef pmap_index As Int16,
                                         ByRef cmap_index As Int16,
                                         ByRef kbps_or_percent As String,
                                         ByRef bandwidth_value As Int32,
                                         ByRef llq As Boolean,
                                         ByRef burst As Int32)

        Try
            With router.Queuing.policy_maps(pmap_index).class_maps(cmap_index)
                'switch on wheather or not a limit is in place.
                .Bandwidth.kbps_or_percent = kbps_or_percent
                If kbps_or_percent = "kbps" Then
                    .Bandwidth.Kbps = bandwidth_value
                ElseIf kbps_or_percent = "percent" Or kbps_or_percent = "remaining" Then
                    ' A Percent too large for a Short raises an error after kbps_or_percent has
                    ' already been written. The error is caught and logged below, so the class is
                    ' left with the new kind and the old number.
                    .Bandwidth.Percent = CShort(bandwidth_value)
                End If

                .Bandwidth.llq = llq
                .Bandwidth.burst = burst
            End With

            'set bandwidth for a class in a policy map.
        Catch ex As Exception
            NetSimLogError("cmds_queuing::Set_Class_Map_Bandwidth_2()", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Handles "bandwidth N", "bandwidth percent N" and "bandwidth remaining percent N" for the
    ''' class being edited in the current policy. The percent total and the remaining total are each
    ''' capped at 100 separately.
    ''' </summary>
    Sub Set_Class_Map_Bandwidth(ByRef curr As curr_type)
        Dim ip_str As String
        'find the policy map index of our current class
        Dim pmap_index As Int16 = temp_router.Queuing.curr_pmap_index
        Dim cmap_index As Int16 = temp_router.Queuing.policy_maps(pmap_index).curr_class_map_index

        Dim totalPercentBandwidth As Int16

        'If NO command, just remove all bandwidth setting and return.
        If curr.a_NO_command Then
            ' The no form clears only the kind. Kbps and Percent keep their numbers, and no check
            ' runs.
            With temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index)
                .Bandwidth.kbps_or_percent = ""
            End With
            Exit Sub
        End If

        'if a priority config is already in place, no match should occur.
        If temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).Bandwidth.llq Then
            ip_str = ip_str & vbCrLf & "Must remove priority configuration from this class first." & vbCrLf
            temp_router.show_output = ip_str
            temp_router.show_output_exist = True
            Exit Sub
        End If

        ' The value is at cmds(3) for percent and at cmds(4) for remaining, because of the extra
        ' word. Example: "bandwidth remaining percent 30" has 30 at cmds(4).
        If curr.foundcmds(2) = "percent" Or curr.foundcmds(2) = "remaining" Then
            If curr.foundcmds(2) = "percent" Then
                totalPercentBandwidth = CalculateCurrentPercentBandwidth(temp_router.Queuing.policy_maps(pmap_index))
            Else
                totalPercentBandwidth = CalculateCurrentRemainingBandwidth(temp_router.Queuing.policy_maps(pmap_index))
            End If
            ' The class's own current value is replaced by the new one, so it is not counted.
            If temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).Bandwidth.kbps_or_percent = curr.foundcmds(2) Then
                totalPercentBandwidth = totalPercentBandwidth - temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).Bandwidth.Percent
            End If

            ' Example: with 40 and 30 already set as percent, "bandwidth percent 40" makes 110 and
            ' is refused, while a total of exactly 100 is accepted. Priority percent classes are
            ' stored with the kind "percent", so they count toward this total.
            If curr.foundcmds(2) = "percent" Then
                totalPercentBandwidth = totalPercentBandwidth + CDbl(curr.cmds(3))
            Else
                totalPercentBandwidth = totalPercentBandwidth + CDbl(curr.cmds(4))
            End If

            'is there room to add this?
            If totalPercentBandwidth > 100 Then
                ip_str = ip_str & vbCrLf & "Sum total of class bandwidths exceeds 100 percent." & vbCrLf
                temp_router.show_output = ip_str
                temp_router.show_output_exist = True
                Exit Sub
            End If
        End If

        ' Any other second word is taken as a plain kbps value from cmds(2).
        If curr.foundcmds(2) <> "percent" And curr.foundcmds(2) <> "remaining" Then
            'no limit on bandwidth, just apply.
            temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).Bandwidth.kbps_or_percent = "kbps"
            temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).Bandwidth.Kbps = CInt(curr.cmds(2))
            temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).Bandwidth.llq = False
        Else
            If curr.foundcmds(2) = "remaining" Then
                temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).Bandwidth.kbps_or_percent = "remaining"
                temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).Bandwidth.Percent = CInt(curr.cmds(4))
                temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).Bandwidth.llq = False
            Else
                'there is a percent limitation, set it.
                temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).Bandwidth.kbps_or_percent = "percent"
                temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).Bandwidth.Percent = CShort(curr.cmds(3))
                temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).Bandwidth.llq = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' pRemove clears both the strategy and the dscp-based flag. Setting a strategy without
    ''' dscp-based leaves an earlier dscp-based flag in place. Only removal clears it.
    ''' </summary>
    Public Sub Set_Class_Map_Strategy_2(ByRef router As router_type, ByRef pmap_index As Int16, ByRef cmap_index As Int16, ByVal pRemove As Boolean, ByVal strategy As String, ByVal pDscpBased As Boolean)
        Try
            If pRemove Then
                router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).strategy = ""
                router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).randomDetectDscpBased = False
            Else
                router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).strategy = strategy
                If pDscpBased Then
                    router.Queuing.policy_maps(pmap_index).class_maps(cmap_index).randomDetectDscpBased = True
                End If
            End If

        Catch ex As Exception
            NetSimLogError("cmds_queuing::Set_Class_Map_Strategy_2()", ex.ToString())
        End Try
    End Sub
    'set class map strategy
    Sub Set_Class_Map_Strategy(ByRef curr As curr_type)
        'find the policy map index of our current class
        Dim pmap_index As Int16 = temp_router.Queuing.curr_pmap_index
        Dim cmap_index As Int16 = temp_router.Queuing.policy_maps(pmap_index).curr_class_map_index

        Dim pRemove As Boolean
        Dim pDscpBased As Boolean

        If curr.a_NO_command Then
            pRemove = True
        End If

        If curr.foundcmds(2) = "dscp-based" Then
            pDscpBased = True
        End If

        ' The stored strategy is the command word itself, foundcmds(1), such as fair-queue.
        ' Print_Pmap_Config writes it back unchanged.
        Set_Class_Map_Strategy_2(temp_router, pmap_index, cmap_index, pRemove, curr.foundcmds(1), pDscpBased)
    End Sub

    ''' <summary>
    ''' Handles "priority N" and "priority percent N [burst]" for the class being edited. The value
    ''' goes through Set_Class_Map_Bandwidth_2 with llq True, so priority shares the kind and number
    ''' fields with bandwidth.
    ''' </summary>
    Sub Set_Class_Map_Priority(ByRef curr As curr_type)
        'find the policy map index of our current class
        Dim pmap_index As Int16 = temp_router.Queuing.curr_pmap_index
        Dim cmap_index As Int16 = temp_router.Queuing.policy_maps(pmap_index).curr_class_map_index
        Dim ip_str As String
        With temp_router.Queuing.policy_maps(pmap_index).class_maps(cmap_index)
            'if there is a CBWFQ limit, remove it first
            'if this is a No command, just remove the priority setting
            If curr.a_NO_command Then
                .Bandwidth.llq = False
                .Bandwidth.kbps_or_percent = ""
                Exit Sub
            End If
            'if CWBFQ has been defined, then reject this request.
            If (Not .Bandwidth.llq) And (.Bandwidth.kbps_or_percent <> "") And ((.Bandwidth.Kbps <> 0) Or (.Bandwidth.Percent <> 0)) Then
                ip_str = ip_str & vbCrLf & _
                "Must deconfigure bandwidth before issuing this command in this class" & vbCrLf
                temp_router.show_output = ip_str
                temp_router.show_output_exist = True
                Exit Sub
            End If
            'match to a kbps.
            'is this a numeric ?

            If IsNumeric(curr.cmds(2)) Then
                ' Both branches store the same kbps priority with burst 0, so cmds(4) does not
                ' change the result.
                If curr.cmds(4) = "" Then
                    Set_Class_Map_Bandwidth_2(temp_router, pmap_index, cmap_index, "kbps", CInt(curr.cmds(2)), True, 0)
                ElseIf curr.cmds(4) <> "" Then
                    Set_Class_Map_Bandwidth_2(temp_router, pmap_index, cmap_index, "kbps", CInt(curr.cmds(2)), True, 0)
                End If

                'match to a percent limit.
            ElseIf curr.foundcmds(2) = "percent" Then
                ' The burst is read from cmds(4) when it is present. Otherwise it
                ' is 0, which Print_Pmap_Config treats as no burst.
                If curr.cmds(4) = "" Then
                    Set_Class_Map_Bandwidth_2(temp_router, pmap_index, cmap_index, "percent", CInt(curr.cmds(3)), True, 0)
                Else
                    Set_Class_Map_Bandwidth_2(temp_router, pmap_index, cmap_index, "percent", CInt(curr.cmds(3)), True, CInt(curr.cmds(4)))
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Finds or creates a policy map and makes it current for the class commands that follow. The
    ''' name comparison here is case-sensitive, while GetPolicyMapIndex ignores case. Names that
    ''' differ only in case therefore become separate maps here, and GetPolicyMapIndex resolves all
    ''' of them to the first one.
    ''' </summary>
    Sub Edit_Policy_Map(ByRef mapName As String, ByRef theRouter As router_type)

        Dim pmapExist As Boolean
        Dim pmapIndex As Int16

        'the class map does not exists and the Current CLass Map ID is not assigned
        'already.  This should indicate we are creating a new Class Map
        '_______________________________________________
        'IF ALL ELSE FAILS, CREATE A NEW PMAP
        '_______________________________________________
        'see if we can find one of the same name.
        Dim i As Integer
        ' When the loop ends without a match, i is one past the count. pmapExist, not i, decides
        ' what happens next.
        For i = 1 To theRouter.Queuing.num_of_pmaps
            If theRouter.Queuing.policy_maps(i).map_name = mapName Then
                GoTo found_one
            End If
        Next

        GoTo did_not_find_One
found_one:
        pmapExist = True
        pmapIndex = i
did_not_find_One:

        If Not pmapExist Then
            'map does not exists yet, create it.
            theRouter.Queuing.num_of_pmaps += 1
            ReDim Preserve theRouter.Queuing.policy_maps(theRouter.Queuing.num_of_pmaps)
            ' The new policy's index is its count, so index 0 stays unused as in the other lists.
            pmapIndex = theRouter.Queuing.num_of_pmaps
            theRouter.Queuing.policy_maps(pmapIndex).map_name = mapName
        End If

        'SET THE VARIABLES.
        theRouter.Queuing.curr_pmap_index = pmapIndex

    End Sub

    ''' <summary>
    ''' Require a class map, this should not make new class maps.
    ''' </summary>
    ''' <param name="curr"></param>
    Public Sub Config_Pmap_Class_Action(ByRef curr As curr_type, ByRef theRouter As router_type)

        Dim classMapName As String
        Dim pmapIndex As Int16
        ' require pmap and cmap exist.
        ' set the pmap and cmap index reflect index of these two objects.
        pmapIndex = theRouter.Queuing.curr_pmap_index '   find their index
        ' The name keeps the case as typed. Config_Pmap_Class_Action_2 looks it up ignoring case.
        classMapName = curr.cmds_with_case(2) ' find names
        Config_Pmap_Class_Action_2(theRouter, pmapIndex, classMapName)

        If GetClassMapIndex(classMapName, theRouter.Queuing.class_maps, theRouter.Queuing.num_of_cmaps) > 0 Then
            theRouter.mode = PmapModeC ' change the mode
            theRouter.curr_prompt = prompts(PmapModeC)
        End If
    End Sub

    ''' <summary>
    ''' Attaches a global class map to a policy map and makes it the current class. class-default is
    ''' created globally on first use with a single match any, so it needs no class-map command. Any
    ''' other missing name prints a message and changes nothing. A class already in the policy
    ''' reuses its entry.
    ''' </summary>
    Public Sub Config_Pmap_Class_Action_2(ByRef router As router_type, ByRef pmap_index As Int16, ByRef cmap_name As String)
        'find index of both.

        Dim cmapIndex As Int16 ' our work variable.
        Dim cmapExists, pmapExists As Boolean

        cmapIndex = GetClassMapIndex(cmap_name, router.Queuing.class_maps, router.Queuing.num_of_cmaps)
        'get the cmap index, if it exists.
        If cmapIndex > 0 Then
            cmapExists = True
        End If

        ' Only the exact lower-case name class-default is created here, although the lookup above
        ' ignores case.
        If (Not cmapExists) And cmap_name = "class-default" Then
            'make it and new it.
            router.Queuing.num_of_cmaps += 1
            ReDim Preserve router.Queuing.class_maps(router.Queuing.num_of_cmaps)
            router.Queuing.class_maps(router.Queuing.num_of_cmaps).Initialize()
            router.Queuing.class_maps(router.Queuing.num_of_cmaps).map_name = cmap_name
            router.Queuing.class_maps(router.Queuing.num_of_cmaps).match_any_all = "any"
            router.Queuing.class_maps(router.Queuing.num_of_cmaps).num_of_matches = 1
            router.Queuing.class_maps(router.Queuing.num_of_cmaps).Match(1).match_what = "any"
            cmapIndex = router.Queuing.num_of_cmaps
            cmapExists = True
        End If

        If Not cmapExists Then
            router.show_output = vbCrLf & " class map " & cmap_name & " not configured"
            router.show_output_exist = True
            Exit Sub
        End If

        'now, if it does not exists, make it and new it.
        'set cmapIndex as the newly created index.
        Dim x As Int32
        With router.Queuing.policy_maps(pmap_index)
            'check if this index already exists (it never should).
            For x = 1 To .num_of_class_maps
                If .class_maps(x).class_map_name = router.Queuing.class_maps(cmapIndex).map_name Then
                    GoTo found_one_already
                End If
            Next x

            GoTo did_not_find_One_already

found_one_already:
            pmapExists = True
            ' From here on, cmapIndex holds the position inside the policy instead of the global
            ' class-map index.
            cmapIndex = x


did_not_find_One_already:

            If Not pmapExists Then
                .num_of_class_maps += 1
                ReDim Preserve .class_maps(.num_of_class_maps)
                ' The stored name is taken from the global map, so it keeps the case used in the
                ' class-map command, whatever case was typed here.
                .class_maps(.num_of_class_maps).class_map_name = router.Queuing.class_maps(cmapIndex).map_name
                ' -1 marks "no ip precedence set". Every printer skips -1.
                .class_maps(.num_of_class_maps).ip_precedence = -1 '-1 for deafulat (no settinG)
                'pointt the cmap curr index to the newly created class map
                cmapIndex = .num_of_class_maps
            End If

            'set the current class map index
            .curr_class_map_index = cmapIndex


        End With
    End Sub

    ''' <summary>
    ''' Adds one match to the class map at curr_cmap_index and skips exact repeats. value is the
    ''' string built by Add_Cmap_Match for the type. The repeat scans always run over slots 1 to 64,
    ''' whatever num_of_matches is, so Match must have at least 65 slots.
    ''' </summary>
    Sub Add_Cmap_Match_2(ByRef match_what As String, ByRef value As String, ByRef theRouter As router_type)

        Dim x As Int32 'worker
        Dim mmask As Boolean
        With theRouter.Queuing.class_maps(theRouter.Queuing.curr_cmap_index)

            Select Case match_what

                Case "access-group"
                    'see if thr match exists already
                    For x = 1 To 64
                        If .Match(x).acl = value Then GoTo acl_already_there
                    Next x
                    GoTo set_acl

acl_already_there:
                    mmask = True
set_acl:
                    If Not mmask Then
                        'add it.
                        .num_of_matches += 1
                        .Match(.num_of_matches).match_what = "acl"
                        .Match(.num_of_matches).acl = value
                    End If
                Case "any"
                    'see if thr match exists already
                    For x = 1 To 64
                        If .Match(x).match_what = "any" Then GoTo any_already_there
                    Next x
                    GoTo set_any

any_already_there:
                    mmask = True
set_any:
                    If Not mmask Then
                        'add it.
                        .num_of_matches += 1
                        .Match(.num_of_matches).match_what = "any"
                    End If
                Case "class-map"
                    'see if thr match exists already
                    For x = 1 To 64
                        If (.Match(x).match_what = "class-map") And (.Match(x).class_map = value) Then GoTo class_map_acl_already_there
                    Next x
                    GoTo set_class_map

class_map_acl_already_there:
                    mmask = True
set_class_map:
                    If Not mmask Then
                        'add it.
                        .num_of_matches += 1
                        .Match(.num_of_matches).match_what = "class-map"
                        .Match(.num_of_matches).class_map = value
                    End If
                ' cos is accepted and stores nothing.
                Case "cos"
                    'command is not yet suported.
                    'ths is standard QOS (802.1p) class of servce bit set in the fram eheader of 802.1Q encapsulated traffic
                Case "destination-address"
                    'see if thr match exists already
                    For x = 1 To 64
                        If .Match(x).destination_address = value And .Match(x).match_what = "destination-address" Then GoTo destination_address_already_there
                    Next x
                    GoTo set_destination_address

destination_address_already_there:
                    mmask = True
set_destination_address:
                    If Not mmask Then
                        'add it.
                        .num_of_matches += 1
                        .Match(.num_of_matches).match_what = "destination-address"
                        .Match(.num_of_matches).destination_address = value
                    End If
                Case "dscp"
                    'see if thr match exists already
                    For x = 1 To 64
                        If .Match(x).Dscp = value Then
                            If .Match(x).match_what = "dscp" Then
                                GoTo dscp_already_there
                            End If

                        End If
                    Next x
                    GoTo set_dscp

dscp_already_there:
                    mmask = True
set_dscp:
                    If Not mmask Then
                        'add it.
                        .num_of_matches += 1
                        .Match(.num_of_matches).match_what = "dscp"
                        .Match(.num_of_matches).Dscp = value
                    End If
                Case "input-interface"
                    'see if thr match exists already
                    For x = 1 To 64
                        If .Match(x).input_interface = value And .Match(x).match_what = "input-interface" Then GoTo input_interface_already_there
                    Next x
                    GoTo set_input_interface

input_interface_already_there:
                    mmask = True
set_input_interface:
                    If Not mmask Then
                        'add it.
                        .num_of_matches += 1
                        .Match(.num_of_matches).match_what = "input-interface"
                        .Match(.num_of_matches).input_interface = value
                    End If
                Case "ip" 'input interface traffic.  This is SPECIAL KOMMAND.
                    'incoming traffic with special RTP or TCP.
                    'ip precedence 1-4 1 2 3 4
                    'ip rtp 16384 16383
                    'we need to add new packets depending on range.

                    'find the name of the ip type via value
                    Dim ret_val As String() = Split(value, ",")
                    ' An empty split is only logged, and the code carries on.
                    If IsArrayEmpty(ret_val) Then NetSimLogError("Add_Cmap_Match_2(...)", "Split array in case ip returned no content.")
                    ' the command contains two parts, ip precedence value-value value-value value-value
                    ' or                              ip rtp lower_bound range
                    ' ret_val(0) holds the type word.
                    Select Case ret_val(0)

                        Case "precedence"
                            'ip precednece was the command.
                            'only one such match with this id exists.
                            'compare ("match ip precedence").'
                            .num_of_matches += 1
                            .Match(.num_of_matches).match_what = "ip precedence"

                            Dim y As Int16 'service complicated worker variable.
                            For x = 1 To UBound(ret_val)
                                'second part to compare.
                                'THESE MUST BE STORED in numerical order ? (.
                                .Match(.num_of_matches).ip.Precedence(x) = CShort(ret_val(x))

                                y += 1
                            Next
                            'here, we now know we need to sort the array.  TO COMPARE
                            'for duplicates.
                            'SORT THE RET LIST.
                            BubbleSort(.Match(.num_of_matches).ip.Precedence, 1, y)
                            'then compare with all other precedence lists,
                            'making sure to compare only precedence vs precedence.
                            For x = 1 To .num_of_matches - 1
                                'see if ths precedence list is the same as the present one (to avoid duplicates.
                                If CompareIntArrays(.Match(x).ip.Precedence,
                                                   .Match(.num_of_matches).ip.Precedence) Then
                                    GoTo ipprecid4_duplicate
                                End If
                            Next
                            GoTo ipprecid4_is_unique

ipprecid4_duplicate:
                            'here, this protocol was already entered in.  Remove it.
                            .Match(.num_of_matches).match_what = ""
                            ' A repeated list is dropped by blanking its type and giving the slot
                            ' back. The values written into the slot stay there until it is
                            ' reused.
                            .num_of_matches -= 1

ipprecid4_is_unique:
                        ' "ip rtp lower range" has no repeat check, so entering it again adds
                        ' another match.
                        Case "rtp"
                            'ip precednece was the command.
                            'only one such match with this id exists.
                            'compare ("match ip precedence").'
                            .num_of_matches += 1
                            .Match(.num_of_matches).match_what = "ip rtp"
                            .Match(.num_of_matches).ip.rtp_udp_lower_bound = CInt(ret_val(1))
                            .Match(.num_of_matches).ip.rtp_udp_range = CInt(ret_val(2))


                    End Select

                Case "mpls"
                    'first, make into an int array, ordered and then compare...
                    Dim ret_val As String() = Split(value, ",")
                    If IsArrayEmpty(ret_val) Then NetSimLogError("Add_Cmap_Match_2(...)", "Split array in case mpls returned no content.")

                    Dim y As Int16 'service complicated worker variable.
                    Dim bitIndex As Integer
                    'ip precedence was the command.
                    'only one such match with this id exists.
                    'compare ("match ip precedence").'
                    .num_of_matches += 1
                    .Match(.num_of_matches).match_what = "mpls"

                    For bitIndex = 0 To UBound(ret_val)
                        'second part to compare.
                        'THESE MUST BE STORED in numerical order ? (.
                        .Match(.num_of_matches).mpls_bits(bitIndex + 1) = CShort(ret_val(bitIndex))

                        y += 1
                    Next
                    'here, we now know we need to sort the array.  TO COMPARE
                    'for duplicates.
                    'SORT THE RET LIST.
                    BubbleSort(.Match(.num_of_matches).mpls_bits, 1, y)

                    'then compare with all other precedence lists,
                    'making sure to compare only precedence vs precedence.
                    For x = 1 To .num_of_matches - 1
                        'see if ths precedence list is the same as the present one (to avoid duplicates.
                        If CompareIntArrays(.Match(x).mpls_bits,
                                           .Match(.num_of_matches).mpls_bits) Then
                            GoTo mpls_duplicate
                        End If
                    Next
                    GoTo mpls_is_unique

mpls_duplicate:
                    'here, this protocol was already entered in.  Remove it.
                    .Match(.num_of_matches).match_what = ""
                    .num_of_matches -= 1

mpls_is_unique:

                Case "not"
                    'config parse, send to cmap mode, but then remove first part.
                    curr.a_NO_command = True
                    'now pass to it.
                    Class_Map_Cmd(curr)


                ' The value is the whole joined string, such as "tcp bgp". A repeat means the same
                ' full string.
                Case "protocol"
                    'THE VALUE SHOULD BE SENT IN AS THE SPECIAL
                    'see if thr match exists already
                    'this is multi-line layer 4 like "tcp bgp or tcp www".
                    For x = 1 To 64
                        If .Match(x).Protocol = value And .Match(x).match_what = "protocol" Then GoTo protocol_already_there
                    Next x
                    GoTo set_protocol

protocol_already_there:
                    mmask = True
set_protocol:
                    If Not mmask Then

                        .num_of_matches += 1
                        .Match(.num_of_matches).match_what = "protocol"
                        .Match(.num_of_matches).Protocol = value

                    End If

                Case "qos-group"
                    'see if thr match exists already
                    For x = 1 To 64
                        If .Match(x).qos_group = value And .Match(x).match_what = "qos-group" Then GoTo qos_group_already_there
                    Next x
                    GoTo set_qos_group

qos_group_already_there:
                    mmask = True
set_qos_group:
                    If Not mmask Then
                        'add it.
                        .num_of_matches += 1
                        .Match(.num_of_matches).match_what = "qos-group"
                        ' The group is stored as a Short, so a value that is not numeric raises an
                        ' error here.
                        .Match(.num_of_matches).qos_group = CShort(value)
                    End If
                Case "source-address"
                    'see if thr match exists already
                    For x = 1 To 64
                        If .Match(x).source_address = value And .Match(x).match_what = "source-address" Then GoTo source_address_already_there
                    Next x
                    GoTo set_source_address

source_address_already_there:
                    mmask = True
set_source_address:
                    If Not mmask Then
                        'add it.
                        .num_of_matches += 1
                        .Match(.num_of_matches).match_what = "source-address"
                        .Match(.num_of_matches).source_address = value
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Turns the words of a match line into the single value string that Add_Cmap_Match_2 expects
    ''' for that type, then passes it on. For any and cos, value stays Nothing.
    ''' </summary>
    Sub Add_Cmap_Match(ByRef curr As curr_type, ByRef theRouter As router_type)
        ' the meanings of these two are grabbed more locally each time.
        Dim match_what As String = curr.foundcmds(2)
        Dim value As String

        Select Case match_what

            Case "access-group"
                'this is used against IP ACLS.
                'OK so lets say we build the VALUE entry into this.
                'SINGLE LINE: access-group name LINE
                '     or      access-group 1      NUMBER RANGE.
                If curr.foundcmds(3) = "name" Then
                    ' "match access-group name NAME" has the name at word 4, and "match
                    ' access-group 101" has the number at word 3. Both keep the case as typed.
                    value = curr.cmds_with_case(4)
                Else
                    value = curr.cmds_with_case(3)
                End If
                'the value must be set to some value for usage in the match.
            Case "any"
                'no futher variables here.
            Case "class-map"
                'this is used against IP ACLS.
                'OK so lets say we build the VALUE entry into this.
                'SINGLE LINE: Match class-map NAME
                value = curr.cmds(3)
                'the value must be set to some value for usage in the match.
            Case "cos"
                'not supported.

            Case "destination-address"
                'this is used against IP ACLS.
                'OK so lets say we build the VALUE entry into this.
                'SINGLE LINE: MAC KOMMAND (hm... ugh.)
                'SINGLE LINE: Match destination-address mac ADDRESS
                value = curr.cmds(3)
                'the value must be set to some value for usage in the match.
            Case "dscp"
                'this is used against IP ACLS.
                'OK so lets say we build the VALUE entry into this.
                'SINGLE LINE: QOS-CONTROL IP ADDR 255.255.255.255 255.255.255.255
                value = curr.foundcmds(3)
                'the value must be set to some value for usage in the match.
            Case "input-interface"
                'this is used against IP ACLS.
                'OK so lets say we build the VALUE entry into this.
                'SINGLE LINE: Match input-interface NAME
                value = curr.foundcmds(3)
                'the value must be set to some value for usage in the match.

            Case "ip" 'input interface traffic.  This is SPECIAL KOMMAND.
                'incoming traffic with special RTP or TCP.
                'ip precedence 1 port 2 3 4
                'ip precedence 1,2,4 ...
                'ip rtp 3
                If curr.foundcmds(3) = "precedence" Then
                    'port range values.
                    value = "precedence"
                    ' Up to 4 precedence values are read from cmds(4) to cmds(7), stopping at the
                    ' first empty word. "match ip precedence 1 3" gives "precedence,1,3". The rtp
                    ' form gives "rtp,lower,range".
                    Dim X As Integer
                    For X = 1 To 4
                        'if thre is a third port number then...
                        If curr.cmds(X + 3) = "" Then Exit For
                        'if not, one or more value exists, add it.
                        value = value & "," & curr.cmds(X + 3)
                    Next X
                ElseIf curr.foundcmds(3) = "rtp" Then
                    'port range values.
                    value = "rtp" & "," & curr.cmds(4) & "," & curr.cmds(5)

                End If
            Case "mpls"
                ' Up to 8 values are read from cmds(4) onward, joined with commas, and the
                ' trailing comma is cut off. "match mpls experimental 3 5" gives "3,5".
                Dim X As Integer
                For X = 1 To 8
                    'if thre is a third port number then...
                    If curr.cmds(X + 3) = "" Then Exit For
                    'if not, one or more value exists, add it.
                    value = value & curr.cmds(X + 3) & ","
                Next X
                value = Left(value, Len(value) - 1)

                'match exp 1 2 3 4 is 4 values
                'match exp 1 2 is 2 values.
            Case "not"
                'this is the not command and cannot be set in a class map
                'instead forces mode to cmap mode.
                'then do a config.
                curr.a_NO_command = True
                Class_Map_Cmd(curr)

            Case "protocol"
                'protocol layer4 port|NUMBER
                'this value is a multi-value entry where
                'we assume it is all one big word... with a space in the center.
                'we expect no space after the

                value = curr.foundcmds(3)
                ' The protocol and the layer 4 name come from foundcmds and are joined with a
                ' space. A third word is taken raw from cmds(5). Example: "tcp bgp".
                If curr.foundcmds(4) <> "" Then
                    value = value & " " & curr.foundcmds(4)
                    'we now know we have a L4 with port asking.  like tcp bgp
                    'the second part of the query should be a port.
                    If curr.foundcmds(5) <> "" Then value = value & " " & curr.cmds(5)
                End If
                'the value must be set to some value for usage in the match.

            Case "qos-group"
                'this is used against IP ACLS.
                'OK so lets say we build the VALUE entry into this.
                'SINGLE LINE: QOS-CONTROL IP ADDR 255.255.255.255 255.255.255.255
                value = curr.cmds(3)
                'the value must be set to some value for usage in the match.
            Case "source-address"
                'this is used against IP ACLS.
                'OK so lets say we build the VALUE entry into this.
                'SINGLE LINE: SOURCE_ADDRESS_GROUP IP ADDR 255.255.255.255 255.255.255.255
                value = curr.cmds(3)
                'the value must be set to some value for usage in the match.
        End Select

        Add_Cmap_Match_2(match_what, value, theRouter)
    End Sub

    ''' <summary>
    ''' Applies or removes "service-policy input|output NAME" on every interface in
    ''' CurrentInterfaceToConfigure, which holds interface indexes used directly on
    ''' temp_router.interface. The policy must exist under the exact name as typed, or a message is
    ''' shown and nothing changes.
    ''' </summary>
    Sub Config_Service_Policy()

        Dim mfound As Boolean
        If curr.cmds(3) <> "" Then
            'check to see if a such a map exists,
            Dim x As Integer
            For x = 1 To temp_router.Queuing.num_of_pmaps
                If temp_router.Queuing.policy_maps(x).map_name = curr.cmds_with_case(3) Then
                    mfound = True
                    Exit For
                End If
            Next
        End If
        If Not mfound Then
            ' The message repeats cmds(3), while the check above compared against
            ' cmds_with_case(3).
            temp_router.show_output = vbCrLf & "policy map " & curr.cmds(3) & " not configured" & vbCrLf
            temp_router.show_output_exist = True
            Exit Sub
        End If

        'if here, a policy map was either removed or entereed.
        'if the policy map comes in with a userdefined name (input or output) return error
        'the exception is if it comes in with none.
        If curr.foundcmds(2) = "input" Then
            'this is running in input mode
            'so it can be just set, as per usual.
            'first, what is the currnt interface name and index

            Dim x As Integer 'worker variable
            ' Input policies are set on each selected interface without any fair-queue check.
            For Each x In temp_router.CurrentInterfaceToConfigure
                If curr.a_NO_command Then
                    temp_router.interface(x).service_policy.input_policy = ""
                Else
                    temp_router.interface(x).service_policy.input_policy = curr.cmds_with_case(3)
                End If
            Next

        ElseIf curr.foundcmds(2) = "output" Then
            'this is running in input mode
            'so it can be just set, as per usual.
            'first, what is the currnt interface name and index
            Dim x As Integer 'worker variable
            ' Removing an output policy skips the fair-queue check.
            If curr.a_NO_command Then
                For Each x In temp_router.CurrentInterfaceToConfigure
                    temp_router.interface(x).service_policy.output_policy = String.Empty
                Next
            Else
                'for each interface in the selected interface list
                'verify that none of them have fair-queue set unless the interface is multilink, otherwise forbid the configuration of the output policy.
                Dim configure_ok As Boolean = True
                ' The check is all-or-nothing. One selected interface that is not MULTILINK and
                ' has fair_queue set refuses the output policy on every selected interface. The
                ' type is compared exactly against upper-case "MULTILINK".
                For Each x In temp_router.CurrentInterfaceToConfigure
                    If temp_router.interface(x).fair_queue And temp_router.interface(x).interface_type <> "MULTILINK" Then
                        configure_ok = False
                        Exit For
                    End If
                Next
                If configure_ok Then
                    For Each x In temp_router.CurrentInterfaceToConfigure
                        temp_router.interface(x).service_policy.output_policy = curr.cmds_with_case(3)
                    Next
                Else
                    temp_router.show_output = vbCrLf & "Must remove fair-queue configuration first." & vbCrLf
                    temp_router.show_output_exist = True
                End If


            End If

        End If


    End Sub


    ''' <summary>
    ''' Builds the show class-map text. With a name, it prints every stored map of that exact name.
    ''' When class-default is asked for and is not stored, it prints class-default as id 0 with
    ''' match any. Without a name, it prints all stored maps except class-default and then always
    ''' adds the fixed class-default block last, with no line break after it. The id shown is the
    ''' array index.
    ''' </summary>
    Function Show_Class_Map(ByRef router As router_type, Optional ByRef map As String = "") As String
        Dim found As Boolean
        Dim print_out As String
        ' a map was definedameters.
        If Not map = "" Then
            Dim x As Int16
            For x = 1 To router.Queuing.num_of_cmaps
                'there should only be one instance of the key, so where
                'find the location in where it exists,
                If router.Queuing.class_maps(x).map_name = map Then
                    found = True
                    print_out = print_out & Print_Cmap(router.Queuing.class_maps(x), x)
                End If
            Next x
            If (Not found) And map = "class-default" Then
                print_out = print_out & "Class Map match-any class-default (id 0)" & vbCrLf
                print_out = print_out & "  Match any"
            End If
        Else
            Dim x As Int16
            For x = 1 To router.Queuing.num_of_cmaps
                'there should only be one instance of the key, so where
                'find the location in where it exists,
                If router.Queuing.class_maps(x).map_name <> "class-default" Then
                    print_out = print_out & Print_Cmap(router.Queuing.class_maps(x), x)
                End If

            Next x

            print_out = print_out & "Class Map match-any class-default (id 0)"
            print_out = print_out & vbCrLf & "  Match any"
        End If
        Return print_out
    End Function

    ''' <summary>
    ''' Prints one policy map by its exact name, or every policy map when no name is given. A name
    ''' that is not found returns Nothing.
    ''' </summary>
    Function Show_Policy_Map(ByRef router As router_type, Optional ByRef map As String = "") As String

        Dim print_out As String
        ' a map was defined parameters.
        If Not map = "" Then
            Dim x As Int16
            For x = 1 To router.Queuing.num_of_pmaps
                'there should only be one instance of the key, so where
                'find the location in where it exists,
                If router.Queuing.policy_maps(x).map_name = map Then
                    GoTo found_pmap
                End If
            Next x
            GoTo did_not_find_pmap

found_pmap:
            print_out = print_out & Print_Pmap(router.Queuing.policy_maps(x), router)
        Else
            Dim x As Int16
            For x = 1 To router.Queuing.num_of_pmaps
                'there should only be one instance of the key, so where
                'find the location in where it exists,
                print_out = print_out & Print_Pmap(router.Queuing.policy_maps(x), router)
            Next x
        End If

        'show only one value.
did_not_find_pmap:

        Return print_out
    End Function

    ''' <summary>
    ''' Prints one class of a policy for show policy-map: the queueing type, bandwidth, set actions
    ''' and compression. The result is empty when the policy or the class is not found.
    ''' </summary>
    Function Show_Policy_Class_Map(ByRef router As router_type, ByRef PolicyMapName As String, ByRef ClassMapName As String) As String
        Dim PolicyFound As Boolean
        Dim ClassFound As Boolean
        Dim output As String

        If PolicyMapName = "" Or ClassMapName = "" Then output = ""

        Dim p As Int16
        For p = 1 To router.Queuing.num_of_pmaps
            If router.Queuing.policy_maps(p).map_name = PolicyMapName Then GoTo foundPolicy
        Next

        'if thers no policy map, exit.
        GoTo PolicyNotFound

foundPolicy:
        Dim polIndex As Int16 = p
        PolicyFound = True

        'now check class maps
        Dim c As Int16
        For c = 1 To router.Queuing.policy_maps(polIndex).num_of_class_maps
            If router.Queuing.policy_maps(polIndex).class_maps(c).class_map_name = ClassMapName Then GoTo foundClass
        Next
        'if thers no policy map, exit.
        GoTo PolicyNotFound

foundClass:
        Dim clsIndex As Int16 = c
        ClassFound = True

PolicyNotFound:
        If PolicyFound = True And ClassFound = True Then
            With router.Queuing.policy_maps(polIndex).class_maps(clsIndex)
                output = output & "    Class " & .class_map_name & vbCrLf


                'check to see what type of queueing is in place, print it.
                If .Bandwidth.llq And Not .Bandwidth.kbps_or_percent = "" Then
                    output = output & "      Strict priority" & vbCrLf
                ElseIf .strategy = "fair-queue" Then
                    output = output & "      Flow based Fair Queueing" & vbCrLf
                ElseIf Not .Bandwidth.kbps_or_percent = "" Then
                    output = output & "      Weighted Fair Queueing" & vbCrLf
                End If
                'BANDWIDTH INFORMATION verification.
                If Not .Bandwidth.kbps_or_percent = "" Then
                    If .Bandwidth.kbps_or_percent = "kbps" Then
                        output = output & "      Bandwidth " & .Bandwidth.Kbps & " (kbps)"
                        output = output & " Max Threshold 64 (packets)" & vbCrLf
                    ElseIf .Bandwidth.kbps_or_percent = "percent" Then
                        output = output & "      Bandwidth " & .Bandwidth.Percent & " (%)"
                        output = output & " Max Threshold 64 (packets)" & vbCrLf
                    ElseIf .Bandwidth.kbps_or_percent = "remaining" Then
                        output = output & "      Bandwidth remaining " & .Bandwidth.Percent & " (%)"
                        output = output & " Max Threshold 64 (packets)" & vbCrLf
                    ElseIf .Bandwidth.llq Then
                        output = output & "      Bandwidth " & .Bandwidth.Kbps & " (kbps)"
                        output = output & " Burst " & .Bandwidth.burst & " (Bytes)" & vbCrLf
                    End If
                End If

                'SET ATTRIBUTES.
                ' ip precedence
                If Not .ip_precedence = -1 Then output = output & "      set ip precedence " & .ip_precedence & vbCrLf
                'dscp
                If Not .Dscp = "" Then output = output & "      set dscp " & .Dscp & vbCrLf

                'compression
                If (.rtpIPHeaderCompression Or .tcpIPHeaderCompression) Then
                    output = output & "      compress:" & vbCrLf
                    ' When both compression flags are set, only rtp is printed.
                    If .rtpIPHeaderCompression Then
                        output = output & "        header ip rtp" & vbCrLf
                    Else
                        output = output & "        header ip tcp" & vbCrLf
                    End If
                End If
            End With
        End If

        Return output
    End Function

    'set the command to check for policy compliances.
    Function Show_Policy_Interface(ByRef curr As curr_type) As String

        ' Parses "show policy-map interface" with an optional interface, direction and class. The
        ' interface may come as one word (gig0/1) or as two (gig 0/1). A cmds(5) that starts with
        ' a digit marks the two-word form and moves every later word one place on. From here only
        ' the output direction is ever requested.
        Dim className As String
        Dim interfaceNumber As Int16
        Dim output As String

        'show policy-map interface gig0/1
        If curr.cmds(4) = "" Then
            ' No interface specified
            output = Show_ServicePolicy("", "", "", False)
        ElseIf curr.cmds(5) = "" Or (IsNumeric(Left(curr.cmds(5), 1)) And curr.cmds(6) = "") Then
            ' interface gig 0/1
            ' or interface gig 0/1 0
            If curr.cmds(5) = "" Then
                ' In the one-word form the second part is passed as empty.
                interfaceNumber = Return_Routers_Interface_number(curr.cmds(4), "")
            Else
                interfaceNumber = Return_Routers_Interface_number(curr.cmds(4), curr.cmds(5))
            End If
            ' The index is turned back into the pretty name because Show_ServicePolicy finds the
            ' interface again by name.
            output = Show_ServicePolicy(temp_router.interface(interfaceNumber).interface_name_pretty, "", "", False)
        ElseIf (IsNumeric(Left(curr.cmds(5), 1)) And curr.cmds(7) = "") Or (Not IsNumeric(Left(curr.cmds(5), 1)) And curr.cmds(6) = "") Then
            ' only the output direction
            If IsNumeric(Left(curr.cmds(5), 1)) Then
                interfaceNumber = Return_Routers_Interface_number(curr.cmds(4), curr.cmds(5))
            Else
                interfaceNumber = Return_Routers_Interface_number(curr.cmds(4), "")
            End If

            output = Show_ServicePolicy(temp_router.interface(interfaceNumber).interface_name_pretty, "output", "", False)
        Else
            ' The class name is at cmds(7) in the one-word form and at cmds(8) in the two-word
            ' form. Example: "show policy-map interface gig0/1 output class VOICE" has VOICE at
            ' cmds(7).
            If curr.cmds(8) = "" Then
                interfaceNumber = Return_Routers_Interface_number(curr.cmds(4), "")
                className = curr.cmds(7)
            Else
                interfaceNumber = Return_Routers_Interface_number(curr.cmds(4), curr.cmds(5))
                className = curr.cmds(8)
            End If
            ' Only this class form asks for the compression lines.
            output = Show_ServicePolicy(temp_router.interface(interfaceNumber).interface_name_pretty, "output", className, True)
        End If

        Return output
    End Function

    ''' <summary>
    ''' Builds the show policy-map interface text for one class of the policy applied to one
    ''' interface in one direction. direction must be exactly "input" or "output". Any other value,
    ''' an unknown interface, or a policy name that cannot be found gives "".
    ''' </summary>
    Public Function Show_Interface_ServicePolicy_Class(InterfaceName As String, direction As String, className As String, Optional showCompression As Boolean = False) As String
        Dim interfaceIndex As Short = Various_Functions.Return_Routers_Interface_number(InterfaceName, "")
        Dim policyMapIndex, policyClassMapIndex, classMapIndex As Short
        ' Every "5 minute offered rate" line prints this constant, so the rate always reads 0 bps.
        Const averageLoad As Integer = 0
        Dim intLoop As Integer

        Dim outputText As String = ""

        Dim statisticsPacketClasses As List(Of String)


        Dim policyName As String
        Dim classMapText As String

        ' A zero interface index skips everything, and the function returns "".
        If interfaceIndex Then
            'IF DIRECTION DOES NOT EXISTS, THEN PRINT ALL
            'else, only one can be printed.
            If direction = "input" Then
                policyName = temp_router.interface(interfaceIndex).service_policy.input_policy
            ElseIf direction = "output" Then
                policyName = temp_router.interface(interfaceIndex).service_policy.output_policy
            Else
                policyName = ""
            End If

            'POLICY BY this name, does it exists?  IF YES, PRINT THE POLICY.
            If policyName <> "" Then
                'find it using the index.
                policyMapIndex = GetPolicyMapIndex(policyName, temp_router.Queuing.policy_maps, temp_router.Queuing.num_of_pmaps)
                'police map is set to the index.
                If policyMapIndex Then
                    'if here, we can expect a proper index.
                    statisticsPacketClasses = New List(Of String)
                    'check to see if the class is applied under the policy and if the class exists.
                    policyClassMapIndex = GetPolicyClassMapIndex(temp_router.Queuing.policy_maps(policyMapIndex), className)
                    ' class-default is never looked up in the global class-map list. It always
                    ' gets the fixed block below, whether or not the policy holds an entry for it.
                    ' A named class that is not attached to the policy prints nothing and is only
                    ' logged.
                    If Not policyClassMapIndex = 0 And Not className = "class-default" Then
                        'ok (by line) here... IF a class-map under this can be found, print it.
                        'first, can we find it in the command class-map array?
                        classMapIndex = GetClassMapIndex(className,
                                                         temp_router.Queuing.class_maps,
                                                         temp_router.Queuing.num_of_cmaps)

                        'index the worker.
                        'need to print the name.
                        'same as the class-map except use the policy's name.
                        With temp_router.Queuing.class_maps(classMapIndex)
                            outputText = outputText & "    Class-map: " & .map_name & " ("
                            If .match_any_all = "any" Then
                                outputText = outputText & "match-any"
                            Else
                                outputText = outputText & "match-all"
                            End If
                            outputText = outputText & ")" & vbCrLf

                            ' Match lines are collected in classMapText2 first, so that the class
                            ' totals can be printed above them. The totals need the complete
                            ' statisticsPacketClasses list, which is only known after every match
                            ' has been walked.
                            Dim classMapText2 As String = ""

                            If .num_of_matches = 0 Then
                                classMapText2 = classMapText2 & "      Match: none" & vbCrLf
                            Else
                                For intLoop = 1 To .num_of_matches
                                    'ok, take each match and put in on a line.
                                    'first, put in match criterea.
                                    classMapText = GetClassMapMatchText(.Match(intLoop))
                                    classMapText2 = classMapText2 & "      Match: " & classMapText & vbCrLf

                                    'the second part is the packet stats line...
                                    If .match_any_all = "any" Then
                                        ' Per-match counters are printed only for match-any maps.
                                        ' A match-all class shows only the class totals.
                                        classMapText2 = classMapText2 & "        " & temp_router.interface(interfaceIndex).TrafficStats.GetTrafficPacketsByNames(GetClassMapMatchTextShortList(.Match(intLoop))) & " packets, " & temp_router.interface(interfaceIndex).TrafficStats.GetTrafficBytesByNames(GetClassMapMatchTextShortList(.Match(intLoop))) & " bytes" & vbCrLf
                                        classMapText2 = classMapText2 & "        5 minute offered rate " & averageLoad & " bps" & vbCrLf
                                    End If

                                    'here, we need to add the class map to the list ... if not already set.
                                    Dim traffic As IList(Of String) = GetClassMapMatchTextShortList(.Match(intLoop))
                                    Dim Match As Int32
                                    ' Each traffic name is added only once, so the class totals do
                                    ' not count a name twice. Example: two ACL matches that both
                                    ' list "tcp" add "tcp" once.
                                    For Match = 0 To traffic.Count - 1
                                        If Not statisticsPacketClasses.Contains(traffic(Match)) Then
                                            statisticsPacketClasses.Add(traffic(Match))
                                        End If
                                    Next
                                Next
                            End If

                            '5 minute offered rate and drop rate in packets per sec. and bytes
                            outputText = outputText & "      " & temp_router.interface(interfaceIndex).TrafficStats.GetTrafficPacketsByNames(statisticsPacketClasses) & " packets, " & temp_router.interface(interfaceIndex).TrafficStats.GetTrafficBytesByNames(statisticsPacketClasses) & " bytes" & vbCrLf
                            outputText = outputText & "      5 minute offered rate " & averageLoad & " bps" & vbCrLf

                            outputText = outputText & classMapText2
                        End With
                    ElseIf className = "class-default" Then
                        outputText = outputText & "    Class-map: class-default (match-any)" & vbCrLf
                        outputText = outputText & "      " & temp_router.interface(interfaceIndex).TrafficStats.GetTrafficPacketsByName("class-default") & " packets, " & temp_router.interface(interfaceIndex).TrafficStats.GetTrafficBytesByName("class-default") & " bytes" & vbCrLf
                        outputText = outputText & "      5 minute offered rate " & averageLoad & " bps" & vbCrLf
                        outputText = outputText & "      Match: any" & vbCrLf
                        ' Adding class-default here lets the queueing and drop counters below read
                        ' class-default traffic.
                        statisticsPacketClasses.Add("class-default")
                    Else
                        NetSimLogError("Show_Interface_ServicePolicy_Class(...)", "Invalid Policy Class Map Index")
                    End If

                    'here, we need to print the queueing object in accordance with the definition of it.
                    'does this class have a defined strategy (we need to print something here.
                    If policyClassMapIndex Then
                        If temp_router.Queuing.policy_maps(policyMapIndex).class_maps(policyClassMapIndex).strategy = "fair-queue" Then
                            outputText = outputText & "      Queueing" & vbCrLf
                            outputText = outputText & "        Flow Based Fair Queueing " & vbCrLf
                            outputText = outputText & "        Maximum Number of Hashed Queues 256" & vbCrLf
                            'no on-going traffic is allowed, so set bandwidth to 0.
                            outputText = outputText & "        (total queued/total drops/ no-buffer drops) 0/" & temp_router.interface(interfaceIndex).TrafficStats.GetTrafficPacketsDroppedByNames(statisticsPacketClasses) & "/0" & vbCrLf

                        ElseIf temp_router.Queuing.policy_maps(policyMapIndex).class_maps(policyClassMapIndex).Bandwidth.kbps_or_percent <> "" Then
                            outputText = outputText & "      Queueing" & vbCrLf
                            If temp_router.Queuing.policy_maps(policyMapIndex).class_maps(policyClassMapIndex).Bandwidth.llq Then
                                outputText = outputText & "        Strict Priority" & vbCrLf
                            End If
                            outputText = outputText & "        Output Queue: Conversation " & vbCrLf
                            ' The burst is fixed text, 4200, and does not read Bandwidth.burst.
                            outputText = outputText & "        Bandwidth " & GetBandwidthTextForPolicyClassMap(temp_router, policyMapIndex, policyClassMapIndex) & " Burst 4200 (Bytes)" & vbCrLf
                            outputText = outputText & "        (pkts matched/bytes matched) " & temp_router.interface(interfaceIndex).TrafficStats.GetTrafficPacketsByNames(statisticsPacketClasses) & "/" & temp_router.interface(interfaceIndex).TrafficStats.GetTrafficBytesByNames(statisticsPacketClasses) & vbCrLf
                            'no on-going traffic is allowed, so set bandwidth to 0.
                            outputText = outputText & "        (depth/total drops/ no-buffer drops) 0/" & temp_router.interface(interfaceIndex).TrafficStats.GetTrafficPacketsDroppedByNames(statisticsPacketClasses) & "/0" & vbCrLf
                        End If

                        If temp_router.Queuing.policy_maps(policyMapIndex).class_maps(policyClassMapIndex).Dscp <> "" Then
                            outputText = outputText & "      QoS Set" & vbCrLf
                            outputText = outputText & "        dscp " & temp_router.Queuing.policy_maps(policyMapIndex).class_maps(policyClassMapIndex).Dscp & vbCrLf
                            outputText = outputText & "          Packets marked " & temp_router.interface(interfaceIndex).TrafficStats.GetDscpMarkingsCount(temp_router.Queuing.policy_maps(policyMapIndex).class_maps(policyClassMapIndex).Dscp) & vbCrLf
                        End If
                    End If

                    ' The compression block is printed only when showCompression is set. Only the
                    ' class form of Show_Policy_Interface sets it.
                    If policyClassMapIndex AndAlso showCompression Then


                        If temp_router.Queuing.policy_maps(policyMapIndex).class_maps(policyClassMapIndex).rtpIPHeaderCompression _
                                    Or temp_router.Queuing.policy_maps(policyMapIndex).class_maps(policyClassMapIndex).tcpIPHeaderCompression Then

                            Dim savedBytes As Integer
                            Dim sentBytes As Integer
                            Dim sentPackets As Integer

                            GetCompressionInformationForShow(temp_router, interfaceIndex, sentPackets, sentBytes, savedBytes)

                            outputText = outputText & "      compress:" & vbCrLf
                            If temp_router.Queuing.policy_maps(policyMapIndex).class_maps(policyClassMapIndex).rtpIPHeaderCompression Then
                                outputText = outputText & "       header ip rtp" & vbCrLf
                            Else
                                outputText = outputText & "       header ip tcp" & vbCrLf
                            End If

                            ' The factor comes from cmds_show.Rand on every call and is not
                            ' stored, so the compression figures are worked out afresh each time
                            ' the command is shown.
                            Dim efficiencyFactor As Short = cmds_show.Rand(200, 100)
                            ' Bytes sent are the saved bytes divided by (factor / 100 - 1).
                            ' Example: a factor of 150 with 1000 bytes saved gives 1000 / 0.5 =
                            ' 2000 bytes sent. The next line recomputes sentPackets from sentBytes
                            ' with the same divisor, replacing the value returned by
                            ' GetCompressionInformationForShow.
                            Dim bytesSent As Integer = CInt(savedBytes / ((efficiencyFactor / 100) - 1))
                            sentPackets = CInt(sentBytes / ((efficiencyFactor / 100) - 1))
                            ' The factor is zeroed only after both divisions, so they still use
                            ' the random value. Only the printed factor drops to 0 when nothing
                            ' was saved.
                            If savedBytes = 0 Then
                                efficiencyFactor = 0
                            End If

                            outputText = outputText & "       UDP/RTP compression:" & vbCrLf
                            outputText = outputText & "       sent: " & sentPackets & " total, " & sentBytes & " compressed," & vbCrLf
                            outputText = outputText & "             " & savedBytes & " bytes saved, " & bytesSent & " bytes sent" & vbCrLf
                            ' The factor is printed divided by 100, so 150 shows as "1.5%".
                            outputText = outputText & "             " & efficiencyFactor / 100 & "% efficiency improvement factor" & vbCrLf
                            ' The hit ratio, miss and rate lines are fixed text and do not depend
                            ' on any counter.
                            outputText = outputText & "             99% hit ratio, five minute miss ratio 0 misses/sec, 0 max" & vbCrLf
                            outputText = outputText & "             rate 2000 bps" & vbCrLf
                        End If
                    End If
                End If
            End If
        End If

        Return outputText
    End Function

    ''' <summary>
    ''' Prints the output policy of one interface. Without a class, it prints every class in stored
    ''' order and then class-default once at the end. A stored class named exactly "class-default"
    ''' is skipped in the loop, so it does not appear twice.
    ''' </summary>
    Public Function Show_Interface_ServicePolicy_Output(InterfaceName As String, direction As String, Optional ByVal Class_Renamed As String = "", Optional showCompression As Boolean = False) As String

        Dim x As Integer 'worker value
        Dim searchIndex As Int16 = Various_Functions.Return_Routers_Interface_number(InterfaceName, "")

        Dim outputText As String = ""
        Dim policyMapIndex As Short


        If searchIndex Then
            With temp_router.interface(searchIndex)
                'service policies are set via the policy (but can be tested via the interface)
                'THIS IS HOW IT DOES IT.
                'PER INTERFACE.
                If .service_policy.output_policy <> "" Then
                    'if a direction is defined, then only print one.
                    outputText = outputText & "  Service-policy output: " & .service_policy.output_policy & vbCrLf & vbCrLf
                    If Class_Renamed <> "" Then
                        ' A single class request passes through as is. A class not in the policy
                        ' prints only the header line.
                        outputText = outputText & Show_Interface_ServicePolicy_Class(InterfaceName, direction, Class_Renamed, showCompression)
                    Else
                        'now for all classes configured in the policy map.
                        'make sure to add in class-default in there.
                        policyMapIndex = GetPolicyMapIndex(.service_policy.output_policy, temp_router.Queuing.policy_maps, temp_router.Queuing.num_of_pmaps)
                        If policyMapIndex Then
                            With temp_router.Queuing.policy_maps(policyMapIndex)
                                For x = 1 To .num_of_class_maps
                                    If .class_maps(x).class_map_name <> "class-default" Then
                                        outputText = outputText & Show_Interface_ServicePolicy_Class(InterfaceName, direction, .class_maps(x).class_map_name, showCompression) & vbCrLf
                                    End If
                                Next
                                'and class default.
                                outputText = outputText & Show_Interface_ServicePolicy_Class(InterfaceName, direction, "class-default", showCompression) & vbCrLf
                            End With
                        End If
                    End If
                End If
            End With
        End If
        Return outputText
    End Function

    ''' <summary>
    ''' Works the same way as the output version, but never passes showCompression, so compression
    ''' lines are never shown for input policies.
    ''' </summary>
    Public Function Show_Interface_ServicePolicy_Input(InterfaceName As String, direction As String, Optional ByVal Class_Renamed As String = "") As String
        Dim searchIndex As Int16 = Return_Routers_Interface_number(InterfaceName, "")

        Dim x As Integer 'worker value

        Dim outputText As String = ""
        Dim policyMapIndex As Short

        If searchIndex Then
            With temp_router.interface(searchIndex)
                'service policies are set via the policy (but can be tested via the interface)
                'THIS IS HOW IT DOES IT.
                'PER INTERFACE.
                If .service_policy.input_policy <> "" Then
                    'if a direction is defined, then only print one.
                    outputText = outputText & "  Service-policy input: " & .service_policy.input_policy & vbCrLf & vbCrLf
                    If Class_Renamed <> "" Then
                        outputText = outputText & Show_Interface_ServicePolicy_Class(InterfaceName, direction, Class_Renamed)
                    Else
                        'now for all classes configured in the policy map.
                        'make sure to add in class-default in there.
                        policyMapIndex = GetPolicyMapIndex(.service_policy.input_policy, temp_router.Queuing.policy_maps, temp_router.Queuing.num_of_pmaps)
                        If policyMapIndex Then
                            With temp_router.Queuing.policy_maps(policyMapIndex)
                                For x = 1 To .num_of_class_maps
                                    If .class_maps(x).class_map_name <> "class-default" Then
                                        outputText = outputText & Show_Interface_ServicePolicy_Class(InterfaceName, direction, .class_maps(x).class_map_name) & vbCrLf
                                    End If
                                Next
                                'and class default.
                                outputText = outputText & Show_Interface_ServicePolicy_Class(InterfaceName, direction, "class-default") & vbCrLf
                            End With
                        End If
                    End If
                End If
            End With
        End If
        Return outputText
    End Function

    ''' <summary>
    ''' The interface header is printed only when at least one direction has a policy. A blank
    ''' direction prints input first, then output.
    ''' </summary>
    Public Function Show_Interface_ServicePolicy(InterfaceName As String, Optional direction As String = "", Optional Class_Renamed As String = "", Optional showCompression As Boolean = False) As String
        Dim searchIndex As Int16 = Return_Routers_Interface_number(InterfaceName, "")
        Dim outputText As String = ""
        If searchIndex Then
            With temp_router.interface(searchIndex)
                'TOP LEVEL OUTPUT IF THERE IS IN INNPUT POLICY ON THIS INTERFACE.
                If .service_policy.input_policy <> "" Or .service_policy.output_policy <> "" Then
                    'only if a policy exists or has existed will it print.
                    outputText = outputText & " " & .interface_name_pretty & vbCrLf & vbCrLf
                    If direction = "output" Then
                        outputText = outputText & Show_Interface_ServicePolicy_Output(InterfaceName, "output", Class_Renamed, showCompression)
                    ElseIf direction = "input" Then
                        outputText = outputText & Show_Interface_ServicePolicy_Input(InterfaceName, "input", Class_Renamed)
                    Else
                        outputText = outputText & Show_Interface_ServicePolicy_Input(InterfaceName, "input", Class_Renamed)
                        outputText = outputText & Show_Interface_ServicePolicy_Output(InterfaceName, "output", Class_Renamed, showCompression)
                    End If
                End If
            End With
        End If

        Return outputText
    End Function

    Public Function Show_ServicePolicy(Optional InterfaceName As String = "", Optional direction As String = "", Optional Class_Renamed As String = "", Optional showCompression As Boolean = False) As String
        Dim x As Integer
        Dim output As String = ""

        'show policy-map interface gig 0/1 | class CLASS_NAME
        'show policy-map interface gig 0/1 | input
        If InterfaceName <> "" Then
            output = output & Show_Interface_ServicePolicy(InterfaceName, direction, Class_Renamed, showCompression)
        Else
            'for every interface defined, call this sub inside a loop.
            'only thing different will be the inetrface name.
            For x = 1 To temp_router.number_of_Created_Interfaces + temp_router.number_of_interfaces
                ' Interfaces are numbered from 1 to the physical count plus the created count, so
                ' the loop covers both kinds of interface.
                If InterfaceServicePolicyExists(CShort(x)) Then
                    output = output & Show_Interface_ServicePolicy(temp_router.interface(x).interface_name_pretty, direction, Class_Renamed, showCompression)
                End If
            Next
        End If

        Return output
    End Function

    ''' <summary>
    ''' id is printed as given. Show_Class_Map passes the array index.
    ''' </summary>
    Function Print_Cmap(ByRef map As class_map_type, ByRef id As Int16) As String

        Dim x As Int32 'worker variable.

        'we can only use this one since it has a built in console effect.
        Print_Cmap = "Class Map match-" & map.match_any_all & " " & map.map_name & " (id " & CStr(id) & ")" & vbCrLf

        If Not map.Description = "" Then
            Print_Cmap = Print_Cmap & " Description: " & map.Description & vbCrLf
        End If

        ' is the match empty?
        If map.num_of_matches = 0 Then
            Print_Cmap = Print_Cmap & "  Match none" & vbCrLf
        End If

        For x = 1 To map.num_of_matches
            'OK.. now we will have to take each match, decide what
            'type of match it is and...

            Print_Cmap = Print_Cmap & "  Match " & GetClassMapMatchText(map.Match(x)) & vbCrLf
        Next x

        Print_Cmap = Print_Cmap
        Return Print_Cmap
    End Function

    ''' <summary>
    ''' Each class is printed through Show_Policy_Class_Map, which looks it up again by name.
    ''' </summary>
    Function Print_Pmap(ByRef pmap As policy_map_type, ByRef theRouter As router_type) As String
        Print_Pmap = vbCrLf & "  Policy Map " & pmap.map_name & vbCrLf
        Dim y As Int16
        For y = 1 To pmap.num_of_class_maps
            Print_Pmap = Print_Pmap & Show_Policy_Class_Map(theRouter, pmap.map_name, pmap.class_maps(y).class_map_name)

        Next

    End Function


    ''' <summary>
    ''' queue-list 1 protocol ip 1 tcp port 1221
    ''' queue-list 1 protocol ip 3 list 100
    ''' no queue-list 1
    ''' queue-list 1 queue 1 byte-count 1234 limit 64 [2]
    ''' queue-list 10 interface gigabitethernet0/0 1
    ''' queue-list 4 lowest-custom [number]
    ''' queue-list 3 default [number]
    ''' </summary>
    ''' <param name="curr"></param>
    Sub Queue_List_Cmds(ByRef curr As curr_type)

        ' Queue lists are keyed by number. The first command that names a number creates the list,
        ' and the no form does so too. cmds(2) must be numeric, because CShort raises an error
        ' otherwise.
        Dim QueueListIndex As Int16 'the index of the queue list under use.
        Dim QueueListName As Int16
        Dim QueueListExists As Boolean
        ' find the name of the list incoming in our command string for reference.
        QueueListName = CShort(curr.cmds(2))
        ' now look into the list to see if it exists.
        Dim i As Int32
        For i = 1 To temp_router.Queuing.num_of_qlists
            If QueueListName = temp_router.Queuing.queue_lists(i).list_number Then
                GoTo found_list
            End If
        Next
        'if we reach here, no queue exists.
        GoTo did_not_find_list
found_list:
        QueueListIndex = i
        QueueListExists = True
did_not_find_list:


        'if no list by this name exists already, create it
        If Not QueueListExists Then
            temp_router.Queuing.num_of_qlists += 1
            QueueListIndex = temp_router.Queuing.num_of_qlists
            ReDim Preserve temp_router.Queuing.queue_lists(QueueListIndex)
            temp_router.Queuing.queue_lists(QueueListIndex).list_number = QueueListName
        End If
        'new or existing, time to set the parameters.
        'curr.foundcmds(3),protocol,interface,lowest-custom,queue,default
        With temp_router.Queuing.queue_lists(QueueListIndex)
            Select Case curr.foundcmds(3)
                Case "default"
                    If curr.a_NO_command = False Then
                        ' default and lowest-custom use 0 for "unset", and every printer skips 0.
                        ' Setting either to 0 therefore has the same effect as the no form.
                        .default_queue = CShort(curr.cmds(4))
                    Else
                        .default_queue = 0
                    End If
                Case "interface"
                    ' The stored element is passed ByRef, so the helper edits the list held on the
                    ' router.
                    Add_Queue_Interface(temp_router.Queuing.queue_lists(QueueListIndex), curr)
                Case "lowest-custom"
                    If curr.a_NO_command = False Then
                        .lowest_custom_queue = CShort(curr.cmds(4))
                    Else
                        .lowest_custom_queue = 0
                    End If
                Case "protocol"
                    Add_Queue_Protocol(temp_router.Queuing.queue_lists(QueueListIndex), curr)
                Case "queue"
                    'there is different parameters here, byte or limit can be called first.
                    Add_Queue_Size(temp_router.Queuing.queue_lists(QueueListIndex), curr)
            End Select

        End With
    End Sub

    ''' <summary>
    ''' Interface entries are keyed by interface name, foundcmds(4), and the queue number comes from
    ''' cmds(5). Repeating an interface replaces its queue number. The no form removes the entry
    ''' whatever queue number it gives.
    ''' </summary>
    Sub Add_Queue_Interface(ByRef queue_list As queueing_list_type, ByRef curr As curr_type)

        Dim queue_id As Short = CShort(curr.cmds(5))
        Dim x As Int32 'worker variable.
        Dim exists As Boolean
        Dim order_id As Int16 ' used to name the queue. the ID number.

        ' first, see if the entry exists.
        For x = 1 To queue_list.num_of_interfaces
            If queue_list.interface(x).interface = curr.foundcmds(4) Then
                GoTo found_one

            End If
        Next
        GoTo not_found_one

found_one:
        exists = True
        order_id = x

not_found_one:
        ' For a no on an interface that is not listed, a blank slot is added here and removed
        ' again below, which leaves the list unchanged.
        If Not exists Then
            'we have an entry no there yet, create it!!!!!
            queue_list.num_of_interfaces += 1
            order_id = queue_list.num_of_interfaces
            ReDim Preserve queue_list.interface(order_id)

        End If
        'if nothing exists, then you have created one.
        'now lets turn it into two lists.
        'one is a queue list (command is in queue list interface)
        'the other is the no-ed items to remove it.
        '!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
        'ADD ITEM
        '!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
        'IF THE ITEM DOES NOT EXISTS AND THE COMMAND IS NO, WE SHOULD NOT MAKE IT.

        If Not curr.a_NO_command Then

            queue_list.interface(order_id).queue_number = queue_id
            queue_list.interface(order_id).interface = curr.foundcmds(4)

        Else

            'falsy = remove 

            'removing an item from a list
            'the idea is to shuffle the list DOWN
            'we want to remove item 1 (MAX 2 )
            'so we go from 1 to 1
            'if we want to remove item 2 (MAX 2) 
            'so we go from 2 to 2
            'if we want to remove item 2 (MAX 3) 
            'so we go from 2 to 3-1(2)
            ' result = the two protocol become one.
            ' why shift down by 1,because the command remmoving one record
            ' which because no longer used have to be copiled over,
            ' need to go down a 1 becuase the previous protocol was moved down.
            For x = order_id To queue_list.num_of_interfaces - 1
                ' Later entries shift down one place and the array is trimmed. Example: with 3
                ' entries, removing entry 2 copies entry 3 into slot 2, leaves a count of 2, and
                ' trims the array to 0..2.
                queue_list.interface(x) = queue_list.interface(x + 1)
            Next
            queue_list.num_of_interfaces -= 1
            ReDim Preserve queue_list.interface(queue_list.num_of_interfaces)

        End If
    End Sub


    ''' <summary>
    ''' Protocol entries are keyed by the queue number in cmds(5) together with the same layer 4 and
    ''' port, or the same list. A no for an entry that is not listed adds a slot and then removes
    ''' it, which changes nothing.
    ''' </summary>
    Sub Add_Queue_Protocol(ByRef queue_list As queueing_list_type, ByRef curr As curr_type)
        Dim protocol As Short = CShort(curr.cmds(5))
        Dim x As Int32 'worker variable.
        Dim exists As Boolean
        Dim order_id As Int16 ' used to name the proto and its ID number.

        ' first, see if the entry exists.
        For x = 1 To queue_list.num_of_protocols
            'see if the queue_list is the same.
            If queue_list.Protocol(x).queue_number = protocol Then
                If curr.foundcmds(6) = queue_list.Protocol(x).layer_4 Then
                    If IsNumeric(curr.cmds(7)) Then
                        If CShort(curr.cmds(7)) = queue_list.Protocol(x).port_number Then
                            GoTo found_one
                        Else
                            Continue For
                        End If
                    Else
                        'string version (does not seem to enter port ?
                        If curr.foundcmds(7) = queue_list.Protocol(x).port_description Then
                            GoTo found_one
                        Else
                            Continue For
                        End If
                    End If
                Else
                    If curr.foundcmds(6) = "list" Then
                        If curr.cmds(7) = queue_list.Protocol(x).acl Then
                            GoTo found_one
                        End If
                    End If
                End If
            End If
        Next
        GoTo not_found_one

found_one:
        exists = True
        order_id = x
not_found_one:

        If Not exists Then
            'we have an entry no there yet, create it!!!!!
            queue_list.num_of_protocols += 1
            order_id = queue_list.num_of_protocols
            ReDim Preserve queue_list.Protocol(order_id)
            ' The queue number is set when the entry is created, so that a later match or removal
            ' can find it.
            queue_list.Protocol(order_id).queue_number = protocol

        End If
        'if nothing exists, then you have created one.
        'now lets turn it into two lists.
        'one is a queue list (command is in queue list interface)
        'the other is the no-ed items to remove it.
        queue_list.Protocol(order_id).layer_3 = curr.foundcmds(4)
        ' layer_3 was written just above, before this check, so it is also set on an entry that is
        ' about to be removed.
        If Not curr.a_NO_command Then
            '!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
            'ADD PROTOCOL
            '!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
            'IF THE ITEM DOES NOT EXISTS AND THE COMMAND IS NO, WE SHOULD NOT MAKE IT.

            If curr.foundcmds(6) = "list" Then
                queue_list.Protocol(order_id).acl = curr.cmds(7)
            Else

                queue_list.Protocol(order_id).layer_4 = curr.foundcmds(6)
                If IsNumeric(curr.cmds(7)) Then
                    queue_list.Protocol(order_id).port_number = CShort(curr.cmds(7))
                Else
                    ' Named ports store both the number and the name. The name is what the show
                    ' and config output print. Names not listed here leave the port unset. echo is
                    ' 7 for both tcp and udp.
                    If curr.foundcmds(6) = "tcp" Then
                        Select Case curr.foundcmds(7)
                            Case "bgp"
                                queue_list.Protocol(order_id).port_number = 179
                                queue_list.Protocol(order_id).port_description = "bgp"
                            Case "echo"
                                queue_list.Protocol(order_id).port_number = 7
                                queue_list.Protocol(order_id).port_description = "echo"
                            Case "ftp"
                                queue_list.Protocol(order_id).port_number = 21
                                queue_list.Protocol(order_id).port_description = "ftp"
                            Case "telnet"
                                queue_list.Protocol(order_id).port_number = 23
                                queue_list.Protocol(order_id).port_description = "telnet"
                            Case "smtp"
                                queue_list.Protocol(order_id).port_number = 25
                                queue_list.Protocol(order_id).port_description = "smtp"
                            Case "www"
                                queue_list.Protocol(order_id).port_number = 80
                                queue_list.Protocol(order_id).port_description = "www"
                        End Select
                    ElseIf curr.foundcmds(6) = "udp" Then
                        Select Case curr.foundcmds(7)
                            Case "domain"
                                queue_list.Protocol(order_id).port_number = 53
                                queue_list.Protocol(order_id).port_description = "domain"
                            Case "echo"
                                queue_list.Protocol(order_id).port_number = 7
                                queue_list.Protocol(order_id).port_description = "echo"
                            Case "isakmp"
                                queue_list.Protocol(order_id).port_number = 500
                                queue_list.Protocol(order_id).port_description = "isakmp"
                            Case "snmp"
                                queue_list.Protocol(order_id).port_number = 161
                                queue_list.Protocol(order_id).port_description = "snmp"
                        End Select

                    End If
                End If
            End If
        Else
            'falsy = remove 

            'removing an item from a list
            'the idea is to shuffle the list DOWN
            'we want to remove item 1 (MAX 2 )
            'so we go from 1 to 1
            'if we want to remove item 2 (MAX 2) 
            'so we go from 2 to 2
            'if we want to remove item 2 (MAX 3) 
            'so we go from 2 to 3-1(2)
            ' result = the two protocol become one.
            ' why shift down by 1,because the command remmoving one record
            ' which because no longer used have to be copiled over,
            ' need to go down a 1 becuase the previous protocol was moved down.
            For x = order_id To queue_list.num_of_protocols - 1
                ' The removal works the same way as in Add_Queue_Interface.
                queue_list.Protocol(x) = queue_list.Protocol(x + 1)
            Next
            queue_list.num_of_protocols -= 1
            ReDim Preserve queue_list.Protocol(queue_list.num_of_protocols)

        End If
    End Sub


    ''' <summary>
    ''' Handles "queue N byte-count B limit L", with the two settings in either order. Example:
    ''' "queue-list 1 queue 1 byte-count 1234 limit 64" gives byte-count at word 5 with 1234 at word
    ''' 6, and limit at word 7 with 64 at word 8. An existing entry is reused only when both numbers
    ''' equal the stored pair, either way round.
    ''' </summary>
    Sub Add_Queue_Size(ByRef queue_list As queueing_list_type, ByRef curr As curr_type)
        Dim queue_id As Short = CShort(curr.cmds(4))
        Dim x As Int32 'return variable
        Dim exists As Boolean
        Dim order_id As Int16 ' used to name the proto and its ID number.
        ' first, see if the entry exists.
        For x = 1 To queue_list.num_of_queues
            'HEY< YOU NEED TO CHECK BOTH BYTE AND LIMIT IN THE LIST TO DECIDE!!!!!!!!
            If queue_list.queue(x).queue_number = queue_id Then
                If (queue_list.queue(x).byte_count = CDbl(curr.cmds(6)) And queue_list.queue(x).limit = Val(curr.cmds(8))) _
                    Or (queue_list.queue(x).limit = CDbl(curr.cmds(6)) And queue_list.queue(x).byte_count = Val(curr.cmds(8))) Then
                    GoTo found
                End If
            End If
        Next
        'if we reach here, no queue exists.
        GoTo not_found
found:
        exists = True
        order_id = x
not_found:
        If Not exists Then
            'we have an entry not there yet, create it!!!!!
            queue_list.num_of_queues += 1
            order_id = queue_list.num_of_queues
            ReDim Preserve queue_list.queue(order_id)
        End If
        'if nothing exists, then you have created one.
        'now lets turn it into two lists.
        'one is a queue list (command is in queue list interface)
        'the other is the no-ed items to remove it.
        '!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
        'ADD PROTOCOL
        '!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
        'IF THE ITEM DOES NOT EXISTS AND THE COMMAND IS NO, WE SHOULD NOT MAKE IT.
        queue_list.queue(order_id).queue_number = queue_id
        ' Only the keywords given are written. The other number keeps its earlier value.
        If Not curr.a_NO_command Then
            'there are 4 situations here,
            If curr.foundcmds(5) = "byte-count" Then
                queue_list.queue(order_id).byte_count = CInt(curr.cmds(6))
            ElseIf curr.foundcmds(7) = "byte-count" Then
                queue_list.queue(order_id).byte_count = CInt(curr.cmds(8))
            End If
            If curr.foundcmds(5) = "limit" Then
                queue_list.queue(order_id).limit = CInt(curr.cmds(6))
            ElseIf curr.foundcmds(7) = "limit" Then
                queue_list.queue(order_id).limit = CInt(curr.cmds(8))
            End If
        Else
            'removing an item from a list
            'the idea is to shuffle the list DOWN
            'we want to remove item 1 (MAX 2 )
            'so we go from 1 to 1
            'if we want to remove item 2 (MAX 2) 
            'so we go from 2 to 2
            'if we want to remove item 2 (MAX 3) 
            'so we go from 2 to 3-1(2)
            ' result = the two protocol become one.
            ' why shift down by 1,because the command remmoving one record
            ' which because no longer used have to be copiled over,
            ' need to go down a 1 becuase the previous protocol was moved down.
            For x = order_id To queue_list.num_of_queues - 1
                queue_list.queue(x) = queue_list.queue(x + 1)
            Next
            queue_list.num_of_queues -= 1
            ReDim Preserve queue_list.queue(queue_list.num_of_queues)
        End If
    End Sub

    ''' <summary>
    ''' Prints one line per setting. Zero values are hidden, and a port name is preferred over its
    ''' number.
    ''' </summary>
    Public Function Show_Queueing_Lists(ByRef router As router_type) As String
        Dim x As Int32
        Dim y As Int32
        'Buildt the list.
        Show_Queueing_Lists = "Current custom queue configuration:" & vbCrLf
        Show_Queueing_Lists = Show_Queueing_Lists & vbCrLf
        Show_Queueing_Lists = Show_Queueing_Lists & "List   Queue  Args" & vbCrLf
        Dim y2 As Integer
        For y = 1 To router.Queuing.num_of_qlists
            With router.Queuing.queue_lists(y)
                If .lowest_custom_queue Then
                    Show_Queueing_Lists = Show_Queueing_Lists & .list_number & "      " & .lowest_custom_queue & "      lowest custom queue" & vbCrLf
                End If

                If .default_queue Then
                    Show_Queueing_Lists = Show_Queueing_Lists & .list_number & "      " & .default_queue & "      default" & vbCrLf
                End If

                For x = 1 To .num_of_protocols
                    If .Protocol(x).layer_4 <> "" Then
                        Show_Queueing_Lists = Show_Queueing_Lists & .list_number & "      " & .Protocol(x).queue_number & "      " & "protocol " & .Protocol(x).layer_3
                        Show_Queueing_Lists = Show_Queueing_Lists & "            " & .Protocol(x).layer_4 & " port "
                        If .Protocol(x).port_description <> "" Then
                            Show_Queueing_Lists = Show_Queueing_Lists & .Protocol(x).port_description & vbCrLf
                        Else
                            Show_Queueing_Lists = Show_Queueing_Lists & .Protocol(x).port_number & vbCrLf
                        End If

                    End If
                    If .Protocol(x).acl <> "" Then
                        Show_Queueing_Lists = Show_Queueing_Lists & .list_number & "      " & .Protocol(x).queue_number & "      " & "protocol " & .Protocol(x).layer_3
                        Show_Queueing_Lists = Show_Queueing_Lists & "           " & .Protocol(x).layer_4 & " list " & .Protocol(x).acl & vbCrLf
                    End If
                Next

                For y2 = 1 To .num_of_interfaces
                    Show_Queueing_Lists = Show_Queueing_Lists & .list_number & "      " & .interface(y2).queue_number & "      " & .interface(y2).interface & vbCrLf
                Next

                For y2 = 1 To .num_of_queues
                    Show_Queueing_Lists = Show_Queueing_Lists & .list_number & "      " & .queue(y2).queue_number & "      "
                    If .queue(y2).byte_count <> 0 Then
                        Show_Queueing_Lists = Show_Queueing_Lists & "byte-count " & .queue(y2).byte_count
                    End If
                    If .queue(y2).limit <> 0 Then
                        Show_Queueing_Lists = Show_Queueing_Lists & " limit " & .queue(y2).limit
                    End If
                    Show_Queueing_Lists = Show_Queueing_Lists & vbCrLf
                Next
            End With
        Next
        Return Show_Queueing_Lists
    End Function

    ''' <summary>
    ''' The stored class-default is left out of the config. With no class maps, the function returns
    ''' Nothing rather than "".
    ''' </summary>
    Public Function Build_Class_Map_Config(ByRef router As router_type) As String
        Dim x As Integer
        For x = 1 To router.Queuing.num_of_cmaps
            'there should only be one instance of the key, so where
            'find the location in where it exists,
            If router.Queuing.class_maps(x).map_name <> "class-default" Then
                Build_Class_Map_Config = Build_Class_Map_Config & Print_Class_Map_Config(router.Queuing.class_maps(x))
            End If

        Next x
    End Function

    Public Function Build_Policy_Map_Config(ByRef router As router_type) As String
        Dim x As Integer
        For x = 1 To router.Queuing.num_of_pmaps
            'there should only be one instance of the key, so where
            'find the location in where it exists,
            Build_Policy_Map_Config = Build_Policy_Map_Config & Print_Pmap_Config(router.Queuing.policy_maps(x), router)
        Next x
    End Function

    ''' <summary>
    ''' A numeric ACL prints as "access-group N" and a named one as "access-group name X". These are
    ''' the two forms that Add_Cmap_Match parses.
    ''' </summary>
    Public Function Print_Class_Map_Config(ByRef map As class_map_type) As String
        Dim x, y As Int32 'worker variable.
        Print_Class_Map_Config = Print_Class_Map_Config & "class-map match-" & map.match_any_all & " " & map.map_name & vbCrLf
        'down one from show ".
        If Not map.Description = "" Then
            Print_Class_Map_Config = Print_Class_Map_Config & "  description " & map.Description & vbCrLf
        End If
        ' is the match empty?
        If map.num_of_matches = 0 Then
            Print_Class_Map_Config = Print_Class_Map_Config & "  match none" & vbCrLf
        End If

        For x = 1 To map.num_of_matches
            'OK.. now we will have to take each match, decide what
            'type of match it is and...
            Print_Class_Map_Config = Print_Class_Map_Config & "  match "
            With map.Match(x)
                Select Case map.Match(x).match_what
                    Case "acl"
                        If IsNumeric(map.Match(x).acl) Then
                            Print_Class_Map_Config = Print_Class_Map_Config & "access-group " & map.Match(x).acl & vbCrLf
                        Else
                            Print_Class_Map_Config = Print_Class_Map_Config & "access-group name " & map.Match(x).acl & vbCrLf
                        End If
                    Case "any"
                        Print_Class_Map_Config = Print_Class_Map_Config & "any" & vbCrLf
                    Case "class-map"
                        Print_Class_Map_Config = Print_Class_Map_Config & "class-map " & map.Match(x).class_map & vbCrLf
                    Case "destination-address"
                        Print_Class_Map_Config = Print_Class_Map_Config & "destination-address " & map.Match(x).destination_address & vbCrLf
                    Case "dscp"
                        Print_Class_Map_Config = Print_Class_Map_Config & "dscp " & map.Match(x).Dscp & vbCrLf
                    Case "input-interface"
                        Print_Class_Map_Config = Print_Class_Map_Config & "input-interface " & map.Match(x).input_interface & vbCrLf
                    Case "ip precedence"
                        Print_Class_Map_Config = Print_Class_Map_Config & "ip precedence "
                        ' Values are printed until the first 0, so a precedence of 0 never appears
                        ' and ends the list. This mirrors the cap of 4 values in the parser.
                        For y = 1 To 4
                            'the last one coming out is the length.
                            If map.Match(x).ip.Precedence(y) <> 0 Then
                                Print_Class_Map_Config = Print_Class_Map_Config & map.Match(x).ip.Precedence(y) & " "
                            Else
                                Exit For
                            End If
                        Next
                        Print_Class_Map_Config = Print_Class_Map_Config & vbCrLf
                    Case "ip rtp"
                        Print_Class_Map_Config = Print_Class_Map_Config & "ip rtp " & map.Match(x).ip.rtp_udp_lower_bound & " " & map.Match(x).ip.rtp_udp_range & vbCrLf
                    Case "mpls"
                        Print_Class_Map_Config = Print_Class_Map_Config & "mpls experimental "
                        For y = 1 To 8
                            'the last one coming out is the length.
                            If map.Match(x).mpls_bits(y) <> 0 Then
                                Print_Class_Map_Config = Print_Class_Map_Config & map.Match(x).mpls_bits(y) & " "
                            Else
                                Exit For
                            End If
                        Next
                        Print_Class_Map_Config = Print_Class_Map_Config & vbCrLf
                    Case "protocol"
                        Print_Class_Map_Config = Print_Class_Map_Config & "protocol " & map.Match(x).Protocol & vbCrLf
                    Case "qos-group"
                        Print_Class_Map_Config = Print_Class_Map_Config & "qos-group " & map.Match(x).qos_group & vbCrLf
                    Case "source-address"
                        Print_Class_Map_Config = Print_Class_Map_Config & "source-address " & map.Match(x).source_address & vbCrLf
                End Select
            End With
        Next x

        Return Print_Class_Map_Config
    End Function

    ''' <summary>
    ''' Classes whose global class map no longer exists are left out of the config, but they stay in
    ''' the policy.
    ''' </summary>
    Public Function Print_Pmap_Config(ByRef pmap As policy_map_type, ByRef theRouter As router_type) As String
        Dim CMapExists As Boolean
        Dim CMapIndex As Integer

        Dim y As Int32
        Print_Pmap_Config = Print_Pmap_Config & "policy-map " & pmap.map_name & vbCrLf

        With pmap


            For y = 1 To pmap.num_of_class_maps
                'SEE HERE IF THE CLASS-MAP EXISTS.
                'find the class-map index IN THE CLASS MAPS, with jsut this name
                'if found, use it.
                CMapIndex = GetClassMapIndex(pmap.class_maps(y).class_map_name, theRouter.Queuing.class_maps, theRouter.Queuing.num_of_cmaps)

                If CMapIndex > 0 Then
                    CMapExists = True
                Else
                    CMapExists = False
                End If

                If CMapExists Then
                    'Print class maps that exist only
                    Print_Pmap_Config = Print_Pmap_Config & " class " & pmap.class_maps(y).class_map_name & vbCrLf

                    ' ip precedence
                    If Not pmap.class_maps(y).ip_precedence = -1 Then Print_Pmap_Config = Print_Pmap_Config & "  set ip precedence " & pmap.class_maps(y).ip_precedence & vbCrLf
                    'bandwidth
                    If Not pmap.class_maps(y).Bandwidth.kbps_or_percent = "" Then

                        ' llq is tested before the plain kinds, because a priority class also
                        ' carries "kbps" or "percent".
                        If pmap.class_maps(y).Bandwidth.llq Then
                            'if here, add priority.
                            If pmap.class_maps(y).Bandwidth.kbps_or_percent = "kbps" Then
                                Print_Pmap_Config = Print_Pmap_Config & "  priority " & pmap.class_maps(y).Bandwidth.Kbps
                            Else
                                Print_Pmap_Config = Print_Pmap_Config & "  priority percent " & pmap.class_maps(y).Bandwidth.Percent
                            End If
                            'if the no there are no burst params, then we can safely assume reached here is because b and be are defined.
                            If pmap.class_maps(y).Bandwidth.burst <> 0 Then
                                ' A burst is added only when it is nonzero.
                                Print_Pmap_Config = Print_Pmap_Config & " " & pmap.class_maps(y).Bandwidth.burst
                            End If
                            Print_Pmap_Config = Print_Pmap_Config & vbCrLf
                        ElseIf pmap.class_maps(y).Bandwidth.kbps_or_percent = "kbps" Then
                            Print_Pmap_Config = Print_Pmap_Config & "  bandwidth " & pmap.class_maps(y).Bandwidth.Kbps & vbCrLf
                        ElseIf pmap.class_maps(y).Bandwidth.kbps_or_percent = "percent" Then
                            Print_Pmap_Config = Print_Pmap_Config & "  bandwidth percent " & pmap.class_maps(y).Bandwidth.Percent & vbCrLf
                        ElseIf pmap.class_maps(y).Bandwidth.kbps_or_percent = "remaining" Then
                            Print_Pmap_Config = Print_Pmap_Config & "  bandwidth remaining percent " & pmap.class_maps(y).Bandwidth.Percent & vbCrLf
                        End If

                    End If
                    ' strategy
                    If Not pmap.class_maps(y).strategy = "" Then
                        Print_Pmap_Config = Print_Pmap_Config & "  " & pmap.class_maps(y).strategy
                        If pmap.class_maps(y).randomDetectDscpBased Then
                            Print_Pmap_Config = Print_Pmap_Config & " dscp-based"
                        End If
                        Print_Pmap_Config = Print_Pmap_Config & vbCrLf
                    End If
                    'dscp
                    If Not pmap.class_maps(y).Dscp = "" Then Print_Pmap_Config = Print_Pmap_Config & "  set dscp " & pmap.class_maps(y).Dscp & vbCrLf

                    'compression
                    If (pmap.class_maps(y).rtpIPHeaderCompression Or pmap.class_maps(y).tcpIPHeaderCompression) Then
                        If pmap.class_maps(y).rtpIPHeaderCompression Then
                            Print_Pmap_Config = Print_Pmap_Config & "   compress header ip rtp" & vbCrLf
                        Else
                            Print_Pmap_Config = Print_Pmap_Config & "   compress header ip tcp" & vbCrLf
                        End If
                    End If
                End If
            Next

        End With
    End Function


    ''' <summary>
    ''' The text starts with a "!" line. On an error, the text built so far is returned and the
    ''' error is logged.
    ''' </summary>
    Public Function Build_Queueing_List_Config(ByRef router As router_type) As String
        Dim x As Int32
        Dim y As Int32

        Try
            Build_Queueing_List_Config = Build_Queueing_List_Config & "!" & vbCrLf

            For y = 1 To router.Queuing.num_of_qlists
                With router.Queuing.queue_lists(y)
                    ' PRINT OUT ALL PROTOCOLS.
                    For x = 1 To .num_of_protocols
                        If .Protocol(x).layer_4 <> "" Then
                            Build_Queueing_List_Config = Build_Queueing_List_Config & "queue-list " & .list_number & " protocol " & .Protocol(x).layer_3 & " " & .Protocol(x).queue_number
                            Build_Queueing_List_Config = Build_Queueing_List_Config & " " & .Protocol(x).layer_4 & " "
                            If .Protocol(x).port_description <> "" Then
                                Build_Queueing_List_Config = Build_Queueing_List_Config & .Protocol(x).port_description & vbCrLf
                            Else
                                Build_Queueing_List_Config = Build_Queueing_List_Config & .Protocol(x).port_number & vbCrLf
                            End If
                        End If
                        If .Protocol(x).acl <> "" Then
                            Build_Queueing_List_Config = Build_Queueing_List_Config & "queue-list " & .list_number & " protocol " & .Protocol(x).layer_3 & " " & .Protocol(x).queue_number
                            Build_Queueing_List_Config = Build_Queueing_List_Config & " " & .Protocol(x).layer_4 & " list " & .Protocol(x).acl & vbCrLf
                        End If
                    Next

                    For x = 1 To .num_of_interfaces
                        Build_Queueing_List_Config = Build_Queueing_List_Config & "queue-list " & .list_number & " interface " & .interface(x).interface & " " & .interface(x).queue_number & vbCrLf
                    Next
                    If .lowest_custom_queue <> 0 Then Build_Queueing_List_Config = Build_Queueing_List_Config & "queue-list " & .list_number & " lowest-custom " & .lowest_custom_queue & vbCrLf
                    If .default_queue <> 0 Then Build_Queueing_List_Config = Build_Queueing_List_Config & "queue-list " & .list_number & " default " & .default_queue & vbCrLf
                    For x = 1 To .num_of_queues
                        Build_Queueing_List_Config = Build_Queueing_List_Config & "queue-list " & .list_number & " queue " & .queue(x).queue_number & " "
                        If .queue(x).byte_count <> 0 Then Build_Queueing_List_Config = Build_Queueing_List_Config & "byte-count " & .queue(x).byte_count
                        If .queue(x).limit <> 0 Then Build_Queueing_List_Config = Build_Queueing_List_Config & " limit " & .queue(x).limit
                        Build_Queueing_List_Config = Build_Queueing_List_Config & vbCrLf
                    Next

                End With
            Next

        Catch ex As Exception
            NetSimLogError("cmds_queuing::Build_Queueing_List_Config()", ex.ToString())
        End Try
    End Function

    ''' <summary>
    ''' Resets packet_count on the named interface only, but clears TrafficStats on every interface.
    ''' show_output_exist is set False, so nothing is printed.
    ''' </summary>
    Public Sub ClearCounters(ByRef curr As curr_type)
        Dim fInd As Int16 = Return_Routers_Interface_number(curr.cmds(3), curr.cmds(4))
        temp_router.interface(fInd).packet_count = 0
        temp_router.interface(fInd).packet_counters_cleared = Krang_Time ' packets.
        Dim intfLoop As Integer
        For intfLoop = 1 To (temp_router.number_of_Created_Interfaces + temp_router.number_of_interfaces)
            temp_router.interface(intfLoop).TrafficStats.ClearStats()
        Next
        temp_router.show_output_exist = False
    End Sub

    ''' <summary>
    ''' Sums Percent over classes of kind "percent". Priority percent classes share that kind, so
    ''' they are included.
    ''' </summary>
    Public Function CalculateCurrentPercentBandwidth(ByRef policyMap As policy_map_type) As Short
        Dim x As Short
        Dim intCurrentTotalPercent As Short
        For x = 1 To policyMap.num_of_class_maps
            If policyMap.class_maps(x).Bandwidth.kbps_or_percent = "percent" Then
                intCurrentTotalPercent = intCurrentTotalPercent + policyMap.class_maps(x).Bandwidth.Percent
            End If
        Next

        Return intCurrentTotalPercent
    End Function

    ''' <summary>
    ''' Sums Percent over classes of kind "remaining" only.
    ''' </summary>
    Public Function CalculateCurrentRemainingBandwidth(ByRef policyMap As policy_map_type) As Short
        Dim x As Short
        Dim intCurrentTotalPercent As Short
        For x = 1 To policyMap.num_of_class_maps
            If policyMap.class_maps(x).Bandwidth.kbps_or_percent = "remaining" Then
                intCurrentTotalPercent = intCurrentTotalPercent + policyMap.class_maps(x).Bandwidth.Percent
            End If
        Next

        Return intCurrentTotalPercent
    End Function

    ''' <summary>
    ''' Ignores case and returns the first match. It returns 0 when nothing is found, and 0 is never
    ''' a valid map because index 0 is unused.
    ''' </summary>
    Public Function GetClassMapIndex(mapName As String, ByRef sourceToSearch() As class_map_type, numClassMaps As Int16) As Int16
        Dim cmap_index As Int16 = 0 ' our work variable.

        Dim x As Integer
        Dim mapName2 As String
        For x = 1 To numClassMaps
            mapName2 = sourceToSearch(x).map_name
            If UCase(mapName2) = UCase(mapName) Then GoTo found
        Next
        GoTo not_found

found:

        cmap_index = x

not_found:
        Return cmap_index
    End Function

    ''' <summary>
    ''' Uses the same rules as GetClassMapIndex, applied to policy maps.
    ''' </summary>
    Public Function GetPolicyMapIndex(mapName As String, ByRef sourceToSearch() As policy_map_type, numPolicyMaps As Int16) As Int16
        Dim pmap_index As Int16 = 0 ' our work variable.
        Dim x As Integer
        Dim mapName2 As String
        For x = 1 To numPolicyMaps
            mapName2 = sourceToSearch(x).map_name
            If UCase(mapName2) = UCase(mapName) Then GoTo found
        Next
        GoTo not_found

found:
        pmap_index = x

not_found:
        Return pmap_index
    End Function

    ''' <summary>
    ''' Searches only the classes attached to this policy, ignoring case. It returns 0 when the
    ''' class is not found.
    ''' </summary>
    Public Function GetPolicyClassMapIndex(ByRef policyMap As policy_map_type, ClassMapName As String) As Int16
        Dim pclass_map_index As Int16 = 0 ' our work variable.
        Dim x As Integer
        Dim mapName2 As String
        For x = 1 To policyMap.num_of_class_maps
            mapName2 = policyMap.class_maps(x).class_map_name
            If UCase(mapName2) = UCase(ClassMapName) Then GoTo found
        Next
        GoTo not_found

found:
        pclass_map_index = x

not_found:
        Return pclass_map_index
    End Function

    ''' <summary>
    ''' Named ACLs print as "access-group X" here, without "name", unlike the running config.
    ''' </summary>
    Public Function GetClassMapMatchText(ByRef thisMatch As class_map_match_type) As String
        With thisMatch
            Select Case .match_what
                Case "acl"
                    GetClassMapMatchText = GetClassMapMatchText & "access-group " & .acl
                Case "any"
                    GetClassMapMatchText = GetClassMapMatchText & "any"
                Case "dscp"
                    GetClassMapMatchText = GetClassMapMatchText & "dscp " & .Dscp
                Case "class-map"
                    GetClassMapMatchText = GetClassMapMatchText & "class-map " & .class_map
                Case "destination-address"
                    GetClassMapMatchText = GetClassMapMatchText & "destination-address " & .destination_address
                Case "input-interface"
                    GetClassMapMatchText = GetClassMapMatchText & "input-interface " & .input_interface
                Case "ip precedence"
                    GetClassMapMatchText = GetClassMapMatchText & "ip precedence "
                    Dim qx As Integer
                    For qx = 1 To 4
                        'the last one coming out is the length.
                        If .ip.Precedence(qx) <> 0 Then
                            GetClassMapMatchText = GetClassMapMatchText & .ip.Precedence(qx) & " "
                        Else
                            Exit For
                        End If
                    Next
                Case "ip rtp"
                    GetClassMapMatchText = GetClassMapMatchText & "ip rtp " & .ip.rtp_udp_lower_bound & " " & .ip.rtp_udp_range
                Case "mpls"
                    GetClassMapMatchText = GetClassMapMatchText & "mpls experimental "
                    Dim qx As Integer
                    For qx = 1 To 8
                        'the last one coming out is the length.
                        If .mpls_bits(qx) <> 0 Then
                            GetClassMapMatchText = GetClassMapMatchText & .mpls_bits(qx) & " "
                        Else
                            Exit For
                        End If
                    Next
                Case "protocol"
                    GetClassMapMatchText = GetClassMapMatchText & "protocol " & .Protocol
                Case "qos-group"
                    GetClassMapMatchText = GetClassMapMatchText & "qos-group " & .qos_group
                Case "source-address"
                    GetClassMapMatchText = GetClassMapMatchText & "source-address " & .source_address
            End Select
        End With
    End Function

    ''' <summary>
    ''' These strings are the keys passed to TrafficStats lookups, so changing their wording changes
    ''' which counters are read.
    ''' </summary>
    Public Function GetClassMapMatchTextShort(ByRef thisMatch As class_map_match_type) As String
        With thisMatch
            Select Case .match_what
                Case "acl"
                    GetClassMapMatchTextShort = .acl
                Case "any"
                    GetClassMapMatchTextShort = "any"
                Case "dscp"
                    GetClassMapMatchTextShort = .Dscp
                Case "class-map"
                    GetClassMapMatchTextShort = .class_map
                Case "destination-address"
                    GetClassMapMatchTextShort = .destination_address
                Case "input-interface"
                    GetClassMapMatchTextShort = .input_interface
                Case "ip precedence"
                    GetClassMapMatchTextShort = "ip precedence"
                Case "ip rtp"
                    GetClassMapMatchTextShort = "ip rtp " & .ip.rtp_udp_lower_bound & " " & .ip.rtp_udp_range
                Case "mpls"
                    GetClassMapMatchTextShort = "mpls experimental"
                Case "protocol"
                    GetClassMapMatchTextShort = .Protocol
                Case "qos-group"
                    GetClassMapMatchTextShort = "qos-group " & .qos_group
                Case "source-address"
                    GetClassMapMatchTextShort = "source-address " & .source_address
            End Select
        End With
    End Function

    ''' <summary>
    ''' An ACL match expands into the protocol of each ACL line, lowercased. Lines without a
    ''' protocol add nothing. A missing ACL gives an empty list.
    ''' </summary>
    Public Function GetClassMapMatchTextShortList(ByRef thisMatch As class_map_match_type) As IList(Of String)
        'list the acl to see if it exists.
        Dim ipACL As Integer
        Dim List As New List(Of String)

        With thisMatch
            Select Case .match_what
                Case "acl"
                    ipACL = Utilities.EntryQueries.FindIndexByName(temp_router.access_lists, thisMatch.acl)
                    If ipACL > -1 Then
                        Dim intLoop As Int32 'improbable worker.
                        For intLoop = 0 To temp_router.access_lists(ipACL).Entries.Count - 1
                            If Not Various_Functions.IsStringEmpty(temp_router.access_lists(ipACL).Entries(intLoop).EqProtocol) Then
                                'the line is there and no problem.
                                List.Add(LCase(temp_router.access_lists(ipACL).Entries(intLoop).EqProtocol))
                            ElseIf Not temp_router.access_lists(ipACL).Entries(intLoop).IsPortRange Then
                            End If
                        Next
                    End If
                Case "any"
                    List.Add("any")
                Case "dscp"
                    List.Add(.Dscp)
                Case "class-map"
                    List.Add(.class_map)
                Case "destination-address"
                    List.Add(.destination_address)
                Case "input-interface"
                    List.Add(.input_interface)
                Case "ip precedence"
                    List.Add("ip precedence")
                Case "ip rtp"
                    List.Add("ip rtp " & .ip.rtp_udp_lower_bound & " " & .ip.rtp_udp_range)
                Case "mpls"
                    List.Add("mpls experimental")
                Case "protocol"
                    List.Add(.Protocol)
                Case "qos-group"
                    List.Add("qos-group " & .qos_group)
                Case "source-address"
                    List.Add("source-address " & .source_address)
            End Select
        End With

        GetClassMapMatchTextShortList = List
    End Function

    ''' <summary>
    ''' Returns False for an index outside 1 to the total interface count, and for an interface with
    ''' no policy in either direction.
    ''' </summary>
    Function InterfaceServicePolicyExists(interfaceID As Short) As Boolean
        If interfaceID > 0 And interfaceID <= temp_router.number_of_Created_Interfaces + temp_router.number_of_interfaces Then
            If temp_router.interface(interfaceID).service_policy.input_policy <> "" Or temp_router.interface(interfaceID).service_policy.output_policy <> "" Then
                InterfaceServicePolicyExists = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Sorts List from Min to max, inclusive, in ascending order and in place. It alternates
    ''' forward and backward passes and shrinks the range to where the last move happened. Min and
    ''' max are passed ByVal, so the caller's bounds do not change. Example: 3, 1, 2 becomes 1, 2,
    ''' 3.
    ''' </summary>
    Public Sub BubbleSort(ByRef List() As Short, ByVal Min As Short, ByVal max As Short)
        Dim index As Short
        Dim inner As Short
        Dim lastSwap As Short
        Dim temp As Short

        Do While Min < max
            lastSwap = Min - 1
            index = Min + 1

            'forward pass, move larger values up.
            Do While index <= max
                If List(index - 1) > List(index) Then
                    temp = List(index - 1)
                    inner = index
                    Do
                        List(inner - 1) = List(inner)
                        inner = inner + 1
                    Loop While inner <= max AndAlso List(inner) < temp
                    List(inner - 1) = temp
                    lastSwap = inner - 1
                    index = inner + 1
                Else
                    index = index + 1
                End If
            Loop

            max = lastSwap - 1
            lastSwap = max + 1
            index = max - 1

            'backward pass, move smaller values down.
            Do While index >= Min
                If List(index + 1) < List(index) Then
                    temp = List(index + 1)
                    inner = index
                    Do
                        List(inner + 1) = List(inner)
                        inner = inner - 1
                    Loop While inner >= Min AndAlso List(inner) > temp
                    List(inner + 1) = temp
                    lastSwap = inner + 1
                    index = inner - 1
                Else
                    index = index - 1
                End If
            Loop

            Min = lastSwap + 1
        Loop
    End Sub

    ''' <summary>
    ''' Arrays with different upper bounds are never equal. Elements are compared pairwise from
    ''' LBound. Any error is logged and gives False.
    ''' </summary>
    Public Function CompareIntArrays(ByRef array1() As Short, ByRef array2() As Short) As Boolean
        Dim result As Boolean
        Dim x As Integer
        Try
            result = True
            If UBound(array1) <> UBound(array2) Then
                Return False
            End If
            For x = LBound(array1) To UBound(array1)
                If array1(x) <> array2(x) Then
                    result = False
                    Exit For
                End If
            Next
            Return result
        Catch ex As Exception
            NetSimLogError("cmds_queuing::CompareIntArrays()", ex.ToString())
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Needs to be synchronized with policy-map cir template !!
    ''' </summary>
    ''' <param name="theRouter">THEROUTER</param>
    ''' <param name="InterfaceNumber">ENTERING NUMBER</param>
    ''' <returns></returns>
    Public Function GetBandwidthForPolicy(ByRef theRouter As router_type, InterfaceNumber As Integer, ByRef policyMap As policy_map_type) As Hashtable
        Dim intLoop As Integer
        Dim interfaceBandwidth As Double
        Dim BandwidthList As New System.Collections.Hashtable


        Dim BandwidthLeft As Double
        'get bandwidth by interface
        interfaceBandwidth = (GetBandwidthByInterface(theRouter, InterfaceNumber))

        'reduce speed by allowable amount
        interfaceBandwidth = interfaceBandwidth * GetInterfaceMaxReservedBandwidth(theRouter, InterfaceNumber)
        ' BandwidthLeft starts from the reserved figure, not the raw interface rate. Percent
        ' classes below use interfaceBandwidth, so they also see the reduced figure.
        BandwidthLeft = interfaceBandwidth

        'get first the priority queue from the policy map (it is unique)
        Dim llqIndex As Integer
        'find the Level LLQ
        llqIndex = GetPriorityPolicyClassIndex(theRouter, GetPolicyMapIndex(policyMap.map_name, theRouter.Queuing.policy_maps, theRouter.Queuing.num_of_pmaps))
        ' The priority index is looked up on the router's stored policy, found by
        ' policyMap.map_name, and is then used to index policyMap. For the index to point at the
        ' right class, policyMap must be that same stored policy. GetPriorityPolicyClassIndex
        ' returns -1 when no class has llq set. The > 0 test below and the <> test in the loop
        ' both leave -1 alone.
        Dim bandwidth As Double
        If llqIndex > 0 Then
            If policyMap.class_maps(llqIndex).Bandwidth.kbps_or_percent = "kbps" Then
                bandwidth = policyMap.class_maps(llqIndex).Bandwidth.Kbps
            Else
                ' A percent priority is taken from the whole reserved bandwidth, because nothing
                ' has been subtracted yet at this point.
                bandwidth = BandwidthLeft * (policyMap.class_maps(llqIndex).Bandwidth.Percent / 100)
            End If
            ' Only the priority class lowers BandwidthLeft. Kbps and percent classes below do not,
            ' so "remaining" shares are always taken from what the priority class leaves.
            BandwidthLeft = BandwidthLeft - bandwidth
            ' Every value put in the table is scaled by 5, so readers of the table get the scaled
            ' figure, not kbps.
            bandwidth = bandwidth * 5
            BandwidthList.Add(policyMap.class_maps(llqIndex).class_map_name, bandwidth)
        End If
        'go through loop and populate class maps
        For intLoop = 1 To policyMap.num_of_class_maps
            If intLoop <> llqIndex Then
                If policyMap.class_maps(intLoop).Bandwidth.kbps_or_percent = "kbps" Then
                    bandwidth = policyMap.class_maps(intLoop).Bandwidth.Kbps
                ElseIf policyMap.class_maps(intLoop).Bandwidth.kbps_or_percent = "percent" Then
                    bandwidth = policyMap.class_maps(intLoop).Bandwidth.Percent / 100 * interfaceBandwidth
                ElseIf policyMap.class_maps(intLoop).Bandwidth.kbps_or_percent = "remaining" Then
                    bandwidth = ((policyMap.class_maps(intLoop).Bandwidth.Percent / 100) * BandwidthLeft)
                ElseIf policyMap.class_maps(intLoop).class_map_name = "class-default" And policyMap.class_maps(intLoop).Bandwidth.kbps_or_percent = "" Then
                    ' A class-default with no bandwidth of its own takes the remaining percentage
                    ' that no other class has claimed. It does not count itself, because its kind
                    ' is empty. With no "remaining" classes it gets all of BandwidthLeft.
                    bandwidth = (100 - CalculateCurrentRemainingBandwidth(policyMap)) / 100 * BandwidthLeft
                Else
                    ' Any other class without a bandwidth kind still gets an entry, with the value
                    ' 0.
                    bandwidth = 0
                End If
                bandwidth = bandwidth * 5
                ' Hashtable.Add throws on a key that is already present. Keys stay unique because
                ' Config_Pmap_Class_Action_2 reuses an existing entry instead of adding a second
                ' one with the same name. The priority class was added above and is skipped in
                ' this loop.
                BandwidthList.Add(policyMap.class_maps(intLoop).class_map_name, bandwidth)
            End If
        Next
        Return BandwidthList
    End Function

    ''' <summary>
    ''' Returns the bandwidth text for show output. An unset kind returns "" and logs an error.
    ''' Invalid indexes return Nothing and log an error.
    ''' </summary>
    Public Function GetBandwidthTextForPolicyClassMap(ByRef theRouter As router_type, pPolicyMapIndex As Integer, pPolicyClassMapIndex As Integer) As String
        'the police map index is the index number on the router.
        If IsPolicyIDValid(theRouter, pPolicyMapIndex) Then
            If IsPolicyClassIDValid(theRouter, pPolicyMapIndex, pPolicyClassMapIndex) Then
                With theRouter.Queuing.policy_maps(pPolicyMapIndex).class_maps(pPolicyClassMapIndex)
                    If .Bandwidth.kbps_or_percent = "kbps" Then
                        GetBandwidthTextForPolicyClassMap = .Bandwidth.Kbps & " (kbps)"
                    ElseIf .Bandwidth.kbps_or_percent = "percent" Then
                        GetBandwidthTextForPolicyClassMap = .Bandwidth.Percent & " (%)"
                    ElseIf .Bandwidth.kbps_or_percent = "remaining" Then
                        GetBandwidthTextForPolicyClassMap = "remaining " & .Bandwidth.Percent & " (%)"
                    Else
                        GetBandwidthTextForPolicyClassMap = ""
                        NetSimLogError("GetBandwidthTextForPolicyClassMap(...)", "Bandwidth not set when bandwidth text was called.")
                    End If
                End With
            Else
                NetSimLogError("GetBandwidthTextForPolicyClassMap(...)", "Invalid Policy Class Map Index")
            End If
        Else
            NetSimLogError("GetBandwidthTextForPolicyClassMap(...)", "Invalid Policy Map Index")
        End If
    End Function

    ''' <summary>
    ''' Returns True when a class map would match a ping. A match-all map with other than exactly
    ''' one match returns False at once. An ACL counts only when its lines contain both an echo
    ''' permit and an echo-reply permit.
    ''' </summary>
    Public Function IsPingAMatch(ByRef theRouter As router_type, ByRef theClassMap As class_map_type, Optional recursiveCheck As Object = 0) As Boolean
        Dim result As Boolean = False
        If theClassMap.match_any_all = "all" And theClassMap.num_of_matches <> 1 Then
            GoTo exit_now
        End If
        'quick check to see if ping matches any.
        Dim x As Integer
        For x = 1 To theClassMap.num_of_matches
            'checkwise should come from IP list.
            With theClassMap.Match(x)
                Select Case .match_what
                    Case "acl"
                        Dim ipACL As Integer
                        'list the acl to see if it exists.
                        Dim name As String
                        name = .acl
                        ipACL = Utilities.EntryQueries.FindIndexByName(theRouter.access_lists, name)
                        Dim checkforEcho As Boolean
                        Dim checkforEchoReply As Boolean
                        If ipACL > -1 Then
                            'make a double check... always good on ping commands.
                            checkforEcho = False
                            checkforEchoReply = False
                            Dim intLoop As Integer
                            For intLoop = 0 To theRouter.access_lists(ipACL).Entries.Count - 1

                                If InStr(theRouter.access_lists(ipACL).Entries(intLoop).FullList, "permit icmp any any echo") > 0 _
                                    And InStr(theRouter.access_lists(ipACL).Entries(intLoop).FullList, "permit icmp any any echo-reply") = 0 Then
                                    checkforEcho = True
                                End If

                                If InStr(theRouter.access_lists(ipACL).Entries(intLoop).FullList, "permit icmp any any echo-reply") > 0 Then
                                    checkforEchoReply = True
                                End If
                                If checkforEcho And checkforEchoReply Then
                                    GoTo exit_true
                                End If
                            Next

                        End If


                    Case "class-map"

                        Dim class_ID As Int32
                        ' recursiveCheck is an Object and is compared late-bound. Nesting is cut
                        ' off after 3 levels, so class maps that refer to each other stop there
                        ' instead of recursing forever.
                        If recursiveCheck < 3 Then
                            'CYCLE THROUGH ALL MAPS ID's.
                            'get ID of class-map.
                            class_ID = GetClassMapIndex(.class_map,
                                                        theRouter.Queuing.class_maps,
                                                        theRouter.Queuing.num_of_cmaps)
                            'check to see if its a match.

                            If IsClassMapIDValid(theRouter, class_ID) Then
                                ' A nested result overwrites result. An earlier ACL match has
                                ' already returned True through exit_true.
                                result = IsPingAMatch(theRouter, theRouter.Queuing.class_maps(class_ID), recursiveCheck + 1)
                            End If
                        End If

                End Select
            End With


        Next
        'DIDNT FIND ON OUT OF MATCH_ANY, NEVERMIND.
        GoTo exit_now
exit_true:
        Return True

exit_now:
        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing when either index is out of range.
    ''' </summary>
    Public Function GetClassMapName(ByRef theRouter As router_type,
                                    policyMapID As Integer,
                                    policyClassMapID As Object) As String
        'verify that policy ID and policy class ID are valid
        If policyMapID > 0 And policyMapID <= theRouter.Queuing.num_of_pmaps Then
            If policyClassMapID > 0 And policyClassMapID <= theRouter.Queuing.policy_maps(policyMapID).num_of_class_maps Then
                GetClassMapName = theRouter.Queuing.policy_maps(policyMapID).class_maps(policyClassMapID).class_map_name
            End If
        End If

    End Function

    ''' <summary>
    ''' policyID is an Object and is compared late-bound. Valid ids run from 1 to num_of_pmaps.
    ''' </summary>
    Public Function IsPolicyIDValid(ByRef theRouter As router_type,
                                    policyID As Object) As Boolean
        'verify that policy ID and policy class ID are valid
        If policyID > 0 And policyID <= theRouter.Queuing.num_of_pmaps Then
            IsPolicyIDValid = True
        Else
            IsPolicyIDValid = False
        End If
    End Function
    Public Function IsClassMapIDValid(ByRef theRouter As router_type,
                                    classMapID As Object) As Boolean
        'verify that policy ID and policy class ID are valid
        If classMapID > 0 And classMapID <= theRouter.Queuing.num_of_cmaps Then
            IsClassMapIDValid = True
        Else
            IsClassMapIDValid = False
        End If
    End Function

    Public Function IsPolicyClassIDValid(ByRef theRouter As router_type,
                                    policyMapID As Integer,
                                    policyClassMapID As Integer) As Boolean
        'verify that policy ID and policy class ID are valid
        If IsPolicyIDValid(theRouter, policyMapID) Then
            If policyClassMapID > 0 And policyClassMapID <= theRouter.Queuing.policy_maps(policyMapID).num_of_class_maps Then
                IsPolicyClassIDValid = True
            Else
                IsPolicyClassIDValid = False
            End If
        Else
            IsPolicyClassIDValid = False
        End If


    End Function

    ''' <summary>
    ''' Handles "mls qos trust" on one interface. A bare trust sets only the flag, and its no form
    ''' also clears the mode. A keyword other than device stores "trust KEYWORD" as the mode. The
    ''' device form sets or clears trust_device without touching the flag.
    ''' </summary>
    Public Sub SetMlsQosInterface(ByRef theRouter As router_type,
                               pInterfaceNumber As Integer,
                                  ByRef curr As curr_type)
        With theRouter.interface(pInterfaceNumber)
            ' check if trust can be processed
            If (curr.foundcmds(3) = "trust") Then
                If curr.foundcmds(4) = "" Then 'no command, clear the trust
                    If curr.a_NO_command = True Then
                        .mls_qos.trust_flag = False 'no trust
                        .mls_qos.trust_mode = ""
                    Else
                        .mls_qos.trust_flag = True 'interface trust
                    End If
                ElseIf curr.foundcmds(4) <> "device" Then
                    If curr.a_NO_command = True Then
                        .mls_qos.trust_flag = False 'no trust
                        .mls_qos.trust_mode = ""
                    Else
                        .mls_qos.trust_flag = True 'interface trust
                        .mls_qos.trust_mode = "trust " & curr.foundcmds(4) ' trust ip-precedence-dscp
                    End If
                ElseIf curr.foundcmds(4) = "device" Then
                    If curr.a_NO_command = True Then
                        .mls_qos.trust_device = ""
                    Else
                        .mls_qos.trust_device = curr.foundcmds(5)
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns the first class with llq set. It returns -1 when there is none or when the policy id
    ''' is invalid.
    ''' </summary>
    Public Function GetPriorityPolicyClassIndex(ByRef theRouter As router_type, policyID As Integer) As Integer
        Dim intLoop As Integer
        Dim PriorityClassIndex As Integer = -1
        If IsPolicyIDValid(theRouter, policyID) Then
            For intLoop = 1 To theRouter.Queuing.policy_maps(policyID).num_of_class_maps
                If theRouter.Queuing.policy_maps(policyID).class_maps(intLoop).Bandwidth.llq Then
                    PriorityClassIndex = intLoop
                    Exit For
                End If
            Next
        End If

        Return PriorityClassIndex

    End Function

End Module
End Namespace
