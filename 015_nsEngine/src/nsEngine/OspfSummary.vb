Imports System.Runtime.InteropServices
Namespace nsEngine
''' <summary>
''' Pairs one summary subnet with the ordered list of routes it covers. Instances sort by address,
''' then by mask.
''' </summary>
<ProgId("OspfSummary_NET.OspfSummary")> _
Public Class OspfSummary
    Implements IComparable
    '-----------------------------------------------------------------------
    '  PropertyDefs
    '       SummaryAddress (Read Only)
    '		RoutesCovered (Read Only)
    '-----------------------------------------------------------------------
    '-----------------------------------------------------------------------
    '  Global Member Variables
    '		mSubnetAddress
    '		mSummarizingRoutesList
    '-----------------------------------------------------------------------
    Private mSubnetAddress As IIPSubnet
    Private mSummarizingRoutesList As OrderedList
    '-----------------------------------------------------------------------
    '  Constructors
    '----------------------------------------------------------------------- 
    Public Sub New(ByVal pSubnet As IIPSubnet)
        ' With a Nothing subnet both fields stay Nothing. Every other member dereferences them, so
        ' they assume a subnet was given.
        If Not pSubnet Is Nothing Then
            mSubnetAddress = pSubnet
            mSummarizingRoutesList = New OrderedList
        End If
    End Sub
    '-----------------------------------------------------------------------
    '  Function:  Covers()
    '-----------------------------------------------------------------------
    '  Abstract:  Checks to see if the address passed in falls within the 
    '				enclosing subnet.
    '-----------------------------------------------------------------------
    Public Function Covers(ByVal pAddress As IIPSubnet) As Boolean
        ' Only the address of pAddress is tested and its mask is ignored. The result stays False
        ' unless the address falls inside the summary subnet.
        With mSubnetAddress
            If .CoversAddress(pAddress.Address) Then
                Covers = True
            End If
        End With

    End Function

    '-----------------------------------------------------------------------
    '  Sub: AddCoveredRoute()
    '--- --------------------------------------------------------------------
    '  Abstract:  Adds the passed in route to the list of routes covered
    '				by this summary address
    '-----------------------------------------------------------------------
    Public Sub AddCoveredRoute(ByVal pRoute As OspfRoute)
        With mSummarizingRoutesList
            ' A route already in the list is not added again, so each covered route appears once.
            If Not .Contains(pRoute, True) Then
                .Add(pRoute)
            End If
        End With

    End Sub

    '-----------------------------------------------------------------------
    '  ReadOnly Property: RoutesCovered
    '-----------------------------------------------------------------------
    '  Abstract:  returns the list of routes covered by this summary address
    '-----------------------------------------------------------------------
    Public ReadOnly Property RoutesCovered() As OrderedList
        Get
            ' This returns the list object the summary itself adds to. Callers see later
            ' additions, and their own changes reach this summary.
            RoutesCovered = mSummarizingRoutesList
        End Get
    End Property

    '-----------------------------------------------------------------------
    '  ReadOnly Property: SummaryAddress
    '-----------------------------------------------------------------------
    '  Abstract: 
    '        Returns the summary address for this summary address object
    '-----------------------------------------------------------------------
    Public ReadOnly Property SummaryAddress() As IIPSubnet
        Get
            SummaryAddress = mSubnetAddress
        End Get
    End Property

    '-----------------------------------------------------------------------
    '  Function: ToString_Renamed
    '-----------------------------------------------------------------------
    '  Abstract: String representation of the summary address
    '-----------------------------------------------------------------------
    Public Function ToString_Renamed() As String
        ToString_Renamed = mSubnetAddress.Address.ToString_Renamed & " " & mSubnetAddress.Mask.ToString_Renamed
    End Function

    '-----------------------------------------------------------------------
    '  Function: CompareTo
    '-----------------------------------------------------------------------
    '  Abstract: IComparable implementation for sorting
    '-----------------------------------------------------------------------
    Public Function CompareTo(ByVal pObject As OspfSummary) As Integer
        ' Ordering is numeric on the address first and on the mask only as a tie-break. Zero is
        ' returned only when both are equal.
        If mSubnetAddress.Address.ToDecimal < pObject.SummaryAddress.Address.ToDecimal Then
            CompareTo = -1
        ElseIf mSubnetAddress.Address.ToDecimal > pObject.SummaryAddress.Address.ToDecimal Then
            CompareTo = 1
        ElseIf mSubnetAddress.Mask.ToDecimal < pObject.SummaryAddress.Mask.ToDecimal Then
            CompareTo = -1
        ElseIf mSubnetAddress.Mask.ToDecimal > pObject.SummaryAddress.Mask.ToDecimal Then
            CompareTo = 1
        Else
            CompareTo = 0
        End If
    End Function
    Private Function IComparable_CompareTo(ByVal pObject As Object) As Integer Implements IComparable.CompareTo
        ' The argument is converted to OspfSummary before comparing, so any other type fails that
        ' conversion.
        IComparable_CompareTo = CompareTo(pObject)
    End Function

    Private Sub Class_Terminate_Renamed()
    End Sub
End Class
End Namespace
