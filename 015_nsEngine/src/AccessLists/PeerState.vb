Namespace AccessLists
    ''' <summary>
    ''' States of a BGP peer session, in the order the session passes them: code compares them
    ''' with &lt; and &gt;. UDPATING is the state in which updates flow, that is Established.
    ''' </summary>
    Friend Enum PeerState As Integer
        Idle = 0
        Connect = 1
        Active = 2
        OpenSent = 3
        OpenConfirm = 4
        Established = 5
        UDPATING = 5
        Stopped = 6
    End Enum

    ''' <summary>
    ''' A configurable on/off setting. Disabled is 0, so an unset value reads as Disabled. ANY
    ''' (next-hop-self set) and NEVER (connected check in force) are the Enabled value.
    ''' </summary>
    Friend Enum AdminState As Integer
        Disabled = 0
        Enabled = 1
        ANY = 1
        NEVER = 1
    End Enum

    ''' <summary>
    ''' Line protocol state of an interface. Down is 0, so an unknown interface reads as Down.
    ''' </summary>
    Friend Enum InterfaceProtocolState As Integer
        Down = 0
        Up = 1
    End Enum
End Namespace
