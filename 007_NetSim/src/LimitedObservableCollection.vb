' Keeps a most-recent-first list capped at Limit, which defaults to 5. Enqueue puts an item at the
' front, and items past the limit are dropped from the end.
Imports System.Collections.ObjectModel

Public Class LimitedObservableCollection(Of T) : Inherits ObservableCollection(Of T)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(pLimit As Integer)
        MyBase.New()
        mLimit = pLimit
    End Sub

    Public Property Limit As Integer
        Get
            Return mLimit
        End Get
        Set(value As Integer)
            mLimit = value
            CheckLimit()
        End Set
    End Property
    Private mLimit As Integer = 5

    Public Sub Enqueue(pItem As T)
        If MyBase.Contains(pItem) Then
            ' An item already present is moved to the front instead of being added twice, so the
            ' count stays the same.
            Me.Move(MyBase.IndexOf(pItem), 0)
        Else
            MyBase.Insert(0, pItem)
            CheckLimit()
        End If
    End Sub

    Private Sub CheckLimit()
        ' Example: with limit 3, an insert that gives [D, C, B, A] removes index 3 and leaves [D,
        ' C, B]. Lowering Limit trims the list the same way.
        If mLimit < MyBase.Items.Count Then
            For i As Integer = Me.Items.Count - 1 To mLimit Step -1
                MyBase.RemoveItem(i)
            Next
        End If
    End Sub

End Class
