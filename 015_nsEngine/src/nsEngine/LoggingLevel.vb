Namespace nsEngine.Services
    ''' <summary>
    ''' Syslog severities: a message is kept when the configured level is at least its severity.
    ''' </summary>
    Public Enum LoggingLevel As Integer
        Alerts = 1
        Critical = 2
        Errors = 3
        Warnings = 4
        Notice = 5
        Informational = 6
        Debugging = 7
    End Enum
End Namespace
