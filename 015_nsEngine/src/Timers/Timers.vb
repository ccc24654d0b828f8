''' <summary>
''' A timer that raises Expired once its Interval has run after Start.
''' </summary>
Friend Interface ITimer
    Event Expired As EventHandler(Of Timers.TimerEventArgs)
    ReadOnly Property Interval As TimeSpan
    Sub Start()
End Interface

Namespace Timers
    Friend Interface IExpiringTimer
        Inherits ITimer
        Shadows ReadOnly Property Interval As TimeSpan
    End Interface

    ''' <summary>
    ''' Stopped is 0, so an unassigned TimerState reads as Stopped.
    ''' </summary>
    Friend Enum TimerState As Integer
        Stopped = 0
        Running = 1
        NonRecurring = 2
        Recurring = 3
    End Enum
End Namespace
