' Negatable flag carrying one interface name string, Nothing until set and stored without any
' check.
Namespace RouteFilters
Friend Class InterfaceBinding : Inherits Api.NegatableFlag

    Private _InterfaceName As String
    Public Property InterfaceName() As String
        Get
            Return _InterfaceName
        End Get
        Set(ByVal Value As String)
            _InterfaceName = Value
        End Set
    End Property

End Class
End Namespace
