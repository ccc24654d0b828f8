' Negatable flag holding a free-text description, Nothing until set and stored without any check.
Namespace RouteFilters
Friend Class PolicyDescription : Inherits Api.NegatableFlag

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

End Class
End Namespace
