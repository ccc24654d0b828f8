Imports nsEngine

Public Class IpAddressingTests

    <Fact>
    Public Sub Address_AcceptsFourOctetsInRangeOnly()
        Assert.True(IPv4Address.IsValidAddress("192.168.1.1"))
        Assert.False(IPv4Address.IsValidAddress("192.168.1.256"))
        Assert.False(IPv4Address.IsValidAddress("192.168.1"))
        Assert.False(IPv4Address.IsValidAddress("a.b.c.d"))
        Assert.False(IPv4Address.IsValidAddress(""))
        Assert.ThrowsAny(Of ArgumentException)(Function() New IPv4Address("10.0.0"))
        Assert.Equal(167772161.0, New IPv4Address("10.0.0.1").ToDecimal())
        Assert.Equal("10.0.0.1", IPv4Address.DecimalToAddress(167772161.0).ToString())
    End Sub

    <Fact>
    Public Sub Mask_ReadsDottedMasksAndRejectsGaps()
        Dim mask As New IPv4Mask("255.255.255.192")
        Assert.Equal(26, mask.Slash)
        Assert.Equal("255.255.255.192", New IPv4Mask(26).ToString_Renamed())
        Assert.Equal(4294967232.0, mask.ToDecimal())
        Assert.False(IPv4Mask.IsValidMask("255.0.255.0"))
        Assert.False(IPv4Mask.IsValidMask(33))
        Assert.ThrowsAny(Of ArgumentException)(Function() New IPv4Mask(-1))
        Assert.Equal("10.1.2.0", mask.GetMaskedAddress(New IPv4Address("10.1.2.63")).ToString())
    End Sub

    <Fact>
    Public Sub Wildcard_MasksWithItsInverse()
        Assert.True(IPv4Wildcard.IsValidWildcard("0.0.0.255"))
        Assert.False(IPv4Wildcard.IsValidWildcard("0.0.256.0"))
        Assert.False(IPv4Wildcard.IsValidWildcard("0.0.255"))
        Dim wildcard As New IPv4Wildcard("0.0.0.255")
        Assert.Equal("172.16.4.0", wildcard.GetMaskedAddress(New IPv4Address("172.16.4.9")).ToString())
    End Sub

    <Fact>
    Public Sub Subnet_StoresTheNetworkAndCoversItsHosts()
        Dim subnet As New IPv4Subnet("192.168.1.77", 26)
        Dim asInterface As IIPSubnet = subnet
        Assert.Equal("192.168.1.64/26", subnet.ToString())
        Assert.Equal("192.168.1.127", asInterface.BroadcastAddress.ToString_Renamed())
        Assert.Equal("192.168.1.65", asInterface.FirstAddress.ToString_Renamed())
        Assert.Equal("192.168.1.126", asInterface.LastAddress.ToString_Renamed())
        Assert.True(subnet.CoversAddress(New IPv4Address("192.168.1.100")))
        Assert.False(subnet.CoversAddress(New IPv4Address("192.168.1.128")))
        Assert.Equal(New IPv4Subnet("192.168.1.64", 26), subnet)
        Assert.Throws(Of ArgumentException)(Function() New IPv4Subnet(New IPv4Address("10.0.0.0"), 33))
        Assert.Throws(Of ArgumentException)(Function() New IPv4Subnet("10.0.0", 8))
    End Sub

    <Fact>
    Public Sub Routines_ConvertMasksAndClassfulNetworks()
        Assert.Equal(20, ip_routines.Return_Subnet_Slash("255.255.240.0"))
        Assert.Equal(24, ip_routines.Return_Subnet_Slash("/24"))
        Assert.Equal(0, ip_routines.Return_Subnet_Slash("0.0.0.0"))
        Assert.Equal(-1, ip_routines.Return_Subnet_Slash("255.0.255.0"))
        Assert.Equal("172.16.0.0", ip_routines.get_classful_network("172.16.5.1"))
        Assert.Equal("10.0.0.0", ip_routines.get_classful_network("10.20.30.40"))
        Assert.Equal("192.168.7.0", ip_routines.get_classful_network("192.168.7.9"))
        Assert.Equal(3232235777.0, ip_routines.Convert_Dotted_Decimal_Integer("192.168.1.1"))
        Assert.Equal(167772160.0, ip_routines.BOOLEAN_AND(167772161.0, 4294967040.0))
        Assert.True(ip_routines.Is_Ip_Valid("10.1.1.1"))
        Assert.False(ip_routines.Is_Ip_Valid("10.1.1.300"))
    End Sub

    <Fact>
    Public Sub Routines_TurnMacsAndIpv6AddressesIntoBits()
        Assert.Equal("FE80::202:FF:FE03:aaaa", ip_routines.MacToLinkLocalEui64("0002.0003.aaaa"))
        Assert.Equal("254.128.0.0.0.0.0.0.0.0.0.0.0.0.0.1", ip_routines.Create_ipv4_addtype_from_ipV6_add("FE80::1"))
    End Sub

    <Fact>
    Public Sub Ipv6Address_ShortFormsAndValidation()
        Assert.Equal("::1", New IPv6Address("0:0:0:0:0:0:0:1").ToString_Renamed())
        Assert.Equal("2001:db8:1:2:3:4:5:0", New IPv6Address("2001:db8:1:2:3:4:5:0").ToString_Renamed())
        Assert.Equal("2001:0db8:0000:0000:0000:0000:0000:0010", New IPv6Address("2001:db8::10/64").ToString_Renamed(True))
        Assert.False(IPv6Address.IsValidAddress("12345::1"))
        Assert.False(IPv6Address.IsValidAddress("1:2:3:4:5:6:7::8:9"))
    End Sub

    <Fact>
    Public Sub Ipv6Subnet_MasksAnyPrefixLength_AndCoversOnlyItsOwnAddresses()
        Dim host As New IPv6Address("2001:db8:0:1::99")
        Assert.Equal("0000:0000:0000:0000:0000:0000:0000:0000", New IPv6Mask(0).GetMaskedAddress(host).ToString_Renamed(True))
        Assert.Equal("2001:0db8:0000:0001:0000:0000:0000:0099", New IPv6Mask(128).GetMaskedAddress(host).ToString_Renamed(True))
        Dim subnet As IIPSubnet = New IPv6Subnet(New IPv6Address("2001:db8::"), New IPv6Mask(64))
        Assert.True(subnet.CoversAddress(New IPv6Address("2001:db8::1")))
        Assert.False(subnet.CoversAddress(host))
    End Sub

End Class
