Namespace nsEngine
    ''' <summary>
    ''' OSPF authentication types, numbered as the packet's AuType field.
    ''' </summary>
    Public Enum eOspfAuthentication
        eNoAuthentication = 0
        eSimplePassword = 1
        eMessageDigest = 2
    End Enum
End Namespace
