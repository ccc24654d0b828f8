' Orders BGP network and neighbor statements and writes a network statement as one configuration
' line. Networks sort by address and then by mask, and neighbors sort by neighbor address.
Imports Api

Namespace Bgp

    Friend Class NetworkComparer
        Implements IComparer(Of INetworkStatement)

        ''' <summary>
        ''' The mask only breaks ties: two statements for the same address are ordered by mask, and
        ''' for different addresses the mask is never consulted.
        ''' </summary>
        Public Function Compare(x As INetworkStatement, y As INetworkStatement) As Integer Implements IComparer(Of INetworkStatement).Compare

            Dim result As Integer = x.Address.CompareTo(y.Address)
            If (result = 0) Then

                Return x.Mask.CompareTo(y.Mask)
            Else
                Return result
            End If
        End Function

    End Class

    Friend Class NeighborComparer

        Implements IComparer(Of INeighborConfig)
        Public Function Compare(x As INeighborConfig, y As INeighborConfig) As Integer Implements IComparer(Of INeighborConfig).Compare

            Return x.Neighbor.CompareTo(y.Neighbor)
        End Function
    End Class

#Region "BGP Network Commands"

    Friend Class NetworkCommand
        Implements CommandBase

        Protected ReadOnly _network As INetworkStatement

        Public Sub New(ByVal network As INetworkStatement)

            _network = network
        End Sub

        ''' <summary>
        ''' The leading line break and the single-space indent match the neighbor lines, so network
        ''' and neighbor output join as separate, equally indented lines.
        ''' </summary>
        Public Overridable Sub WriteRoutes(ByVal builder As CommandOutput) Implements CommandBase.WriteRoutes

            builder.AppendLine().AppendFormat(" network {0} mask {1}", _network.Address.ToString(), _network.Mask.ToString_Renamed())

        End Sub
    End Class

#End Region

End Namespace
