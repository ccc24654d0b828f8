' Provides a logger that writes formatted messages to an output delegate, keeps a bounded queue of
' recent lines and counts messages, plus a prefix formatter that stamps each line with a router's
' uptime. Each public Log method checks Level before handing the text to a CollectLog overload.
' That overload takes a prefix from the ILogEventHandler, sends newline + prefix + message to the
' writer, increments LogCount and stores prefix + message in the queue that RecentLog reads back.
' Separately from whether the text is written, each call increments TrapLogCount once when trap
' logging is enabled and TrapLevel reaches that call's severity.
Namespace Logging

    Partial Friend Class TrapLogger : Implements ILogger

#Region "Private Fields"

        ''' <summary>
        ''' Delegate to invoke to write logs to .NET Output window.
        ''' </summary>
        Private m_OutputWriter As Action(Of String)

        ''' <summary>
        ''' Provider of log format.
        ''' </summary>
        Private m_Provider As ILogEventHandler

        ''' <summary>
        ''' Threshold for TrapLogCount, consulted only while TrapLoggingEnabled is True.
        ''' </summary>
        Private m_TrapLevel As nsEngine.Services.LoggingLevel
#End Region

#Region "Constructors"

        ''' <summary>
        ''' Rejects a missing writer or provider at once, because every CollectLog path invokes both
        ''' of them. The logger starts with a 20-line buffer, Level at Debugging, and trap counting
        ''' enabled at Informational.
        ''' </summary>
        Public Sub New(ByVal outputWriter As Action(Of String),
                       ByVal provider As ILogEventHandler)
            If outputWriter Is Nothing Then Throw New ArgumentNullException("outputWriter")
            If provider Is Nothing Then Throw New ArgumentNullException("provider")

            m_OutputWriter = outputWriter
            m_Provider = provider

            ' The capacity is assigned before the queue is created because it also serves as the
            ' queue's initial size. Changing LogBufferCapacity later only changes how far
            ' CollectLog trims the buffer; it does not change the queue allocated here.
            LogBufferCapacity = 20
            m_LogBuffer = New Queue(Of String)(LogBufferCapacity)
            Level = nsEngine.Services.LoggingLevel.Debugging
            TrapLevel = nsEngine.Services.LoggingLevel.Informational
            TrapLoggingEnabled = True
        End Sub

#End Region

#Region "Private procedures"
#Region "LogEntry"
        ''' <summary>
        ''' Write log message to .NET Output window.
        ''' </summary>
        ''' <param name="message"></param>
        ''' <param name="prefix"></param>
        ''' <remarks></remarks>
        Private Sub CollectLog(ByVal message As String,
                               ByVal prefix As ILogPrefix)
            ' Format:
            ' NewLine + prefix + message
            m_OutputWriter.Invoke(vbNewLine + String.Format("{0}{1}",
                                                            prefix.Format(),
                                                            message))
            ' LogCount counts messages written, not calls made, because only calls that pass the
            ' Level check reach this line.
            Me.LogCount = Me.LogCount + 1

            ' Trimming runs before the add and only while Count exceeds the capacity, so the
            ' buffer settles one line above it. With capacity 20, the 22nd message finds 21 lines,
            ' drops the oldest and is added, leaving 21 again. If LogBufferCapacity is lowered,
            ' this loop drops the surplus on the next message.
            Try
                Do While m_LogBuffer.Count > LogBufferCapacity
                    m_LogBuffer.Dequeue()
                Loop
            Catch
            End Try

            ' Add to buffer
            m_LogBuffer.Enqueue(String.Format("{0}{1}",
                                              prefix.Format(),
                                              message))
        End Sub

        ''' <summary>
        ''' Write log messages to .NET Output window.
        ''' </summary>
        ''' <param name="messages"></param>
        ''' <param name="prefix"></param>
        ''' <remarks></remarks>
        Private Sub CollectLog(ByVal messages() As String,
                               ByVal prefix As ILogPrefix)
            ' Format:
            ' NewLine + prefix + message
            Dim nowString = prefix.Format()
            ' The prefix is computed once before the loop, so every message in the batch shares
            ' it. Each message still gets its own output line, LogCount increment and buffer slot,
            ' with the same trimming as the single-message overload. An empty array writes
            ' nothing.
            For Each message In messages
                m_OutputWriter.Invoke(vbNewLine + String.Format("{0}{1}",
                                                                nowString,
                                                                message))
                Me.LogCount = Me.LogCount + 1

                Try
                    Do While m_LogBuffer.Count > LogBufferCapacity
                        m_LogBuffer.Dequeue()
                    Loop
                Catch
                End Try

                ' Add to buffer
                m_LogBuffer.Enqueue(String.Format("{0}{1}",
                                                  nowString,
                                                  message))
            Next
        End Sub

        ''' <summary>
        ''' The overloads without a prefix take the general format from GetLogFormat; only the
        ''' debugging methods ask the provider for GetDebugFormat instead.
        ''' </summary>
        Private Sub CollectLog(ByVal message As String)
            CollectLog(message, m_Provider.GetLogFormat())
        End Sub

        Private Sub CollectLog(ByVal messages() As String)
            CollectLog(messages, m_Provider.GetLogFormat())
        End Sub

