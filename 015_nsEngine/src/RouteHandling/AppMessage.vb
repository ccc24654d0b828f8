' Models an ICMP echo probe run by a simulated router, along with the arguments that configure it,
' the packet it sends and the renderer that prints its configuration and results. Evaluate,
' Accepts, AppliesTo and AppliesToInterface set the target, the frequency and a source locator.
' SendMeasureMessage then forwards a Layer4Operation through the located interface and arms a
' one-shot timeout timer. RecordSuccess stops that timer and counts a success, while an expired
' timer counts a timeout in OnTimeout; each raises StateChanged only when the state changes.
' IcmpEchoRenderer reads the resulting counters and state through IIcmpEchoData to build its text.
Namespace RouteHandling

    ''' <summary>
    ''' Carries the target for Evaluate; a negated flag clears the target instead of using
    ''' Destination.
    ''' </summary>
    Friend Class DestinationArgs : Inherits Api.NegatableFlag
#Region "Private fields"

        Private _Destination As nsEngine.IPv4Address

#End Region

#Region "Public properties"

        Public Property Destination As nsEngine.IPv4Address
            Get
                Return _Destination
            End Get
            Set(value As nsEngine.IPv4Address)
                _Destination = value
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Carries the value for Accepts; when the flag is negated, Frequency is ignored and the
    ''' default frequency is restored.
    ''' </summary>
    Friend Class FrequencyArgs : Inherits Api.NegatableFlag

#Region "Private fields"

        Private _Frequency As Integer

#End Region

