' Chains three ITimer stages: Start starts the starter, the starter's expiry starts the expirer,
' and the expirer's expiry starts the ager. Each stage handler detaches itself on its first call,
' so the chain advances once per instance. StarterExpired and ExpirerExpired are raised when the
' chain reaches them, while AgerExpired is raised only when RecurringState is NonRecurring. With a
' ManualTimer starter, a 3600-second expirer and a 60-second ager, StarterExpired fires inside
' Start, ExpirerExpired an hour later and AgerExpired a minute after that.
Namespace Timers

    ''' <summary>
    ''' Runs a starter, an expirer and an ager timer one after another.
    ''' The ager's expiry is reported only in the non-recurring state.
    ''' </summary>
    ''' <remarks></remarks>
    Friend NotInheritable Class LifecycleTimer
        Implements IExpiringTimer

#Region " Declarations "

        ''' <summary>
        ''' This event implements ITimer.Expired, so code holding the object as an ITimer hears only
        ''' the ager stage, and hears nothing when RecurringState is anything but NonRecurring.
        ''' </summary>
        Public Event AgerExpired As EventHandler(Of TimerEventArgs) Implements ITimer.Expired

        Public Event ExpirerExpired As EventHandler(Of TimerEventArgs)

        Public Event StarterExpired As EventHandler(Of TimerEventArgs)

        Private ReadOnly starter As Global.ITimer
        Private ReadOnly expirer As Global.ITimer
        Private ReadOnly aging As Global.ITimer
        Private ReadOnly _RecurringState As TimerState

#End Region

#Region " Type Specific Generators "
        ''' <summary>
        ''' Returns a new 3600-second IntervalTimer on each read, so separate lifecycles never share
        ''' one timer.
        ''' </summary>
        Public Shared ReadOnly Property HourlyTimer As Global.ITimer
            Get
                Return New IntervalTimer(CInt(TimeSpan.FromHours(1).TotalSeconds))
            End Get
        End Property

        ''' <summary>
        ''' Builds a new NeverTimer on each read, so NoExpiry and NoAgeout passed together still
        ''' pass the constructor's check that the three timers are different objects.
        ''' </summary>
        Public Shared ReadOnly Property NoExpiry As Global.ITimer
            Get
                Return New NeverTimer
            End Get
        End Property

        Public Shared ReadOnly Property NoAgeout As Global.ITimer
            Get
                Return New NeverTimer
            End Get
        End Property


#End Region

#Region " Type Specific Accessors (Constants) "
        ''' <summary>
        ''' Largest possible timer duration.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property MaxInterval As TimeSpan
            Get
                Return TimeSpan.MaxValue
            End Get
        End Property

        ''' <summary>
        ''' Smallest possible timer duration.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property MinInterval As TimeSpan
            Get
                ' This is the most negative TimeSpan, not zero.
                Return TimeSpan.MinValue
            End Get
        End Property
#End Region

#Region " Properties "

        ''' <summary>
        ''' Reports only the ager's interval, not the total of the three stages.
        ''' </summary>
        Public ReadOnly Property Interval As TimeSpan Implements IExpiringTimer.Interval, ITimer.Interval
            Get
                Return aging.Interval
            End Get
        End Property

        Public ReadOnly Property ExpirerInterval() As TimeSpan
            Get
                Return expirer.Interval
            End Get
        End Property

        Public ReadOnly Property StarterInterval() As TimeSpan
            Get
                Return starter.Interval
            End Get
        End Property


        Public ReadOnly Property RecurringState() As TimerState
            Get
                Return _RecurringState
            End Get
        End Property


#End Region

#Region " Construction "

        ''' <summary>
        ''' Chains the three timers; they must be distinct instances.
        ''' </summary>
        ''' <param name="starter"></param>
        ''' <param name="expirer"></param>
        ''' <param name="ager"></param>
        ''' <param name="recurringState"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal starter As Global.ITimer, ByVal expirer As Global.ITimer, ByVal ager As Global.ITimer, ByVal recurringState As TimerState)
            ' Compares references, so one object shared by two stages is refused, because its
            ' expiry would run both stage handlers. Different timers with equal intervals are
            ' still allowed.
            If starter Is expirer OrElse starter Is ager OrElse expirer Is ager Then
                Throw New Global.System.ArgumentException()
            End If

            Me.starter = starter
            Me.expirer = expirer
            Me.aging = ager
            Me._RecurringState = recurringState

            ' Setup timers.
            AddHandler Me.starter.Expired, AddressOf OnStarterExpired
            AddHandler Me.expirer.Expired, AddressOf OnExpirerExpired
            AddHandler aging.Expired, AddressOf OnAgerExpired


        End Sub

#End Region

#Region " Methods "
        ''' <summary>
        ''' Starts only the first stage; each later stage is started by the previous stage's expiry
        ''' handler.
        ''' </summary>
        Public Sub Start() Implements ITimer.Start
            starter.Start()
        End Sub

        ''' <summary>
        ''' Raises StarterExpired before starting the expirer, so subscribers see the event before
        ''' the next countdown begins. A ManualTimer expirer also runs its stage within this call.
        ''' </summary>
        Private Sub OnStarterExpired(ByVal sender As Object, ByVal e As TimerEventArgs)

            ' Remove outgoing event.
            RemoveHandler starter.Expired, AddressOf OnStarterExpired

            ' Raise secondary event.
            RaiseEvent StarterExpired(Me, e)

            'activate next timer
            expirer.Start()
        End Sub

        Private Sub OnExpirerExpired(ByVal sender As Object, ByVal e As TimerEventArgs)

            ' Remove outgoing event.
            RemoveHandler expirer.Expired, AddressOf OnExpirerExpired

            RaiseEvent ExpirerExpired(Me, e)

            aging.Start()
        End Sub

        Private Sub OnAgerExpired(ByVal sender As Object, ByVal e As TimerEventArgs)

            ' Remove outgoing event.
            RemoveHandler aging.Expired, AddressOf OnAgerExpired

            If Me._RecurringState = TimerState.NonRecurring Then
                RaiseEvent AgerExpired(Me, e)
            End If

        End Sub

#End Region

    End Class



End Namespace
