Namespace Monitoring
    ''' <summary>
    ''' Anything a track object can follow (tracked interfaces, routing nodes).
    ''' </summary>
    Friend Interface ITrackable
    End Interface

    ''' <summary>
    ''' Reports the reachability (Up or Down) of an IP SLA operation and raises StateChanged when
    ''' it turns.
    ''' </summary>
    Friend Interface IProbeNotifier
        Event StateChanged As EventHandler(Of TrackStateEventArgs)
        ReadOnly Property Status As NodeRole
    End Interface

    ''' <summary>
    ''' The state a tracked operation left and the state it entered.
    ''' </summary>
    Friend Class TrackStateEventArgs
        Inherits EventArgs

        Public ReadOnly Property OldState As NodeRole
        Public ReadOnly Property NewState As NodeRole

        Public Sub New(ByVal oldState As NodeRole, ByVal newState As NodeRole)
            Me.OldState = oldState
            Me.NewState = newState
        End Sub
    End Class

    ''' <summary>
    ''' Raised by a tracking source when the state of what it follows changes.
    ''' </summary>
    Friend Class InterfaceStateEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Track objects of a device ("track N ..."), kept by number in the router's lists.
    ''' </summary>
    Friend Class TrackingObject
    End Class

    ''' <summary>
    ''' A track object following the line protocol of an interface.
    ''' </summary>
    Friend Class InterfaceTracker
        Inherits TrackingObject
    End Class

    ''' <summary>
    ''' A track object following the reachability of an IP SLA operation.
    ''' </summary>
    Friend Class IpSlaTracker
        Inherits TrackingObject
    End Class
End Namespace

Namespace nsEngine.Tracking
    ''' <summary>
    ''' State of a tracked interface.
    ''' </summary>
    Friend Enum InterfaceState As Integer
        Down = 0
        Up = 1
    End Enum
End Namespace
