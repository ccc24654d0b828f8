Namespace nsEngine
''' <summary>
''' Reads the "redistribute" settings of a router: REDISTRIBUTION slots 1 to 6, each held by the
''' protocol (by letter) that takes routes in, with the source protocols in ForWhatProtocol.
''' </summary>
Module RouteRedistribution

    ''' <summary>
    ''' True when the protocol (name or letter, e.g. "EIGRP" or "D") has a slot with at least one
    ''' source protocol or connected/static routes configured.
    ''' </summary>
    Public Function IsRoutingProtocolRedistributing(ByRef pRouter As router_type, ByVal pProtocol As String) As Boolean
        Dim lSlot As Integer = FindSlot(pRouter, pProtocol)
        If lSlot = -1 Then Return False
        With pRouter.rtr.REDISTRIBUTION(lSlot)
            If .Redistribute_connected OrElse .redistribute_static Then Return True
            If .ForWhatProtocol IsNot Nothing Then
                For Each lSource As String In .ForWhatProtocol
                    If Not String.IsNullOrEmpty(lSource) Then Return True
                Next
            End If
        End With
        Return False
    End Function

    ''' <summary>
    ''' The redistribution slot of the protocol; an empty setting when it has none.
    ''' </summary>
    Public Function GetRoutingProtocolRedistributing(ByRef pRouter As router_type, ByVal pProtocol As String) As Redistribute_Command_TYPE
        Dim lSlot As Integer = FindSlot(pRouter, pProtocol)
        If lSlot = -1 Then
            Dim lNone As New Redistribute_Command_TYPE
            lNone.Initialize()
            Return lNone
        End If
        Return pRouter.rtr.REDISTRIBUTION(lSlot)
    End Function

    ''' <summary>
    ''' True when the setting takes routes of the route protocol (a routing table code or name,
    ''' e.g. "O IA", "S" or "RIP").
    ''' </summary>
    Public Function IsRedistributingForProtocol(ByVal pCommand As Redistribute_Command_TYPE, ByVal pRouteProtocol As String) As Boolean
        If String.IsNullOrEmpty(pRouteProtocol) Then Return False
        Dim lLetter As String = Left(IP_Functions.Return_Protocol_Letter(pRouteProtocol), 1)
        If lLetter = "S" AndAlso pCommand.redistribute_static Then Return True
        If lLetter = "C" AndAlso pCommand.Redistribute_connected Then Return True
        If pCommand.ForWhatProtocol Is Nothing Then Return False
        For Each lSource As String In pCommand.ForWhatProtocol
            If lSource = lLetter Then Return True
        Next
        Return False
    End Function

    Private Function FindSlot(ByRef pRouter As router_type, ByVal pProtocol As String) As Integer
        If pRouter.rtr.REDISTRIBUTION Is Nothing Then Return -1
        Dim lLetter As String = IP_Functions.Return_Protocol_Letter(pProtocol)
        For i As Integer = 1 To Math.Min(6, pRouter.rtr.REDISTRIBUTION.Length - 1)
            If pRouter.rtr.REDISTRIBUTION(i).Protocol = lLetter Then Return i
        Next
        Return -1
    End Function

End Module
End Namespace
