Namespace Routing2


    ''' <summary>
    ''' Carries the routes added to and withdrawn from a route table.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class RouteTableChangedEventArgs
        Inherits EventArgs


        ''' <summary>
        ''' RouteTable sets both lists to fresh copies for each event and never raises it with both
        ''' lists empty. Either list may still be empty on its own.
        ''' </summary>
        Private _NewRoutes As IList
        ''' <summary>
        ''' Routes that were added.
        ''' </summary>
        Public Property NewRoutes() As IList
            Get
                Return _NewRoutes
            End Get
            Set(ByVal value As IList)
                _NewRoutes = value
            End Set
        End Property

        Private _WithdrawnRoutes As IList
        ''' <summary>
        ''' Routes that were withdrawn.
        ''' </summary>
        Public Property WithdrawnRoutes() As IList
            Get
                Return _WithdrawnRoutes
            End Get
            Set(ByVal value As IList)
                _WithdrawnRoutes = value
            End Set
        End Property
    End Class


End Namespace
