Namespace Api
    ''' <summary>
    ''' Both flags start as False: "ip flow ingress" and "ip flow egress" of an interface.
    ''' </summary>
    Public Class FlagSet
        Public Property IngressEnabled As Boolean
        Public Property EgressEnabled As Boolean
    End Class
End Namespace
