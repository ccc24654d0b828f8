' Negatable flag with a list of prefix-list names and an Api.IInterfaceEvents2 reference, both
' exposed as plain read-write properties.
Namespace RouteFilters
Friend Class PrefixListPolicy : Inherits Api.NegatableFlag
    Private _PrefixListNames As New Collections.Generic.List(Of String)
    Public Property PrefixListNames() As Collections.Generic.List(Of String)
        Get
            Return _PrefixListNames
        End Get
        Set(ByVal Value As Collections.Generic.List(Of String))
            _PrefixListNames = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until assigned; this class never calls it, so its use is decided entirely by the
    ''' code that sets and reads it.
    ''' </summary>
    Private _PrefixListQueryable As Api.IInterfaceEvents2
    Public Property PrefixListQuery() As Api.IInterfaceEvents2
        Get
            Return _PrefixListQueryable
        End Get
        Set(ByVal Value As Api.IInterfaceEvents2)
            _PrefixListQueryable = Value
        End Set
    End Property

End Class
End Namespace
