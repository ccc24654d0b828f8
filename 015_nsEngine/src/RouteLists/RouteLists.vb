' Two small enums; an unassigned value of either type reads as Unset or Off, both 0.
Namespace RouteLists
    Friend Enum ProtocolStatus As Integer
        Unset = 0
        [Set] = 1
        Pending = 2
    End Enum

    Friend Enum ProtocolFlag As Integer
        Off = 0
        [On] = 1
        [Partial] = 2
        Full = 3
    End Enum
End Namespace
