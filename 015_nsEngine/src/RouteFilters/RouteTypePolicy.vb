' Negatable flag holding a list of Routing2.RouteType2 values, which starts empty; the getter
' returns the live list, so edits persist.
Namespace RouteFilters
Friend Class RouteTypePolicy : Inherits Api.NegatableFlag

    Private _RouteTypes As New Collections.Generic.List(Of Routing2.RouteType2)
    Public Property RouteTypes() As Collections.Generic.List(Of Routing2.RouteType2)
        Get
            Return _RouteTypes
        End Get
        Set(ByVal Value As Collections.Generic.List(Of Routing2.RouteType2))
            _RouteTypes = Value
        End Set
    End Property

End Class
End Namespace
