' Presents a VB Collection, which is 1-based, as a 0-based list: every public index is shifted by
' one before it reaches the collection. Items are compared by reference, so IndexOf, Contains and
' Remove find only the exact object passed. The constructor initializes the list; members raise
' error 5 when the list is uninitialized or given Nothing, and error 9 for an index outside 0 to
' Count-1. The IList members forward to the public ones, and the finalizer empties the collection.
Imports System.Runtime.InteropServices

Namespace nsEngine

<ProgIdAttribute("UnorderedList_NET.UnorderedList")> _
Public Class UnorderedList
    Implements IList

    ''' <summary>
    ''' Checked by every mutator and lookup except Count and Clear.
    ''' </summary>
    Private mCollection As Collection
    Private mIsInitialized As Boolean

    Private Sub Class_Initialize_Renamed()

        'this helps in initializing
        Call Initialize

    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()

        Dim i As Integer

        If Not mCollection Is Nothing Then

            ' Removes from the end, so the remaining positions stay valid throughout the loop.
            For i = mCollection.Count To 1 Step -1

                Call mCollection.Remove(i)

            Next i

            mCollection = Nothing

        End If

    End Sub

    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub

    ''' <summary>
    ''' Calling this again discards existing items by replacing the collection.
    ''' </summary>
    Public Sub Initialize()

        mCollection = New Collection
        mIsInitialized = True

    End Sub

    Public ReadOnly Property Count() As Integer

        Get
            If Not mCollection Is Nothing Then
                ' Returns 0 instead of failing when the collection has not been created.
                Count = mCollection.Count
            Else
                Count = 0
            End If

        End Get

    End Property

    Public Sub Add(ByRef pItem As Object)

        If mIsInitialized Then

            If pItem Is Nothing Then

                Call Err.Raise(5, "UnorderedList.Add()", "Parameter pItem must be set to an instance of an object.")

            Else

                Call mCollection.Add(pItem)

            End If

        Else

            Call Err.Raise(5, "UnorderedList.Add()", "UnorderedList must be initialized before using.")

        End If

    End Sub

    ''' <summary>
    ''' Appends the other list's items in order, reading them through its 0-based Item.
    ''' </summary>
    Public Sub AddList(ByRef pList As UnorderedList)

        Dim i As Integer

        If mIsInitialized Then

            For i = 0 To (pList.Count - 1)

                Call mCollection.Add(pList.Item(i))

            Next i

        Else

            Call Err.Raise(5, "UnorderedList.AddList()", "UnorderedList must be initialized before using.")

        End If

    End Sub

    Public Sub Clear()

        Dim i As Integer

        ' Removes position 1 once per original item; the loop bound is read once at the start, so
        ' the list ends empty.
        For i = 1 To mCollection.Count

            Call mCollection.Remove(1)

        Next i

    End Sub

    Public Function Contains(ByRef pToCheck As Object) As Boolean

        If Not mIsInitialized Then

            Call Err.Raise(5, "UnorderedList.Contains()", "UnorderedList must be initialized before using.")

        ElseIf (pToCheck Is Nothing) Then

            Call Err.Raise(5, "UnorderedList.Contains()", "Parameter pToFind must be set to an instance of an object.")

        Else

            Try
                ' Errors raised during the search become False instead of propagating.
                Contains = (IndexOf(pToCheck) <> -1)
            Catch
                Contains = False

                'throw away the error
            End Try
        End If

    End Function

    Public Function IndexOf(ByRef pToFind As Object) As Integer

        Dim i As Integer
        Dim lResult As Integer

        If Not mIsInitialized Then

            Call Err.Raise(5, "UnorderedList.IndexOf()", "UnorderedList must be initialized before using.")

        ElseIf (pToFind Is Nothing) Then

            Call Err.Raise(5, "UnorderedList.IndexOf()", "Parameter pToFind must be set to an instance of an object.")

        Else

            lResult = -1

            For i = 0 To (mCollection.Count - 1)

                ' Reference comparison, so an equal but distinct string is not found.
                If (mCollection.Item(i + 1) Is pToFind) Then

                    'we found it
                    lResult = i

                    'exit the search
                    Exit For

                End If
            Next i

            IndexOf = lResult

        End If

    End Function

    ''' <summary>
    ''' An index equal to Count appends. Otherwise the item goes before 1-based position pIndex+1,
    ''' so it lands at 0-based pIndex; for example, [a, b] with Insert(1, x) gives [a, x, b].
    ''' </summary>
    Public Sub Insert(ByVal pIndex As Integer, ByRef pToInsert As Object)

        If Not mIsInitialized Then

            Call Err.Raise(5, "UnorderedList.Insert()", "UnorderedList must be initialized before using.")

        ElseIf (pIndex < 0) Or (pIndex > mCollection.Count) Then

            Call Err.Raise(9, "UnorderedList.Insert()", "Parameter pIndex is out of range.")

        ElseIf (pToInsert Is Nothing) Then

            Call Err.Raise(5, "UnorderedList.Insert()", "Parameter pToInsert must be set to an instance of an object.")

        ElseIf (pIndex = mCollection.Count) Then

            Call mCollection.Add(pToInsert)

        Else

            Call mCollection.Add(pToInsert, , pIndex + 1)

        End If

    End Sub

    Private Function IsValidRange(ByVal pIndex As Integer) As Boolean
        ' Accepts 0 to Count-1; with 3 items, index 3 is rejected.
        If (pIndex >= 0) And (pIndex < mCollection.Count) Then
            IsValidRange = True
        Else
            IsValidRange = False
        End If

    End Function

    Public Function Item(ByVal pIndex As Integer) As Object

        If Not mIsInitialized Then

            Call Err.Raise(5, "UnorderedList.Item()", "UnorderedList must be initialized before using.")

        ElseIf (Me.IsValidRange(pIndex)) Then

            Item = mCollection.Item(pIndex + 1)

        Else

            Call Err.Raise(9, "UnorderedList.Item()", "Parameter pIndex is out of range.")

        End If

    End Function

    ''' <summary>
    ''' Removes only the first occurrence, found by reference, and returns False when the item is
    ''' absent instead of raising.
    ''' </summary>
    Public Function Remove(ByRef pToRemove As Object) As Boolean

        Dim i As Integer

        If Not mIsInitialized Then

            Call Err.Raise(5, "UnorderedList.Remove()", "UnorderedList must be initialized before using.")

        ElseIf (pToRemove Is Nothing) Then

            Call Err.Raise(5, "UnorderedList.Remove()", "Parameter pToRemove must be set to an instance of an object.")

        Else

            i = Me.IndexOf(pToRemove)

            If (i <> -1) Then

                'we found it - now just remove it
                Call RemoveAt(i)
                Remove = True


            Else

                Remove = False

            End If

        End If

    End Function

    Public Sub RemoveAt(ByVal pIndex As Integer)

        If Not mIsInitialized Then
            Call Err.Raise(5, "UnorderedList.RemoveAt()", "UnorderedList must be initialized before using.")
        ElseIf Not Me.IsValidRange(pIndex) Then
            Call Err.Raise(9, "UnorderedList.RemoveAt()", "Parameter pIndex is out of range.")
        Else
            ' Converts the 0-based index to the collection's 1-based position.
            Call mCollection.Remove(pIndex + 1)
        End If

    End Sub

    Private ReadOnly Property IList_Count() As Integer Implements IList.Count
        Get
            IList_Count = Me.Count
        End Get
    End Property

    Private Sub IList_Add(ByRef pItem As Object) Implements IList.Add
        Me.Add(pItem)
    End Sub

    Private ReadOnly Property IList_Item(ByVal pIndex As Integer) As Object Implements IList.Item
        Get
            IList_Item = Me.Item(pIndex)
        End Get
    End Property
 

    Private Function IList_Remove(ByRef pToRemove As Object) As Boolean Implements IList.Remove
        IList_Remove = Me.Remove(pToRemove)
    End Function

    Private Sub IList_RemoveAt(ByVal pIndex As Integer) Implements IList.RemoveAt
        Me.RemoveAt(pIndex)
    End Sub
End Class

End Namespace
