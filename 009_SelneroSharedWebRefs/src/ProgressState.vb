''' <summary>
''' Phases a request can report: sending, server processing, and retrieving.
''' </summary>
Public Enum ProgressState
    Sending
    ServerProcessing
    Retrieving
End Enum
