''' <summary>
''' Enumerates two possible states; Enabled and Disabled.
''' </summary>
Public Enum EnabledState

    ''' <summary>
    ''' Enabled has value zero, so it is the default state.
    ''' </summary>
    Enabled

    Disabled

End Enum
