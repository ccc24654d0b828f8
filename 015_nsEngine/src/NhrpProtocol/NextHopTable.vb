' Holds the next hops in a list guarded by locking the list itself, and ties each hop's membership
' to its own Expired event. AddNextHop subscribes to the hop before raising NextHopAdded. When the
' hop raises Expired, NextHop_Expired goes through RemoveNextHop, which unsubscribes and raises
' NextHopRemoved. Enumeration works on snapshots, so callers never hold the lock while iterating.
Namespace NhrpProtocol

    ''' <summary>
    ''' Contains the next hop entries and removes them when they expire.
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class NextHopTable
        Implements IEnumerable(Of NextHop)

#Region "Data Members"

        Private _NextHops As List(Of NextHop)

#End Region

#Region "Events"

        Public Event NextHopAdded As EventHandler(Of NextHopEventArgs)

        Public Event NextHopRemoved As EventHandler(Of NextHopEventArgs)

#End Region

#Region "Constructors"

        Public Sub New()
            _NextHops = New List(Of NextHop)
        End Sub

#End Region

#Region "Methods"

        Public Sub AddNextHop(ByVal hop As NextHop)
            SyncLock _NextHops
                _NextHops.Add(hop)
            End SyncLock
            ' Subscribing and raising the event happen outside the lock, so handlers may call back
            ' into the table without blocking. Adding the same hop twice lists it twice and
            ' subscribes twice.
            AddHandler hop.Expired, AddressOf NextHop_Expired
            OnNextHopAdded(New NextHopEventArgs(hop))
        End Sub

        Public Sub RemoveNextHop(ByVal hop As NextHop)
            Dim removed As Boolean
            SyncLock _NextHops
                ' Removes only the first occurrence. A hop that is no longer listed returns False,
                ' so nothing is unsubscribed or raised.
                removed = _NextHops.Remove(hop)
            End SyncLock
            If removed Then
                RemoveHandler hop.Expired, AddressOf NextHop_Expired
                OnNextHopRemoved(New NextHopEventArgs(hop))
            End If
        End Sub

        ''' <summary>
        ''' Runs on the expiring hop's timer thread, so NextHopRemoved for an expiry is raised on
        ''' that thread too.
        ''' </summary>
        Private Sub NextHop_Expired(ByVal sender As Object, ByVal e As EventArgs)
            Dim hop As NextHop = TryCast(sender, NextHop)

            If hop IsNot Nothing Then
                RemoveNextHop(hop)
            End If
        End Sub

        Protected Overridable Sub OnNextHopAdded(ByVal e As NextHopEventArgs)
            RaiseEvent NextHopAdded(Me, e)
        End Sub

        Protected Overridable Sub OnNextHopRemoved(ByVal e As NextHopEventArgs)
            RaiseEvent NextHopRemoved(Me, e)
        End Sub

#End Region

#Region "IEnumerable Implementation"

        ''' <summary>
        ''' Enumerates a copy of the list taken when the enumeration starts. Hops added or removed
        ''' during a For Each are not reflected in it.
        ''' </summary>
        Private Function GetEnumerator() As IEnumerator(Of NextHop) Implements IEnumerable(Of NextHop).GetEnumerator
            SyncLock _NextHops
                Return New List(Of NextHop)(_NextHops).GetEnumerator()
            End SyncLock
        End Function

        Private Function GetNonGenericEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            SyncLock _NextHops
                Return New List(Of NextHop)(_NextHops).GetEnumerator()
            End SyncLock
        End Function

#End Region

    End Class

End Namespace
