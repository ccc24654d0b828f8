' Negatable flag that carries one Api.Acl reference, stored and returned as given without checks.
Namespace RouteFilters
Friend Class AclBinding : Inherits Api.NegatableFlag
    Private _Acl As Api.Acl
    Public Property Acl() As Api.Acl
        Get
            Return _Acl
        End Get
        Set(ByVal Value As Api.Acl)
            _Acl = Value
        End Set
    End Property

End Class
End Namespace