#Region "Properties"

        Public Property Frequency As Integer
            Get
                Return _Frequency
            End Get
            Set(value As Integer)
                _Frequency = value
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Every method casts its argument to IIcmpEchoData, and FormatResult also casts to
    ''' IcmpEchoOperation, so passing any other probe type raises an InvalidCastException.
    ''' </summary>
    Friend Class IcmpEchoRenderer : Inherits ProbeFormatter

        Public Overrides Function FormatResult(ByVal measure As IProbeEntry) As String
            Dim operation = DirectCast(measure, IIcmpEchoData)
            Dim statisticsString = New System.Text.StringBuilder()

            ' The leading column comes from SummaryCode, computed from OperationStatus, while the
            ' row layout below is chosen by State.
            Dim nowString = SummaryCode(operation.OperationStatus)

            Dim sinceLastUpdate As TimeSpan
            ' An operation that has never started still holds the MinValue set in its constructor,
            ' so its age falls back to the whole simulation time in seconds instead of a
            ' difference from MinValue.
            If operation.LastStarted = System.DateTime.MinValue Then
                sinceLastUpdate = TimeSpan.FromSeconds(nsEngine.[global].Krang_Time)
            Else
                ' Otherwise the age is the current device time minus the device time at start,
                ' both taken from GetDeviceTime, so it follows the router's clock rather than the
                ' host's.
                sinceLastUpdate = DirectCast(measure, IcmpEchoOperation).GetDeviceTime() - operation.LastStarted
            End If
            Dim sinceLastUpdateString As String
            ' Whole minutes and the Seconds component are shown, so hours count as minutes: 3725
            ' seconds prints "62 minutes, 5 seconds ago". Exactly 60 seconds still uses the seconds
            ' form.
            If sinceLastUpdate.TotalSeconds > 60 Then
                sinceLastUpdateString = String.Format("{0} minutes, {1} seconds ago",
                                                      CInt(Math.Floor(sinceLastUpdate.TotalMinutes)),
                                                      sinceLastUpdate.Seconds)
            Else
                ' At or under 60 seconds, CInt rounds the value, so 45.6 seconds shows "46 seconds
                ' ago".
                sinceLastUpdateString = String.Format("{0} seconds ago",
                                                      CInt(sinceLastUpdate.TotalSeconds))
            End If

            ' All rows use left-aligned columns: number and type are 12 characters wide, and the
            ' target is 18 wide. Success shows the RTT in milliseconds and OK, and Timeout shows
            ' Unknown and Timeout. Any other state is printed as in progress, with "-" and
            ' Unknown.
            Select Case operation.State
                Case RouteOrigin.Success
                    statisticsString.AppendLine().AppendFormat(
                        "{0}{1,-12}{2,-12}{3,-18}RTT={4,-8}{5,-12}{6}",
                        nowString,
                        operation.Number,
                        "icmp-echo",
                        operation.Target.ToString(),
                        operation.RoundTrip.TotalMilliseconds,
                        "OK",
                        sinceLastUpdateString)

                Case RouteOrigin.Timeout
                    statisticsString.AppendLine().AppendFormat(
                        "{0}{1,-12}{2,-12}{3,-18}{4,-12}{5,-12}{6}",
                        nowString,
                        operation.Number,
                        "icmp-echo",
                        operation.Target.ToString(),
                        "Unknown",
                        "Timeout",
                        sinceLastUpdateString)

                Case Else   ' Processing
                    statisticsString.AppendLine().AppendFormat(
                        "{0}{1,-12}{2,-12}{3,-18}{4,-12}{5,-12}{6}",
                        nowString,
                        operation.Number,
                        "icmp-echo",
                        operation.Target.ToString(),
                        "-",
                        "Unknown",
                        sinceLastUpdateString)
            End Select

            Return statisticsString.ToString()
        End Function

        Public Overrides Function FormatConfig(ByVal measure As IProbeEntry) As String
            Dim operation = DirectCast(measure, IIcmpEchoData)
            Dim configString = New System.Text.StringBuilder()

            ' The source goes on the same line as the echo target. When both are set, a Source
            ' address takes priority over a source interface here.
            configString.AppendLine().AppendFormat("ip sla {0}", measure.Number)
            configString.AppendLine().AppendFormat(" icmp-echo {0}", operation.Target.ToString())

            If operation.Source IsNot Nothing Then
                configString.AppendFormat(" source-ip {0}", operation.Source.ToString())
            ElseIf Not String.IsNullOrEmpty(operation.SourceInterface) Then
                configString.AppendFormat(" source-interface {0}", operation.SourceInterface)
            End If

            ' The frequency line is written only when the value differs from DefaultFrequency
            ' (60), so a default frequency never appears in this output.
            If operation.Frequency <> IcmpEchoOperation.DefaultFrequency Then
                configString.AppendLine().AppendFormat(" frequency {0}", operation.Frequency)
            End If

            Return configString.ToString()
        End Function

        Protected Overrides Function ToShowIpSlaConfigurationString(measure As IProbeEntry) As String
            Dim operation = DirectCast(measure, IIcmpEchoData)
            Dim configString = New System.Text.StringBuilder()

            ' Several lines below are fixed text and are not read from the operation.
            configString.AppendLine().Append("Operation timeout (milliseconds): 5000")
            configString.AppendLine().Append("Type of operation to perform: icmp-echo")
            ' The source interface is checked first here, the opposite order to FormatConfig. When
            ' neither source is set, the source prints as 0.0.0.0.
            If Not String.IsNullOrEmpty(operation.SourceInterface) Then
                configString.AppendLine().AppendFormat("Target address/Source interface: {0}/{1}",
                                                       operation.Target.ToString(),
                                                       operation.SourceInterface)
            ElseIf operation.Source IsNot Nothing Then
                configString.AppendLine().AppendFormat("Target address/Source address: {0}/{1}",
                                                       operation.Target.ToString(),
                                                       operation.Source.ToString())
            Else
                configString.AppendLine().AppendFormat("Target address/Source address: {0}/0.0.0.0",
                                                       operation.Target.ToString())
            End If
            configString.AppendLine().Append("Type Of Service parameters: 0x0")
            configString.AppendLine().Append("Request size (ARR data portion): 28")
            configString.AppendLine().Append("Verify data: No")
            configString.AppendLine().Append("Vrf Name:")

            Return configString.ToString()
        End Function

        Protected Overrides Function FormatStatistics(measure As IProbeEntry) As String
            Dim operation = DirectCast(measure, IIcmpEchoData)
            Dim statisticsString = New System.Text.StringBuilder()

            ' AttemptCount is raised only by RecordSuccess and OnTimeout. Until the first reply or
            ' timeout, both counts print Unknown, even after requests have been sent.
            If operation.AttemptCount > 0 Then ' At least a single attempt after operation was scheduled and started
                ' The latest-result lines follow State: Processing shows no RTT, Success shows
                ' RoundTrip in milliseconds, and any other state is reported as a timeout. The
                ' start time uses a 24-hour clock with a UTC label.
                If operation.State = RouteOrigin.Processing Then
                    statisticsString.AppendLine().Append("Latest RTT: Unknown")
                    statisticsString.AppendLine().AppendFormat("Latest operation start time: {0}",
                                                               operation.LastStarted.ToString("HH\:mm\:ss 'UTC' ddd MMM d yyyy"))
                    statisticsString.AppendLine().Append("Latest operation return code: Unknown")
                ElseIf operation.State = RouteOrigin.Success Then
                    statisticsString.AppendLine().AppendFormat("Latest RTT: {0} milliseconds",
                                                               operation.RoundTrip.TotalMilliseconds.ToString())
                    statisticsString.AppendLine().AppendFormat("Latest operation start time: {0}",
                                                               operation.LastStarted.ToString("HH\:mm\:ss 'UTC' ddd MMM d yyyy"))
                    statisticsString.AppendLine().Append("Latest operation return code: OK")
                Else
                    statisticsString.AppendLine().Append("Latest RTT: NoConnection/Busy/Timeout")
                    statisticsString.AppendLine().AppendFormat("Latest operation start time: {0}",
                                                               operation.LastStarted.ToString("HH\:mm\:ss 'UTC' ddd MMM d yyyy"))
                    statisticsString.AppendLine().Append("Latest operation return code: Timeout")
                End If
                statisticsString.AppendLine().AppendFormat("Number of successes: {0}",
                                                           operation.SuccessCount.ToString())
                statisticsString.AppendLine().AppendFormat("Number of failures: {0}",
                                                           operation.TimeoutCount.ToString())
            Else 'operation has never been executed
                statisticsString.AppendLine().AppendFormat("Number of successes: Unknown")
                statisticsString.AppendLine().AppendFormat("Number of failures: Unknown")
            End If

            ' MaxValue and MinValue act as markers. Any other value prints its total seconds, so
            ' 90 seconds prints "90 secs".
            If operation.TimeToLive = TimeSpan.MaxValue Then
                statisticsString.AppendLine().AppendFormat("Operation time to live: Forever")
            ElseIf operation.TimeToLive = TimeSpan.MinValue Then
                'Defaults to 0 implying the operation has not started.
                statisticsString.AppendLine().AppendFormat("Operation time to live: 0")
            Else
                statisticsString.AppendLine().AppendFormat("Operation time to live: {0} secs",
                                                           operation.TimeToLive.TotalSeconds.ToString())
            End If

            Return statisticsString.ToString()
        End Function
    End Class

    ''' <summary>
    ''' SendMeasureMessage sets Layer4Protocol to "SLA-ECHO-REQUEST" and Identifier to the operation
    ''' number on every request it builds.
    ''' </summary>
    Friend Class Layer4Operation : Inherits Forwarding.DataPacket

