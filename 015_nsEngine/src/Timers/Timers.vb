''' <summary>
''' A timer that raises dsx (expired) once its interval dsw has run after
''' __n0b712ccaa2b545b8d92e3c81 (start).
''' </summary>
Friend Interface ITimer
    Event dsx As EventHandler(Of Timers.TimerEventArgs)
    ReadOnly Property dsw As TimeSpan
    Sub __n0b712ccaa2b545b8d92e3c81()
End Interface

Namespace Timers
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
        NonRecurring = 2
        Recurring = 3
    End Enum
End Namespace
