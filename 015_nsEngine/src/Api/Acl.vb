Namespace Api
    ''' <summary>
    ''' A network that a prefix-list entry matches (IPv4Subnet).
    ''' </summary>
    Friend Interface Acl
    End Interface
End Namespace
