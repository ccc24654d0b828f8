' Models one multilink bundle: its fragmentation settings, interleave flag, name, and enable state
' with the time it was enabled. Two parallel LongCollections hold the member interface IDs and
' each member's enabled time. Uptime and the derived sequence number come from UnixTimeStamp minus
' the stored enable time. Shared helpers take the router and a bundle, resolve member IDs to
' records in the router's interface array, and keep all members, only active ones (non-zero time)
' or only inactive ones (zero time). The two collections must keep the same length and order,
' because position x in one describes position x in the other.
Imports nsEngine.[Global]

Namespace nsEngine
    Partial Friend Class MultilinkInterface
        ''' <summary>
        ''' Selects which of DelayMilliSeconds, Maximum or Size GetFragmentSizeInBytes uses;
        ''' emDisable uses none of them.
        ''' </summary>
        Public Enum eFragmentationType As Integer
            emDelay = 0
            emDisable = 1
            emMaximum = 2
            emSize = 3
        End Enum

        Private _FragmentType As eFragmentationType
        Private _DelayMilliseconds As Integer
        Private _Maximum As Integer
        Private _Size As Integer

        Private _EnabledTime As Double ' The time that the entire link becomes enabled
        Private _IsEnabled As Boolean
        ''' <summary>
        ''' These are 1-based parallel lists: entry x here is an index into router.interface, and
        ''' entry x of _InterfaceMembersEnabledTimes is that member's enable time, with 0 marking it
        ''' inactive.
        ''' </summary>
        Private _InterfaceMemberIDs As New LongCollection()
        Private _InterfaceMembersEnabledTimes As New LongCollection()

        Private _Interleave As Boolean
        Private _BundleName As String

#Region "Properties"
        Public Property Interleave() As Boolean
            Get
                Return _Interleave
            End Get
            Set(ByVal Value As Boolean)
                _Interleave = Value
            End Set
        End Property

        Public ReadOnly Property TypeOfFragmentation() As eFragmentationType
            Get
                Return _FragmentType
            End Get
        End Property

        Public ReadOnly Property DelayMilliSeconds() As Integer
            Get
                Return _DelayMilliseconds
            End Get
        End Property

        Public ReadOnly Property Maximum() As Integer
            Get
                Return _Maximum
            End Get
        End Property

        Public ReadOnly Property Size() As Integer
            Get
                Return _Size
            End Get
        End Property

        ''' <summary>
        ''' Measures the time since Enable last went from False to True. It reports 0 while the
        ''' bundle is disabled.
        ''' </summary>
        ReadOnly Property BundleUpTime() As Double
            Get
                If Me.Enable Then
                    Return UnixTimeStamp() - _EnabledTime
                Else
                    Return 0
                End If
            End Get
        End Property

        Property Enable() As Boolean
            Get
                Return _IsEnabled
            End Get
            Set(ByVal Value As Boolean)
                Dim tmpNow As Double
                ' Only a change from disabled to enabled stamps _EnabledTime, so uptime counts
                ' from that moment. Setting False clears both the flag and the time; setting True
                ' again leaves both as they are.
                If (Value) And (Not (Me.Enable)) Then
                    _IsEnabled = True
                    tmpNow = UnixTimeStamp()
                    _EnabledTime = tmpNow
                ElseIf Not Value Then
                    _IsEnabled = False
                    _EnabledTime = 0
                End If
            End Set
        End Property

        ReadOnly Property ActiveLinks() As Integer
            Get
                Dim tmpCount As Integer
                Dim tmpID As Integer

                tmpCount = 0

                ' Counts members whose stored time is positive, so a negative time is counted by
                ' neither this property nor InactiveLinks.
                For tmpID = 1 To _InterfaceMemberIDs.Count
                    If _InterfaceMembersEnabledTimes.Item(tmpID) > 0 Then tmpCount = tmpCount + 1
                Next tmpID
                Return tmpCount
            End Get
        End Property

        ReadOnly Property InactiveLinks() As Integer
            Get
                Dim tmpCount As Integer
                Dim tmpID As Integer

                tmpCount = 0

                For tmpID = 1 To _InterfaceMemberIDs.Count
                    If _InterfaceMembersEnabledTimes.Item(tmpID) = 0 Then tmpCount = tmpCount + 1
                Next tmpID
                Return tmpCount
            End Get
        End Property

        Property BundleName() As String
            Get
                Return _BundleName
            End Get
            Set(ByVal Value As String)
                _BundleName = Value
            End Set
        End Property

        ''' <summary>
        ''' The Double product is converted to Integer, rounding halves to even: an uptime of 125
        ''' gives 12.5 and returns 12, while 135 gives 13.5 and returns 14.
        ''' </summary>
        ReadOnly Property SequenceNumber() As Integer
            Get
                ' SequenceNumber is directly proportional to BundleUpTime
                Return Me.BundleUpTime * 0.1
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Each member ID is used directly as a position in router.interface.
        ''' </summary>
        Public Shared Function GetInterfaceMembers(ByRef router As router_type, ByVal multilink As MultilinkInterface) As IEnumerable(Of int_type)
            Dim tmpList As New List(Of int_type)()
            For x As Integer = 1 To multilink._InterfaceMemberIDs.Count
                tmpList.Add(router.interface(multilink._InterfaceMemberIDs.Item(x)))
            Next
            Return tmpList
        End Function

        Public Shared Function GetActiveInterfaceMembers(ByRef router As router_type, ByVal multilink As MultilinkInterface) As IEnumerable(Of int_type)
            Dim tmpList As New List(Of int_type)()
            For x As Integer = 1 To multilink._InterfaceMemberIDs.Count
                ' Any non-zero time counts as active here, whereas ActiveLinks requires a positive
                ' one.
                If multilink._InterfaceMembersEnabledTimes.Item(x) <> 0 Then
                    tmpList.Add(router.interface(multilink._InterfaceMemberIDs.Item(x)))
                End If
            Next
            Return tmpList
        End Function

        Public Shared Function GetInactiveInterfaceMembers(ByRef router As router_type, ByVal multilink As MultilinkInterface) As IEnumerable(Of int_type)
            Dim tmpList As New List(Of int_type)()
            For x As Integer = 1 To multilink._InterfaceMemberIDs.Count
                If multilink._InterfaceMembersEnabledTimes.Item(x) = 0 Then
                    tmpList.Add(router.interface(multilink._InterfaceMemberIDs.Item(x)))
                End If
            Next
            Return tmpList
        End Function

        ''' <summary>
        ''' Treats -1 from GetInterfaceMembersUpTime as "not a member"; every other value, including
        ''' 0, counts as membership.
        ''' </summary>
        Public Function IsInterfaceAMember(ByVal interfaceID As Integer) As Boolean

            If GetInterfaceMembersUpTime(interfaceID) = -1 Then
                IsInterfaceAMember = False
            Else
                IsInterfaceAMember = True
            End If

        End Function

        Public Shared Function GetBandwidth(ByRef router As router_type, ByVal multilink As MultilinkInterface) As Double
            Dim tmpInterfaceIndex As Integer
            Dim iteratedInterfaceIndex As Short
            iteratedInterfaceIndex = router.number_of_Created_Interfaces
            ' Walks indices from number_of_Created_Interfaces up to the sum of both counts, using
            ' the first interface whose Multilink refers to this same object. For example, 4
            ' physical and 2 created interfaces give indices 2 to 6. If none matches, the result
            ' is 0.
            For tmpInterfaceIndex = iteratedInterfaceIndex To CShort(router.number_of_interfaces + router.number_of_Created_Interfaces)
                If router.interface(tmpInterfaceIndex).Multilink Is multilink Then
                    Return GetBandwidthByInterface(router, tmpInterfaceIndex)
                End If
            Next
            Return 0
        End Function

        Public Shared Function GetActiveMemberUpTime(ByRef router As router_type, ByVal multilink As MultilinkInterface, ByVal member As int_type) As Double
            Dim tmpInterfaceIndex As Integer
            For tmpInterfaceIndex = 1 To multilink._InterfaceMemberIDs.Count
                ' Members are matched by display name rather than by ID, and the first match wins.
                ' A member that isn't found gives 0.
                If router.interface(multilink._InterfaceMemberIDs.Item(tmpInterfaceIndex)).interface_name_pretty =
                                   member.interface_name_pretty Then
                    Return multilink.GetInterfaceMembersUpTime(multilink._InterfaceMemberIDs.Item(tmpInterfaceIndex))
                End If
            Next
            Return 0
        End Function

        Function GetFragmentSizeInBytes(ByVal pBandwidthInBytes As Integer) As Integer

            ' A type outside the four cases leaves the function at its default result of 0.
            Select Case TypeOfFragmentation
                Case eFragmentationType.emDelay
                    ' Scales pBandwidthInBytes by the delay in seconds: 20 ms with 1,000,000 gives
                    ' 0.02 × 1,000,000 = 20,000 bytes.
                    GetFragmentSizeInBytes = (DelayMilliSeconds / 1000) * pBandwidthInBytes
                Case eFragmentationType.emDisable
                    ' The MTU for ethernet is 1500 bytes
                    GetFragmentSizeInBytes = 1500
                Case eFragmentationType.emMaximum
                    ' Maximum means the number of fragments, not the size of the frame.
                    GetFragmentSizeInBytes = 1500 / _Maximum
                Case eFragmentationType.emSize
                    GetFragmentSizeInBytes = _Size
            End Select
        End Function
#End Region

    End Class

End Namespace
