' Negatable flag bundling an IPv4 address with a sequence number, an availability-check switch and
' a Monitoring.IHostnameSink tracker. All four are plain fields behind read-write properties, with
' no checks and no links between them.
Namespace RouteFilters
Friend Class TrackedAddress : Inherits Api.NegatableFlag
    Private _Address As nsEngine.IPv4Address
    Public Property Address() As nsEngine.IPv4Address
        Get
            Return _Address
        End Get
        Set(ByVal Value As nsEngine.IPv4Address)
            _Address = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0; duplicate or negative numbers are not rejected here.
    ''' </summary>
    Private _SequenceNumber As Integer
    Public Property SequenceNumber() As Integer
        Get
            Return _SequenceNumber
        End Get
        Set(ByVal Value As Integer)
            _SequenceNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' False until set; nothing in this class reads it, so it only matters where other code
    ''' consults it.
    ''' </summary>
    Private _VerifyAvailability As Boolean
    Public Property VerifyAvailability() As Boolean
        Get
            Return _VerifyAvailability
        End Get
        Set(ByVal Value As Boolean)
            _VerifyAvailability = Value
        End Set
    End Property

    Private _Tracker As Monitoring.IHostnameSink
    Public Property Tracker() As Monitoring.IHostnameSink
        Get
            Return _Tracker
        End Get
        Set(ByVal Value As Monitoring.IHostnameSink)
            _Tracker = Value
        End Set
    End Property

End Class
End Namespace
