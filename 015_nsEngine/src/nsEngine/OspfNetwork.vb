Option Strict On
Option Explicit On

Namespace nsEngine
    ''' <summary>
    ''' One "network address wildcard area" statement of an OSPF process. It decides which
    ''' interfaces it covers and in which area they are placed.
    ''' </summary>
    <System.Runtime.InteropServices.ProgIdAttribute("OspfNetwork_NET.OspfNetwork")> Public Class OspfNetwork
        Implements IInterfaceMask
        Implements IComparable

#Region " Class-Level Members "

        Private mAddress As IPv4Address
        Private mAreaID As Integer
        Private mWildcardMask As IPv4Wildcard

#End Region

#Region " Constructors/Destructors "

        Public Sub New(ByVal pAddress As IPv4Address, ByVal pWildcard As IPv4Wildcard, ByVal pAreaID As Integer)
            MyBase.New()
            ' A missing address or wildcard raises error 5 and leaves the object without any field
            ' set.
            If (pAddress Is Nothing) Then
                Err.Raise(5, "OspfNetwork::Initialize()", "Parameter pAddress cannot be null or nothing.")
            ElseIf (pWildcard Is Nothing) Then
                Err.Raise(5, "OspfNetwork::Initialize()", "Parameter pWildcard cannot be null or nothing.")
            Else
                mAreaID = pAreaID
                mAddress = pAddress
                mWildcardMask = pWildcard
            End If

        End Sub

#End Region

#Region " Public Methods & Properties "

        Public ReadOnly Property Address() As IPv4Address
            Get
                Address = mAddress
            End Get
        End Property

        Public ReadOnly Property WildcardMask() As IPv4Wildcard
            Get
                WildcardMask = mWildcardMask
            End Get
        End Property

#End Region

#Region " IInterfaceMask Interface "

        '   ------------------------------------------------------------------------------
        '   CONTRACT : ReadOnly property AreaID As Integer
        '   PRE      : The OspfProcess method EnableOnInterface uses this property in
        '               order to place the enabled interface in the desired area.
        '   ------------------------------------------------------------------------------

        Private ReadOnly Property IInterfaceMask_AreaID() As Integer Implements IInterfaceMask.AreaID
            Get
                IInterfaceMask_AreaID = mAreaID
            End Get
        End Property

        Public Function CompareTo(ByVal pObject As OspfNetwork) As Integer
            Dim lResult As Integer

            ' Networks sort by address first and by wildcard only when addresses are equal.
            lResult = mAddress.CompareTo(pObject.Address)
            If lResult = 0 Then
                lResult = mWildcardMask.CompareTo(pObject.WildcardMask)
            End If
            CompareTo = lResult
        End Function

        Private Function CompareToObject(ByVal pObject As Object) As Integer Implements IComparable.CompareTo

            ' Any object that is not an OspfNetwork, Nothing included, compares as smaller than
            ' this network.
            If Not TypeOf pObject Is OspfNetwork Then
                CompareToObject = 1
            Else
                CompareToObject = CompareTo(CType(pObject, OspfNetwork))
            End If
        End Function

        '   ------------------------------------------------------------------------------
        '   CONTRACT : Function Covers(pInterface As IOspfInterface) As Boolean
        '   PRE      : pInterface        Interface instance to test against this Network
        '   POST     : Function returns True if the Network claims the IOspfInterface
        '               instance is being covered by this Network, False otherwise.
        '   ------------------------------------------------------------------------------

        Private Function Covers(ByVal pInterface As IOspfInterface) As Boolean Implements IInterfaceMask.Covers
            Dim lAddress As IPv4Address

            ' An interface without an address is never covered. The function then returns its
            ' default False.
            If Not pInterface.Address Is Nothing Then
                ' The interface address must be an IPv4Address for this conversion.
                lAddress = Me.mWildcardMask.GetMaskedAddress(CType(pInterface.Address, IPv4Address))
                If Me.mWildcardMask.GetMaskedAddress(Me.mAddress).CompareTo(lAddress) = 0 Then
                    Return True
                End If
            End If
        End Function

        '   ------------------------------------------------------------------------------
        '   CONTRACT : Function IsProcessConfig() As Boolean
        '   PRE      : N/A
        '   POST     : Function returns True if the Network was created as a result of 
        '               process configuration (network 10.1.1.1 area x), False if the 
        '               Network is derived (internally stamped, interface-specific).
        '   NOTES    : This interface entrypoint is useful at getting a quick answer
        '               as to whether the calling Interface is enabled by means of
        '               a natural network match, in which case it needs to be handled
        '               specially for configuration retrieval purposes.
        '   ------------------------------------------------------------------------------

        Private Function IsProcessConfig() As Boolean Implements IInterfaceMask.IsProcessConfig
            ' Every instance of this class comes from a process "network" statement, so the answer
            ' is always True.
            Return True
        End Function

        '   ------------------------------------------------------------------------------
        '   CONTRACT : Function Show() As String
        '   PRE      : N/A
        '   POST     : Function returns a string representation of the Network that will
        '               be displayed in the OutputView of NetSim.
        '   ------------------------------------------------------------------------------

        Private Function Show(Optional ByVal pIndention As String = "") As String Implements IInterfaceMask.Show
            Show = pIndention & _
                mAddress.ToString_Renamed & " " & _
                mWildcardMask.ToString_Renamed & " area " & _
                mAreaID
        End Function

        '   ------------------------------------------------------------------------------
        '   CONTRACT : ShowRunningConfig(Optional pIndention As String = "") As String
        '   PRE      : pIndention    Optional string if present is inserted at the 
        '               beginning of every line in the result string.
        '   POST     : Function returns a string representation of the Network that will
        '               be placed in the Running or Start up configuration and 
        '               displayed in the TTY window.
        '   ------------------------------------------------------------------------------

        Private Function ShowRunningConfig(Optional ByVal pIndention As String = "") As String Implements IInterfaceMask.ShowRunningConfig
            ShowRunningConfig = pIndention & _
                "network " & _
                mAddress.ToString_Renamed & " " & _
                mWildcardMask.ToString_Renamed & " area " & _
                mAreaID & _
                vbCrLf
        End Function

#End Region

    End Class

End Namespace
