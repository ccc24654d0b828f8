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

        ''' <summary>
        ''' Duplicates are not checked. Adding the same hop twice lists it twice and subscribes its
        ''' Expired event twice.
        ''' </summary>
        Public Sub AddNextHop(ByVal hop As NextHop)
            _NextHops.Add(hop)
            AddHandler hop.Expired, AddressOf NextHop_Expired
            OnNextHopAdded(New NextHopEventArgs(hop))
        End Sub

        ''' <summary>
        ''' Removal happens only when the hop is present, so an expiry after a manual removal raises
        ''' no second NextHopRemoved.
        ''' </summary>
        Public Sub RemoveNextHop(ByVal hop As NextHop)
            If _NextHops.Contains(hop) Then
                _NextHops.Remove(hop)
                RemoveHandler hop.Expired, AddressOf NextHop_Expired
                OnNextHopRemoved(New NextHopEventArgs(hop))
            End If
        End Sub

        ''' <summary>
        ''' Called on the hold timer's thread when an entry expires.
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
        ''' Enumerates the live list. Adding or removing during a For Each throws
        ''' InvalidOperationException.
        ''' </summary>
        Private Function GetEnumerator() As IEnumerator(Of NextHop) Implements IEnumerable(Of NextHop).GetEnumerator
            Return _NextHops.GetEnumerator()
        End Function

        Private Function GetNonGenericEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _NextHops.GetEnumerator()
        End Function

#End Region

    End Class

End Namespace