#End Region
#End Region

#Region "Interface"
#Region "Level configuration"

        ''' <summary>
        ''' Log capturing level
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Level() As nsEngine.Services.LoggingLevel

        ''' <summary>
        ''' Trap logging level. Setting it enables trap logging.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property TrapLevel() As nsEngine.Services.LoggingLevel
            Get
                Return m_TrapLevel
            End Get
            Set(ByVal value As nsEngine.Services.LoggingLevel)
                m_TrapLevel = value
                ' Assigning a trap level re-enables trap counting, so any later SetTrapLevel call
                ' or TrapLevel assignment undoes a DisableTrap call.
                TrapLoggingEnabled = True
            End Set
        End Property

        Public Property TrapLoggingEnabled() As Boolean

#End Region

#Region "Log Statistics"

        Public Property LogCount As Integer

        Public Property LogBufferCapacity As Integer

        ''' <summary>
        ''' Increases once per Log call that meets the trap condition, even for array calls carrying
        ''' several messages, and whether or not the text passed the Level check.
        ''' </summary>
        Public Property TrapLogCount As Integer

        ''' <summary>
        ''' Most current logs.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property RecentLog As String
            Get
                ' Creates an empty queue sized to LogBufferCapacity if none exists, so the loop
                ' below always has a queue to read.
                If m_LogBuffer Is Nothing Then m_LogBuffer = New Queue(Of String)(LogBufferCapacity)
                Dim strBuilder = New System.Text.StringBuilder
                ' Lines come out oldest first, each ending with a newline. Stored lines lack the
                ' leading newline that the output writer receives.
                For Each log In m_LogBuffer
                    strBuilder.AppendLine(log)
                Next
                Return strBuilder.ToString
            End Get
        End Property

        Private m_LogBuffer As Queue(Of String)

#End Region

