Namespace BgpMessages
    ''' <summary>
    ''' A BGP session message that hands itself to the matching visitor method.
    ''' </summary>
    Friend Interface IMessage
        Sub ProcessMessage(ByVal peer As IMessageVisitor)
    End Interface

    ''' <summary>
    ''' Receives each kind of BGP session message.
    ''' </summary>
    Friend Interface IMessageVisitor
        Sub ProcessAckMessage(ByVal message As AckMessage)
        Sub ProcessCloseMessage(ByVal message As CloseMessage)
        Sub ProcessKeepaliveMessage(ByVal message As KeepaliveMessage)
        Sub ProcessOpenConfirmMessage(ByVal message As OpenConfirmMessage)
        Sub ProcessOpenMessage(ByVal message As OpenMessage)
        Sub ProcessRefreshMessage(ByVal message As RefreshMessage)
        Sub ProcessUpdateMessage(ByVal message As UpdateMessage)
    End Interface
End Namespace
