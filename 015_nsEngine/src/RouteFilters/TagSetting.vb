' Holds an integer tag value together with the inherited negation flag.
Namespace RouteFilters
Friend Class TagSetting
    Inherits Api.NegatableFlag

    Public Property Tag As Integer
End Class
End Namespace
