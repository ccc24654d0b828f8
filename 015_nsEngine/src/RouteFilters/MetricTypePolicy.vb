' Negatable flag holding one MetricKind value, which is the enum's zero value until set.
Namespace RouteFilters
Friend Class MetricTypePolicy : Inherits Api.NegatableFlag

    Private _MetricType As MetricKind
    Public Property MetricType() As MetricKind
        Get
            Return _MetricType
        End Get
        Set(ByVal Value As MetricKind)
            _MetricType = Value
        End Set
    End Property

End Class
End Namespace
