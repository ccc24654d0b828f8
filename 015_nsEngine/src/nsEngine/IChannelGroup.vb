Namespace nsEngine
''' <summary>
''' A channel-group: its number and the mode its member interfaces negotiate in.
''' </summary>
Public Interface IChannelGroup
    Property Mode As ChannelGroupMode
    Property Number As Integer
End Interface
End Namespace
