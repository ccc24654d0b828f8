' Wraps a System.Timers.Timer as a one-shot countdown. Start creates and starts it, and the first
' Elapsed stops and releases it before raising Expired, so the same object can be started again
' afterwards.
Namespace Timers

    ''' <summary>
    ''' Timer that expires once, a given number of seconds after it is started.
    ''' </summary>
    ''' <remarks></remarks>
    Friend NotInheritable Class IntervalTimer
        Implements Global.ITimer

        Public Event Expired As EventHandler(Of TimerEventArgs) Implements Global.ITimer.Expired

        Private ReadOnly _seconds As Integer
        Private _timer As System.Timers.Timer

        Public ReadOnly Property Interval As TimeSpan Implements Global.ITimer.Interval
            Get
                Return TimeSpan.FromSeconds(_seconds)
            End Get
        End Property

        Public Sub New(ByVal seconds As Integer)
            _seconds = seconds
        End Sub

        Public Sub Start() Implements Global.ITimer.Start
            StartTimer()
        End Sub

        ''' <summary>
        ''' Does nothing while a countdown is running, so repeated Start calls neither restart nor
        ''' extend it.
        ''' </summary>
        Private Sub StartTimer()
            If _timer Is Nothing Then
                _timer = New System.Timers.Timer()
                ' Converts seconds to milliseconds, so 60 becomes 60000. The value must be
                ' positive, because System.Timers.Timer rejects an interval of zero or less.
                _timer.Interval = _seconds * 1000
                AddHandler _timer.Elapsed, AddressOf Timer_Elapsed
                _timer.Start()
            End If
        End Sub

        ''' <summary>
        ''' Runs on a thread-pool thread, so Expired subscribers are called off the thread that
        ''' called Start.
        ''' </summary>
        Private Sub Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
            StopTimer()
            RaiseEvent Expired(Me, New TimerEventArgs())
        End Sub

        Private Sub StopTimer()
            If _timer IsNot Nothing Then
                _timer.Stop()
                RemoveHandler _timer.Elapsed, AddressOf Timer_Elapsed
                _timer = Nothing
            End If
        End Sub

    End Class

End Namespace
