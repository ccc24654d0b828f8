' Keeps one next hop entry's state, its flags and two independent one-shot timers.
' ApplyRegistration marks the entry Complete and starts a hold timer of HoldingTime seconds. When
' that timer fires, the entry raises Expired once, and NextHopTable uses that to drop it. The
' keep-alive timer runs in 120-second windows and is re-armed for another window only if
' StartKeepAlive was called during the last one. Both timers call back on thread-pool threads, so
' Expired handlers run off the caller's thread, and the keep-alive bookkeeping runs under
' _KeepAliveLock.
Namespace NhrpProtocol

    ''' <summary>
    ''' Represents a next hop entry with its hold and keep-alive timers.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class NextHop
        Implements INextHopInfo

#Region "Data Members"

        Private _InterfaceName As String

        ''' <summary>
        ''' Set once in the constructor, and GetLifetime and GetRemainingTime measure from it, so a
        ''' refresh never moves it.
        ''' </summary>
        Private _CreatedAt As DateTime

        ''' <summary>
        ''' Starts as Incomplete. ApplyRegistration, Activate and derived classes move it to
        ''' Complete, and GetRemainingTime reports zero while it is Incomplete.
        ''' </summary>
        Protected State As EntryKind

        ''' <summary>
        ''' Exists only between StartHoldTimer and either its firing or StopHoldTimer; the Nothing
        ''' check in StartHoldTimer keeps at most one alive.
        ''' </summary>
        Private _HoldTimer As System.Timers.Timer

        ''' <summary>
        ''' In seconds, copied from the registration; it stays 0 until ApplyRegistration runs.
        ''' </summary>
        Private _HoldTime As UShort

        Private _IsDeleted As Boolean

        Private _LastRefreshed As DateTime

        Private _HasBeenRefreshed As Boolean

        Private _IsPersistent As Boolean

        Private _IsUnique As Boolean

        Private _IsConfirmed As Boolean

        Private _IsRouted As Boolean

        Private _HasMapping As Boolean

        Private _IsKeepAlivePending As Boolean

        Private _IsSuppressed As Boolean

        Private _IsLocalOnly As Boolean

        Private _IsAuthoritative As Boolean

        Private _IsReserved As Boolean

        Private _IsImmediate As Boolean

        ''' <summary>
        ''' The timer that keeps this entry alive while it is in use.
        ''' </summary>
        ''' <remarks></remarks>
        Private _KeepAliveTimer As System.Timers.Timer

        ''' <summary>
        ''' Guards _IsKeepAlivePending and _KeepAliveTimer between callers of StartKeepAlive and the
        ''' timer's callback on another thread.
        ''' </summary>
        Private ReadOnly _KeepAliveLock As New Object()

#End Region

#Region "Events"

        ''' <summary>
        ''' Raised when the hold time of this entry has elapsed.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event Expired As EventHandler

#End Region

#Region "Constructors"

        Protected Sub New(ByVal interfaceName As String)

            If String.IsNullOrEmpty(interfaceName) Then
                ' An empty name is rejected as well as Nothing, both with ArgumentNullException.
                Throw New ArgumentNullException("interfaceName")
            End If

            _InterfaceName = interfaceName
            _CreatedAt = DateTime.Now
            State = EntryKind.Incomplete
            _LastRefreshed = DateTime.Now
            _HasBeenRefreshed = False

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Only moves the refresh time that Age reads; the hold timer is not restarted, so the
        ''' expiry time is unchanged.
        ''' </summary>
        Public Sub MarkRefreshed()
            _HasBeenRefreshed = True
            _LastRefreshed = DateTime.Now
        End Sub

        Public Sub StartKeepAlive()
            ' Either way a window stays open: a callback waiting on the lock sees the flag and
            ' re-arms, and a timer it already discarded is recreated by StartKeepAliveTimer.
            SyncLock _KeepAliveLock
                _IsKeepAlivePending = True
                StartKeepAliveTimer()
            End SyncLock
        End Sub

        Public Sub MarkSuppressed()
            _IsSuppressed = True
        End Sub

        ''' <summary>
        ''' Marks the entry Complete without a registration, so no hold timer starts and it raises
        ''' no Expired unless ApplyRegistration is also called. GetCacheEntries uses it for the
        ''' client's own tunnel entry.
        ''' </summary>
        Public Sub Activate()
            _IsImmediate = True
            _IsSuppressed = True
            _IsLocalOnly = True
            State = EntryKind.Complete
        End Sub

        ''' <summary>
        ''' Stop then Start restarts the full hold interval from now. With no running timer it does
        ''' nothing, so it cannot revive an entry that has already expired.
        ''' </summary>
        Protected Sub ResetHoldTimer()
            If _HoldTimer IsNot Nothing Then
                _HoldTimer.Stop()
                _HoldTimer.Start()
            End If
        End Sub

        ''' <summary>
        ''' Example: a HoldingTime of 7200 gives a 7,200,000 ms one-shot hold timer. If a hold timer
        ''' is already running, it is left running with its earlier interval.
        ''' </summary>
        Protected Sub ApplyRegistration(ByVal info As HoldInfo, ByVal deleted As Boolean)
            State = EntryKind.Complete
            _HoldTime = info.HoldingTime
            _IsAuthoritative = info.IsReply
            _IsRouted = info.IsRequest
            _HasMapping = True
            _IsDeleted = deleted
            _LastRefreshed = DateTime.Now
            _HasBeenRefreshed = True
            StartHoldTimer()
        End Sub

        Private Sub StartHoldTimer()
            If _HoldTimer Is Nothing Then
                _HoldTimer = New System.Timers.Timer()
                ' A UShort multiplied by an Integer is computed as an Integer, so the largest hold
                ' time, 65535 s, gives 65,535,000 ms without overflow.
                _HoldTimer.Interval = _HoldTime * 1000
                _HoldTimer.AutoReset = False
                AddHandler _HoldTimer.Elapsed, AddressOf HoldTimer_Elapsed
                _HoldTimer.Start()
            End If
        End Sub

        Private Sub HoldTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
            ' The timer is released before Expired is raised, so handlers that remove the entry
            ' find no live hold timer.
            StopHoldTimer()
            OnExpired(New EventArgs())
        End Sub

        Private Sub StopHoldTimer()
            If _HoldTimer IsNot Nothing Then
                _HoldTimer.Stop()
                RemoveHandler _HoldTimer.Elapsed, AddressOf HoldTimer_Elapsed
                _HoldTimer = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Runs on the hold timer's thread-pool thread, not on the thread that created the entry.
        ''' </summary>
        Protected Overridable Sub OnExpired(ByVal e As EventArgs)
            RaiseEvent Expired(Me, e)
        End Sub

        Private Sub StartKeepAliveTimer()
            If _KeepAliveTimer Is Nothing Then
                _KeepAliveTimer = New System.Timers.Timer()
                ' Example: a single StartKeepAlive at t=0 gives a tick at 120 s that re-arms,
                ' because the flag was set, and a tick at 240 s that discards the timer.
                _KeepAliveTimer.Interval = 120000.0
                _KeepAliveTimer.AutoReset = False
                AddHandler _KeepAliveTimer.Elapsed, AddressOf KeepAliveTimer_Elapsed
                _KeepAliveTimer.Start()
            End If
        End Sub

        Private Sub KeepAliveTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
            SyncLock _KeepAliveLock
                ' Consuming the flag means each window needs its own StartKeepAlive call to extend
                ' the timer again.
                If _IsKeepAlivePending Then
                    _IsKeepAlivePending = False
                    _KeepAliveTimer.Start()
                Else
                    StopKeepAliveTimer()
                End If
            End SyncLock
        End Sub

        Private Sub StopKeepAliveTimer()
            If _KeepAliveTimer IsNot Nothing Then
                _KeepAliveTimer.Stop()
                RemoveHandler _KeepAliveTimer.Elapsed, AddressOf KeepAliveTimer_Elapsed
                _KeepAliveTimer = Nothing
            End If
        End Sub

#End Region

#Region "Properties"

        Protected ReadOnly Property IsDeleted() As Boolean
            Get
                Return _IsDeleted
            End Get
        End Property

        Protected ReadOnly Property Age() As TimeSpan
            Get
                ' Time since the last MarkRefreshed or ApplyRegistration, or since construction if
                ' neither has run.
                Return DateTime.Now - _LastRefreshed
            End Get
        End Property

        Protected ReadOnly Property HasBeenRefreshed() As Boolean
            Get
                Return _HasBeenRefreshed
            End Get
        End Property

        Protected ReadOnly Property InterfaceName() As String
            Get
                Return _InterfaceName
            End Get
        End Property

#End Region

#Region "INextHopInfo Implementation"

        Private Function GetInterfaceName() As String Implements INextHopInfo.GetInterfaceName
            Return _InterfaceName
        End Function

        Private Function GetLifetime() As TimeSpan Implements INextHopInfo.GetLifetime
            Return DateTime.Now - _CreatedAt
        End Function

        Private Function GetRemainingTime() As TimeSpan Implements INextHopInfo.GetRemainingTime
            Dim remaining As TimeSpan

            If State = EntryKind.Incomplete Then
                remaining = TimeSpan.Zero
            Else
                ' Example: with a 600 s hold time, an entry created at t=0 and read at t=240 s
                ' gives 360 s; read at t=660 s, it gives -60 s, since nothing clamps at zero.
                remaining = _CreatedAt.AddSeconds(_HoldTime) - DateTime.Now
            End If

            Return remaining
        End Function

        Public Function GetState() As EntryKind
            Return State
        End Function

        Public Function GetIsPersistent() As Boolean
            Return _IsPersistent
        End Function

        Public Function GetIsUnique() As Boolean
            Return _IsUnique
        End Function

        Public Function GetIsConfirmed() As Boolean
            Return _IsConfirmed
        End Function

        Public Function GetIsRouted() As Boolean
            Return _IsRouted
        End Function

        Public Function GetHasMapping() As Boolean
            Return _HasMapping
        End Function

        Public Function GetIsKeepAlivePending() As Boolean
            Return _IsKeepAlivePending
        End Function

        Public Function GetIsSuppressed() As Boolean
            Return _IsSuppressed
        End Function

        Public Function GetIsLocalOnly() As Boolean
            Return _IsLocalOnly
        End Function

        Public Function GetIsAuthoritative() As Boolean
            Return _IsAuthoritative
        End Function

        Public Function GetIsReserved() As Boolean
            Return _IsReserved
        End Function

        Public Function GetIsImmediate() As Boolean
            Return _IsImmediate
        End Function

#End Region

    End Class

End Namespace
