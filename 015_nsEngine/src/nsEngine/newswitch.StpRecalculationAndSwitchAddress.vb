' Manages the spanning-tree state of simulated switches and configures the switch's management IP
' address and default gateway. Instances live in pRouter.Switch.STP_MST_Inst, and each interface
' keeps a per-instance record in STP_Int, so both arrays must stay aligned by instance index
' whenever instances are removed or sorted. Set_STP_Recalculation flags interfaces for
' recalculation, arms their timers through Return_STP_Delay_Time, and calls Find_STP_DP_RP.
' Instance numbers that need a topology-change notice are appended to Switch.Send_STP_TCN, sent
' once at the end, and then cleared. Some routines read the shared temp_router and curr objects
' instead of the router passed to them.
Namespace nsEngine
Partial Module newswitch
    ''' <summary>
    ''' Finds the instance that both carries the given VLAN or VLAN list and contains interface
    ''' intnum. A VLAN string with a comma or dash is matched as a whole list; any other string is
    ''' matched as a single VLAN. Returns 99 when no instance matches.
    ''' </summary>
    Public Function Return_STP_Instance(ByRef theRouter As router_type, ByRef intnum As Short, ByRef vlan As String) As Short

        Dim c1 As Boolean
        Dim i As Short
        Dim retval As Short = 99

        ' The scan includes instance 0, so the loop runs from 0 through STP_Instance_Num_of.
        For i = 0 To theRouter.STP_Instance_Num_of
            c1 = False
            If InStr(1, vlan, ",") > 0 Or InStr(1, vlan, "-") > 0 Then
                If IS_Vlan_List_in_List(vlan, theRouter.Switch.STP_MST_Inst(i).vlans) Then c1 = True
            Else
                If Is_Vlan_in_List(vlan, theRouter.Switch.STP_MST_Inst(i).vlans) Then c1 = True
            End If
            If c1 Then
                ' Jumping out of the loop keeps i at the matching instance. For example, a match
                ' at instance 2 returns 2 and skips every later instance.
                If Int_In_STP_Instance(theRouter, i, intnum) Then GoTo PUT_AWAY
            End If
        Next i
        ' Reached only when the loop ends without a match, so retval keeps 99.
        GoTo GET_OUT
PUT_AWAY:
        retval = i
GET_OUT:
        Return retval

    End Function

    ''' <summary>
    ''' Deletes one instance by shifting every later entry down one slot and decreasing the count.
    ''' For example, with a count of 3, removing instance 1 copies slot 2 into slot 1 and slot 3
    ''' into slot 2, and the count becomes 2.
    ''' </summary>
    Public Sub Remove_STP_Instance(ByRef pRouter As router_type, ByRef instance As Short, ByRef vlan As String)
        '***********************************************************************************
        'This removes the instance number and changes everything to the next lowest
        'number to compensate.  I know it is not great with memory but it is the
        'only way I could figure out how to do it.
        '***********************************************************************************
        Dim Found_VLAN_Already As Boolean
        Dim instanceFound As Short
        Dim j As Short
        Dim i As Short
        ' A non-empty vlan decides the target. The search starts at instance 1, so instance 0 is
        ' never removed this way. With an empty vlan, a non-zero instance number is used directly.
        ' With neither, nothing changes.
        If vlan <> "" Then
            For i = 1 To pRouter.STP_Instance_Num_of
                If IS_Vlan_List_in_List(vlan, pRouter.Switch.STP_MST_Inst(i).vlans) Then
                    Found_VLAN_Already = True
                    instanceFound = i
                    Exit For
                End If
            Next i
        ElseIf instance <> 0 Then
            instanceFound = instance
        Else
            Exit Sub
        End If
        ' If a VLAN was given but no instance carries it, the array and the count stay untouched.
        If Not Found_VLAN_Already And vlan <> "" Then Exit Sub
        For i = instanceFound To pRouter.STP_Instance_Num_of
            ' Stops before reading slot i + 1 past the current count.
            If i = pRouter.STP_Instance_Num_of Then Exit For
            pRouter.Switch.STP_MST_Inst(i) = pRouter.Switch.STP_MST_Inst(i + 1)
        Next i
        pRouter.STP_Instance_Num_of = pRouter.STP_Instance_Num_of - 1
    End Sub

    ''' <summary>
    ''' Expands a comma-separated VLAN list into single numbers. Each dash range is replaced by
    ''' every number in it, for example "2,5-7" gives the entries 2, 5, 6 and 7.
    ''' </summary>
    Public Function Create_Long_List(ByRef vlanlist As String) As String

        Dim i As String = ""
        Dim z As String
        Dim t1 As Short
        Dim t2 As Short

        Dim zz() As String = Split(vlanlist, ",")
        For t1 = 0 To UBound(zz)
            If z = zz(t1) Then GoTo NEXT_TIME
            ' InStr returns a position, and any non-zero position counts as True here, so any
            ' entry containing a dash is treated as a range.
            If InStr(zz(t1), "-") Then
                Dim zzz() As String = Split(zz(t1), "-")
                ' Both range ends go through CShort, so each end must be a number within the Short
                ' range, or the conversion throws.
                For t2 = CShort(zzz(0)) To CShort(zzz(1))
                    i = i & t2 & ","
                Next t2
            Else
                i = i & zz(t1) & ","
            End If
