' Negatable flag holding a list of access-list names and an Api.IPacketSink reference, both plain
' read-write properties with no validation.
Namespace RouteFilters
Friend Class AclPolicy : Inherits Api.NegatableFlag
    ''' <summary>
    ''' Starts empty and the getter returns the live list, so edits through AclNames persist.
    ''' </summary>
    Private _Acls As New Collections.Generic.List(Of String)
    Public Property AclNames() As Collections.Generic.List(Of String)
        Get
            Return _Acls
        End Get
        Set(ByVal Value As Collections.Generic.List(Of String))
            _Acls = Value
        End Set
    End Property

    Private _AclQueryable As Api.IPacketSink
    Public Property AclQuery() As Api.IPacketSink
        Get
            Return _AclQueryable
        End Get
        Set(ByVal Value As Api.IPacketSink)
            _AclQueryable = Value
        End Set
    End Property

End Class
End Namespace
