Imports BatchedCollections

Namespace Routing2

    ''' <summary>
    ''' This class exists as a generic way of providing child classes a route table in which
    ''' they may implement.
    ''' </summary>
    ''' <remarks>
    ''' This is used as a thin wrapper so that the internal structure may be extended as necessary.
    ''' </remarks>
    <DebuggerDisplay("Count = {Count}")> _
    Friend MustInherit Class RouteTable(Of TAddressFamily, TRoute As IRoutePath(Of TAddressFamily))
        Implements IRouteCollection(Of TAddressFamily, TRoute)
        Implements IRouteTableNotifier

        ''' <summary>
        ''' This table must be an "ordered dictionary" as defined by the idea of a storage order.
        ''' </summary>
        ''' <remarks>
        '''The route table structure will hold a list of routes in which the route "Destination" is the structural key.
        '''Each "Destination" Maps to an OrderedCollection of Routes in which storage order has meaning.
        ''' </remarks>
        Private ReadOnly _routesByDestination As IDictionary(Of TAddressFamily, IBatchedCollection(Of TRoute))
        ''' <summary>
        ''' This is a flat list of every route at every destination, kept in route-comparer order.
        ''' Count, Contains, CopyTo and enumeration read it. Only RouteCollection_CollectionChanged
        ''' fills it, never AddRoute directly.
        ''' </summary>
        Private ReadOnly _routes As List(Of TRoute)

        Private ReadOnly _addressFamilyComparer As IComparer(Of TAddressFamily)
        Private ReadOnly _routeComparer As IComparer(Of TRoute)

        ''' <summary>
        ''' These hold the changes since the last NotifyRouteChanges. The collection handler fills
        ''' them and NotifyRouteChanges empties them.
        ''' </summary>
        Private ReadOnly _newRoutes As List(Of TRoute)
        Private ReadOnly _withdrawnRoutes As List(Of TRoute)

        Public Sub New()
            Me.New(Comparer(Of TAddressFamily).Default, Comparer(Of TRoute).Default)
        End Sub

        Public Sub New(ByVal addressFamilyComparer As IComparer(Of TAddressFamily))
            Me.New(addressFamilyComparer, Comparer(Of TRoute).Default)
        End Sub

        Public Sub New(ByVal routeComparer As IComparer(Of TRoute))
            Me.New(Comparer(Of TAddressFamily).Default, routeComparer)
        End Sub

        Public Sub New(ByVal addressFamilyComparer As IComparer(Of TAddressFamily), ByVal routeComparer As IComparer(Of TRoute))
            ' Destinations are keyed by the default equality of TAddressFamily, not by the
            ' address-family comparer.
            _routesByDestination = New Dictionary(Of TAddressFamily, IBatchedCollection(Of TRoute))
            _routes = New List(Of TRoute)

            _addressFamilyComparer = addressFamilyComparer
            _routeComparer = routeComparer

            _newRoutes = New List(Of TRoute)
            _withdrawnRoutes = New List(Of TRoute)
        End Sub

        Public Overridable Sub Add(ByVal item As TRoute) Implements ICollection(Of TRoute).Add
            AddRoute(item)
            ' Notifying after the add publishes whatever the add recorded as one event.
            NotifyRouteChanges()
        End Sub

        ''' <summary>
        ''' The whole batch is reported in a single event, not one event per item.
        ''' </summary>
        Public Overridable Sub Add(ByVal items As IEnumerable(Of TRoute)) Implements IRouteCollection(Of TAddressFamily, TRoute).Add
            For Each item As TRoute In items
                AddRoute(item)
            Next
            NotifyRouteChanges()
        End Sub

        ''' <summary>
        ''' Each collection is cleared while its handler is still attached, so any removals it
        ''' reports still reach the handler.
        ''' </summary>
        Public Overridable Sub Clear() Implements ICollection(Of TRoute).Clear
            ' Clear collections before clearing the route table.
            For Each routeCollection As IBatchedCollection(Of TRoute) In _routesByDestination.Values
                routeCollection.Clear()
                RemoveHandler routeCollection.CollectionChanged, AddressOf RouteCollection_CollectionChanged
            Next
            _routesByDestination.Clear()
            NotifyRouteChanges()
        End Sub

        Public Overridable Function Contains(ByVal item As TRoute) As Boolean Implements ICollection(Of TRoute).Contains
            Return _routes.Contains(item)
        End Function

        Public Overridable Sub CopyTo(ByVal array As TRoute(), ByVal arrayIndex As Integer) Implements ICollection(Of TRoute).CopyTo
            _routes.CopyTo(array, arrayIndex)
        End Sub

        Public Overridable ReadOnly Property Count As Integer Implements ICollection(Of TRoute).Count
            Get
                Return _routes.Count
            End Get
        End Property

        Public Overridable ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of TRoute).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Overridable Function Remove(ByVal item As TRoute) As Boolean Implements ICollection(Of TRoute).Remove
            Dim removed As Boolean = RemoveRoute(item)
            NotifyRouteChanges()
            Return removed
        End Function

        Public Overridable Function Remove(ByVal items As IEnumerable(Of TRoute)) As Boolean Implements IRouteCollection(Of TAddressFamily, TRoute).Remove
            Dim removed As Boolean = False
            For Each item In items
                If RemoveRoute(item) Then removed = True
            Next
            NotifyRouteChanges()
            Return removed
        End Function

        ''' <summary>
        ''' This records nothing itself. Changes reach _routes and _newRoutes only through the
        ''' collection's CollectionChanged event, so callers must follow it with NotifyRouteChanges
        ''' to publish them.
        ''' </summary>
        Protected Sub AddRoute(ByVal route As TRoute)
            ' Case 1: subnet key does not exist.
            If Not _routesByDestination.ContainsKey(route.Destination) Then
                ' Each destination gets its own sorted collection using the route comparer. The
                ' handler is attached before the first add, so that add is seen.
                Dim routes As IBatchedCollection(Of TRoute) = New BatchedSortedCollection(Of TRoute)(_routeComparer)
                ' Register for updates.
                AddHandler routes.CollectionChanged, AddressOf RouteCollection_CollectionChanged

                ' Add mapping for route to collection.
                _routesByDestination.Add(route.Destination, routes)
            End If

            ' Case 2: subnet key exists.
            ' Sanity check for existing route (it shouldn't).
            If Not _routesByDestination(route.Destination).Contains(route) Then
                ' A route already held at this destination is ignored, so no change is recorded
                ' for it.
                _routesByDestination(route.Destination).Add(route)
            End If
        End Sub

        ''' <summary>
        ''' Removing a route whose destination is unknown does nothing. Returns whether the route
        ''' was held, also when it was not one of the committed routes that Count reads.
        ''' </summary>
        Protected Function RemoveRoute(ByVal route As TRoute) As Boolean
            ' Case 1: subnet key does not exist.
            If Not _routesByDestination.ContainsKey(route.Destination) Then
                Return False
            End If

            ' Case 2: subnet key exists.
            ' Remove the route entry from the collection.
            RemoveRoute = _routesByDestination(route.Destination).Remove(route)

            ' Collection empty? If so, remove pre-built subnet key.
            Dim routeCollection As IBatchedCollection(Of TRoute) = _routesByDestination(route.Destination)
            ' An empty destination is dropped, so GetSubnets lists only destinations that still
            ' hold routes. The handler is detached first, so the dropped collection no longer
            ' feeds this table.
            If routeCollection.Count = 0 Then
                ' Unsubscribe from updates.
                RemoveHandler routeCollection.CollectionChanged, AddressOf RouteCollection_CollectionChanged
                _routesByDestination.Remove(route.Destination)
            End If
        End Function

        ''' <summary>
        ''' Occurs when routes are added to or withdrawn from the table.
        ''' </summary>
        ''' <remarks></remarks>
        Private Event RouteTableChanged As EventHandler(Of RouteTableChangedEventArgs) Implements IRouteTableNotifier.RouteTableChanged

        ''' <summary>
        ''' Obtains routes at a given destination.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Function GetRoutes(ByVal subnet As TAddressFamily) As IEnumerable(Of TRoute) Implements IRouteCollection(Of TAddressFamily, TRoute).GetRoutes

            ' Returns Nothing, not an empty sequence, for a destination with no routes.
            If _routesByDestination.ContainsKey(subnet) Then
                Return _routesByDestination(subnet).AllItems
            Else
                Return Nothing
            End If
        End Function

        Public Overridable Function GetSubnets() As IEnumerable(Of TAddressFamily) Implements IRouteCollection(Of TAddressFamily, TRoute).GetSubnets
            ' This is the dictionary's live key view. It changes as routes are added and removed.
            Return _routesByDestination.Keys
        End Function

        Protected Overridable Sub OnRouteCollectionChanged(ByVal newRoutes As IList, ByVal withdrawnRoutes As IList)
            ' With no subscribers, raising the event does nothing.
            RaiseEvent RouteTableChanged(Me, New RouteTableChangedEventArgs() With {.NewRoutes = newRoutes, .WithdrawnRoutes = withdrawnRoutes})
        End Sub

        Public Function GetRouteEnumerator() As IEnumerator(Of TRoute)
            Return _routes.GetEnumerator
        End Function

        Private Function GetEnumerator() As IEnumerator(Of TRoute) Implements IEnumerable(Of TRoute).GetEnumerator
            Return _routes.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _routes.GetEnumerator
        End Function

        ''' <summary>
        ''' A route added and then removed before the next notify cancels out. If R is added and
        ''' then removed, neither _newRoutes nor _withdrawnRoutes holds R.
        ''' </summary>
        Private Sub RouteCollection_CollectionChanged(ByVal sender As Object, ByVal e As CollectionChangedEventArgs)
            Dim route As TRoute
            For Each route In e.NewItems
                _newRoutes.Add(route)
                _routes.Add(route)
            Next
            For Each route In e.OldItems
                If _newRoutes.Contains(route) Then
                    _newRoutes.Remove(route)
                Else
                    _withdrawnRoutes.Add(route)
                End If
                _routes.Remove(route)
            Next
            ' Re-sorting after every change keeps enumeration in route-comparer order.
            _routes.Sort(_routeComparer)

        End Sub

        Protected Sub NotifyRouteChanges()
            ' Notify only non-empty events.
            If _newRoutes.Count > 0 OrElse _withdrawnRoutes.Count > 0 Then
                ' Handlers receive copies, so clearing the pending lists afterwards does not empty
                ' the lists they hold.
                OnRouteCollectionChanged(New List(Of TRoute)(_newRoutes), New List(Of TRoute)(_withdrawnRoutes))
                _newRoutes.Clear()
                _withdrawnRoutes.Clear()
            End If
        End Sub

    End Class

End Namespace
