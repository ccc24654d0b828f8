Namespace NhrpProtocol
    Partial Public Class NextHopTable

        ''' <summary>
        ''' Removes every entry, each with its NextHopRemoved event.
        ''' </summary>
        Public Sub Clear()
            For Each hop As NextHop In New List(Of NextHop)(_NextHops)
                RemoveNextHop(hop)
            Next
        End Sub

    End Class
End Namespace
