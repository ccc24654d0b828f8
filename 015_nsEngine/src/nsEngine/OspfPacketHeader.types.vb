Namespace nsEngine
Partial Public Class OspfPacketHeader

    ''' <summary>
    ''' OSPF packet types, numbered as the header's Type field.
    ''' </summary>
    Public Enum eOspfPacketType As Byte
        emHello = 1
        emDbd = 2
        emLsRequest = 3
        emLsUpdate = 4
        emLsAck = 5
    End Enum

End Class
End Namespace
