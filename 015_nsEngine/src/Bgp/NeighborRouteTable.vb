' Presents one neighbor's view of a BGP instance as an IBgpRouteTable. Its routes are the
' instance's injected routes for the stored address, in chronological order. The router ID and
' table version are read from the instance on every access rather than copied at construction.
Namespace Bgp
Friend Class NeighborRouteTable
    Implements IBgpRouteTable

    Private ReadOnly _Protocol As Routing.Bgp.BgpInstance
    Private ReadOnly _LocalAddress As nsEngine.IPv4Address


    Public Sub New(ByVal protocol As Routing.Bgp.BgpInstance, ByVal neighbor As nsEngine.IPv4Address)
        Me._Protocol = protocol
        ' The constructor's neighbor argument is stored as _LocalAddress. It becomes the key
        ' passed to GetInjectedRoutesChronologically.
        Me._LocalAddress = neighbor
    End Sub

#Region " IBgpRouteTable Interface "

    Public Function GetRoutes() As System.Collections.Generic.IEnumerable(Of IBgpRoute) Implements IBgpRouteTable.GetRoutes

        Return Me._Protocol.GetInjectedRoutesChronologically(_LocalAddress)


    End Function


    Public Function GetRoutesByAddress(ByVal address As nsEngine.IPv4Address) As System.Collections.Generic.IEnumerable(Of IBgpRoute) Implements IBgpRouteTable.GetRoutesByAddress

        Return Nothing

    End Function

    Public ReadOnly Property LocalRouterID() As nsEngine.IPv4Address Implements IBgpRouteTable.LocalRouterID

        Get
            Return Me._Protocol.LocalRouterId
        End Get

    End Property
#End Region

    ''' <summary>
    ''' This property sits outside the region but still implements the interface, by reading the
    ''' instance's current version.
    ''' </summary>
    Public ReadOnly Property TableVersion() As Integer Implements IBgpRouteTable.TableVersion
        Get
            Return Me._Protocol.TableVersion
        End Get
    End Property

End Class
End Namespace