NEXT_TIME:
        Next t1
        i = Replace(i, "," & z & ",", ",")
        If Left(i, Len(z) + 1) = z & "," Then
            i = Right(i, Len(i) - Len(z) - 1)
        End If

        If Right(i, Len(z) + 1) = "," & z Then
            i = Left(i, Len(i) - Len(z) - 1)
        End If
GET_OUT:
        Create_Long_List = i

    End Function

    ''' <summary>
    ''' Marks interfaces for spanning-tree recalculation. For each marked interface it sets
    ''' STP_Recalculating and sets STP_Delayed_Timer to Krang_Time plus the delay for that
    ''' interface. Unless DO_NOT_CALCULATE is set, it then asks Find_STP_DP_RP to pick designated
    ''' and root ports. Any exception is logged and the call returns.
    ''' </summary>
    Public Sub Set_STP_Recalculation(ByRef pRouter As router_type, ByRef instance As Short,
                                     ByRef int_num As Short, Optional ByRef DO_NOT_CALCULATE As Boolean = False)
        Dim t2 As Short
        Try
            '********************************************************************
            'This starts the timers for recalculation of STP
            'If the instance and int number present then recal that int otherwise
            'it is assumed to be recal all ints on the inst
            'In the case that int_num is -1 then you are saying to recal all
            'interfaces in this instance
            'In the case that instance is -1 then it is recalculation of all
            'instances
            'If both are present then a recalculation of that int in instance
            ' is being called
            'If both are -1 then it calculates all ints all instances
            '********************************************************************
            If Left(pRouter.Device_Type, 6) <> "Switch" Then Exit Sub
            ' Only devices whose type starts with "Switch" and that have at least one interface
            ' take part. The instance check below rejects only positive numbers above the current
            ' count, so instance 0 and -1 still pass.
            If pRouter.number_of_interfaces = 0 Then Exit Sub

            '*****************************************************************
            'This block is to make sure it is still a valid instance
            '*****************************************************************
            If instance > 0 And instance > pRouter.STP_Instance_Num_of Then Exit Sub

            '*****************************************************************
            'This handles instance #s present but interfacenum is -1
            '*****************************************************************
            Dim t1 As Short
            ' With a real instance and int_num -1, every member interface of that instance gets
            ' its timer armed.
            If instance >= 0 And int_num = -1 Then
                ' Interface indices run over physical interfaces first and then created ones. Of
                ' the created interfaces, only port channels are considered.
                For t1 = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
                    If t1 <= pRouter.number_of_interfaces Or
                        pRouter.interface(t1).interface_type = "PORTCHANNEL" Then
                        If Int_In_STP_Instance(pRouter, instance, t1) Then
                            pRouter.interface(t1).STP_Int(instance).STP_Recalculating = True
                            pRouter.interface(t1).STP_Int(instance).STP_Delayed_Timer =
                        Krang_Time + Return_STP_Delay_Time(pRouter, t1)
                        End If
                    End If
                Next t1
            End If

            '*****************************************************************
            'This handles when instance is -1 and interface is recalculated
            '*****************************************************************
            Dim c1 As Boolean
            ' With instance -1 and a real interface, each instance containing int_num is handled
            ' on its own. Every member interface with the same neighbor_mac as int_num is marked,
            ' int_num included.
            If instance = -1 And int_num > 0 Then
                For t2 = 0 To pRouter.STP_Instance_Num_of
                    c1 = False
                    If Int_In_STP_Instance(pRouter, t2, int_num) Then
                        For t1 = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
                            'The instance and Interface must be active entities to process 
                            'them 

                            ''IT looks like this will run through all interfaces on all instances
                            ''this should only run through all the interfaces that share the
                            ''same connection as int_num

                            If t1 <= pRouter.number_of_interfaces Or
                                pRouter.interface(t1).interface_type = "PORTCHANNEL" Then
                                ' The bounds check on int_num's STP_Int array protects the read of
                                ' STP_Int(t2) when that array is shorter than the instance count.
                                If pRouter.interface(int_num).STP_Int IsNot Nothing AndAlso
                                    t2 <= UBound(pRouter.interface(int_num).STP_Int) AndAlso
                                    (pRouter.interface(t1).STP_Int(t2).neighbor_mac =
                                    pRouter.interface(int_num).STP_Int(t2).neighbor_mac And
                                    Int_In_STP_Instance(pRouter, t2, t1)) Then
                                    pRouter.interface(t1).STP_Int(t2).STP_Recalculating = True
                                    ' c1 records whether another interface shares int_num's
                                    ' neighbor. When c1 is set, the whole-instance block below is
                                    ' skipped.
                                    If t1 <> int_num Then c1 = True
                                    pRouter.interface(t1).STP_Int(t2).STP_Delayed_Timer =
                                  Krang_Time + Return_STP_Delay_Time(pRouter, t1)
                                End If
                                'The following block makes it so the entire instance is recalculated 
                                'when either the RP or a BPDU or a topo change occurs on the instance
                            End If
                        Next t1
                    End If
                    ' If no other interface shares the neighbor and int_num has received at least
                    ' one BPDU, every physical interface in this instance is marked, not only the
                    ' members.
                    If pRouter.interface(int_num).STP_Int IsNot Nothing AndAlso
                        t2 <= UBound(pRouter.interface(int_num).STP_Int) AndAlso
                        (Not c1 And pRouter.interface(int_num).STP_Int(t2).BPDU_Recieved_Count > 0) Then
                        For t1 = 1 To pRouter.number_of_interfaces
                            pRouter.interface(t1).STP_Int(t2).STP_Recalculating = True
                            pRouter.interface(t1).STP_Int(t2).STP_Delayed_Timer =
                                    Krang_Time + Return_STP_Delay_Time(pRouter, t1)
                            'There should be no blocking when root bridge... forwarding moves quickly
                            If pRouter.stp_is_root_bridge(t2) Then
                                pRouter.interface(t1).STP_Int(t2).STP_Recalculating = True
                                ' On the root bridge this overwrites the Krang_Time-based value
                                ' with the plain value 2.
                                pRouter.interface(t1).STP_Int(t2).STP_Delayed_Timer = 2
                            End If
                        Next t1
                        ' When int_num faces the designated root of this instance, the instance's
                        ' interfaces are reset to their defaults and the instance number is queued
                        ' for a topology-change notice.
                        If pRouter.interface(int_num).STP_Int(t2).neighbor_mac =
                                    pRouter.stp_designated_root_add(t2) Then
                            Initialize_STP_Interfaces_To_Defaults(pRouter, t2, True)
                            ' Send_STP_TCN collects instance numbers, each followed by a comma,
                            ' for example "0,3,". The string is flushed at SEND_TCN.
                            pRouter.Switch.Send_STP_TCN = pRouter.Switch.Send_STP_TCN & t2 & ","
                        End If
                    End If
                Next t2
            End If


            ' With both an instance and an interface given, the only interfaces marked are those
            ' in the instance whose neighbor_mac equals int_num's. Marking happens only if int_num
            ' belongs to that instance.
            If instance >= 0 And int_num > 0 Then
                If Int_In_STP_Instance(pRouter, instance, int_num) Then
                    'WHY IS THIS RUNNING THROUGH ALL INTERFACES???????
                    'the instance and interface should be enough...
                    'especially when the interface has to equal int_num???
                    For t1 = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
                        'The instance and Interface must be active entities to process 
                        'them 
                        If t1 <= pRouter.number_of_interfaces Or
                            pRouter.interface(t1).interface_type = "PORTCHANNEL" Then
                            ' Unlike the block for instance -1, this comparison reads
                            ' STP_Int(instance) without a bounds check.
                            If pRouter.interface(t1).STP_Int(instance).neighbor_mac =
                                   pRouter.interface(int_num).STP_Int(instance).neighbor_mac Then
                                pRouter.interface(t1).STP_Int(instance).STP_Recalculating = True
                                pRouter.interface(t1).STP_Int(instance).STP_Delayed_Timer =
                                   Krang_Time + Return_STP_Delay_Time(pRouter, t1)
                            End If
                        End If
                    Next t1
                End If
            End If
            ' DO_NOT_CALCULATE skips the port selection, but any queued topology-change notices
            ' are still sent.
            If DO_NOT_CALCULATE = True Then GoTo SEND_TCN
            ' With instance -1, port selection runs for every instance that contains int_num. With
            ' a given instance, it runs once for that instance. With int_num -1, it does not run
            ' at all.
            If int_num <> -1 And instance = -1 Then
                For t2 = 0 To pRouter.STP_Instance_Num_of
                    If Int_In_STP_Instance(pRouter, t2, int_num) Then
                        Find_STP_DP_RP(int_num, t2, pRouter)
                    End If
                Next
            ElseIf int_num <> -1 And instance <> -1 Then
                Find_STP_DP_RP(int_num, instance, pRouter)
            End If

