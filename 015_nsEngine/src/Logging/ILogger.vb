Namespace Logging
    ''' <summary>
    ''' A device's syslog: messages by severity and the trap settings (TrapLogger).
    ''' </summary>
    Public Interface ILogger
        Sub SetTrapLevel(ByVal level As nsEngine.Services.LoggingLevel)
        Sub DisableTrap()
        Sub LogDebugging(ByVal message As String)
        Sub LogError(ByVal message As String)
        Sub LogNotice(ByVal message As String)
        Sub [Error](ByVal message As String)
        Sub AddToLogBuffer(ByVal message As String)
        Sub LogCriticalFormat(ByVal formatString As String, ByVal ParamArray args() As Object)
        Sub LogDebuggingFormat(ByVal formatString As String, ByVal ParamArray args() As Object)
        Sub LogErrorFormat(ByVal formatString As String, ByVal ParamArray args() As Object)
        Sub LogWarningFormat(ByVal formatString As String, ByVal ParamArray args() As Object)
        Sub LogNoticeFormat(ByVal formatString As String, ByVal ParamArray args() As Object)
        Sub LogInformationalFormat(ByVal formatString As String, ByVal ParamArray args() As Object)
    End Interface

    ''' <summary>
    ''' The text put before each log or debug line (timestamp, uptime or nothing).
    ''' </summary>
    Public Interface ILogPrefix
        Function Format() As String
    End Interface

    ''' <summary>
    ''' The device that tells a logger how to prefix its log and debug lines.
    ''' </summary>
    Public Interface ILogEventHandler
        Function GetLogFormat() As ILogPrefix
        Function GetDebugFormat() As ILogPrefix
    End Interface
End Namespace
