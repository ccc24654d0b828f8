Namespace nsEngine

    ''' <summary>
    ''' A 1-based list of Integer values held in an array; slot 0 is never used for an item.
    ''' </summary>
    Friend Class LongCollection

        Private mCollection() As Integer
        Private mCollectionSize As Integer
        Private mCount As Integer

        Private Sub Class_Initialize_Renamed()
            '*** Set the number of items and the Array Size of the collection
            mCount = 0
            mCollectionSize = 10
            ' ReDim with 10 gives slots 0 to 10, so the first ten items fit in slots 1 to 10.
            ReDim mCollection(mCollectionSize)
        End Sub

        Public Sub New()
            Class_Initialize_Renamed()
        End Sub

        Private Sub Class_Terminate_Renamed()
            'Class terminating
            '*** Release the memory allocated to the array
            Try
                Erase mCollection
            Catch
            End Try
        End Sub

        Public ReadOnly Property Count() As Integer
            '*********************************************************************
            'PURPOSE: Return the number of items in the collection
            '*********************************************************************
            Get

                Count = mCount
            End Get

        End Property

        Public Sub Add(ByRef toAdd As Integer)
            ' Appending is an insert at Count + 1, which never shifts existing items.
            Insert(Count + 1, toAdd)
        End Sub

        Public Sub Clear()
            Dim i As Integer

            ' Removing from the end makes every RemoveAt take the last-item path, so no items are
            ' shifted.
            For i = Count To 1 Step -1

                RemoveAt(i)
            Next i
        End Sub

        Public Function Contains(ByRef toCheck As Integer) As Boolean
            If IndexOf(toCheck) > 0 Then
                Contains = True
            Else
                Contains = False
            End If
        End Function

        ''' <summary>
        ''' With duplicates the first match wins. A result of 0 means not found, which is why
        ''' Contains tests for a value above 0.
        ''' </summary>
        Public Function IndexOf(ByRef toSearch As Integer) As Integer
            '***********************************************************
            'PURPOSE: Find the index of the item we're searching for
            'PASSES : The item we're searching for
            'RETURNS: The index if it was found, otherwise 0
            '***********************************************************
            On Error Resume Next
            Dim i As Integer
            IndexOf = 0
            'Loop through all the items
            For i = 1 To Count
                If Item(i) = toSearch Then
                    IndexOf = i
                    Exit For
                End If
            Next i
        End Function

        ''' <summary>
        ''' An index outside 1 to Count + 1 is ignored silently. A full array doubles in size, so
        ''' with 10 items inserting the 11th grows it to 20.
        ''' </summary>
        Public Sub Insert(ByVal index As Integer, ByRef toInsert As Integer)
            '*********************************************************************
            'PURPOSE: Insert a new item in the collection
            'PASSES : The index where the item should be inserted and the value
            'NOTES  :
            '*********************************************************************
            Dim i As Integer
            '*** Make sure a valid index was passed
            If index > 0 And index <= Count + 1 Then
                '*** See if we have already filled our array so we can start
                '*** moving items in the array to the right.  If the array is
                '*** full then expand the array.
                If Count = mCollectionSize Then ReSize((Count * 2), True)
                '*** If we are inserting at the end of the array then just add
                '*** the item, otherwise make room at the specified index for
                '*** the new item.
                If index = Count + 1 Then
                    mCollection(index) = toInsert
                Else
                    ' Items are moved right starting from the end so none is overwritten before it
                    ' is copied. On exit i is index - 1, so i + 1 is the insert slot.
                    For i = Count To index Step -1
                        mCollection(i + 1) = mCollection(i)
                    Next i
                    mCollection(i + 1) = toInsert
                End If
                '*** Increment the count
                mCount = mCount + 1
            End If
        End Sub
        ''' <summary>
        ''' There is no bounds check. An out-of-range index raises an error that On Error Resume
        ''' Next skips, and DisplayError is empty, so the result stays 0.
        ''' </summary>
        Public Function Item(ByVal index As Integer) As Integer
            '*********************************************************************
            'PURPOSE: Return item based on the index that was passed in
            'PASSES : The index of the item to return
            'RETURNS: The item found at the index
            '*********************************************************************
            On Error Resume Next
            '*** Make sure the index being passed is legal
            Item = mCollection(index)
            If Err().Number Then DisplayError()
        End Function

        Public Function Remove(ByRef toRemove As Integer) As Boolean
            '*********************************************************************
            'PURPOSE: Remove an item based on the index
            'PASSES : The item to be removed
            'RETURNS: True if successful
            '*********************************************************************
            Dim index As Integer
            '*** Find the index of the value we are to remove
            If Contains(toRemove) Then
                ' Only the first occurrence is removed; later duplicates stay.
                index = IndexOf(toRemove)
                '*** Remove the item that was found
                RemoveAt(index)
                '*** Return whether successful
                Remove = True
                '*** Couldn't find it
            Else
                Remove = False
            End If
        End Function

        ''' <summary>
        ''' For an index from 1 to Count - 1, items are shifted left until index reaches Count, then
        ''' the last slot is cleared. An index equal to Count skips the shift.
        ''' </summary>
        Public Sub RemoveAt(ByVal index As Integer)
            '*********************************************************************
            'PURPOSE: Removes an item at the passed in index
            'PASSES : The index of the item to be removed
            'NOTES  :
            '*********************************************************************
            '*** Make sure the index is within bounds
            If index > 0 And index < Count Then
                '*** Move each item down one space in the array
                Do Until index >= Count
                    mCollection(index) = mCollection(index + 1)
                    index = index + 1
                Loop
            End If
            '*** Clear the last item in the list since it has been
            '*** moved down one index
            If index = Count Then
                mCollection(Count) = 0
                '*** Remove one from the count
                mCount = mCount - 1
            End If
        End Sub

        Public Sub ReplaceAt(ByVal index As Integer, ByRef replaceWith As Integer)
            '*********************************************************************
            'PURPOSE: Replaces an existing item in the collection with a new value
            'PASSES : The index of the item to be replaced and the new value
            'NOTES  :
            '*********************************************************************
            '*** Verify the index is within bounds
            If index > 0 And index <= Count Then
                '*** Simply set the passed in index number to the new value
                mCollection(index) = replaceWith
            End If
        End Sub

        Private Sub ReSize(ByVal newSize As Integer, Optional ByVal retain As Boolean = True)
            '*********************************************************************
            'PURPOSE: Changes the current size of the array
            'PASSES : The new size of the array and whether to retain the contents
            'NOTES  : You should not call this directly unless you want to expand
            '         the array above and beyond the userdefined size.  It is
            '         called automatically when the array is full and items need
            '         to be added
            '*********************************************************************
            If retain Then
                ' ReDim with n gives n + 1 slots, and Preserve keeps the existing items. Capacity
                ' only ever grows.
                ReDim Preserve mCollection(newSize)
            Else
                ReDim mCollection(newSize)
            End If
            mCollectionSize = newSize
        End Sub

        Private Sub DisplayError()
        End Sub
    End Class
End Namespace
