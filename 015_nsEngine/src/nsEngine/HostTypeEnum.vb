Namespace nsEngine
''' <summary>
''' How a wizard's remote host was given: by name, or as an IPv4/IPv6 address.
''' </summary>
Public Enum HostTypeEnum
    Hostname = 0
    Address = 1
End Enum
End Namespace
