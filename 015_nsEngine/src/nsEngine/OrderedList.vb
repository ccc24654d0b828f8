Option Strict On
Option Explicit On

Namespace nsEngine
''' <summary>
''' Keeps items sorted by their own CompareTo as they are added. Indexes passed in and returned are
''' 0-based, while the inner Collection is 1-based, so every access adds 1.
''' </summary>
<System.Runtime.InteropServices.ProgId("OrderedList_NET.OrderedList")> Public Class OrderedList
    Implements IList

    Private mCollection As Collection
    Private mIsInitialized As Boolean 'Variable to verify that the collection is initialized

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'PUBLIC SECTION
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''

    'Constructor
    Private Sub Class_Initialize_Renamed()
        'Initialize collection
        Initialize()
    End Sub

    ''' <summary>
    ''' Calling Initialize here means a new list can be used at once, with no separate Initialize
    ''' call.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    'Destructor
    Private Sub Class_Terminate_Renamed()
        Dim i As Integer

        'Remove objects from collection before destruction
        For i = mCollection.Count To 1 Step -1
            mCollection.Remove(i)
        Next

        'Destroy collection
        mCollection = Nothing
    End Sub

    'Initialize the list
    Sub Initialize() 'This sub should be called just once before using the list.
        mCollection = New Collection
        mIsInitialized = True 'Indicate that the collection is initialized
    End Sub

    'Read the number of items
    Public ReadOnly Property Count() As Integer
        Get
            ' Gives 0 rather than failing when there is no collection.
            If Not mCollection Is Nothing Then Count = mCollection.Count Else Count = 0
        End Get
    End Property
    Private ReadOnly Property IList_Count() As Integer Implements IList.Count
        Get
            Return Count
        End Get
    End Property

    'Add to the list
    Public Sub Add(ByRef pItem As IComparable)
        Dim i As Integer
        Dim lItem As IComparable

        ' An item is inserted before the first existing item whose CompareTo against it returns
        ' a positive value. Items that compare equal keep their insertion order, with the new one placed
        ' after them.
        If mIsInitialized Then
            'Catch errors
            If pItem Is Nothing Then Err.Raise(5, "OrderedList.Add()", "Parameter pItem must be set to an instance of an object.")

            'Go through list to find an object that is greater than the object to be inserted. "Greater" has to be implemented by pItem.CompareTo()
            For i = 0 To mCollection.Count - 1
                lItem = CType(mCollection.Item(i + 1), IComparable)
                If lItem.CompareTo(pItem) > 0 Then Exit For
            Next i

            ' The loop runs to the end when no such item exists, leaving i equal to Count, and the
            ' item is appended. This also covers an empty list, where i is 0. For example, adding
            ' 3 to 1,3,5 stops at i = 2 (the 5) and inserts at 1-based position 3, giving 1,3,3,5.
            If i = mCollection.Count Then
                mCollection.Add(pItem)
            Else
                mCollection.Add(pItem, , i + 1)
            End If
        Else
            Err.Raise(5, "OrderedList.Add()", "OrderedList must be initialized before using.")
        End If
    End Sub

    'Add list "pList" to the list
    Public Sub AddList(ByRef pList As OrderedList)
        Dim i As Integer
        If mIsInitialized Then
            For i = 0 To pList.Count - 1
                Add(CType(pList.Item(i), IComparable))
            Next i
        Else
            Err.Raise(5, "OrderedList.AddList()", "OrderedList must be initialized before using.")
        End If
    End Sub

    'Clear the list
    Public Sub Clear()
        Dim i As Integer

        ' Count is read once, before the loop starts, and position 1 always exists while items
        ' remain, so this empties the list.
        For i = 1 To mCollection.Count
            mCollection.Remove(1)
        Next i
    End Sub

    'Check if pToCheck is in the list. If pUseCompareTo is set to true, CompareTo is used, otherwise reference/pointer comparison is done
    Public Function Contains(ByRef pToCheck As Object, Optional ByVal pUseCompareTo As Boolean = False) As Boolean
        If Not mIsInitialized Then
            Err.Raise(5, "OrderedList.Contains()", "OrderedList must be initialized before using.")
        ElseIf pToCheck Is Nothing Then
            Err.Raise(5, "OrderedList.Contains()", "Parameter pToFind must be set to an instance of an object.")
        Else
            ' Any error raised by IndexOf, such as an item that is not IComparable when
            ' pUseCompareTo is True, makes the result False.
            On Error GoTo ErrHandler

            Return (IndexOf(pToCheck, pUseCompareTo) <> -1)

ErrHandler:
            Return False
        End If
    End Function

    'Read the index of "pToFind" in list. If pUseCompareTo is true, CompareTo() is used for tesing, if false reference/pointer comparison is done.
    'If the item is not found, -1 is returned. "Equality" has to be implemented by pToFind.CompareTo()
    Public Function IndexOf(ByRef pToFind As Object, Optional ByVal pUseCompareTo As Boolean = False) As Integer
        Dim i As Integer
        Dim lItem As IComparable
        Dim lIndex As Integer

        lIndex = -1 'Assume that the item is not in the list

        'Catch errors
        If Not mIsInitialized Then Err.Raise(5, "OrderedList.IndexOf()", "OrderedList must be initialized before using.")
        If pToFind Is Nothing Then Err.Raise(5, "OrderedList.IndexOf()", "Parameter pToFind must be set to an instance of an object.")

        If pUseCompareTo Then 'Use CompareTo
            For i = 0 To mCollection.Count - 1
                'Cast
                lItem = CType(mCollection.Item(i + 1), IComparable)

                If lItem.CompareTo(pToFind) = 0 Then 'Found the item
                    lIndex = i
                    Exit For
                End If
            Next i
        Else 'Pointer reference comparison
            For i = 0 To mCollection.Count - 1
                If mCollection.Item(i + 1) Is pToFind Then 'Found the object
                    lIndex = i
                    Exit For
                End If
            Next i
        End If

        Return lIndex
    End Function

    '(Private) Check if the index is in the (0, mCollection.Count -1) range
    Private Function IsValidRange(ByVal pIndex As Integer) As Boolean
        If pIndex >= 0 And pIndex < mCollection.Count Then Return True Else Return False
    End Function

    'Read the object at "pIndex"
    Public Function Item(ByVal pIndex As Integer) As Object
        If Not mIsInitialized Then
            Err.Raise(5, "OrderedList.Item()", "OrderedList must be initialized before using.")
        ElseIf IsValidRange(pIndex) = True Then
            Item = mCollection.Item(pIndex + 1)
        Else
            ' Error 9 is the standard Visual Basic "Subscript out of range". Error 5, used for bad
            ' state or arguments, is "Invalid procedure call or argument".
            Err.Raise(9, "OrderedList.Item()", "Parameter pIndex is out of range.")
        End If
    End Function

    'Remove an object from the list. If pUseCompareTo is True, CompareTo() is used for testing the "equality" or the objects.
    'Otherwise reference/pointer comparison is used. If the item is not found, false is returned. "Equality" has to be implemented
    'by pToRemove.CompareTo()
    Public Function Remove(ByRef pToRemove As Object, Optional ByVal pUseCompareTo As Boolean = False) As Boolean
        Dim lIndex As Integer

        If Not mIsInitialized Then
            Err.Raise(5, "OrderedList.Remove()", "OrderedList must be initialized before using.")
        ElseIf pToRemove Is Nothing Then
            Err.Raise(5, "OrderedList.Remove()", "Parameter pToRemove must be set to an instance of an object.")
        Else
            'Find the object
            lIndex = IndexOf(pToRemove, pUseCompareTo)

            If lIndex <> -1 Then 'Found
                RemoveAt(lIndex)
                Return True
            Else 'Not found
                Return False
            End If
        End If
    End Function

    'Remove object at index "pIndex"
    Public Sub RemoveAt(ByVal pIndex As Integer)
        If Not mIsInitialized Then
            Err.Raise(5, "OrderedList.RemoveAt()", "OrderedList must be initialized before using.")
        ElseIf Not IsValidRange(pIndex) Then
            Err.Raise(9, "OrderedList.RemoveAt()", "Parameter pIndex is out of range.")
        Else
            mCollection.Remove(pIndex + 1)
        End If
    End Sub
    Private Sub IList_Add(ByRef pItem As Object) Implements IList.Add
        ' An item that does not implement IComparable fails this cast before Add is reached.
        Me.Add(CType(pItem, System.IComparable))
    End Sub
    Private ReadOnly Property IList_Item(ByVal pIndex As Integer) As Object Implements IList.Item
        Get
            Return Item(pIndex)
        End Get
    End Property
    Private Function IList_Remove(ByRef pToRemove As Object) As Boolean Implements IList.Remove
        ' Always uses reference comparison.
        Return Me.Remove(pToRemove, False)
    End Function
    Private Sub IList_RemoveAt(ByVal pIndex As Integer) Implements IList.RemoveAt
        Me.RemoveAt(pIndex)
    End Sub
End Class
End Namespace