#Region "Private fields"

        Private _Layer4Protocol As String
        Private _Identifier As Integer

#End Region

#Region "Public fields"

        Public Property Layer4Protocol() As String
            Get
                Layer4Protocol = _Layer4Protocol
            End Get
            Set(ByVal Value As String)
                _Layer4Protocol = Value
            End Set
        End Property

        Public Property Identifier() As Integer
            Get
                Identifier = _Identifier
            End Get
            Set(ByVal Value As Integer)
                _Identifier = Value
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Counters and State change only in RecordSuccess and OnTimeout; the timer fields are guarded
    ''' by m_SyncRoot.
    ''' </summary>
    Friend NotInheritable Class IcmpEchoOperation : Inherits IProbeOperation : Implements IRoutePolicy, IIcmpEchoData, Monitoring.IProbeNotifier

#Region "Privates"

        ''' <summary>
        ''' The default amount of time before the operation automatically resends the operation.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property DefaultFrequency() As Integer
            Get
                Return 60
            End Get
        End Property

        ''' <summary>
        ''' The destination address the operation will send the request to.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Target As nsEngine.IPv4Address

        ''' <summary>
        ''' Stores the source interface the IP SLA operation uses to ping the destination.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_SourceInterface As String

        ''' <summary>
        ''' Stores the source IP address the IP/SLA has configured to ping the destination. IF empty then the interface will be used.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Source As nsEngine.IPv4Address

        ''' <summary>
        ''' Locates the interface the operation sends its requests through.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Locator As Api.InterfaceLocator

        ''' <summary>
        ''' The results of the last measure taken.
        ''' </summary>
        Private m_State As RouteOrigin

        ''' <summary>
        ''' The Round trip time of the last measure taken.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_RoundTrip As TimeSpan

        ''' <summary>
        ''' The time the last measure was taken according to the device that taken the measure.
        ''' </summary>
        Private m_LastStarted As Date

        ''' <summary>
        ''' Successful attempts
        ''' </summary>
        Private m_SuccessCount As Integer

        ''' <summary>
        ''' Failed attempts: the reply did not arrive before the timeout expired.
        ''' </summary>
        Private m_TimeoutCount As Integer

        ''' <summary>
        ''' Total Attempt
        ''' </summary>
        Private m_AttemptCount As Integer

        ''' <summary>
        ''' The time in milliseconds the device waits for a response to the ICMP echo request packet. 5000 (5 seconds) is the default value.
        ''' </summary>
        Private m_Timeout As Integer

        ''' <summary>
        ''' Detects a request that got no reply in time.
        ''' </summary>
        Private m_TimeoutTimer As System.Timers.Timer
        ''' <summary>
        ''' StopTimeoutTimer sets this flag so that an Elapsed callback already under way when the
        ''' timer stops returns without counting a timeout. Each new timer clears it.
        ''' </summary>
        Private m_TimerStopped As Boolean

        ''' <summary>
        ''' Lock shared by StartTimeoutTimer, OnTimeout and StopTimeoutTimer.
        ''' </summary>
        Private m_SyncRoot As Object = New Object()

        Private m_Router As nsEngine.[global].router_type

