Namespace nsEngine.Activation
    ''' <summary>
    ''' The product level the engine runs as. DEMO to CCNP keep the numbers of the command-set
    ''' updater's copy (DEMO = 0, so an unset value is the demo).
    ''' </summary>
    Public Enum ProductVersionType
        DEMO = 0
        CCENT = 1
        CCNA = 2
        CCNP = 3
        CCIE = 4
        MheICND1 = 5
        MheICND2 = 6
        MheCCNA = 7
        Basic = 8
        Standard = 9
        Premium = 10
        Expert = 11
        None = 12
        Unspecified = 13
    End Enum

    ''' <summary>
    ''' Result of checking the registered command set and the offline licence files.
    ''' </summary>
    Public Enum ActivationCheckResponseCodes
        SUCCESS = 1
        UNSPECIFIED_ERROR = 2
        INVALID_COMMAND_SET_LICENSE = 3
        COMMAND_SET_NOT_FOUND = 4
        COMMAND_SET_LICENSE_NOT_FOUND = 5
        OFFLINE_USE_PERIOD_EXPIRED = 6
        OFFLINE_GRACE_PERIOD_EXPIRED = 7
        INVALID_USERNAME_PASSWORD = 8
        MACHINE_NOT_AUTHORIZED = 9
        DEMO_MODE_TRUE = 10
        INACTIVE_KEY = 11
    End Enum

    ''' <summary>
    ''' How the product stands when no connection to the activation server could be made.
    ''' </summary>
    Public Enum OfflineType
        None = 0
        OfflineSuccess = 1
        OfflineUseExpired = 2
        OfflineGraceExpired = 3
        UnspecifiedError = 4
    End Enum
End Namespace
