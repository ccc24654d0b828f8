Namespace Timers

    ''' <summary>
    ''' Event data with no fields; an expiry carries no detail beyond its sender.
    ''' </summary>
    Friend Class TimerEventArgs
        Inherits EventArgs

        Public Sub New()
        End Sub

    End Class

End Namespace
