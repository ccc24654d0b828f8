Namespace nsEngine
''' <summary>
''' The IP header option an extended ping or traceroute sends with.
''' </summary>
Public Enum IPHeaderOptionsEnum
    Verbose = 0
End Enum
End Namespace