#End Region

#Region "Properties"

        Public Event StateChanged As EventHandler(Of Monitoring.TrackStateEventArgs) Implements Monitoring.IProbeNotifier.StateChanged

        Public ReadOnly Property AttemptCount() As Integer Implements IIcmpEchoData.AttemptCount
            Get
                Return m_AttemptCount
            End Get
        End Property

        Public ReadOnly Property Target() As nsEngine.IPv4Address Implements IIcmpEchoData.Target
            Get
                Return m_Target
            End Get
        End Property

        Public ReadOnly Property TimeoutCount() As Integer Implements IIcmpEchoData.TimeoutCount
            Get
                Return m_TimeoutCount
            End Get
        End Property

        Public ReadOnly Property State() As RouteOrigin Implements IIcmpEchoData.State
            Get
                Return m_State
            End Get
        End Property

        Public ReadOnly Property RoundTrip() As TimeSpan Implements IIcmpEchoData.RoundTrip
            Get
                Return m_RoundTrip
            End Get
        End Property

        Public ReadOnly Property LastStarted() As Date Implements IIcmpEchoData.LastStarted
            Get
                Return m_LastStarted
            End Get
        End Property

        ''' <summary>
        ''' Only Success maps to Up; Timeout, Processing and any other state report Down.
        ''' </summary>
        Public ReadOnly Property Status() As Monitoring.NodeRole Implements Monitoring.IProbeNotifier.Status
            Get
                If m_State = RouteOrigin.Success Then
                    Return Monitoring.NodeRole.Up
                Else
                    Return Monitoring.NodeRole.Down
                End If
            End Get
        End Property

        Public ReadOnly Property Source() As nsEngine.IPv4Address Implements IIcmpEchoData.Source
            Get
                Return m_Source
            End Get
        End Property

        Public ReadOnly Property SourceInterface() As String Implements IIcmpEchoData.SourceInterface
            Get
                Return m_SourceInterface
            End Get
        End Property

        Public ReadOnly Property SuccessCount() As Integer Implements IIcmpEchoData.SuccessCount
            Get
                Return m_SuccessCount
            End Get
        End Property

#End Region

#Region "Constructors"
        ''' <summary>
        ''' Creates a new ICMP echo operation.
        ''' </summary>
        ''' <param name="agreementNumber">The number of the operation.</param>
        ''' <param name="router">The device that executes this SLA operation.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal agreementNumber As Integer,
                       ByVal router As nsEngine.[global].router_type)
            ' Defaults are a frequency of 60, a timeout of 5000 ms, and LastStarted at MinValue,
            ' which the renderer reads as never started.
            MyBase.New(agreementNumber)
            Me.Frequency = IcmpEchoOperation.DefaultFrequency
            Me.m_Timeout = 5000

            m_LastStarted = DateTime.MinValue

            m_Router = router

        End Sub

#End Region

