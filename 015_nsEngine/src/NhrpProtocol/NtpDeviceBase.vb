Namespace NhrpProtocol
    Public MustInherit Class NtpDeviceBase
        Implements IClockState

        Private m_Interface As NhrpInterface
        ''' <summary>
        ''' Set by UpdateCurrentTime. A value of 0 means the time was cleared, and
        ''' SendRegistrationRequests does nothing while it is 0.
        ''' </summary>
        Private m_CurrentTime As UInt32
        Private m_IsEnabled As Boolean
        Private m_IsSubscribed As Boolean
        Private m_IsReady As Boolean
        ''' <summary>
        ''' Every change to this list and every copy of it is made under SyncLock on the list
        ''' itself.
        ''' </summary>
        Private m_NextHopServers As List(Of NhsServer)
        Private m_NextHopCache As NextHopTable
        ''' <summary>
        ''' Only StartRegistrationTimer creates this timer, and StopRegistrationTimer sets it back
        ''' to Nothing. So Nothing here means no periodic registration is running.
        ''' </summary>
        Private m_RegistrationTimer As System.Timers.Timer
        ''' <summary>
        ''' Registration time in seconds. The constructor sets it to 7200, and it is exposed as
        ''' HoldTime.
        ''' </summary>
        Private m_NhcRegistrationTimeout As UInt16
        ''' <summary>
        ''' One third of the hold time, in seconds. It is used as the period of the registration
        ''' timer.
        ''' </summary>
        Private m_NhcBasedRegistrationTimeout As UInt16

#Region "Properties"

        Protected ReadOnly Property HoldTime As UInt16
            Get
                Return m_NhcRegistrationTimeout
            End Get
        End Property

        Protected ReadOnly Property NextHopServers As IEnumerable(Of NhsServer)
            Get
                Return m_NextHopServers
            End Get
        End Property

        Protected ReadOnly Property CurrentTime As UInt32
            Get
                Return m_CurrentTime
            End Get
        End Property

        Protected ReadOnly Property NextHopCache As NextHopTable
            Get
                Return Me.m_NextHopCache
            End Get
        End Property

        Protected ReadOnly Property IsEnabled As Boolean
            Get
                Return m_IsEnabled
            End Get
        End Property

        Protected ReadOnly Property IsReady As Boolean
            Get
                Return m_IsReady
            End Get
        End Property

        Protected ReadOnly Property IsSubscribed As Boolean
            Get
                Return m_IsSubscribed
            End Get
        End Property