SEND_TCN:
            ' Len works as a condition here, so any non-empty queue is sent and then cleared,
            ' which stops the same notices from going out on the next call.
            If Len(pRouter.Switch.Send_STP_TCN) Then
                frmrouter(pRouter.my_router_number).Send_STP_BPDU_Topology_Change_Packets(pRouter.Switch.Send_STP_TCN, False, 0, Nothing)
                pRouter.Switch.Send_STP_TCN = ""
            End If

            Exit Sub
        Catch ex As Exception
            ' The error is only logged. Flags set before the failure stay set, and queued notices
            ' are not sent.
            NetSimLogError("newswitch::Set_STP_Recalculation()", ex.ToString)
            Return
        End Try

    End Sub
    ''' <summary>
    ''' The switch-wide Spanning_Tree_Mode is checked first. Any non-empty mode gives 3 even when
    ''' the interface state is empty. 30 is returned only when both strings are empty.
    ''' </summary>
    Public Function Return_STP_Delay_Time(ByRef pRouter As router_type, ByVal int_num As Integer) As Integer
        '*******************************************************************************
        'This returns either 3 seconds for very fast stp or 30 seconds for slow
        'stp.  Basically if this instance in on block of listening or learning
        'Then the recal process will be very quick and we don't have to wait 10 
        'steps so we return 3 but if they are just blocked then the recal process
        'takes a lot longer so the time return needs to be longer
        '*******************************************************************************
        If pRouter.Switch.Spanning_Tree_Mode <> "" Then
            Return 3
        ElseIf pRouter.interface(int_num).Spanning_tree_State <> "" Then
            Return 3
        Else
            Return 30
        End If
    End Function
    ''' <summary>
    ''' Picks a default cost from the interface's display name. A name starting with "Ethe" gives
    ''' 100, "Fast" gives 19 and "Gig" gives 4. A port channel takes the cost of one of its member
    ''' ports, and anything else gives 19.
    ''' </summary>
    Public Function Return_Int_STP_Default_Cost(ByRef pRouter As router_type, ByRef int_num As Short) As Short

        Dim retval As Short
        ' A prefix test is used instead of InStr, so a name like "FastEthernet" falls through to
        ' the "Fast" check and gets 19 instead of 100.
        If Left(pRouter.interface(int_num).interface_name_pretty, 4) = "Ethe" Then
            retval = 100
            GoTo GET_OUT
        End If
        If InStr(1, pRouter.interface(int_num).interface_name_pretty, "Fast") Then
            retval = 19
            GoTo GET_OUT
        End If
        If InStr(1, pRouter.interface(int_num).interface_name_pretty, "Gig") Then
            retval = 4
            GoTo GET_OUT
        End If
        ' A port channel with more than one entry in Ports takes the cost of Ports(1) through a
        ' recursive call. A single member, a missing member list or any exception gives 19.
        If InStr(1, pRouter.interface(int_num).interface_name_pretty, "Por") Then
            Try
                If pRouter.interface(int_num).portChannel IsNot Nothing Then
                    If pRouter.interface(int_num).portChannel.Ports IsNot Nothing _
                        AndAlso pRouter.interface(int_num).portChannel.Ports.Count > 1 Then
                        retval = Return_Int_STP_Default_Cost(pRouter, pRouter.interface(int_num).portChannel.Ports(1))
                    Else
                        retval = 19
                    End If
                Else
                    retval = 19
                End If
            Catch
                retval = 19
            End Try
            GoTo GET_OUT
        End If
        retval = 19
GET_OUT:
        Return retval

    End Function
    ''' <summary>
    ''' Builds the display name of an instance. Under PVST, an instance carrying VLAN 1 is named
    ''' "VLAN0001". Any other instance is named "VLAN" plus the last four characters of its
    ''' zero-padded VLAN string, for example "20" becomes "VLAN0020".
    ''' </summary>
    Public Function Return_STP_Instance_Name(ByRef pRouter As router_type, ByRef instance As Short) As String

        Dim i_name As String
        Dim vlanlist As String = pRouter.Switch.STP_MST_Inst(instance).vlans
        Dim instname As Short
        ' instname only decides between "VLAN0001" and the padded form. The MST name below uses
        ' the real instance index.
        If Is_Vlan_in_List("1", vlanlist) Then
            instname = 0
        Else
            instname = instance
        End If
        If pRouter.Switch.Running_PVST Then
            If instname = 0 Then
                i_name = "VLAN0001"
            Else
                ' Padding with five zeros and keeping the right four characters assumes a single
                ' VLAN number. A list such as "10,20" would be cut to its last four characters.
                i_name = "VLAN" & Right("00000" & pRouter.Switch.STP_MST_Inst(instance).vlans, 4)
            End If
        Else
            i_name = "MST" & instance
        End If
        Return_STP_Instance_Name = i_name

    End Function
    ''' <summary>
    ''' Expands the VLAN list and creates an MST instance for each VLAN that no instance from 1
    ''' upward already carries. VLAN 1 is always skipped.
    ''' </summary>
    Public Sub Create_STP_Instances_if_Dont_Exist(ByRef pRouter As router_type, ByRef instances As String)
        Dim f As Boolean
        Dim t As Short
        Dim instlist As String = Create_Long_List(instances)
        Dim inst() As String = Split(instlist, ",")
        Dim i As Short
        Dim p As String

        For i = 0 To UBound(inst)
            f = False

            If inst(i) = "1" Then GoTo NEXT_ITEM
            For t = 1 To pRouter.STP_Instance_Num_of
                ' The first instance that carries the VLAN sets f and ends the search for this
                ' VLAN.
                If Is_Vlan_in_List(inst(i), pRouter.Switch.STP_MST_Inst(t).vlans) Then
                    f = True
                    GoTo NEXT_VLAN
                End If
            Next t
