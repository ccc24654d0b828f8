' Nests the interface enumerations for base type, duplex, speed, status and trunk encapsulation.
' Each has a member valued 0, which is what an uninitialised field of that type holds.
Namespace nsEngine
Public Class GroupCapabilities
    Enum InterfaceBaseTypeEnum
        TEN_ONEHUNDRED_TX = 0
        TEN_ONEHUNDRED_GIG_TX = 1
    End Enum
    Enum InterfaceDuplexEnum
        HALF = 1
        FULL = 2
        AUTO = 0
    End Enum
    Enum InterfaceSpeedEnum
        TEN = 1
        HUNDRED = 2
        GIG = 3
        AUTO = 0
    End Enum
    Enum InterfaceStatusEnum
        UP = 1
        DOWN = 0
        SUSPENDED = 2
    End Enum
    Enum InterfaceTrunkEncapEnum
        TRUNK_ON = 1
        TRUNK_OFF = 2
        TRUNK_DESIRABLE = 0
        TRUNK_NONEGOTIATE = 3
    End Enum
End Class
End Namespace
