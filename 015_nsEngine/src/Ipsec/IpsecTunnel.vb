' Defers availability changes: every request goes through QueueUpdate, which starts a one-shot
' one-second timer unless one is already pending, so a burst of configuration changes collapses
' into one UpdateAvailability call. That call runs on the timer's thread-pool thread, clears the
' initializing flag and decides Up or Down under m_Locker. Forward and ForwardOutbound pass
' traffic to the current peer handler only while that availability is Up and otherwise drop it.
Namespace Ipsec
''' <summary>
''' Router specific part
''' </summary>
''' <remarks></remarks>
Partial Public Class IpsecTunnel
    Inherits Api.StatefulComponent
    Implements Api.IMessageHandler(Of Api.InterfaceBinderBase)
    Implements Api.PeerHandle(Of Api.InterfaceBinderBase)
    Implements Forwarding.ITunnelInterface
    Implements Forwarding.ITunnelAddressHandler
#Region "Data Members"
    ''' <summary>
    ''' Timer that is used to batch update requests
    ''' </summary>
    ''' <remarks></remarks>
    Private m_UpdateTimer As System.Timers.Timer
#End Region
#Region "Properties"

#End Region
#Region "Methods"
    ''' <summary>
    ''' Queues a batched state update
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub QueueUpdate()
        ' While a timer is pending, further requests are absorbed; for example, requests at 0 ms
        ' and 400 ms yield one update near 1000 ms.
        If m_UpdateTimer Is Nothing Then
            m_UpdateTimer = New System.Timers.Timer(1000) With {.AutoReset = False}
            AddHandler Me.m_UpdateTimer.Elapsed, AddressOf OnUpdateTimerElapsed
            m_UpdateTimer.Start()
        End If
    End Sub

    Private Sub OnUpdateTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' The field is cleared before the update runs, so the next request starts a new timer,
        ' including requests made during this update.
        RemoveHandler m_UpdateTimer.Elapsed, AddressOf OnUpdateTimerElapsed
        m_UpdateTimer = Nothing
        UpdateAvailability()
    End Sub

    Private Sub UpdateAvailability()
        SyncLock m_Locker
            _initializing = False
            ' The checks run in order and the first failure wins. Multipoint needs only a named
            ' source whose locator is Up; point-to-point also needs a destination for which
            ' DestinationIsSource is false.
            If String.IsNullOrEmpty(_sourceName) Then
                OnAvailabilityLost()
            ElseIf _sourceLocator.Kind <> Api.AvailabilityState.Up Then
                OnAvailabilityLost()
            ElseIf _connectionState = ConnectionState.PointToPoint AndAlso String.IsNullOrEmpty(_destination) Then
                OnAvailabilityLost()
            ElseIf _connectionState = ConnectionState.PointToPoint AndAlso DestinationIsSource() Then
                OnAvailabilityLost()
            Else
                OnAvailabilityGained()
            End If
        End SyncLock
    End Sub

    Public Sub Update()
        QueueUpdate()
    End Sub

    Public Sub RefreshState()
        QueueUpdate()
    End Sub

    Public Sub ForwardOutbound(ByVal pInterface As Api.InterfaceBinderBase, ByVal pAddress As nsEngine.IPv4Address) Implements Api.PeerHandle(Of Api.InterfaceBinderBase).ForwardOutbound
        If TunnelGREState = Api.AvailabilityState.Up Then
            _peerSink.OnPeerAdded(pInterface, pAddress)
        End If
    End Sub

    Public Sub Forward(ByVal pInterface As Api.InterfaceBinderBase) Implements Api.IMessageHandler(Of Api.InterfaceBinderBase).Forward
        If TunnelGREState = Api.AvailabilityState.Up Then
            _peerSink.ProcessReceivedPacket(pInterface)
        End If
    End Sub
#End Region


End Class


End Namespace