NEXT_VLAN:

            If Not f Then
                ' The string VLAN number is converted implicitly for the subtraction, so VLAN "10"
                ' passes 9 as p. A non-numeric entry would throw here.
                p = inst(i) - 1
                Create_MST_Instance(pRouter, p, inst(i))
            End If
NEXT_ITEM:
        Next i

    End Sub
    ''' <summary>
    ''' Reports whether an instance is needed. It is needed when a VLAN interface or a VLAN in the
    ''' switch's VLAN table belongs to it. Without PVST, MST instance 0 is always treated as in use.
    ''' </summary>
    Public Function Is_STP_Instance_In_Use(ByRef pRouter As router_type, ByRef instance As Short) As Boolean
        Dim t1 As Short
        Dim inUse As Boolean

        Is_STP_Instance_In_Use = False
        ' This scan begins at number_of_interfaces, not one past it, and picks interfaces whose
        ' display name contains "vlan" in any letter case.
        For t1 = pRouter.number_of_interfaces To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            If InStr(1, pRouter.interface(t1).interface_name_pretty, "vlan", CompareMethod.Text) Then
                If Is_Vlan_in_List(pRouter.interface(t1).vlan, pRouter.Switch.STP_MST_Inst(instance).vlans) Then
                    inUse = True
                    GoTo VLAN_INTERFACES_CHECKED
                End If
            End If
        Next t1
