Namespace NhrpProtocol
    Partial Public Class NextHopTable

        ''' <summary>
        ''' Removes every entry, each with its NextHopRemoved event.
        ''' </summary>
        Public Sub Clear()
            For Each hop As NextHop In Me
                RemoveNextHop(hop)
            Next
        End Sub

    End Class
End Namespace
