' A timer whose Start does nothing, so Expired is never raised. Used as a LifecycleTimer stage, it
' stops the chain at that stage.
Namespace Timers

    ''' <summary>
    ''' Timer that never expires.
    ''' </summary>
    ''' <remarks></remarks>
    Friend NotInheritable Class NeverTimer
        Implements Global.ITimer

#Region " Declarations "

        Public Event Expired As EventHandler(Of TimerEventArgs) Implements Global.ITimer.Expired

#End Region

#Region " Properties "

        ''' <summary>
        ''' MaxValue makes interval checks treat this timer as longer than any real duration.
        ''' </summary>
        Public ReadOnly Property Interval As TimeSpan Implements Global.ITimer.Interval
            Get
                Return TimeSpan.MaxValue
            End Get
        End Property

#End Region

#Region " Methods "

        Public Sub Start() Implements Global.ITimer.Start


        End Sub

#End Region

    End Class

End Namespace
