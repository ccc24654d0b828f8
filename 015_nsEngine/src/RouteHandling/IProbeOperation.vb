Namespace RouteHandling
    ''' <summary>
    ''' What every IP SLA operation reports: its number (dug), frequency in seconds (dui), time to
    ''' live (duc) and whether it is active (duh).
    ''' </summary>
    Friend Interface IProbeEntry
        ReadOnly Property dug As Integer
        ReadOnly Property dui As Integer
        ReadOnly Property duc As TimeSpan
        ReadOnly Property duh As RouteStatus
    End Interface

    ''' <summary>
    ''' The results of an icmp-echo operation: target (dtw), source address (dty) or interface
    ''' (dtx), latest state (duf), round trip (dud), start (due) and the attempt (dtz), success (dua)
    ''' and timeout (dub) counts.
    ''' </summary>
    Friend Interface IIcmpEchoData
        Inherits IProbeEntry
        ReadOnly Property dtz As Integer
        ReadOnly Property dtw As nsEngine.IPv4Address
        ReadOnly Property dub As Integer
        ReadOnly Property duf As RouteOrigin
        ReadOnly Property dud As TimeSpan
        ReadOnly Property due As Date
        ReadOnly Property dty As nsEngine.IPv4Address
        ReadOnly Property dtx As String
        ReadOnly Property dua As Integer
    End Interface

    ''' <summary>
    ''' An IP SLA operation ("ip sla N"): its number, which also tags the probes it sends (cbu), its
    ''' frequency (cbv), time to live (one hour until scheduled otherwise) and state.
    ''' </summary>
    Friend MustInherit Class IProbeOperation
        Implements IProbeEntry

        Private ReadOnly m_Number As Integer
        Private m_Life As TimeSpan = TimeSpan.FromHours(1)
        Private m_Status As RouteStatus = RouteStatus.Pending

        Public Property cbv As Integer

        Protected Sub New(ByVal number As Integer)
            m_Number = number
        End Sub

        Public ReadOnly Property cbu As Integer
            Get
                Return m_Number
            End Get
        End Property

        Public ReadOnly Property dug As Integer Implements IProbeEntry.dug
            Get
                Return m_Number
            End Get
        End Property

        Public ReadOnly Property dui As Integer Implements IProbeEntry.dui
            Get
                Return cbv
            End Get
        End Property

        Public ReadOnly Property duc As TimeSpan Implements IProbeEntry.duc
            Get
                Return m_Life
            End Get
        End Property

        Public ReadOnly Property duh As RouteStatus Implements IProbeEntry.duh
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
            Return vbCrLf & "Entry number: " & measure.dug & ToShowIpSlaConfigurationString(measure)
        End Function

        Private Function FormatMetric(ByVal measure As IProbeEntry) As String Implements IRouteFormatter.FormatMetric
            Return vbCrLf & "IPSLA operation id: " & measure.dug & FormatStatistics(measure)
        End Function

        ''' <summary>
        ''' The summary code of an operation: * active, ~ pending, ^ inactive.
        ''' </summary>
        Protected Shared Function cck(ByVal state As RouteStatus) As String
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