#End Region

        ''' <summary>
        ''' The handlers attached here stay attached for the object's whole life. The cache handlers
        ''' are MustOverride members, so a derived class receives NextHopAdded and NextHopRemoved
        ''' calls as soon as the cache raises them.
        ''' </summary>
        Protected Sub New(ByVal nhrpInterface As NhrpInterface)
            If nhrpInterface Is Nothing Then
                Throw New ArgumentNullException("nhrpInterface")
            End If
            m_NhcRegistrationTimeout = 7200
            ' 7200 / 3 gives 2400. The / operator yields a Double, which is converted back to
            ' UInt16.
            m_NhcBasedRegistrationTimeout = CType(m_NhcRegistrationTimeout / 3, UInt16)
            m_NextHopCache = New NextHopTable
            AddHandler m_NextHopCache.NextHopAdded, AddressOf OnCacheItemAdded
            AddHandler m_NextHopCache.NextHopRemoved, AddressOf OnCacheItemRemoved
            m_NextHopServers = New List(Of NhsServer)

            m_Interface = nhrpInterface
            AddHandler m_Interface.InterfaceUp, AddressOf OnInterfaceUp
            AddHandler m_Interface.InterfaceDown, AddressOf OnInterfaceDown
        End Sub

        Public MustOverride Sub ProcessStateChange(ByVal pParameter As Api.NegatableFlag)
        Public MustOverride Sub ProcessConfigChange(ByVal pParameter As Api.NegatableFlag)
        Protected MustOverride Sub ProcessNextHop(ByVal nhs As NhsServer)
        Protected MustOverride Sub HandlePacket(ByVal packet As Api.InterfaceBinderBase)
        Protected MustOverride Sub OnCacheItemAdded(ByVal sender As Object, ByVal e As NextHopEventArgs)
        Protected MustOverride Sub OnCacheItemRemoved(ByVal sender As Object, ByVal e As NextHopEventArgs)

        Public Sub SetEnabled(ByVal pParameter As Api.NegatableFlag)
            ' The enabled state is the inverse of Negated, so the negated form of the flag turns
            ' the device off.
            m_IsEnabled = Not pParameter.Negated
        End Sub

        Public Sub UpdateCurrentTime(ByVal pParameter As NetworkIdMessage)
            ' A negated message resets the time to 0, which stops SendRegistrationRequests from
            ' doing anything until a new value arrives.
            If pParameter.Negated Then
                Me.m_CurrentTime = 0
            Else
                Me.m_CurrentTime = pParameter.NetworkId
            End If
        End Sub

        Public Sub SetSubscription(ByVal pParameter As Api.NegatableFlag)
            ' The code acts only when the requested state differs from the current one. Repeated
            ' subscribe calls therefore never attach OnPacketReceived twice, and an unsubscribe
            ' without a prior subscribe removes nothing.
            If m_IsSubscribed <> Not pParameter.Negated Then
                If Not pParameter.Negated Then
                    AddHandler m_Interface.PacketReceived, AddressOf OnPacketReceived
                Else
                    RemoveHandler m_Interface.PacketReceived, AddressOf OnPacketReceived
                End If
                m_IsSubscribed = Not pParameter.Negated
            End If
        End Sub

        Public Sub SetReady(ByVal pParameter As Api.NegatableFlag)
            Me.m_IsReady = Not pParameter.Negated
        End Sub

        Public Overridable Sub UpdateNextHop(ByVal pParameter As Api.NegatableFlag)
            ' Only an NhsServerMessage carries a server. Any other NegatableFlag subtype is
            ' rejected with ArgumentException before the list is touched.
            Dim tmpParam As NhsServerMessage = TryCast(pParameter, NhsServerMessage)
            If tmpParam Is Nothing Then
                Throw New ArgumentException("parameters is not an instance of NextHopServerParameter")
            End If
            If tmpParam.Negated Then
                ' OnNextHopRemoved is raised after this block whether or not the server was
                ' actually in the list.
                SyncLock Me.m_NextHopServers
                    Me.m_NextHopServers.Remove(tmpParam.Server)
                End SyncLock
                OnNextHopRemoved(New ServerEventArgs(tmpParam.Server))
            Else
                ' The add event is raised outside the lock, and only when the server was not
                ' already present, so a duplicate add changes nothing.
                Dim tmpAdded As Boolean = False
                SyncLock Me.m_NextHopServers
                    If Not Me.m_NextHopServers.Contains(tmpParam.Server) Then
                        Me.m_NextHopServers.Add(tmpParam.Server)
                        tmpAdded = True
                    End If
                End SyncLock
                If tmpAdded Then
                    OnNextHopAdded(New ServerEventArgs(tmpParam.Server))
                End If
            End If
        End Sub

        Private Sub StartRegistrationTimer()
            ' The guard makes repeated starts harmless: only the first call creates and starts a
            ' timer.
            If Me.m_RegistrationTimer Is Nothing Then
                m_RegistrationTimer = New System.Timers.Timer
                ' With the constructor's values, 2400 seconds × 1000 gives 2,400,000 ms, so
                ' registration requests are sent every 40 minutes.
                Me.m_RegistrationTimer.Interval = Me.m_NhcBasedRegistrationTimeout * 1000
                AddHandler Me.m_RegistrationTimer.Elapsed, AddressOf m_RegistrationTimer_Elapsed
                Me.m_RegistrationTimer.Start()
            End If
        End Sub

        Private Sub m_RegistrationTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
            SendRegistrationRequests()
        End Sub

        Private Sub StopRegistrationTimer()
            If Me.m_RegistrationTimer IsNot Nothing Then
                ' Detaching the handler and dropping the reference lets a later
                ' StartRegistrationTimer build a fresh timer with its own handler.
                RemoveHandler Me.m_RegistrationTimer.Elapsed, AddressOf m_RegistrationTimer_Elapsed
                Me.m_RegistrationTimer.Stop()
                Me.m_RegistrationTimer = Nothing
            End If
        End Sub

        Private Sub SendRegistrationRequests()
            ' No time is set, or it was negated, so no server is processed.
            If Me.m_CurrentTime = 0 Then
                Return
            End If

            Dim tmpServers As NhsServer()
            ' Iterating a copy means ProcessNextHop runs without holding the lock, while
            ' UpdateNextHop stays free to change the list.
            SyncLock m_NextHopServers
                tmpServers = m_NextHopServers.ToArray()
            End SyncLock
            For Each Me_nhs As NhsServer In tmpServers
                ProcessNextHop(Me_nhs)
            Next
        End Sub

        ''' <summary>
        ''' Wired to each server's AttemptMade event. The sender must be the NhsServer itself; any
        ''' other sender is ignored.
        ''' </summary>
        Private Sub on_next_hop_server_RegistrationRequestSent(ByVal sender As Object, ByVal e As RetryEventArgs)
            Dim tmpNhs As NhsServer = TryCast(sender, NhsServer)
            If tmpNhs IsNot Nothing Then
                ProcessNextHop(tmpNhs)
            End If
        End Sub

        Protected Overridable Sub OnNextHopAdded(ByVal e As ServerEventArgs)
            ' Attached here and detached in OnNextHopRemoved, so each server's attempts feed back
            ' into ProcessNextHop.
            AddHandler e.Server.AttemptMade, AddressOf on_next_hop_server_RegistrationRequestSent
            ' A count of 1 right after an add means this is the first server, so the shared timer
            ' starts now. Servers added later use the same timer.
            If Me.m_NextHopServers.Count = 1 Then
                StartRegistrationTimer()
            End If
            ' A new server is processed at once only when the interface is already Up. Otherwise
            ' OnStarted handles it when the interface comes up.
            If Me.m_Interface.InterfaceStatus = Api.AvailabilityState.Up Then
                ProcessNextHop(e.Server)
            End If
        End Sub

        Protected Overridable Sub OnNextHopRemoved(ByVal e As ServerEventArgs)
            RemoveHandler e.Server.AttemptMade, AddressOf on_next_hop_server_RegistrationRequestSent
            ' The last server was removed, so the periodic timer has nothing left to send to.
            If Me.m_NextHopServers.Count = 0 Then
                StopRegistrationTimer()
            End If
        End Sub

        Protected Overridable Sub OnStarted(ByVal e As EventArgs)
            ' With no servers configured, nothing starts; OnNextHopAdded starts the timer when the
            ' first server arrives.
            If Me.m_NextHopServers.Count > 0 Then
                StartRegistrationTimer()
                ' Sends straight away instead of waiting one full timer period after the interface
                ' comes up.
                SendRegistrationRequests()
            End If
        End Sub

        Protected Overridable Sub OnStopped(ByVal e As EventArgs)
            ' With servers present, this stops the timer, calls Stop on each server from a
            ' snapshot of the list, then empties the next-hop cache.
            If Me.m_NextHopServers.Count > 0 Then
                StopRegistrationTimer()
                Dim tmpServers As NhsServer()
                SyncLock m_NextHopServers
                    tmpServers = m_NextHopServers.ToArray()
                End SyncLock
                For Each tmpNhs As NhsServer In tmpServers
                    tmpNhs.Stop()
                Next
                Me.m_NextHopCache.Clear()
            End If
        End Sub

        Private Sub OnInterfaceUp(ByVal sender As Object, ByVal e As Api.AvailabilityEventArgs)
            OnStarted(e)
        End Sub

        Private Sub OnInterfaceDown(ByVal sender As Object, ByVal e As Api.AvailabilityEventArgs)
            OnStopped(e)
        End Sub

        ''' <summary>
        ''' Attached only while subscribed; SetSubscription adds and removes this handler.
        ''' </summary>
        Private Sub OnPacketReceived(ByVal sender As Object, ByVal e As PacketEventArgs)
            HandlePacket(e.Packet)
        End Sub

        ''' <summary>
        ''' The IClockState members return the same fields as the protected properties above.
        ''' </summary>
        Private Function GetCurrentTime() As UInt32 Implements IClockState.GetCurrentTime
            Return m_CurrentTime
        End Function

        Private Function GetIsEnabled() As Boolean Implements IClockState.GetIsEnabled
            Return m_IsEnabled
        End Function

        Private Function GetIsSubscribed() As Boolean Implements IClockState.GetIsSubscribed
            Return m_IsSubscribed
        End Function

        Private Function GetIsReady() As Boolean Implements IClockState.GetIsReady
            Return m_IsReady
        End Function
    End Class
End Namespace
