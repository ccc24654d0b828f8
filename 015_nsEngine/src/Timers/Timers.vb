Namespace Timers
    Friend Interface ITimer
        Sub Reset()
    End Interface

    Friend Interface IExpiringTimer
        Inherits ITimer
        ReadOnly Property Interval As TimeSpan
    End Interface

    ''' <summary>
    ''' Stopped is 0, so an unassigned TimerState reads as Stopped.
    ''' </summary>
    Friend Enum TimerState As Integer
        Stopped = 0
        Running = 1
    End Enum
End Namespace
