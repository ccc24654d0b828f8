''' <summary>
''' Kinds of file a lab holds, used to tag each SimFile.
''' </summary>
Public Enum FileType
    None = 0
    LabText = 10
    Topology = 20
    LoadingNWC = 30
    GradingNWC = 40
    LoadingRTR = 50
    GradingRTR = 60
    Other = 100
    Deleted = 101
End Enum
