Namespace EigrpRouting
''' <summary>
''' Each counter totals the packets of its kind sent and received on the interface.
''' </summary>
Partial Public Class TrafficCounters

    Public Sub AddReceivedHello()
        IncrementHellos()
    End Sub

    Public Sub AddReceivedUpdate()
        IncrementUpdates()
    End Sub

    Public Sub AddReceivedQuery()
        IncrementQueries()
    End Sub

    Public Sub AddReceivedReply()
        IncrementReplies()
    End Sub

    Public Sub AddReceivedAck()
        IncrementAcks()
    End Sub

    Public Sub IncreaseHelloOutPacketCounter()
        IncrementHellos()
    End Sub

    Public Sub IncreaseUpdateOutPacketCounter()
        IncrementUpdates()
    End Sub

    Public Sub IncreaseQueryOutPacketCounter()
        IncrementQueries()
    End Sub

    Public Sub IncreaseReplyOutPacketCounter()
        IncrementReplies()
    End Sub

    Public Sub IncreaseAckOutPacketCounter()
        IncrementAcks()
    End Sub

End Class
End Namespace
