' Negatable flag holding a list of RouteMetric values; it starts empty and the getter hands out
' the live list.
Namespace RouteFilters
Friend Class MetricPolicy : Inherits Api.NegatableFlag
    Private _Metric As New System.Collections.Generic.List(Of RouteMetric)
    Public Property Metrics() As System.Collections.Generic.List(Of RouteMetric)
        Get
            Return _Metric
        End Get
        Set(ByVal Value As System.Collections.Generic.List(Of RouteMetric))
            _Metric = Value
        End Set
    End Property

End Class
End Namespace
