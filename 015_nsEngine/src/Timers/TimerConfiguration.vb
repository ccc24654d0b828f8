' Holds one timer per stage, replacing it whenever a Set method is called, and Build passes the
' current three to a new LifecycleTimer. The defaults are a NeverTimer starter, an hourly expiry
' and a NeverTimer ageout, so a built timer does not advance until a starter is chosen.
Imports Api

Namespace Timers

    ''' <summary>
    ''' Collects the starter, expiry and ageout timers and builds a lifecycle timer from them.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class TimerConfiguration

        Private _expiry As Global.ITimer
        Private _starter As Global.ITimer
        Private _ageout As Global.ITimer
        Private _recurringState As TimerState

        Public Sub New()
            _expiry = LifecycleTimer.HourlyTimer
            _starter = LifecycleTimer.NoExpiry
            _ageout = LifecycleTimer.NoAgeout
            _recurringState = TimerState.NonRecurring
        End Sub

        Public Overridable Sub SetExpiryDefault()
            _expiry = LifecycleTimer.HourlyTimer
        End Sub

        Public Overridable Sub SetExpiryNever()
            _expiry = New NeverTimer()
        End Sub

        Public Overridable Sub SetExpiryInSeconds(ByVal seconds As Integer)
            _expiry = New IntervalTimer(seconds)
        End Sub

        Public Overridable Sub SetStarterManual()
            _starter = New ManualTimer()
        End Sub

        Public Overridable Sub SetStarterInSeconds(ByVal seconds As Integer)
            _starter = New IntervalTimer(seconds)
        End Sub

        Public Overridable Sub SetStarterNever()
            _starter = LifecycleTimer.NoExpiry
        End Sub

        Public Overridable Sub SetRecurringState(ByVal state As TimerState)
            _recurringState = state
        End Sub

        Public Overridable Sub ResetRecurringState()
            _recurringState = TimerState.NonRecurring
        End Sub

        Public Overridable Sub SetAgeoutInSeconds(ByVal seconds As Integer)
            _ageout = New IntervalTimer(seconds)
        End Sub

        Public Overridable Sub SetAgeoutNever()
            _ageout = LifecycleTimer.NoAgeout
        End Sub

        Public Overridable Function Build() As IExpiringTimer
            If _recurringState = TimerState.Recurring Then
                ' Checks run only in recurring mode. This one refuses an expiry and an ageout that
                ' are both under a day and together total a day or less: 20 h plus 3 h is refused,
                ' while 20 h plus 5 h passes. AndAlso skips the sum when either timer is a
                ' NeverTimer, so TimeSpan.MaxValue is never added.
                If TimeSpan.FromDays(1.0) > _expiry.Interval AndAlso TimeSpan.FromDays(1.0) > _ageout.Interval AndAlso TimeSpan.FromDays(1.0) >= _expiry.Interval + _ageout.Interval Then
                    Throw New EngineException("In recurring mode sum of life and ageout cannot be less than or equal to a day")
                End If
                ' Then refuses an expiry of a day or more, which includes a NeverTimer expiry.
                If _expiry.Interval >= TimeSpan.FromDays(1.0) Then
                    Throw New EngineException("In recurring mode life cannot be equal or more than a day")
                End If
            End If
            Return New LifecycleTimer(_starter, _expiry, _ageout, _recurringState)
        End Function

    End Class

End Namespace
