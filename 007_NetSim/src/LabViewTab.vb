''' <summary>
''' The tabs of the main window's LabView, by index: the lab document first, then the network map.
''' </summary>
Public Enum LabViewTab
    LabDocument = 0
    NetMap = 1
End Enum
