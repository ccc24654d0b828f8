Namespace BatchedCollections
    ''' <summary>
    ''' A collection that reports added and removed items in batches (BatchedSortedCollection).
    ''' </summary>
    Friend Interface IBatchedCollection(Of T)
        Inherits ICollection(Of T)
        Event CollectionChanged As EventHandler(Of CollectionChangedEventArgs)
        ReadOnly Property AllItems As IEnumerable(Of T)
    End Interface
End Namespace
