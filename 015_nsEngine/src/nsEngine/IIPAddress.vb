Namespace nsEngine
''' <summary>
''' An IPv4 or IPv6 address (IPv4Address, IPv6Address).
''' </summary>
Public Interface IIPAddress
    Function CompareTo(ByRef pRhs As IIPAddress) As Integer
    Function ToDecimal() As Double
    Function ToString_Renamed() As String
End Interface

''' <summary>
''' A network or wildcard mask (IPv4Mask, IPv4Wildcard, IPv6Mask).
''' </summary>
Public Interface IIPMask
    Function CompareTo(ByRef pRhs As IIPMask) As Integer
    Function GetMaskedAddress(ByRef pAddressToMask As IIPAddress) As IIPAddress
    Function ToDecimal() As Double
    Function ToString_Renamed() As String
End Interface

''' <summary>
''' A prefix mask that a subnet is made of (IPv4Mask, IPv6Mask).
''' </summary>
Public Interface IIPSubnetMask
    ReadOnly Property Slash() As Integer
    Function GetMaskedAddress(ByRef pAddressToMask As IIPAddress) As IIPAddress
    Function ToDecimal() As Double
    Function ToString_Renamed() As String
End Interface

''' <summary>
''' A network: an address masked by a prefix (IPv4Subnet, IPv6Subnet).
''' </summary>
Public Interface IIPSubnet
    ReadOnly Property Address() As IIPAddress
    ReadOnly Property BroadcastAddress() As IIPAddress
    ReadOnly Property FirstAddress() As IIPAddress
    ReadOnly Property LastAddress() As IIPAddress
    ReadOnly Property Mask() As IIPSubnetMask
    ReadOnly Property PrefixLength() As Integer
    Function CoversAddress(ByRef pAddress As IIPAddress) As Boolean
    Function CompareTo(ByRef pRhs As IIPSubnet) As Integer
    Function ToString_Renamed() As String
End Interface
End Namespace
