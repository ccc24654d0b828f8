Namespace RouteHandling
    ''' <summary>
    ''' What every IP SLA operation reports: its number, frequency in seconds, time to live and
    ''' whether it is active.
    ''' </summary>
    Friend Interface IProbeEntry
        ReadOnly Property Number As Integer
        ReadOnly Property Frequency As Integer
        ReadOnly Property TimeToLive As TimeSpan
        ReadOnly Property OperationStatus As RouteStatus
    End Interface

    ''' <summary>
    ''' The results of an icmp-echo operation: target, source address or interface, latest state,
    ''' round trip, start and the attempt, success and timeout counts.
    ''' </summary>
    Friend Interface IIcmpEchoData
        Inherits IProbeEntry
        ReadOnly Property AttemptCount As Integer
        ReadOnly Property Target As nsEngine.IPv4Address
        ReadOnly Property TimeoutCount As Integer
        ReadOnly Property State As RouteOrigin
        ReadOnly Property RoundTrip As TimeSpan
        ReadOnly Property LastStarted As Date
        ReadOnly Property Source As nsEngine.IPv4Address
        ReadOnly Property SourceInterface As String
        ReadOnly Property SuccessCount As Integer
    End Interface

    ''' <summary>
    ''' An IP SLA operation ("ip sla N"): its number, which also tags the probes it sends, its
    ''' frequency, time to live (one hour until scheduled otherwise) and state.
    ''' </summary>
    Friend MustInherit Class IProbeOperation
        Implements IProbeEntry

        Private ReadOnly m_Number As Integer
        Private m_Life As TimeSpan = TimeSpan.FromHours(1)
        Private m_Status As RouteStatus = RouteStatus.Pending

        Public Property Frequency As Integer Implements IProbeEntry.Frequency

        Protected Sub New(ByVal number As Integer)
            m_Number = number
        End Sub

        Public ReadOnly Property Number As Integer Implements IProbeEntry.Number
            Get
                Return m_Number
            End Get
        End Property

        Public ReadOnly Property TimeToLive As TimeSpan Implements IProbeEntry.TimeToLive
            Get
                Return m_Life
            End Get
        End Property

        Public ReadOnly Property OperationStatus As RouteStatus Implements IProbeEntry.OperationStatus
            Get
                Return m_Status
            End Get
        End Property

        Public MustOverride Function CreateFormatter() As IRouteFormatter

        Protected MustOverride Sub SendMeasureMessage()
    End Class

    ''' <summary>
    ''' Formats an IP SLA operation for the summary (FormatRoute), running config (FormatPrefix),
    ''' configuration (FormatDestination) and statistics (FormatMetric) shows.
    ''' </summary>
    Friend MustInherit Class ProbeFormatter
        Implements IRouteFormatter

        Public MustOverride Function FormatResult(ByVal measure As IProbeEntry) As String Implements IRouteFormatter.FormatRoute
        Public MustOverride Function FormatConfig(ByVal measure As IProbeEntry) As String Implements IRouteFormatter.FormatPrefix
        Protected MustOverride Function ToShowIpSlaConfigurationString(ByVal measure As IProbeEntry) As String
        Protected MustOverride Function FormatStatistics(ByVal measure As IProbeEntry) As String

        Private Function FormatDestination(ByVal measure As IProbeEntry) As String Implements IRouteFormatter.FormatDestination
            Return vbCrLf & "Entry number: " & measure.Number & ToShowIpSlaConfigurationString(measure)
        End Function

        Private Function FormatMetric(ByVal measure As IProbeEntry) As String Implements IRouteFormatter.FormatMetric
            Return vbCrLf & "IPSLA operation id: " & measure.Number & FormatStatistics(measure)
        End Function

        ''' <summary>
        ''' The summary code of an operation: * active, ~ pending, ^ inactive.
        ''' </summary>
        Protected Shared Function SummaryCode(ByVal state As RouteStatus) As String
            Select Case state
                Case RouteStatus.Active
                    Return "*"
                Case RouteStatus.Pending
                    Return "~"
                Case Else
                    Return "^"
            End Select
        End Function
    End Class
End Namespace
