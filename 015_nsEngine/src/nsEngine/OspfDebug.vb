' Holds one Boolean switch for each OSPF debug category, plus DebugAll. All of them start False,
' and the constructor also sets DebugAll to False explicitly.
Namespace nsEngine
<System.Runtime.InteropServices.ProgId("OspfDebug_NET.OspfDebug")> Public Class OspfDebug

    Public Adjacencies As Boolean
    Public DatabaseTimers As Boolean
    Public Events As Boolean
    Public Flood As Boolean
    Public Hello As Boolean
    Public LsaGeneration As Boolean
    Public Mpls As Boolean
    Public Nsf As Boolean
    Public Packet As Boolean
    Public Retransmission As Boolean
    Public Spf As Boolean
    Public Tree As Boolean
    Public DebugAll As Boolean

    Private Sub Class_Initialize_Renamed()
        DebugAll = False
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
End Namespace
