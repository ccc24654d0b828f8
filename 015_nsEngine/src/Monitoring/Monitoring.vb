' Contracts for tracking interface state and for naming nodes and interfaces. ITrackingSource
' exposes the current State and raises StateChanged. IStateFormatter turns any ITrackable into
' state, label and summary text. IHostnameSink takes hostname changes for an item identified by
' number and kind.
Namespace Monitoring
    Friend Enum TrackingMode As Integer
        Disabled = 0
        Enabled = 1
    End Enum

    Friend Interface ITrackedInterface
        Inherits ITrackable
        ReadOnly Property State As nsEngine.Tracking.InterfaceState
    End Interface

    Friend Interface ITrackingSource
        Event StateChanged As EventHandler(Of InterfaceStateEventArgs)
        ReadOnly Property State As nsEngine.Tracking.InterfaceState
    End Interface

    Friend Interface IRoutingNode
        Inherits ITrackable
        ReadOnly Property Role As NodeRole
    End Interface

    Friend Interface INamed
        ReadOnly Property Name As String
    End Interface

    Friend Interface IHostnameSink
        Sub SetHostname(ByVal hostname As String)
        Sub SetSecondaryName(ByVal name As String)
        Sub RemoveHostname(ByVal hostname As String)
        ReadOnly Property Identifier As Integer
        ReadOnly Property Kind As InterfaceKind
    End Interface

    Friend Enum NodeRole As Integer
        Host = 0
        Router = 1
        Up = 2
        Down = 3
    End Enum

    ''' <summary>
    ''' NodeRole and InterfaceKind both define Up as 2 but are distinct types, so their values
    ''' compare only after conversion to Integer.
    ''' </summary>
    Friend Enum InterfaceKind As Integer
        PointToPoint = 0
        Broadcast = 1
        Up = 2
        None = 3
    End Enum

    Friend Interface IStateFormatter
        Function FormatState(ByVal item As ITrackable) As String
        Function FormatLabel(ByVal item As ITrackable) As String
        Function FormatSummary(ByVal item As ITrackable) As String
    End Interface
End Namespace
