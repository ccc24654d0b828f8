' Negatable flag holding one integer metric, 0 until set, accepted without range checks.
Namespace RouteFilters
Friend Class MetricSetting : Inherits Api.NegatableFlag

    Private _Metric As Integer
    Public Property Metric() As Integer
        Get
            Return _Metric
        End Get
        Set(ByVal Value As Integer)
            _Metric = Value
        End Set
    End Property

End Class
End Namespace