#Region "Methods"
        ''' <summary>
        ''' Gets the current time according to the device clock.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Function GetDeviceTime() As Date

            ' Rebuilds a date from the router's clock fields as "month day, year h:m:s" text.
            ' Date.TryParse reads it using the current culture's date rules.
            Dim dateString As String = String.Format("{0} {1}, {2} {3}:{4}:{5}",
                                                     m_Router.clock.clock_month,
                                                     m_Router.clock.clock_day,
                                                     m_Router.clock.clock_year,
                                                     m_Router.clock.clock_hour,
                                                     m_Router.clock.clock_minute,
                                                     m_Router.clock.clock_second)
            Dim deviceSetupAt As Date
            If Date.TryParse(dateString, deviceSetupAt) Then
                ' Adds the simulation seconds elapsed since the clock was set, rounded to whole
                ' seconds.
                deviceSetupAt = deviceSetupAt.AddSeconds(CInt(nsEngine.[global].Krang_Time - m_Router.clock.krang_time_at_setting))
                ' Only the millisecond part of the host clock is added. For example, a clock set
                ' to 10:00:00, read 90 simulation seconds later while Date.Now is at .250, gives
                ' 10:01:30.250.
                Dim now = Date.Now
                Return deviceSetupAt.AddMilliseconds(now.Millisecond)
            Else
                ' If the clock fields do not form a parseable date, host time is used instead.
                Return Date.Now()
            End If
        End Function

        Public Overrides Function CreateFormatter() As IRouteFormatter
            Return New IcmpEchoRenderer()
        End Function

        Protected Overrides Sub SendMeasureMessage()

            'Generates the Layer 4 message for the transport layer.
            Dim l4Message As Layer4Operation = New Layer4Operation()
            ' Nothing is sent without a locator whose Interface is found. In that case no timer
            ' starts, LastStarted keeps its value and no attempt is counted.
            Dim connection = If(Me.m_Locator Is Nothing, Nothing, Me.m_Locator.[Interface])
            If connection IsNot Nothing Then
                l4Message.Destination = Me.m_Target
                l4Message.Source = Me.m_Locator.Address
                l4Message.Layer4Protocol = "SLA-ECHO-REQUEST"
                l4Message.Identifier = Number
                ' The timer is armed before forwarding, so a reply recorded while ForwardOutbound
                ' is still running finds a timer to stop. If the timer were armed afterwards, it
                ' would run on and later count a timeout. If a timer from an earlier request is
                ' still pending, no new one is created and the old deadline stands.
                StartTimeoutTimer()

                Me.m_Locator.[Interface].ForwardOutbound(l4Message)

                ' LastStarted is read from the device clock after forwarding completes.
                Me.m_LastStarted = GetDeviceTime()
            End If
        End Sub

        Friend Sub RecordSuccess(ByVal message As Forwarding.DataPacket)
            Dim formerState As RouteOrigin = Me.m_State 'Store the state

            ' Stopping the timer first keeps the same request from also being counted as a
            ' timeout.
            StopTimeoutTimer()

            Me.m_SuccessCount += 1
            Me.m_AttemptCount += 1

            Me.m_RoundTrip = TimeSpan.FromMilliseconds(CDbl(nsEngine.cmds_show.Rand(30, 1))) ' Random round trip time.
            Me.m_State = RouteOrigin.Success

            ' StateChanged fires only on entry to Success, from any other state, so repeated
            ' successes raise no further events.
            If formerState <> RouteOrigin.Success Then
                RaiseEvent StateChanged(Me, New Monitoring.TrackStateEventArgs(Monitoring.NodeRole.Down, Monitoring.NodeRole.Up))
            End If

        End Sub

        ''' <summary>
        ''' Takes milliseconds; a timer already running keeps its interval.
        ''' </summary>
        Public Sub SetTimeout(ByVal timeout As Integer)
            Me.m_Timeout = timeout
        End Sub
        ''' <summary>
        ''' Resets the timeout back to the default of 5000 milliseconds
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetTimeout()
            Me.m_Timeout = 5000
        End Sub

        Private Sub StartTimeoutTimer()
            SyncLock m_SyncRoot
                ' A timer is created only when none is held, and StopTimeoutTimer or OnTimeout
                ' clears the field. Interval is read here, so a timeout changed by SetTimeout applies
                ' from the next timer created.
                If Me.m_TimeoutTimer Is Nothing Then
                    Me.m_TimeoutTimer = New System.Timers.Timer()
                    Me.m_TimeoutTimer.Interval = Me.m_Timeout
                    ' With AutoReset off, the timer fires at most once, so each armed timer yields
                    ' at most one timeout.
                    Me.m_TimeoutTimer.AutoReset = False
                    AddHandler Me.m_TimeoutTimer.Elapsed, AddressOf OnTimeout
                    Me.m_TimerStopped = False
                    Me.m_TimeoutTimer.Start()
                End If
            End SyncLock
        End Sub

        Private Sub OnTimeout(ByVal sender As Object,
                              ByVal e As System.Timers.ElapsedEventArgs)
            SyncLock m_SyncRoot
                If Me.m_TimerStopped Then Return
                ' Clearing the field lets the next SendMeasureMessage create a fresh timer.
                If Me.m_TimeoutTimer IsNot Nothing Then
                    RemoveHandler Me.m_TimeoutTimer.Elapsed, AddressOf OnTimeout
                    Me.m_TimeoutTimer = Nothing
                End If
                Dim formerState As RouteOrigin = Me.m_State

                Me.m_TimeoutCount += 1
                Me.m_AttemptCount += 1
                ' For a timed-out row the renderer prints Unknown, not this MaxValue.
                Me.m_RoundTrip = TimeSpan.MaxValue
                Me.m_State = RouteOrigin.Timeout

                ' As with success, the event fires only on entry to Timeout. The arguments always
                ' report Up to Down, whatever the former state was.
                If formerState <> RouteOrigin.Timeout Then
                    RaiseEvent StateChanged(Me, New Monitoring.TrackStateEventArgs(Monitoring.NodeRole.Up, Monitoring.NodeRole.Down))
                End If
            End SyncLock
        End Sub

        Private Sub StopTimeoutTimer()
            SyncLock m_SyncRoot
                If Me.m_TimeoutTimer IsNot Nothing Then
                    ' The flag is set before Stop because the Elapsed handler of a
                    ' System.Timers.Timer can still run after Stop returns.
                    Me.m_TimerStopped = True
                    Me.m_TimeoutTimer.Stop()
                    RemoveHandler Me.m_TimeoutTimer.Elapsed, AddressOf OnTimeout
                    Me.m_TimeoutTimer = Nothing
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Sets the target address of the ICMP echo operation.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Evaluate(IpAddress As DestinationArgs) As Boolean Implements IRoutePolicy.Evaluate

            ' Negation clears the target; the method always returns True.
            If IpAddress.Negated = True Then
                Me.m_Target = Nothing

            Else
                'IP address
                Me.m_Target = IpAddress.Destination
            End If

            Return True
        End Function

        ''' <summary>
        ''' Select the source IP address for the ICMP echo request packet.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Accepts(ByVal parameter As FrequencyArgs) As Boolean Implements IRoutePolicy.Accepts
            ' Sets the frequency rather than any address: a negated argument restores
            ' DefaultFrequency, and otherwise the argument's Frequency is used.
            If parameter.Negated = True Then
                Me.Frequency = IcmpEchoOperation.DefaultFrequency
            Else
                Me.Frequency = parameter.Frequency
            End If

            Return True
        End Function

        Public Function AppliesTo(parameter As Api.InterfaceAddressOption) As Boolean Implements IRoutePolicy.AppliesTo
            ' Address and interface settings share m_Locator, so whichever was applied last
            ' decides where requests go. This method leaves m_SourceInterface unchanged, so both
            ' source fields can be set at once.
            If parameter.Negated = True Then
                Me.m_Source = Nothing
                Me.m_Locator = Nothing
            Else
                m_Source = parameter.Address
                m_Locator = New Api.AddressInterfaceLocator(parameter.Address, parameter.AddressQueryable)
            End If

            Return True
        End Function

        ''' <summary>
        ''' Select the source interface for the ICMP echo request packet.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AppliesToInterface(parameter As Api.InterfaceNameOption) As Boolean Implements IRoutePolicy.AppliesToInterface

            ' Works like AppliesTo but for an interface name. Negating either setting clears the
            ' shared locator, which stops sending until a source is set again.
            If parameter.Negated = True Then
                Me.m_SourceInterface = String.Empty
                Me.m_Locator = Nothing
            Else
                m_SourceInterface = parameter.Name
                m_Locator = New Api.NameInterfaceLocator(parameter.Name, parameter.NameQueryable)
            End If

            Return True
        End Function

#End Region

    End Class

End Namespace
