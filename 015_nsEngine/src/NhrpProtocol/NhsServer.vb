' Retries a request with doubling delays until it is acknowledged or stopped. Start arms a
' one-second one-shot timer. Each tick raises AttemptMade, then doubles the interval and re-arms,
' so without an acknowledgment attempts fire at 1, 3, 7 and 15 seconds after Start. Acknowledge
' and Stop both clear the active flag and discard the timer, and a later Start begins again at
' attempt 1. State changes happen under _SyncRoot, while AttemptMade handlers run on the timer's
' thread outside it.
Namespace NhrpProtocol

    ''' <summary>
    ''' Represents a next hop server that is retried until it acknowledges a request.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class NhsServer

#Region "Data Members"

        Private _IsActive As Boolean

        Private _AttemptNumber As UShort

        Private _LastAttempt As DateTime

        Private _RetryTimer As System.Timers.Timer

        Private ReadOnly _SyncRoot As New Object()

#End Region

#Region "Constructors"

        Protected Sub New()
        End Sub

#End Region

#Region "Events"

        Public Event AttemptMade As EventHandler(Of RetryEventArgs)

#End Region

#Region "Methods"

        Public Sub [Stop]()
            SyncLock _SyncRoot
                If _IsActive Then
                    _IsActive = False
                    StopRetryTimer()
                End If
            End SyncLock
        End Sub

        Public Sub Start()
            SyncLock _SyncRoot
                ' Starting an active server does nothing, so a repeated Start neither resets the
                ' attempt count nor shortens the current delay.
                If Not _IsActive Then
                    _IsActive = True
                    _AttemptNumber = 1
                    _LastAttempt = DateTime.Now
                    StartRetryTimer()
                End If
            End SyncLock
        End Sub

        Public Sub Acknowledge()
            SyncLock _SyncRoot
                If _IsActive Then
                    _IsActive = False
                    StopRetryTimer()
                End If
            End SyncLock
        End Sub

        Private Sub OnAttemptMade(ByVal e As RetryEventArgs)
            RaiseEvent AttemptMade(Me, e)
        End Sub

        Private Sub StartRetryTimer()
            ' A new timer always begins at 1000 ms, because StopRetryTimer discards the old timer
            ' along with its doubled interval.
            If _RetryTimer Is Nothing Then
                _RetryTimer = New System.Timers.Timer()
                AddHandler _RetryTimer.Elapsed, AddressOf RetryTimer_Elapsed
                _RetryTimer.Interval = 1000.0
                _RetryTimer.AutoReset = False
                _RetryTimer.Start()
            End If
        End Sub

        Private Sub RetryTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
            Dim timer As System.Timers.Timer = DirectCast(sender, System.Timers.Timer)
            ' The identity check drops a late tick from a timer that Stop or Acknowledge has
            ' already discarded or that a later Start has replaced.
            If _IsActive AndAlso timer Is _RetryTimer Then
                Dim args As New RetryEventArgs()
                args.AttemptNumber = _AttemptNumber
                args.TimeLapsed = DateTime.Now - _LastAttempt

                ' Raised outside the lock, so a handler calling Acknowledge or Stop is not
                ' blocked; the recheck below then sees the change and does not re-arm.
                OnAttemptMade(args)

                SyncLock _SyncRoot
                    If Not _IsActive OrElse timer IsNot _RetryTimer Then Return
                    ' Example: after attempt 1 at one second, the interval becomes 2000 ms and
                    ' attempt 2 follows two seconds later.
                    _AttemptNumber = CUShort(_AttemptNumber + 1)
                    _LastAttempt = DateTime.Now
                    ' After about 31 doublings the interval is held at Int32.MaxValue milliseconds,
                    ' the most the timer accepts.
                    timer.Interval = Math.Min(timer.Interval * 2.0, CDbl(Int32.MaxValue))
                    timer.Start()
                End SyncLock
            End If
        End Sub

        Private Sub StopRetryTimer()
            If _RetryTimer IsNot Nothing Then
                _RetryTimer.Stop()
                RemoveHandler _RetryTimer.Elapsed, AddressOf RetryTimer_Elapsed
                _RetryTimer = Nothing
            End If
        End Sub

#End Region

    End Class

End Namespace
