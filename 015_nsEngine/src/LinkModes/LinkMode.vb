Namespace LinkModes
    ''' <summary>
    ''' Auto is 0, so an unassigned LinkMode reads as Auto.
    ''' </summary>
    Friend Enum LinkMode As Integer
        Auto = 0
        Manual = 1
        Forced = 2
        ' RIPng default-information: None (unset) sends no default route, Only sends nothing else.
        None = Auto
        Only = 3
    End Enum
End Namespace
