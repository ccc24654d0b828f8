' Holds the BGP debug switches, one Boolean per message type, event kind or timer. BgpProcess
' reads them to decide whether to write debug log lines, and all switches start off.
Namespace AccessLists

#Region "BGP Logging Flags"

    Partial Friend Class DebugFlags

        ''' <summary>
        ''' A single default is applied to every flag in the constructor, so changing it turns all
        ''' switches on or off together.
        ''' </summary>
        Private Const DefaultValue As Boolean = False

        Public Property Messages As Boolean
        Public Property KeepaliveMessages As Boolean
        Public Property AckMessages As Boolean
        Public Property CloseMessages As Boolean
        Public Property OpenMessages As Boolean
        Public Property UpdateMessages As Boolean
        Public Property Events As Boolean
        Public Property RibEvent As Boolean
        Public Property ClearEvent As Boolean
        Public Property DeletedEvent As Boolean
        Public Property Timers As Boolean
        Public Property OpenTimer As Boolean
        Public Property KeepaliveTimer As Boolean
        Public Property DeadTimer As Boolean
        Public Property RetransmitTimer As Boolean
        Public Property PendingRouteTimer As Boolean
        Public Property StateChanges As Boolean

        ''' <summary>
        ''' Sets each flag explicitly. A new instance logs nothing until a caller turns on a flag
        ''' such as Events, which gates the dispatch logs in BgpProcess.Process.
        ''' </summary>
        Public Sub New()
            Messages = DefaultValue
            KeepaliveMessages = DefaultValue
            AckMessages = DefaultValue
            CloseMessages = DefaultValue
            OpenMessages = DefaultValue
            UpdateMessages = DefaultValue
            Events = DefaultValue
            RibEvent = DefaultValue
            ClearEvent = DefaultValue
            DeletedEvent = DefaultValue
            Timers = DefaultValue
            OpenTimer = DefaultValue
            KeepaliveTimer = DefaultValue
            DeadTimer = DefaultValue
            RetransmitTimer = DefaultValue
            PendingRouteTimer = DefaultValue
            StateChanges = DefaultValue
        End Sub

    End Class

#End Region

End Namespace
