Imports System.Runtime.CompilerServices

Namespace nsEngine
Partial Module [global]

    ''' <summary>
    ''' A GLBP forwarder in the Short state is listening: another router has announced it and it is
    ''' not yet forwarding. The AVG hands such forwarders over (CalculateGLBPVrfTable).
    ''' </summary>
    <Extension()>
    Public Function isListening(ByVal state As ScopeKind) As Boolean
        Return state = ScopeKind.Short
    End Function

    ''' <summary>
    ''' True for Short, the AVG state of the device that is the group's active AVG.
    ''' </summary>
    <Extension()>
    Public Function IsActiveAvg(ByVal state As TrackStatus) As Boolean
        Return state = TrackStatus.Short
    End Function

    ''' <summary>
    ''' This device's AVF in a GLBP group: primary while the interface owns a forwarder it did not
    ''' take over from another router.
    ''' </summary>
    Structure GlbpAvf
        Public forwarder_primary As Boolean
    End Structure

    ''' <summary>
    ''' This device's AVG in a GLBP group, as Api.GlbpReport.Calculate_Hsrp_VRRP_Master_State last
    ''' worked it out. AVG_EnumNum is Short while the device is the active AVG, Up while it speaks
    ''' in the group and Down in Init; it is the value the hellos carry. Compared with a
    ''' TrackStatus, the AVG compares its AVG_EnumNum.
    ''' </summary>
    Structure GlbpAvg
        Public AVG_EnumNum As TrackStatus
        Public AVF As GlbpAvf

        ''' <summary>
        ''' The local AVG in forwarder terms: Active while it is the active AVG, Short (listening)
        ''' otherwise.
        ''' </summary>
        Public ReadOnly Property localAvg As ScopeKind
            Get
                Return If(AVG_EnumNum = TrackStatus.Short, ScopeKind.Active, ScopeKind.Short)
            End Get
        End Property

        Public Shared Operator =(ByVal avg As GlbpAvg, ByVal state As TrackStatus) As Boolean
            Return avg.AVG_EnumNum = state
        End Operator

        Public Shared Operator <>(ByVal avg As GlbpAvg, ByVal state As TrackStatus) As Boolean
            Return avg.AVG_EnumNum <> state
        End Operator
    End Structure

    ''' <summary>
    ''' The group's forwarder table is Members: the entries the AVG assigns, announces in its
    ''' hellos and the ARP replies and show glbp read. The AVG state is kept in Status.
    ''' </summary>
    Partial Structure GlbpState
        Private m_avfPrimary As Boolean

        Public Property AVG() As GlbpAvg
            Get
                Dim result As GlbpAvg
                result.AVG_EnumNum = Status
                result.AVF.forwarder_primary = m_avfPrimary
                Return result
            End Get
            Set(ByVal value As GlbpAvg)
                Status = value.AVG_EnumNum
                m_avfPrimary = value.AVF.forwarder_primary
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' A GLBP forwarder entry: OwnerMac and OwnerIp are the MAC and IP of the router that owns it,
    ''' PreviousOwnerMac the MAC of the one that owned it before and Sequence the ARP reply turn.
    ''' The forwarder state is scope, read as forwarder_state.
    ''' </summary>
    Partial Structure ConfigEntry
        ''' <summary>
        ''' The forwarder number (the Fwd column of show glbp brief); ARP replies take the
        ''' forwarders in its order.
        ''' </summary>
        Public forwarder_number As Integer
        Public forwarder_virtual_mac As String
        ''' <summary>
        ''' The owner's AVG state from its last hello.
        ''' </summary>
        Public owner_AVG_state As TrackStatus
        Public forwarder_active As Boolean
        ''' <summary>
        ''' The owner's weight: a handed-over forwarder goes to the highest.
        ''' </summary>
        Public prio As Integer
        Public isAVFCandidate As Boolean

        Public Property forwarder_state() As ScopeKind
            Get
                Return scope
            End Get
            Set(ByVal value As ScopeKind)
                scope = value
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' A GLBP hello: Entries are the forwarders the AVG announces, active marks a hello from the
    ''' AVG, authentication and virtual_ip carry the group's password and virtual address.
    ''' </summary>
    Partial Structure GlbpHelloPacket
        Public group_num As String
        Public group_AVG_enumNum As TrackStatus
        Public InterfaceMacAddress As String
    End Structure

End Module
End Namespace
