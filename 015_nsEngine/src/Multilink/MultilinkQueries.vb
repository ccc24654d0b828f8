' Filters a router's created interfaces of type "MULTILINK" and splits them by protocol state.
' Between them, the two functions return each created multilink interface exactly once.
Imports nsEngine.[Global]

Namespace Multilink
    Friend Module MultilinkQueries
        ''' <summary>
        ''' Gets a list of Multilink interfaces whose protocol is up
        ''' </summary>
        Function GetUpMultilinkInterfaces(ByRef router As router_type) As IEnumerable(Of int_type)
            Dim interfaces As New List(Of int_type)()
            ' Created interfaces follow the physical ones in the interface array, so the scan
            ' covers number_of_interfaces + 1 through the sum of both counts. For example, 4
            ' physical and 2 created interfaces give indices 5 and 6.
            For z As Integer = router.number_of_interfaces + 1 To router.number_of_interfaces + router.number_of_Created_Interfaces
                If (router.interface(z).interface_type = "MULTILINK") AndAlso
                    (UCase(router.interface(z).protocol_state) = "UP") Then
                    interfaces.Add(router.interface(z))
                End If
            Next
            Return interfaces
        End Function
        ''' <summary>
        ''' Gets a list of Multilink interfaces whose protocol is not up
        ''' </summary>
        Function GetDownMultilinkInterfaces(ByRef router As router_type) As IEnumerable(Of int_type)
            Dim interfaces As New List(Of int_type)()
            For z As Integer = router.number_of_interfaces + 1 To router.number_of_interfaces + router.number_of_Created_Interfaces
                ' The type must match exactly, including case, while the state is upper-cased
                ' first. A state of Nothing or an empty state counts as not up.
                If (router.interface(z).interface_type = "MULTILINK") AndAlso
                    (UCase(router.interface(z).protocol_state) <> "UP") Then
                    interfaces.Add(router.interface(z))
                End If
            Next
            Return interfaces
        End Function
    End Module
End Namespace
