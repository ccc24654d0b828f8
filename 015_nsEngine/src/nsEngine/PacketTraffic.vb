Namespace nsEngine
Partial Friend Class PacketTraffic
    
  Private m_SimPackets As List(Of SimPacket)
  
  Private m_GreEncapsulated As Boolean
  
  Private mCanLeaveLock As New Object

  Public Sub New()
    Class_Initialize_Renamed()
  End Sub

  Private Sub Class_Initialize_Renamed()
    m_SimPackets = new List(Of SimPacket)
    ' New traffic starts out not GRE-encapsulated.
    GreEncapsulated = False
  End Sub

  Public ReadOnly Property NumberOfPackets() As Integer
    Get
      NumberOfPackets = SimPackets.Count
    End Get
  End Property

  Public ReadOnly Property SimPackets() As List(Of SimPacket)
    Get
      SimPackets = m_SimPackets
    End Get
  End Property

  Public ReadOnly Property PacketCanLeave() As Boolean
    Get
      ' This returns False at the first packet that cannot leave. With no packets the result is
      ' True.
      SyncLock mCanLeaveLock
        For i As Integer = 0 To NumberOfPackets - 1
          If Not m_SimPackets(i).PacketCanLeave Then Return False
        Next
      End SyncLock
      Return True
    End Get
  End Property

  Public Property GreEncapsulated() As Boolean
    Get
      GreEncapsulated = m_GreEncapsulated
    End Get
    Set(ByVal Value As Boolean)
      m_GreEncapsulated = Value
    End Set
  End Property

  '_-----------------------------------------------------------------------
  '_  Property: HashTableRepresentation
  '_
  '_--- --------------------------------------------------------------------
  '_  Abstract:  Retrieves a hash table representation of the SimPacketTraffic
  '_			object
  '_-----------------------------------------------------------------------
  Public ReadOnly Property HashTableRepresentation() As Hashtable
    Get
      Dim hash_tempPH As New Hashtable
      Dim i As Integer

      For i = 0 To NumberOfPackets - 1
        ' This counts entries per TrafficType, not their Packets values. Three entries of one type
        ' with Packets 5 each count as 3.
        If Not (hash_tempPH.Contains(m_SimPackets(i).TrafficType)) Then
          Call hash_tempPH.Add(m_SimPackets(i).TrafficType, 1)
        Else
          hash_tempPH.Item(m_SimPackets(i).TrafficType) += 1
        End If
      Next i

      HashTableRepresentation = hash_tempPH
    End Get
  End Property

  '_-----------------------------------------------------------------------
  '_|  Function: SizeOfTraffic
  '_ parameters:- string (which packets should be processed to getsizeoftraffic)
  '_-----------------------------------------------------------------------
  '_|  Abstract: 	This function is called on the PacketTraffic object.
  '_| It calculates the size of traffic of only those packets that have TrafficType 
  '_| which are in the variant array hitemtypes of each type.
  '_|
  '_| Implementation: 
  '_| This function passes the string to another  where the string is added
  '_| to the string type array
  '_-----------------------------------------------------------------------
  Public Function SizeOfTraffic(ByVal Value As String) As Double
    ' Only index 1 is filled, and index 0 stays Nothing.
    Dim items(1) As String
    items(1) = Value
    SizeOfTraffic = SizeOfTraffic(items)
  End Function

  '_-----------------------------------------------------------------------
  '_|  Function: SizeOfAllTraffic
  '_-----------------------------------------------------------------------
  '_|  Abstract: 	This function is called on the PacketTraffic object.
  '_| It calculates the size of all traffic in a particular PacketTraffic 
  '_| and returns the total Size(A double value)
  '_-----------------------------------------------------------------------
  Public Function SizeOfAllTraffic() As Double
    Dim dblTempSzAllTrf As Double
    Dim i As Integer

    For i = 0 To NumberOfPackets - 1
      ' Each entry adds Size times Packets. Size 64 with Packets 10 adds 640.
      dblTempSzAllTrf += m_SimPackets(i).Size * m_SimPackets(i).Packets
    Next i

    SizeOfAllTraffic = dblTempSzAllTrf
  End Function

  '_-----------------------------------------------------------------------
  '_|  Sub: InitializeItemSelectionArray
  '_ paramaters:- Integer array by reference
  '_-----------------------------------------------------------------------
  '_|  Abstract: 	Sets each element below the upper bound to its own index
  '_-----------------------------------------------------------------------
  Public Sub InitializeItemSelectionArray(ByRef arr() As Integer)
    Dim nUboundArr As Integer
    Dim lCursor As Integer
    nUboundArr = UBound(arr)

    ' For arr(0 To 3), this writes 0, 1 and 2 and leaves arr(3) as it was.
    For lCursor = 0 To nUboundArr - 1
      arr(lCursor) = lCursor
    Next
  End Sub

  '-----------------------------------------------------------------------
  '  Function: ExplodePacketTraffic
  '  parameter:-nothing
  '  returns:PacketTraffic
  '-----------------------------------------------------------------------
  '  Abstract: Explodes traffic objects within a PacketTraffic object such
  '      that the Packets count is 1 for each packet object in the
  '      explodedPacketTraffic object.
  '-----------------------------------------------------------------------
  Public Function ExplodePacketTraffic() As PacketTraffic
    ' The result is new traffic whose GreEncapsulated is False whatever this object's value is.
    Dim ExplodedPacketTraffic As New PacketTraffic
    Dim currentPacket As SimPacket
    Dim j, i As Integer
    Dim simpkt As SimPacket
    For i = 0 To SimPackets.Count - 1
      currentPacket = SimPackets(i)
      ' An entry with Packets 1 is cloned as it is. An entry with Packets N above 1 becomes N
      ' clones with Packets 1 each. Entries with zero or negative Packets are dropped.
      If currentPacket.Packets = 1 Then
        ExplodedPacketTraffic.SimPackets.Add(currentPacket.Clone)
      ElseIf currentPacket.Packets > 1 Then
        For j = 1 To currentPacket.Packets
          simpkt = currentPacket.Clone
          simpkt.Packets = 1
          ExplodedPacketTraffic.SimPackets.Add(simpkt)
        Next j
      End If
    Next i

    Return ExplodedPacketTraffic

  End Function

End Class
End Namespace
