' Holds one attached-router entry of a network LSA: the router's ID, the next-hop IP address and a
' cost, all set together through Initialize. It exposes these to the shortest-path code as an edge
' whose ID is "R" plus the router ID. It also serves LSA code as an OSPF link whose metric is that
' same cost.
Option Explicit On

Imports System.Runtime.InteropServices

Namespace nsEngine

<ProgId("OspfNetworkLsaLink_NET.OspfNetworkLsaLink")> _
Public Class OspfNetworkLsaLink

    '=======================================================================
    '= Implements ICloneable
    '-----------------------------------------------------------------------
    Implements ICloneable

    Implements IDijkstraEdge
    Implements IOspfLsaLink

    Private mID_Renamed As IIPAddress
    Private mIP As IIPAddress
    Private mCost As Integer

    Private Sub Class_Initialize_Renamed()
    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub


    Public Sub Initialize(ByVal pID As IIPAddress, ByVal pIP As IIPAddress, ByVal pCost As Integer)
        mID_Renamed = pID
        mIP = pIP
        mCost = pCost
    End Sub

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Dim pNewLink As New OspfNetworkLsaLink

        ' The clone is a new link object but reuses the same ID and IP address references.
        pNewLink.Initialize(mID_Renamed, mIP, mCost)

        ICloneable_Clone = pNewLink
    End Function

    Private ReadOnly Property IDijkstraEdge_Cost() As Integer Implements IDijkstraEdge.Cost
        Get
            IDijkstraEdge_Cost = mCost
        End Get
    End Property

    Private ReadOnly Property IDijkstraEdge_ID() As String Implements IDijkstraEdge.ID
        Get
            ' Before Initialize mID_Renamed is Nothing, so reading this ID throws.
            IDijkstraEdge_ID = "R" & mID_Renamed.ToString_Renamed
        End Get
    End Property

    Private ReadOnly Property IDijkstraEdge_NextHopAddress() As IIPAddress Implements IDijkstraEdge.NextHopAddress
        Get
            IDijkstraEdge_NextHopAddress = mIP
        End Get
    End Property

    Private ReadOnly Property IOspfLsaLink_ID() As IIPAddress Implements IOspfLsaLink.ID
        Get
            IOspfLsaLink_ID = mID_Renamed
        End Get
    End Property

    Private ReadOnly Property IOspfLsaLink_Metric() As Integer Implements IOspfLsaLink.Metric
        Get
            IOspfLsaLink_Metric = mCost
        End Get
    End Property

    Public ReadOnly Property LinkID() As IIPAddress
        Get
            Return mID_Renamed
        End Get
    End Property


End Class

End Namespace
