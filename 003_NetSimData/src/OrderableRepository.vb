' Keeps a read-only list of orderable items numbered by Ordinal: Add numbers a new item after the
' last one, and Remove closes the gap it leaves. Each membership change is announced through
' AddEntity or RemoveEntity so an owner can mirror it onto its entities. The move methods only
' swap ordinals with a neighbour and leave the underlying list order unchanged, so consumers must
' sort by Ordinal.
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Linq

''' <summary>
''' Maintains a read-only list of orderable items and keeps their ordinals in sequence.
''' </summary>
''' <typeparam name="T"></typeparam>
Public Class OrderableRepository(Of T As IOrderable)
    Inherits ReadOnlyCollection(Of T)


#Region "Events"
    Public Event AddEntity(pItem As T)

    Public Event RemoveEntity(pItem As T)

#End Region

#Region "Constructors"


    ''' <summary>
    ''' ReadOnlyCollection wraps pItems rather than copying it, so Add and Remove below change the
    ''' caller's list as well.
    ''' </summary>
    Public Sub New(pItems As List(Of T))
        MyBase.New(pItems)
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Shadows hides only by static type: through an IList(Of T) reference, Add reaches
    ''' ReadOnlyCollection and throws NotSupportedException. Items already present by the default
    ''' equality comparer are refused with False.
    ''' </summary>
    Public Shadows Function Add(pItem As T) As Boolean
        If Not MyBase.Contains(pItem) Then
            pItem.Ordinal = MyBase.Items.Count
            MyBase.Items.Add(pItem)
            RaiseEvent AddEntity(pItem)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Example: with ordinals 0, 1 and 2, removing 1 leaves 0 and 1, the former 2 having shifted
    ''' down. The event fires after the renumbering.
    ''' </summary>
    Public Shadows Function Remove(pItem As T) As Boolean
        If MyBase.Contains(pItem) Then
            MyBase.Items.Remove(pItem)
            Dim ord As Integer = pItem.Ordinal
            For i = 0 To MyBase.Items.Count - 1
                Dim x As T = MyBase.Items(i)
                If x.Ordinal > ord Then x.Ordinal = x.Ordinal - 1
            Next
            RaiseEvent RemoveEntity(pItem)
            Return True
        End If
        Return False
    End Function

    Public Sub MoveItemUp(pItem As T)
        ' Swaps ordinals with the item one below. Example: with A0 B1 C2, moving C up gives C1 B2.
        ' SingleOrDefault throws if two items share an ordinal.
        If Not MyBase.Contains(pItem) OrElse pItem.Ordinal = 0 Then Return
        Dim obj0 As T = (From i In MyBase.Items
            Where i.Ordinal = pItem.Ordinal
            Select i).SingleOrDefault
        Dim obj1 As T = (From i In MyBase.Items
            Where i.Ordinal = pItem.Ordinal - 1
            Select i).SingleOrDefault

        obj0.Ordinal = obj0.Ordinal - 1
        obj1.Ordinal = obj1.Ordinal + 1
    End Sub

    Public Sub MoveItemDown(pItem As T)
        ' Mirror of MoveItemUp. The last ordinal, Count - 1, is a no-op; otherwise the item swaps
        ' with the one at ordinal + 1.
        If Not MyBase.Contains(pItem) OrElse pItem.Ordinal = MyBase.Count - 1 Then Return
        Dim obj0 As T = (From i In MyBase.Items
            Where i.Ordinal = pItem.Ordinal + 1
            Select i).SingleOrDefault


        Dim obj1 As T = (From i In MyBase.Items
            Where i.Ordinal = pItem.Ordinal
            Select i).SingleOrDefault

        obj0.Ordinal = obj0.Ordinal - 1
        obj1.Ordinal = obj1.Ordinal + 1
    End Sub

#End Region

End Class
