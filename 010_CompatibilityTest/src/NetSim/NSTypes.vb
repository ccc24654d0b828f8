' Declares nested enums for load, console, process and ping states and for device and prompt
' kinds. In the code shown, only NetSimCommandType is read: Parser.ParseCommand maps it to the
' descriptor field of a message. The class has no members of its own, so callers reach the enums
' as NSTypes.Name.
Imports CompatibilityTest.NetSim.Common
Namespace NetSim
Public Class NSTypes

   ' Load states 
    Enum LoadState
        None
        ApplicationLoadRequest
        ShutdownRequest
        ApplicationReloadRequest
        ApplicationReloadResponse
        TopologyLoadRequest
        ConfigLoadRequest
        ConfigSLoadRequest
        GradingRequest
        ActivationCheckRequest
        ActivationCheckResponse
        DeactivationRequest
        DectivationResponse
        ActivationRequest
        ActivationResponse
        CmdUpdRequest
        CmdUpdResponse
        SimLoaded
        TopologyLoaded
        ConfigLoadResponse
        ConfigSLoadResponse
        GradingResponse
        Terminated
        TelnetModeChangeRequest
        TelnetModeChangeResponse
        LabPackUpdateRequest
        LabPackUpdateResponse
        OffLine_ActivationCheckResponse
        OffLine_ActivationAttemptResponse
        ErrorResponse
    End Enum

    Enum ConsoleState
        None
        NormalTextInput
        ExecutionRequest
        Navigator_QandA
        Navigator_More
        Navigator_BannerRequest
        Navigator_BannerResponse
        Navigator_BannerCompleted
        CommandRecall
        CommandRecallDuringQnA
        CommandCompletion
        Navigator_Password
        CommandListing
        CommandListing_WithArgs
        CommandListing_WithArgsAndSpace
        ClockSetRequest
        ClockSetReponse
    End Enum

    ''' <summary>
    ''' ParseCommand has no branch for KeyString, so that value leaves the descriptor empty, as in
    ''' "NAVIGATOR/$/5/$//$/x/$/".
    ''' </summary>
    Enum NetSimCommandType
        KeyString = 1
        CommandString = 2
        TextInput = 3
    End Enum


    Enum DeviceType
        None = 0
        Router = 1
        ''' <summary>
        ''' The brackets escape the identifier so the member can be named Switch.
        ''' </summary>
        [Switch] = 2
        PC = 3
        IPPhone = 4
        Wireless = 5
        OtherDevice = 6
    End Enum


    Enum PromptType
        None
        Normal
        Extended
    End Enum

    Enum RestartType
        None
        ApplicationLoad
        RunningRestart
        ApplicationUnload
    End Enum


    Public Enum NetSimProcessState
        None
        Terminated
        NotResponding
        Restarting
        Running
    End Enum

    Public Enum PingState
        None
        RequestSent
        RequestReceived
    End Enum

    Public Enum RelayResponse
        Succeeded
        Failed
        Err
    End Enum


#Region " Constructor "

    ' None by design

#End Region

End Class
End Namespace
