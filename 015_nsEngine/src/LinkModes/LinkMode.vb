Namespace LinkModes
    ''' <summary>
    ''' Auto is 0, so an unassigned LinkMode reads as Auto.
    ''' </summary>
    Friend Enum LinkMode As Integer
        Auto = 0
        Manual = 1
        Forced = 2
    End Enum
End Namespace
