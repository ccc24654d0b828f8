' Route-related contracts. IRouteFilter accepts or rejects by FrequencyArgs, and IRoutePolicy
' extends it with destination and interface checks. IRouteSource hands out both a formatter and an
' IProbeEntry snapshot, and that formatter's methods take such a snapshot as input.
Namespace RouteHandling
    Friend Interface IRouteFilter
        Function Accepts(ByVal args As FrequencyArgs) As Boolean
    End Interface

    Friend Interface IRouteFormatter
        Function FormatRoute(ByVal entry As IProbeEntry) As String
        Function FormatPrefix(ByVal entry As IProbeEntry) As String
        Function FormatDestination(ByVal entry As IProbeEntry) As String
        Function FormatMetric(ByVal entry As IProbeEntry) As String
    End Interface

    Friend Interface IRoutePolicy
        Inherits IRouteFilter
        Function Evaluate(ByVal args As DestinationArgs) As Boolean
        Function AppliesTo(ByVal item As Api.InterfaceAddressOption) As Boolean
        Function AppliesToInterface(ByVal item As Api.InterfaceNameOption) As Boolean
    End Interface

    ''' <summary>
    ''' Unknown (0) is the default. Values 0 to 2 share this type with results 3 to 5, so a field of
    ''' this type can hold either kind.
    ''' </summary>
    Friend Enum RouteOrigin As Integer
        [Static] = 1
        Dynamic = 2
        Unknown = 0
        ' Result of the latest IP SLA attempt.
        Processing = 3
        Success = 4
        Timeout = 5
    End Enum

    Friend Interface IRouteSource
        Function GetFormatter() As IRouteFormatter
        Function GetSnapshot() As IProbeEntry
    End Interface

    Friend Interface IRouteRecord
        ReadOnly Property HopCount As Integer
        ReadOnly Property Timestamp As Date
        ReadOnly Property Prefix As String
        ReadOnly Property Summary As String
        ReadOnly Property Details As Timers.TimerState
    End Interface

    Friend Enum RouteStatus As Integer
        Active = 1
        Unknown = 0
        Pending = 2
    End Enum
End Namespace
