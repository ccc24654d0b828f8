Namespace nsEngine
Partial Friend Class PacketTraffic
  '_-----------------------------------------------------------------------
  '_|  Function: SizeOfTraffic
  '_ parameters:- string array of traffic types, read from index 1
  '_-----------------------------------------------------------------------
  '_|  Abstract: 	Size times Packets, summed over the packets whose TrafficType is one
  '_| of the given types.
  '_-----------------------------------------------------------------------
  Public Function SizeOfTraffic(ByVal types() As String) As Double
    Dim total As Double
    For i As Integer = 0 To NumberOfPackets - 1
      For t As Integer = 1 To UBound(types)
        If m_SimPackets(i).TrafficType = types(t) Then
          total += m_SimPackets(i).Size * m_SimPackets(i).Packets
          Exit For
        End If
      Next t
    Next i
    Return total
  End Function
End Class
End Namespace