#Region "Methods"

        ''' <summary>
        ''' Sets the trap logging level and enables trap logging.
        ''' </summary>
        ''' <param name="level"></param>
        Public Sub SetTrapLevel(ByVal level As nsEngine.Services.LoggingLevel) Implements ILogger.SetTrapLevel
            Me.TrapLevel = level

        End Sub

        ''' <summary>
        ''' Only stops trap counting; TrapLevel and TrapLogCount keep their values.
        ''' </summary>
        Public Sub DisableTrap() Implements ILogger.DisableTrap
            Me.TrapLoggingEnabled = False
        End Sub

        Public Sub LogAlert(ByVal message As String)
            ' The write check and the trap check are independent. A message below Level is not
            ' written but can still be counted as a trap, and a written message may not be
            ' counted.
            If Level >= nsEngine.Services.LoggingLevel.Alerts Then
                CollectLog(message)
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Alerts Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        ''' <summary>
        ''' Every message in the array is written under one shared prefix, but the trap counter
        ''' increases only once for the whole call.
        ''' </summary>
        Public Sub LogAlert(ByVal messages() As String)
            If Level >= nsEngine.Services.LoggingLevel.Alerts Then
                CollectLog(messages)
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Alerts Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogAlertFormat(ByVal formatString As String,
                                  ByVal ParamArray args() As Object)
            ' String.Format runs before any level check, so an invalid format string throws even
            ' when nothing would be written.
            LogAlert(String.Format(formatString, args))
        End Sub
        Public Sub LogCritical(ByVal message As String)
            If Level >= nsEngine.Services.LoggingLevel.Critical Then
                CollectLog(message)
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Critical Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogCritical(ByVal messages() As String)
            If Level >= nsEngine.Services.LoggingLevel.Critical Then
                CollectLog(messages)
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Critical Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogCriticalFormat(ByVal formatString As String,
                                     ByVal ParamArray args() As Object) Implements ILogger.LogCriticalFormat
            LogCritical(String.Format(formatString, args))
        End Sub
        ''' <summary>
        ''' Unlike the other severities, debugging lines use the provider's GetDebugFormat prefix.
        ''' </summary>
        Public Sub LogDebugging(ByVal message As String) Implements ILogger.LogDebugging
            If Level >= nsEngine.Services.LoggingLevel.Debugging Then
                CollectLog(message, m_Provider.GetDebugFormat())
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Debugging Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogDebugging(ByVal messages() As String)
            If Level >= nsEngine.Services.LoggingLevel.Debugging Then
                CollectLog(messages, m_Provider.GetDebugFormat())
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Debugging Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogDebuggingFormat(ByVal formatString As String,
                                      ByVal ParamArray args() As Object) Implements ILogger.LogDebuggingFormat
            LogDebugging(String.Format(formatString, args))
        End Sub
        ''' <summary>
        ''' One body serves two interface members, ILogger.LogError and ILogger.Error.
        ''' </summary>
        Public Sub LogError(ByVal message As String) Implements ILogger.LogError, ILogger.Error
            If Level >= nsEngine.Services.LoggingLevel.Errors Then
                CollectLog(message)
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Errors Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogError(ByVal messages() As String)
            If Level >= nsEngine.Services.LoggingLevel.Errors Then
                CollectLog(messages)
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Errors Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogErrorFormat(ByVal formatString As String,
                                  ByVal ParamArray args() As Object) Implements ILogger.LogErrorFormat
            LogError(String.Format(formatString, args))
        End Sub
        Public Sub LogWarning(ByVal message As String)
            If Level >= nsEngine.Services.LoggingLevel.Warnings Then
                CollectLog(message)
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Warnings Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogWarning(ByVal messages() As String)
            If Level >= nsEngine.Services.LoggingLevel.Warnings Then
                CollectLog(messages)
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Warnings Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogWarningFormat(ByVal formatString As String,
                                    ByVal ParamArray args() As Object) Implements ILogger.LogWarningFormat
            LogWarning(String.Format(formatString, args))
        End Sub

        ''' <summary>
        ''' Follows the same pattern as LogAlert, with Notice as the threshold for both the write
        ''' check and the trap check.
        ''' </summary>
        Public Sub LogNotice(ByVal message As String) Implements ILogger.LogNotice
            If Level >= nsEngine.Services.LoggingLevel.Notice Then
                CollectLog(message)
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Notice Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogNotice(ByVal messages() As String)
            If Level >= nsEngine.Services.LoggingLevel.Notice Then
                CollectLog(messages)
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Notice Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogNoticeFormat(ByVal formatString As String,
                                   ByVal ParamArray args() As Object) Implements ILogger.LogNoticeFormat
            LogNotice(String.Format(formatString, args))
        End Sub
        Public Sub LogInformational(ByVal message As String)
            If Level >= nsEngine.Services.LoggingLevel.Informational Then
                CollectLog(message)
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Informational Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogInformational(ByVal messages() As String)
            If Level >= nsEngine.Services.LoggingLevel.Informational Then
                CollectLog(messages)
            End If

            If TrapLoggingEnabled AndAlso
                TrapLevel >= nsEngine.Services.LoggingLevel.Informational Then
                Me.TrapLogCount = Me.TrapLogCount + 1
            End If
        End Sub
        Public Sub LogInformationalFormat(ByVal formatString As String,
                                          ByVal ParamArray args() As Object) Implements ILogger.LogInformationalFormat
            LogInformational(String.Format(formatString, args))
        End Sub
#End Region
#End Region

    End Class

    ''' <summary>
    ''' Builds the log prefix from a router's uptime at one of three scales, each ending in a colon
    ''' and a space.
    ''' </summary>
    Friend Class UptimeLogFormat : Implements ILogPrefix

#Region "Private Fields"

        Private m_Device As nsEngine.[global].router_type

#End Region

#Region "Constructors"

        Public Sub New(ByRef device As nsEngine.[global].router_type)
            m_Device = device
        End Sub

#End Region

#Region "Interface"

        Public Function Format() As String Implements ILogPrefix.Format
            ' The uptime is the simulation time minus the router's BootTime, in seconds. CDbl
            ' passes that difference to TimeSpan.FromSeconds without narrowing it.
            Dim uptime As TimeSpan = TimeSpan.FromSeconds(CDbl(nsEngine.[global].Krang_Time - m_Device.BootTime))
            Dim logHeader As String
            ' Under one day the prefix shows hours, minutes and seconds; for example, 3725 seconds
            ' gives "01:02:05: ".
            If uptime < TimeSpan.FromDays(1) Then
                ' h:m:s
                logHeader = uptime.ToString("hh\:mm\:ss\:\ ")
            ElseIf uptime < TimeSpan.FromDays(7) Then
                ' d h
                logHeader = String.Format("{0}d{1}h: ",
                                          uptime.Days,
                                          uptime.Hours)
            Else
                ' w d
                Dim weeks As Integer = uptime.Days \ 7
                ' Under seven days the prefix shows days and hours, so 2 days 3 hours gives "2d3h:
                ' ". From seven days on, whole weeks are removed and the leftover days are shown:
                ' 20 days gives weeks = 2, then 20 − 14 = 6, so the prefix is "2w6d: ". Hours are
                ' dropped at this scale.
                uptime = uptime.Subtract(TimeSpan.FromDays(weeks * 7))

                logHeader = String.Format("{0}w{1}d: ",
                                          weeks,
                                          uptime.Days)
            End If
            Return logHeader
        End Function

#End Region

    End Class
End Namespace
