' Port kinds; Ethernet has value zero and is what an unset value reads as.
Namespace NetworkDesigner.Interfaces

    Public Enum InterfaceTypes
        Ethernet
        FastEthernet
        GigabitEthernet
        Console
        BRI
        Serial

        Stackcable
    End Enum

End Namespace
