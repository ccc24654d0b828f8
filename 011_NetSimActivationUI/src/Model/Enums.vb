' Value sets for activation: demo or full usage, proxy need, activation progress, online or
' offline mode, and manual request steps.
Namespace Model 
    Public Enum UsageMode
        Demo
        Full
    End Enum

    Public Enum ProxyRequiredEnum
        Yes
        No
    End Enum

    Public Enum ActivationStatus
        None
        Activating
        Finished
        PreFetching
    End Enum

    Public Enum ActivationMode
        Online
        Offline
    End Enum

    Public Enum ManualActivationStage
        CreateRequest
        LoadRequest
    End Enum
End Namespace
