Namespace AccessLists

    ''' <summary>
    ''' The short names the peer code reads the first switches under, in declaration order.
    ''' </summary>
    Partial Friend Class DebugFlags

        Public ReadOnly Property dcw As Boolean
            Get
                Return Messages
            End Get
        End Property

        Public ReadOnly Property dcx As Boolean
            Get
                Return KeepaliveMessages
            End Get
        End Property

        Public ReadOnly Property dcy As Boolean
            Get
                Return AckMessages
            End Get
        End Property

        Public ReadOnly Property dcz As Boolean
            Get
                Return CloseMessages
            End Get
        End Property

        Public ReadOnly Property dda As Boolean
            Get
                Return OpenMessages
            End Get
        End Property

        Public ReadOnly Property ddb As Boolean
            Get
                Return UpdateMessages
            End Get
        End Property

        Public ReadOnly Property ddc As Boolean
            Get
                Return Events
            End Get
        End Property

        Public ReadOnly Property ddd As Boolean
            Get
                Return RibEvent
            End Get
        End Property

    End Class

End Namespace
