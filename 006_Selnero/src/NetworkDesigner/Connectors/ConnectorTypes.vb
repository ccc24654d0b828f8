' Cable kinds for a connection; None is the last member, not the zero default.
Namespace NetworkDesigner.Connectors

    Public Enum ConnectorTypes
        Ethernet
        Console
        ISDN
        Serial
        FrameRelay
        None
    End Enum

End Namespace
