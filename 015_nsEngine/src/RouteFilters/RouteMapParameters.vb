' Carries a route-map command's name, action and optional sequence number, plus the inherited
' negation flag.
Namespace RouteFilters
Friend Class RouteMapParameters
    Inherits Api.NegatableFlag

    Public Property Name As String

    Public Property Action As RouteAction

    Public Property SequenceNumber As System.Nullable(Of Integer)
End Class
End Namespace
