' Holds the sent and received counts of five BGP message kinds for one neighbor, for use by the
' neighbor details printout. It is a value type, so assigning or returning it copies all ten
' counters, and setting a counter on the copy leaves the source unchanged. The two totals are not
' stored; each read sums the five counters of its direction.
Namespace Bgp
''' <summary>
''' Internal helper class for keeping track of the message statistics of BGP neighbors during CLI printouts
''' </summary>
''' <remarks>All operations are transient, does not modify the associated BGP engine</remarks>
Friend Structure MessageCounters
    ''' <summary>
    ''' Every counter starts at zero in a default-initialized structure, and no setter checks its
    ''' value, so negative counts are kept and summed as given.
    ''' </summary>
    Private _OpensSent As Integer
    Private _OpensReceived As Integer

    Private _NotificationsSent As Integer
    Private _NotificationsReceived As Integer

    Private _UpdatesSent As Integer
    Private _UpdatesReceived As Integer

    Private _KeepalivesSent As Integer
    Private _KeepalivesReceived As Integer

    Private _RefreshesSent As Integer
    Private _RefreshesRecieved As Integer

    Public Property OpensSent() As Integer
        Get
            Return _OpensSent
        End Get
        Set(ByVal value As Integer)
            _OpensSent = value
        End Set
    End Property

    Public Property OpensReceived() As Integer
        Get
            Return _OpensReceived
        End Get
        Set(ByVal value As Integer)
            _OpensReceived = value
        End Set
    End Property

    Public Property NotificationsSent() As Integer
        Get
            Return _NotificationsSent
        End Get
        Set(ByVal value As Integer)
            _NotificationsSent = value
        End Set
    End Property

    Public Property NotificationsReceived() As Integer
        Get
            Return _NotificationsReceived
        End Get
        Set(ByVal value As Integer)
            _NotificationsReceived = value
        End Set
    End Property

    Public Property UpdatesSent() As Integer
        Get
            Return _UpdatesSent
        End Get
        Set(ByVal value As Integer)
            _UpdatesSent = value
        End Set
    End Property

    Public Property UpdatesReceived() As Integer
        Get
            Return _UpdatesReceived
        End Get
        Set(ByVal value As Integer)
            _UpdatesReceived = value
        End Set
    End Property

    Public Property KeepalivesSent() As Integer
        Get
            Return _KeepalivesSent
        End Get
        Set(ByVal value As Integer)
            _KeepalivesSent = value
        End Set
    End Property

    Public Property KeepalivesReceived() As Integer
        Get
            Return _KeepalivesReceived
        End Get
        Set(ByVal value As Integer)
            _KeepalivesReceived = value
        End Set
    End Property

    Public Property RefreshesSent() As Integer
        Get
            Return _RefreshesSent
        End Get
        Set(ByVal value As Integer)
            _RefreshesSent = value
        End Set
    End Property

    ''' <summary>
    ''' This property reads and writes the field named _RefreshesRecieved, the tenth backing field.
    ''' </summary>
    Public Property RefreshesReceived() As Integer
        Get
            Return _RefreshesRecieved
        End Get
        Set(ByVal value As Integer)
            _RefreshesRecieved = value
        End Set
    End Property

    ''' <summary>
    ''' The sum is recomputed on every read. For example, opens 1, notifications 0, updates 3,
    ''' keepalives 10 and refreshes 2 give 16. With VB's default integer overflow checking, a sum
    ''' past Integer.MaxValue throws OverflowException rather than wrapping.
    ''' </summary>
    Public ReadOnly Property TotalSent() As Integer
        Get
            Return OpensSent + NotificationsSent + UpdatesSent + KeepalivesSent + RefreshesSent
        End Get
    End Property

    ''' <summary>
    ''' This works like TotalSent, but it sums the five received counters instead.
    ''' </summary>
    Public ReadOnly Property TotalReceived() As Integer
        Get
            Return OpensReceived + NotificationsReceived + UpdatesReceived + KeepalivesReceived + RefreshesReceived
        End Get
    End Property

End Structure
End Namespace