VLAN_INTERFACES_CHECKED:
        If Not inUse Then
            For t1 = 1 To pRouter.Switch.Vlan_number_of
                If Is_Vlan_in_List(CStr(pRouter.Switch.vlans(t1).vlan_number), pRouter.Switch.STP_MST_Inst(instance).vlans) Then
                    inUse = True
                    GoTo VLAN_TABLE_CHECKED
                End If
            Next
VLAN_TABLE_CHECKED:
        End If
        ' This rule is applied after both VLAN scans, so instance 0 under MST counts as in use
        ' even when no VLAN matched.
        If Not pRouter.Switch.Running_PVST And instance = 0 Then inUse = True
        If inUse = False Then
            Is_STP_Instance_In_Use = False
        Else
            For t1 = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
                If t1 <= pRouter.number_of_interfaces Or
                    pRouter.interface(t1).interface_type = "PORTCHANNEL" Then
                    If Int_In_STP_Instance(pRouter, instance, t1) Then
                        GoTo PORT_IN_INSTANCE
                    End If
                End If
            Next t1
            Is_STP_Instance_In_Use = inUse
            GoTo GET_OUT
PORT_IN_INSTANCE:
            Is_STP_Instance_In_Use = True
        End If
GET_OUT:
    End Function

    ''' <summary>
    ''' Accepts a string only if it is numeric, lies within low to max inclusive, and is a multiple
    ''' of increments. For example, "8192" with increments 4096 and range 0 to 61440 passes, while
    ''' "100" fails because 100 Mod 4096 is 100.
    ''' </summary>
    Public Function Is_Valid_Number_In_Range(ByRef number As String, ByRef increments As Integer, ByRef low As Double, ByRef max As Double) As Boolean

        Dim num As Double
        Is_Valid_Number_In_Range = False
        If Not IsNumeric(number) Then GoTo GET_OUT
        num = CDbl(number)
        If num < low Or num > max Then GoTo GET_OUT
        If num Mod increments <> 0 Then GoTo GET_OUT
        Is_Valid_Number_In_Range = True
GET_OUT:

    End Function

    ''' <summary>
    ''' Reorders instances by their VLAN number using a pairwise exchange sort. Instance 0 always
    ''' sorts with the key 1. Every array indexed by instance is swapped together, so an instance's
    ''' root data and per-interface state stay matched.
    ''' </summary>
    Public Sub Sort_MST_Instances(ByRef pRouter As router_type)

        Dim max_Instances = pRouter.STP_Instance_Num_of
        Dim t3 As Short
        If max_Instances >= 2 Then
            Dim i, j As Short
            For i = 0 To max_Instances - 1
                For j = i + 1 To max_Instances
                    ' If any compared instance has a list or a range, the whole sort stops at
                    ' once. Any swaps already made are kept.
                    If InStr(1, pRouter.Switch.STP_MST_Inst(j).vlans, "-") <> 0 Or InStr(1, pRouter.Switch.STP_MST_Inst(j).vlans, ",") <> 0 Then Exit Sub
                    Dim t1 As Short
                    If i = 0 Then
                        t1 = 1
                    Else
                        ' The VLAN string is converted implicitly to Short, so this relies on the
                        ' single-number check above.
                        t1 = pRouter.Switch.STP_MST_Inst(i).vlans
                    End If
                    Dim t2 As Short = pRouter.Switch.STP_MST_Inst(j).vlans
                    Dim Tempipadd As String
                    Dim temprootcost As Integer
                    Dim Tempport As String
                    Dim tempprior As Integer
                    Dim TempRootBridge As Boolean
                    Dim Tempinst As mst_instance_type
                    Dim tempIntST As Spanning_Tree_int_Type

                    ' For example, with instance 1 on VLAN 30 and instance 2 on VLAN 20, the pair
                    ' (1,2) swaps, so instance 1 ends up on VLAN 20.
                    If t1 > t2 Then 'i need to swap
                        Tempipadd = pRouter.stp_designated_root_add(i)
                        pRouter.stp_designated_root_add(i) = pRouter.stp_designated_root_add(j)
                        pRouter.stp_designated_root_add(j) = Tempipadd
                        temprootcost = pRouter.stp_designated_root_cost(i)
                        pRouter.stp_designated_root_cost(i) = pRouter.stp_designated_root_cost(j)
                        pRouter.stp_designated_root_cost(j) = temprootcost
                        Tempport = pRouter.stp_designated_root_port(i)
                        pRouter.stp_designated_root_port(i) = pRouter.stp_designated_root_port(j)
                        pRouter.stp_designated_root_port(j) = Tempport
                        tempprior = pRouter.stp_designated_root_priority(i)
                        pRouter.stp_designated_root_priority(i) = pRouter.stp_designated_root_priority(j)
                        pRouter.stp_designated_root_priority(j) = tempprior
                        TempRootBridge = pRouter.stp_is_root_bridge(i)
                        pRouter.stp_is_root_bridge(i) = pRouter.stp_is_root_bridge(j)
                        pRouter.stp_is_root_bridge(j) = TempRootBridge
                        tempprior = pRouter.stp_Priority(i)
                        pRouter.stp_Priority(i) = pRouter.stp_Priority(j)
                        pRouter.stp_Priority(j) = tempprior
                        Tempinst = pRouter.Switch.STP_MST_Inst(i)
                        pRouter.Switch.STP_MST_Inst(i) = pRouter.Switch.STP_MST_Inst(j)
                        pRouter.Switch.STP_MST_Inst(j) = Tempinst
                        ' Only physical interfaces have their STP_Int entries swapped. Created
                        ' interfaces keep their old order.
                        For t3 = 1 To pRouter.number_of_interfaces
                            tempIntST = pRouter.interface(t3).STP_Int(i)
                            pRouter.interface(t3).STP_Int(i) = pRouter.interface(t3).STP_Int(j)
                            pRouter.interface(t3).STP_Int(j) = tempIntST
                        Next t3
                    End If
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Handles the interface ip address command and its no form on switches. On a 3550 or 3750,
    ''' beyond global mode, only VLAN interfaces accept an address, and the management VLAN's
    ''' interface also updates the switch address. Other switches are checked with
    ''' Is_Command_Allowed first, and "vlan 1" mirrors its address to the switch.
    ''' </summary>
    Public Sub Setup_Switch_IP_Address(ByRef pRouter As router_type, ByVal int_num As Integer, ByVal nocommand As Boolean,
                                              ByVal ipadd As String, ByVal subnetmask As String)
        '**************************************************************************************
        'This handles the ip_address command ???????????????????
        'The command for a switch is
        'enable
        'configure terminal
        'interface Vlan1
        'ip address 192.168.0.1 255.255.255.0
        'no shutdown
        'exit
        '**************************************************************************************
        Dim msg As String
        ' The model test reads temp_router while the other checks read pRouter, so both must refer
        ' to the same device for this branch to behave as intended.
        If (pRouter.Device_Type = "Switch3550" Or temp_router.Model.Contains("3750")) And pRouter.mode > GlobMode Then
            ' An interface that is still a switchport and is not a VLAN interface gets the L2
            ' error, and nothing is stored.
            If pRouter.interface(int_num).Switchport_Disabled = False And
                Left(pRouter.interface(int_num).interface_name_pretty, 4) <> "Vlan" Then
                pRouter.show_output = vbCrLf & vbCrLf & "% IP addresses may not be configured on L2 links."
                pRouter.show_output_exist = True
            ElseIf Left(pRouter.interface(int_num).interface_name_pretty, 4) = "Vlan" _
                    Then
                If pRouter.interface(int_num).vlan = CStr(pRouter.Switch.management_vlan) Then
                    Set_Switch_Ip_Address(pRouter, ipadd, subnetmask)
                End If
                ' The no form removes the address only when both the address and the mask match
                ' what is stored. A mismatch while an address exists prints "Invalid address". A
                ' no form on an interface with no address does nothing.
                If nocommand Then
                    'If no ip is right they are  because old address is same as
                    'new address and the NO command was used to get here
                    If ipadd = pRouter.interface(int_num).ip_Address And
                        subnetmask = pRouter.interface(int_num).subnet_mask Then
                        ' EIGRP and OSPF are told the interface is going down before its address
                        ' is cleared.
                        If pRouter.rtr.eigrp_AS IsNot Nothing AndAlso pRouter.rtr.eigrp_AS.Count > 0 Then
                            EigrpRouting.EigrpFunctions.InterfaceDown(pRouter, int_num, True, "interface")
                        End If
                        'this is for any OSPF interface on incoming connection does not have an
                        'address but gets a network statement in OSPF so it needs to be
                        'removed as an interfacenum from OSPF if it has no address.

                        If pRouter.rtr.ospf_enabled Then
                            Api.OspfCommandHandler.OspfInterfaceDown(pRouter, temp_router.rtr.OspfV2, int_num)
                        End If
                        pRouter.interface(int_num).ip_Address = ""
                        pRouter.interface(int_num).subnet_mask = ""

                    ElseIf pRouter.interface(int_num).ip_Address <> "" Then
                        pRouter.show_output = vbCrLf & "Invalid address"
                        pRouter.show_output_exist = True
                    End If
                Else 'it is not a no ip address occurance
                    ' The address is applied to temp_router's current interface, not to int_num.
                    ip_address_set_interface(pRouter, temp_router.current_interface_number, ipadd, subnetmask)
                End If
            End If
        Else
            msg = ""
            If Is_Command_Allowed(ipadd, subnetmask, msg) Then
                If nocommand Then
                    If ipadd = pRouter.interface(int_num).ip_Address And
                        subnetmask = pRouter.interface(int_num).subnet_mask Then
                        pRouter.interface(int_num).ip_Address = ""
                        pRouter.interface(int_num).subnet_mask = ""
                        ' In this branch, the switch address is cleared only for interface index
                        ' 13.
                        If int_num = 13 Then Set_Switch_Ip_Address(pRouter, ipadd, subnetmask)
                    ElseIf pRouter.interface(int_num).ip_Address <> "" Then
                        pRouter.show_output = vbCrLf & "Invalid address"
                        pRouter.show_output_exist = True
                    End If
                Else
                    ip_address_set_interface(pRouter, temp_router.current_interface_number, ipadd, subnetmask)
                    ' The name is lowercased before the comparison, so any letter case of "vlan 1"
                    ' also sets the switch address.
                    If LCase(pRouter.interface(int_num).interface_name_pretty) = "vlan 1" Then
                        Set_Switch_Ip_Address(pRouter, ipadd, subnetmask)
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Stores the default gateway on temp_router rather than on a passed-in router. An empty or
    ''' invalid address prints "% Incomplete command." and changes nothing.
    ''' </summary>
    Public Sub add_default_gateway(ByRef default_gateway As String)

        If Len(Trim(default_gateway)) = 0 Then
            temp_router.show_output_exist = True
            temp_router.show_output = vbCrLf & "% Incomplete command."
            Exit Sub
        End If
        If Is_Ip_Valid(default_gateway) = False Then
            temp_router.show_output_exist = True
            temp_router.show_output = vbCrLf & "% Incomplete command."
            Exit Sub
        End If
        ' If the new value equals the stored one, the method returns without writing.
        If temp_router.Switch.default_gateway = default_gateway Then Exit Sub
        temp_router.Switch.default_gateway = default_gateway

    End Sub
    ''' <summary>
    ''' Sets or clears the switch-wide management address. The no form is read from the shared curr
    ''' object and clears both fields before any validation. Otherwise the mask must be non-empty,
    ''' the address at most 15 characters and valid, and the mask valid.
    ''' </summary>
    Public Sub Set_Switch_Ip_Address(ByRef pRouter As router_type, ByRef ipadd As String, ByRef submask As String)

        '****************************************************************

        If curr.a_NO_command Then
            'the no does not matter here but msg does not use the address
            'below, just the subnet
            pRouter.Switch.ip_Address = ""
            pRouter.Switch.subnet_mask = ""
            GoTo GET_OUT
        End If

        If Len(Trim(submask)) = 0 Then
            pRouter.show_output_exist = True
            pRouter.show_output = vbCrLf & "% Incomplete command."
            GoTo GET_OUT
        End If
        If Len(Trim(ipadd)) > 15 Then
            pRouter.show_output_exist = True
            pRouter.show_output = vbCrLf & "% Incomplete command."
            GoTo GET_OUT
        End If
        If Is_Ip_Valid(ipadd) = False Then
            pRouter.show_output_exist = True
            pRouter.show_output = vbCrLf & "% Incomplete command."
            GoTo GET_OUT
        End If

        If Is_Mask_Valid(submask) = False Then
            pRouter.show_output_exist = True
            pRouter.show_output = vbCrLf & "% Incomplete command."
            GoTo GET_OUT
        End If
        ' The mask is converted for the router's current interface before the switch fields are
        ' stored. Nothing is stored if any earlier check failed.
        Create_Subnet_Slash(submask, pRouter, pRouter.current_interface_number)
        pRouter.Switch.ip_Address = ipadd
        pRouter.Switch.subnet_mask = submask
        '****************************************************************
GET_OUT:
    End Sub
End Module
End Namespace
