' Carries one redistribution entry as public fields and orders entries for sorting. The class is
' exposed to COM under a ProgId, and a new instance starts with MetricType 2.
Imports System.Runtime.InteropServices

Namespace nsEngine
<ProgId("RedistributionData_NET.RedistributionData")> _
Public Class RedistributionData
    Implements IComparable
    Public SourceProtocol As String
    Public SourceAS As Integer
    Public DestinationProtocol As String
    Public DestinationAS As Integer
    Public Metric As Integer
    Public IsSubnets As Boolean
    Public MetricType As Integer
    Public RouteMap As String

    ''' <summary>
    ''' Orders by SourceAS, then DestinationAS, then by source and destination protocol compared
    ''' case-insensitively: equal AS numbers with sources "ospf" and "OSPF" fall through to the
    ''' destination protocol.
    ''' </summary>
    Public Function CompareTo(ByRef pObject As RedistributionData) As Integer
        Dim nRet As Integer

        If SourceAS < pObject.SourceAS Then
            CompareTo = -1

        ElseIf SourceAS > pObject.SourceAS Then
            CompareTo = 1

        ElseIf DestinationAS < pObject.DestinationAS Then
            CompareTo = -1

        ElseIf DestinationAS > pObject.DestinationAS Then
            CompareTo = 1

        Else
            nRet = StrComp(SourceProtocol, pObject.SourceProtocol, CompareMethod.Text)
            ' Any nonzero StrComp result converts to True, so a source-protocol difference is
            ' returned as -1 or 1.
            If nRet Then
                CompareTo = nRet
                Exit Function
            End If

            CompareTo = StrComp(DestinationProtocol, pObject.DestinationProtocol, CompareMethod.Text)

        End If

    End Function
    Private Sub Class_Initialize_Renamed()
        MetricType = 2
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private Function IComparable_CompareTo(ByVal pObject As Object) As Integer Implements IComparable.CompareTo
        IComparable_CompareTo = Me.CompareTo(pObject)
    End Function
End Class
End Namespace
