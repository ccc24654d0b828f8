' Negatable flag holding a list of integer tags; it starts empty and duplicates or negative tags
' are not rejected.
Namespace RouteFilters
Friend Class TagPolicy : Inherits Api.NegatableFlag

    Private _Tags As New Collections.Generic.List(Of Integer)
    Public Property Tags() As Collections.Generic.List(Of Integer)
        Get
            Return _Tags
        End Get
        Set(ByVal Value As Collections.Generic.List(Of Integer))
            _Tags = Value
        End Set
    End Property

End Class
End Namespace
