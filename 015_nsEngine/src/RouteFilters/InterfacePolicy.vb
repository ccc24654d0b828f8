' Negatable flag carrying a list of interface names; the list starts empty and the getter returns
' the live instance, so edits persist.
Namespace RouteFilters
Friend Class InterfacePolicy : Inherits Api.NegatableFlag
    Private _InterfaceNames As New Collections.Generic.List(Of String)
    Public Property InterfaceNames() As Collections.Generic.List(Of String)
        Get
            Return _InterfaceNames
        End Get
        Set(ByVal Value As Collections.Generic.List(Of String))
            _InterfaceNames = Value
        End Set
    End Property

End Class
End Namespace
