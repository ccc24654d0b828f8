' Negatable flag carrying one prefix-list name string, Nothing until assigned, with no validation.
Namespace RouteFilters
Friend Class PrefixListBinding : Inherits Api.NegatableFlag

    Private _PrefixListName As String
    Public Property PrefixListName() As String
        Get
            Return _PrefixListName
        End Get
        Set(ByVal Value As String)
            _PrefixListName = Value
        End Set
    End Property

End Class
End Namespace
