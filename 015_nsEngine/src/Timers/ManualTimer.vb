' A timer with no delay: Start raises Expired at once on the calling thread, before Start returns,
' and Interval reports zero.
Namespace Timers

    ''' <summary>
    ''' Timer that expires as soon as it is started.
    ''' </summary>
    ''' <remarks></remarks>
    Friend NotInheritable Class ManualTimer
        Implements Global.ITimer
#Region " Declarations "

        Public Event Expired As EventHandler(Of TimerEventArgs) Implements Global.ITimer.Expired


#End Region

#Region " Properties "

        Public ReadOnly Property Interval As TimeSpan Implements Global.ITimer.Interval
            Get
                Return TimeSpan.Zero
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Keeps no state, so every call raises Expired exactly once.
        ''' </summary>
        Public Sub Start() Implements Global.ITimer.Start
            RaiseEvent Expired(Me, New TimerEventArgs)
        End Sub

#End Region

    End Class

End Namespace
