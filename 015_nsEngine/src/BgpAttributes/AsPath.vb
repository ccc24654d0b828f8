Namespace BgpAttributes
    ''' <summary>
    ''' The AS_PATH attribute: the AS numbers a route has crossed, the nearest AS last. Each AS
    ''' that passes the route on, or prepends to it, adds its number at the end; the table output
    ''' reverses the list. AsNumbers and Segments are the one list.
    ''' </summary>
    Friend Class AsPath
        Private ReadOnly _asNumbers As List(Of Integer)

        Public Sub New()
            _asNumbers = New List(Of Integer)
        End Sub

        ''' <summary>
        ''' A copy with its own list, so changes to it leave the source path alone.
        ''' </summary>
        Public Sub New(ByVal path As AsPath)
            _asNumbers = New List(Of Integer)(path._asNumbers)
        End Sub

        Public ReadOnly Property AsNumbers() As List(Of Integer)
            Get
                Return _asNumbers
            End Get
        End Property

        Public ReadOnly Property Segments() As List(Of Integer)
            Get
                Return _asNumbers
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Join(" ", _asNumbers)
        End Function
    End Class

    ''' <summary>
    ''' The attributes a BGP route carries in an update: AS path, status codes, learn time,
    ''' local preference, MED, origin, weight and tag. Med is the metric and RouteLocalPreference
    ''' the status codes.
    ''' </summary>
    Friend Class RouteItem
        Private _routePath As AsPath = New AsPath()
        Private _statusCodes As List(Of BgpStatusCode) = New List(Of BgpStatusCode)

        Public Property RoutePath() As AsPath
            Get
                Return _routePath
            End Get
            Set(ByVal value As AsPath)
                _routePath = value
            End Set
        End Property

        Public ReadOnly Property AsPath() As AsPath
            Get
                Return _routePath
            End Get
        End Property

        Public Property StatusCodes() As List(Of BgpStatusCode)
            Get
                Return _statusCodes
            End Get
            Set(ByVal value As List(Of BgpStatusCode))
                _statusCodes = value
            End Set
        End Property

        Public ReadOnly Property RouteLocalPreference() As List(Of BgpStatusCode)
            Get
                Return _statusCodes
            End Get
        End Property

        ''' <summary>
        ''' When the route was learned; the older of two external paths is preferred.
        ''' </summary>
        Public Property Age() As DateTime

        Public Property LocalPreference() As Integer

        ''' <summary>
        ''' The multi-exit discriminator.
        ''' </summary>
        Public Property Metric() As Integer

        Public Property Med() As Integer
            Get
                Return Metric
            End Get
            Set(ByVal value As Integer)
                Metric = value
            End Set
        End Property

        Public Property Origin() As BgpOrigin

        Public Property Weight() As Integer

        Public Property Tag() As Integer?
    End Class
End Namespace
