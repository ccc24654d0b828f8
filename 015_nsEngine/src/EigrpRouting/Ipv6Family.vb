Imports nsEngine

Namespace EigrpRouting

''' <summary>
''' Represents an instance of EIGRP for IPv6.
''' </summary>
Friend Class Ipv6Family
    Implements IRouterConfigurator

    Private mNumber As Integer
    Private mEnabled As Boolean
    Private mActivation As ConfigResult

#Region "Construction"

    ''' <summary>
    ''' A new instance is enabled and stays Manual until ApplyConfig records another activation.
    ''' </summary>
    Public Sub New(pNumber As Integer)
        mNumber = pNumber
        mEnabled = True
        mActivation = ConfigResult.Manual
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Version() As Common.ChecksumMode Implements IRouterConfigurator.Version, IRouterConfigurator.ip_version, IRouterConfigurator.IpVersion, IRouterConfigurator.Type, IRouterConfigurator.mode, IRouterConfigurator.AddressFamily, IRouterConfigurator.AddressFamilyType
        Get
            Return Common.ChecksumMode.IPv6
        End Get
    End Property

    ''' <summary>
    ''' Gets a description of the instance in the format it is displayed in the _GUI.
    ''' </summary>
    ''' <returns>Instance description.</returns>
    Public ReadOnly Property ProtocolName() As String Implements IRouterConfigurator.ProtocolName
        Get
            Return "IPv6"
        End Get
    End Property

    ''' <summary>
    ''' Gets the destination multicast address that the instance uses when sending packets over an interface.
    ''' </summary>
    ''' <returns>The multicast address.</returns>
    Public ReadOnly Property MulticastAddress() As String Implements IRouterConfigurator.MulticastAddress, IRouterConfigurator.multicast_address, IRouterConfigurator.DestinationAddress
        Get
            ' The IPv6 link-local multicast group reserved for EIGRP routers.
            Return "FF02::A"
        End Get
    End Property

#End Region

    Public ReadOnly Property Number() As Integer Implements IRouterConfigurator.Number, IRouterConfigurator.ASNumber, IRouterConfigurator.AS_Number, IRouterConfigurator.as_num
        Get
            Return mNumber
        End Get
    End Property

#Region "Enabled"

    ''' <summary>
    ''' Gets or sets a Boolean that is set to True if the instance is enabled.
    ''' </summary>
    ''' <returns>The status of the instance.</returns>
    Public Property Enabled() As Boolean Implements IRouterConfigurator.Enabled, IRouterConfigurator.IsEnabled
        Get
            Return mEnabled
        End Get
        Set(value As Boolean)
            mEnabled = value
        End Set
    End Property

#End Region

