' States of the key activation screen: activating, idle, or prefetching keys.
Namespace Model
Public Enum ActivationStatus
    Activating
    None
    PreFetching
End Enum
End Namespace
