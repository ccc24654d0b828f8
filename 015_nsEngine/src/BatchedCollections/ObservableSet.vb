' Keeps a batch of pending items and publishes only the lowest-ranked of them as the observable
' set. Add, Remove and Clear change the pending list mItems and then call Commit. Commit sorts
' mItems with the comparer, copies every item that ties with the first one into mObservableItems,
' and raises CollectionChanged with the items that entered and left. Count, Contains, CopyTo and
' enumeration read the observable list, while AllItems exposes the pending list, so the two can
' differ. Derived classes can stage several changes through the Pending methods with False, then
' call Commit once to publish them in one event.
Namespace BatchedCollections
''' <summary>
''' Basic Implementation of ObservableSet. Note: won't report changes to mutable members
''' </summary>
<DebuggerDisplay("Count = {Count}")>
Class BatchedSortedCollection(Of T) : Implements IBatchedCollection(Of T)

    ''' <summary>
    ''' Pending items, kept unique by Equals; Commit sorts this list in place, so AllItems comes
    ''' back in comparer order after any commit.
    ''' </summary>
    Private ReadOnly mItems As New List(Of T)
    ''' <summary>
    ''' Published items: only the head group of mItems as of the latest Commit.
    ''' </summary>
    Private ReadOnly mObservableItems As New List(Of T)
    ''' <summary>
    ''' Decides both the sort order and which items tie with the head; uniqueness in mItems still
    ''' uses Equals, so two unequal items that compare as 0 are both kept and both published.
    ''' </summary>
    Private ReadOnly moComparer As IComparer(Of T)

    Public Overridable ReadOnly Property Count As Integer Implements ICollection(Of T).Count
        Get
            Return mObservableItems.Count
        End Get
    End Property

    Public Overridable ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Sub New()
        MyClass.New(Comparer(Of T).Default)
    End Sub

    Public Sub New(ByVal comparer As IComparer(Of T))
        moComparer = comparer
    End Sub

    ''' <summary>
    ''' Adds new item to internal list; updates observable list only when requested
    ''' </summary>
    Protected Sub AddPending(ByVal pItem As T, ByVal pUpdateObservable As Boolean)
        ' A duplicate is ignored entirely and no Commit runs, even when pUpdateObservable is True.
        If Not mItems.Contains(pItem) Then
            mItems.Add(pItem)

            If pUpdateObservable Then Commit()
        End If
    End Sub

    ''' <summary>
    ''' Adds new item to set
    ''' </summary>
    Public Overridable Sub Add(ByVal item As T) Implements ICollection(Of T).Add
        AddPending(item, True)
    End Sub

    Protected Sub ClearPending(ByVal pUpdateObservable As Boolean)
        mItems.Clear()

        If pUpdateObservable Then Commit()
    End Sub

    ''' <summary>
    ''' Clears set
    ''' </summary>
    Public Overridable Sub Clear() Implements ICollection(Of T).Clear
        ClearPending(True)
    End Sub

    ''' <summary>
    ''' Whether set contains item
    ''' </summary>
    Public Overridable Function Contains(ByVal item As T) As Boolean Implements ICollection(Of T).Contains
        Return mObservableItems.Contains(item)
    End Function

    ''' <summary>
    ''' Copies set elements to array
    ''' </summary>
    Public Overridable Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements ICollection(Of T).CopyTo
        mObservableItems.CopyTo(array, arrayIndex)
    End Sub

    ''' <summary>
    ''' Removes item from set
    ''' </summary>
    Protected Sub RemovePending(ByVal pItem As T, ByVal pUpdateObservable As Boolean)
        If mItems.Contains(pItem) Then
            mItems.Remove(pItem)
            If pUpdateObservable Then Commit()
        End If
    End Sub

    Public Overridable Function Remove(ByVal item As T) As Boolean Implements ICollection(Of T).Remove
        ' Presence is checked against the pending list, so an item that is pending but not
        ' observable still reports True.
        Dim lWasPresent As Boolean = mItems.Contains(item)
        RemovePending(item, True)
        ' Returns whether the item was present in the pending items.
        Return lWasPresent
    End Function

    Public Function GetCommittedEnumerator() As System.Collections.Generic.IEnumerator(Of T)
        Return mObservableItems.GetEnumerator
    End Function

    Private Function GetEnumerator1() As System.Collections.Generic.IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
        Return mObservableItems.GetEnumerator
    End Function

    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mObservableItems.GetEnumerator
    End Function

    Public Event CollectionChanged As EventHandler(Of CollectionChangedEventArgs) Implements IBatchedCollection(Of T).CollectionChanged

    Public Overridable ReadOnly Property AllItems As System.Collections.Generic.IEnumerable(Of T) Implements IBatchedCollection(Of T).AllItems
        Get
            Return mItems
        End Get
    End Property

    ''' <summary>
    ''' Reports collection changes
    ''' </summary>
    Protected Overridable Sub OnCollectionChanged(ByVal newItems As System.Collections.IList, ByVal oldItems As System.Collections.IList)
        RaiseEvent CollectionChanged(Me, New CollectionChangedEventArgs With {.NewItems = newItems, .OldItems = oldItems})
    End Sub

    ''' <summary>
    ''' Synchronizes observable set with internal set
    ''' </summary>
    Protected Sub Commit()
        ' Taken before anything changes, so the diff and the OldItems of the event see the
        ' previous observable contents.
        Dim mObservableItemsSnapshot = New List(Of T)(mObservableItems)
        Dim mNewItems = New List(Of T)

        If mItems.Count > 0 Then
            mItems.Sort(moComparer)

            ' After sorting, the first item is the lowest by moComparer, and the loop stops at the
            ' first item that does not tie with it. Example with the default Integer comparer:
            ' pending {5, 2, 7} and observable {5} sort to {2, 5, 7}, the head group is {2}, so 2
            ' is added and 5 removed.
            Dim mNewHead = mItems.First

            For Each i In mItems
                If moComparer.Compare(mNewHead, i) = 0 Then
                    mNewItems.Add(i)
                Else
                    Exit For
                End If
            Next

            Dim mItemsForAdding, mItemsForRemoving As New List(Of T)
            FindAddedAndRemovedItemsInLists(mObservableItemsSnapshot, mNewItems, mItemsForAdding, mItemsForRemoving)

            ' The observable list is replaced and the event raised only when the head group
            ' changed; re-committing the same pending items raises nothing.
            If mItemsForAdding.Count > 0 OrElse mItemsForRemoving.Count > 0 Then
                mObservableItems.Clear()
                mObservableItems.AddRange(mNewItems)

                OnCollectionChanged(mItemsForAdding, mItemsForRemoving)
            End If
        Else
            ' With no pending items the observable list is emptied and the event is raised with an
            ' empty NewItems, even when the snapshot was already empty.
            mObservableItems.Clear()
            OnCollectionChanged(mNewItems, mObservableItemsSnapshot)
        End If
    End Sub

    ''' <summary>
    ''' Membership is tested with List.Contains, so each pass is quadratic in the list sizes; the
    ''' ByRef lists are filled in place, not replaced.
    ''' </summary>
    Private Sub FindAddedAndRemovedItemsInLists(ByVal pOldList As List(Of T), ByVal pNewList As List(Of T), ByRef pItemsForAdding As List(Of T), ByRef pItemsForRemoving As List(Of T))
        For Each i In pNewList
            If Not pOldList.Contains(i) Then pItemsForAdding.Add(i)
        Next

        For Each i In pOldList
            If Not pNewList.Contains(i) Then pItemsForRemoving.Add(i)
        Next
    End Sub
End Class

''' <summary>
''' Event argument that contains new and old items
''' </summary>
Class CollectionChangedEventArgs : Inherits System.EventArgs
    ''' <summary>
    ''' Filled by Commit with the items that entered the observable set; OldItems holds those that
    ''' left it.
    ''' </summary>
    Public Property NewItems As System.Collections.IList
    Public Property OldItems As System.Collections.IList
End Class
End Namespace