#Region "Address Family Level Default Metric Management"

    Public ReadOnly Property Activation() As ConfigResult Implements IRouterConfigurator.Activation
        Get
            Return mActivation
        End Get
    End Property

    Public ReadOnly Property SummaryComparer() As Generic.IComparer(Of EigrpInterfaceSummaryType) Implements IRouterConfigurator.SummaryComparer, IRouterConfigurator.AddedSummarySort
        Get
            Return New Ipv6SummaryComparer()
        End Get
    End Property

    Public ReadOnly Property SummaryFormat() As String Implements IRouterConfigurator.SummaryFormat
        Get
            ' IPv6 summaries print as address/prefix-length.
            Return " {3} summary-address eigrp {0} {1}/{2}"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The running configuration of this instance, stored at index of the router's eigrp_AS:
    ''' "ipv6 router eigrp N" with the lines that differ from the defaults ("shutdown" while the
    ''' instance is not enabled), and "!". IPv6 has no network lines; value is not used.
    ''' </summary>
    Public Function GetConfigLine(ByRef InstanceMembers As router_type, ByVal index As Integer, Optional ByVal value As String = "") As String Implements IRouterConfigurator.GetConfigLine
        Dim view As IEigrpProcess = New EigrpProcessView(InstanceMembers, index)
        Dim sb As New System.Text.StringBuilder
        sb.Append("ipv6 router eigrp " & mNumber & vbCrLf)
        If Not mEnabled Then sb.Append(" shutdown" & vbCrLf)
        If view.Variance <> 1 Then sb.Append(" variance " & view.Variance & vbCrLf)
        With view.MetricParameters
            If .mK1 <> 1 Or .mK2 <> 0 Or .mK3 <> 1 Or .mK4 <> 0 Or .mK5 <> 0 Then sb.Append(String.Format(" metric weights 0 {0} {1} {2} {3} {4}", .mK1, .mK2, .mK3, .mK4, .mK5) & vbCrLf)
        End With
        sb.Append(ConfigWriter.FormatPassiveLines(view))
        If view.InternalAD <> 90 OrElse view.ExternalAD <> 170 Then sb.Append(" distance eigrp " & view.InternalAD & " " & view.ExternalAD & vbCrLf)
        If view.RouterId IsNot Nothing Then sb.Append(" eigrp router-id " & view.RouterId.ToString() & vbCrLf)
        sb.Append("!" & vbCrLf)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' On Automatic, enables EIGRP on every interface numbered 1 through the created count plus the
    ''' physical count. Manual only records the activation.
    ''' </summary>
    Public Sub ApplyConfig(ByVal InstanceMembers As router_type, _
                            ByVal pActivation As ConfigResult) Implements IRouterConfigurator.ApplyConfig
        ' The AS position is looked up once and reused for every interface.
        Dim GlobalInterfacePosition As Integer = EigrpFunctions.GetIndexOfEigrpAs(InstanceMembers, mNumber, Common.ChecksumMode.IPv6)
        mActivation = pActivation

        If mActivation = ConfigResult.Automatic Then
            ' Automatically manage metrics on interfaces if set to automatic.
            For i As Integer = 1 To InstanceMembers.number_of_Created_Interfaces + InstanceMembers.number_of_interfaces
                EigrpFunctions.EnableInterfaceEigrp(InstanceMembers, i, GlobalInterfacePosition)
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Unlike IPv4, there is no prefix length comparison; a route is covered whenever its
    ''' destination lies in the summary range.
    ''' </summary>
    Public Function ShouldSummarize(ByVal pSummary As EigrpInterfaceSummaryType, ByVal pRoute As EigrpIPRoute) As Boolean Implements IRouterConfigurator.ShouldSummarize, IRouterConfigurator.SummaryCoversRoute
        Return MatchesWildcard(pRoute.mDestination, pSummary.mNetwork, pSummary.mWildcard)
    End Function

    ''' <summary>
    ''' A network (of a summary) is checked as an IPv6 address.
    ''' </summary>
    Public Function IsValidNetwork(ByVal network As String) As Boolean Implements IRouterConfigurator.IsValidNetwork
        Return IsValidHost(network)
    End Function

    Public Function IsValidHost(ByVal address As String) As Boolean Implements IRouterConfigurator.IsValidHost
        Return IPv6Address.IsValidAddress(address)
    End Function

    ''' <summary>
    ''' The argument must be a prefix length written in digits; other text returns False.
    ''' </summary>
    Public Function IsValidAddress(ByVal subnet As String) As Boolean Implements IRouterConfigurator.IsValidAddress
        Dim slash As Integer
        Return Integer.TryParse(subnet, slash) AndAlso IPv6Mask.IsValidMask(slash)
    End Function

    ''' <summary>
    ''' Here the wildcard is a count of host bits, as Normalize produces it, so "64" builds a /64
    ''' mask.
    ''' </summary>
    Public Function MatchesWildcard(ByVal pIp As String, ByVal pNetwork As String, ByVal pWildcard As String) As Boolean Implements IRouterConfigurator.MatchesWildcard
        Dim addr As New IPv6Address(pIp)
        Dim net As New IPv6Address(pNetwork)
        Dim mask As New IPv6Mask(128 - CInt(pWildcard))
        Dim tst As New IPv6Subnet(net, mask)
        Return tst.CoversAddress(addr)
    End Function

    Public Function CountMatches(ByVal pMask As String) As Integer Implements IRouterConfigurator.CountMatches
        ' An IPv6 mask is already a prefix length, so it is returned as a number.
        Return CInt(pMask)
    End Function

    Public Function Normalize(ByVal pMask As String) As String Implements IRouterConfigurator.Normalize
        ' Turns a prefix length into a host-bit count, so "48" becomes "80". MatchesWildcard
        ' subtracts from 128 again, which restores 48.
        Return CStr(128 - CInt(pMask))
    End Function

    Public Function TryAssignAddress(ByRef pIntf As int_type, ByVal net As String, ByVal subnet As String) As Boolean Implements IRouterConfigurator.TryAssignAddress, IRouterConfigurator.IsRouteAllowedOnInterface
        ' Always returns True, so an IPv6 address assignment is never refused here.
        Return True
    End Function

End Class

Friend Class Ipv6SummaryComparer
    Implements IComparer(Of EigrpInterfaceSummaryType)

    ''' <summary>
    ''' Orders by network address, then by mSubnet when the networks are equal.
    ''' </summary>
    Public Function Compare(x As EigrpInterfaceSummaryType, y As EigrpInterfaceSummaryType) As Integer Implements IComparer(Of EigrpInterfaceSummaryType).Compare

        Dim ipx As New IPv6Address(x.mNetwork)
        Dim ipy As New IPv6Address(y.mNetwork)

        Dim perr As Integer = ipx.CompareTo(ipy)
        If perr = 0 Then
            perr = x.mSubnet.CompareTo(y.mSubnet)
        End If
        Return perr

    End Function

End Class

End Namespace
