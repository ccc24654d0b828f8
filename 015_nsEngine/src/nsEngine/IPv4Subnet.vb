' Represents an IPv4 network as a network address plus an IPv4Mask, and answers membership, range
' and ordering questions about it. Every constructor stores the address already ANDed with the
' mask, so the stored address is the network address with no host bits. Broadcast, first and last
' host addresses are worked out from the mask's numeric value on first request and then cached.
' This holds because the address and mask fields are set only in the constructors.
Imports Api

Namespace nsEngine
''' <summary>
''' This class represents an IPv4 network: an address masked by an IPv4Mask.
''' </summary>
<System.Runtime.InteropServices.ProgId("IPv4Subnet_NET.IPv4Subnet")> Public Class IPv4Subnet
 Implements IEquatable(Of IPv4Subnet), IComparable, IIPSubnet, Acl

    Private mAddress As IPv4Address
    Private mMask As IPv4Mask
    ''' <summary>
    ''' These three caches stay Nothing until the matching property getter first fills them.
    ''' </summary>
    Private mBroadcastAddress As IPv4Address
    Private mFirstAddress As IPv4Address
    Private mLastAddress As IPv4Address

#Region "Constructors"
    Public Sub New(ByVal address As IPv4Address, ByVal prefixLength As Integer)
        If address Is Nothing Then
            Throw New ArgumentNullException("address")
        End If
        ' The prefix is range-checked through its string form, so an ArgumentException is thrown
        ' before IPv4Mask would raise its own error.
        If Not Common.IsNumericRange(CStr(prefixLength), 0, 32) Then
            Throw New ArgumentException("Parameter 'prefixLength' must be greater than or equal to 0 and less than or equal to 32.")
        End If
        mMask = New IPv4Mask(prefixLength)
        mAddress = mMask.GetMaskedAddress(address)
    End Sub

    Public Sub New(ByVal address As String, ByVal prefixLength As Integer)
        ' Only the address is checked here; an out-of-range prefix is rejected by the IPv4Mask
        ' constructor, which raises error 5.
        If String.IsNullOrEmpty(address) OrElse Not IPv4Address.IsValidAddress(address) Then
            Throw New ArgumentException("Parameter 'address' is not a valid IPv4 address.")
        End If
        mMask = New IPv4Mask(prefixLength)
        mAddress = mMask.GetMaskedAddress(New IPv4Address(address))
    End Sub

    Public Sub New(ByRef pAddress As IPv4Address, ByRef pMask As IPv4Mask)
        ' Or evaluates both tests, which does no harm here since each is only a null check.
        If pAddress Is Nothing Or pMask Is Nothing Then
            Err.Raise(5, "IPv4Subnet::Initialize()", "The given parameters were not valid.")
        Else
            mAddress = pMask.GetMaskedAddress(pAddress)
            mMask = pMask
            mBroadcastAddress = Nothing
        End If
    End Sub
#End Region

#Region "Property definitions"
    Public ReadOnly Property Address() As IPv4Address
        Get
            Return mAddress
        End Get
    End Property
    Private ReadOnly Property IIPSubnet_Address() As IIPAddress Implements IIPSubnet.Address
        Get
            Return mAddress
        End Get
    End Property

    Private ReadOnly Property IIPSubnet_BroadcastAddress() As IIPAddress Implements IIPSubnet.BroadcastAddress
        Get
            If mBroadcastAddress Is Nothing Then
                Dim HostPart As Double = 4294967295.0 - mMask.ToDecimal()
                mBroadcastAddress = IPv4Address.DecimalToAddress(HostPart + mAddress.ToDecimal())
            End If
            Return mBroadcastAddress
        End Get
    End Property

    Private ReadOnly Property IIPSubnet_FirstAddress() As IIPAddress Implements IIPSubnet.FirstAddress
        Get
            If mFirstAddress Is Nothing Then
                mFirstAddress = IPv4Address.DecimalToAddress(mAddress.ToDecimal() + 1)
            End If
            Return mFirstAddress
        End Get
    End Property

    Private ReadOnly Property IIPSubnet_LastAddress() As IIPAddress Implements IIPSubnet.LastAddress
        Get
            If mLastAddress Is Nothing Then
                Dim HostPart As Double = 4294967295.0 - mMask.ToDecimal()
                mLastAddress = IPv4Address.DecimalToAddress(HostPart + mAddress.ToDecimal() - 1)
            End If
            Return mLastAddress
        End Get
    End Property

    Public ReadOnly Property Mask() As IPv4Mask
        Get
            Return mMask
        End Get
    End Property
    Private ReadOnly Property IIPSubnet_Mask() As IIPSubnetMask Implements IIPSubnet.Mask
        Get
            Return mMask
        End Get
    End Property

    Public ReadOnly Property PrefixLength() As Integer
        Get
            Return mMask.Slash
        End Get
    End Property
    Private ReadOnly Property IIPSubnet_PrefixLength() As Integer Implements IIPSubnet.PrefixLength
        Get
            Return mMask.Slash
        End Get
    End Property
#End Region

#Region "Methods"
    Public Function CoversAddress(ByVal address As IPv4Address) As Boolean
        Return mAddress.ToDecimal() = mMask.GetMaskedAddress(address).ToDecimal()
    End Function
    Private Function IIPSubnet_CoversAddress(ByRef pAddress As IIPAddress) As Boolean Implements IIPSubnet.CoversAddress
        If mAddress.ToDecimal() = mMask.GetMaskedAddress(pAddress).ToDecimal() Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IIPSubnet_ToString() As String Implements IIPSubnet.ToString_Renamed
        Return mAddress.ToString_Renamed() & "/" & mMask.Slash
    End Function
    Public Overrides Function ToString() As String
        Return IIPSubnet_ToString()
    End Function

    Private Function IComparable_CompareTo(ByVal pObject As Object) As Integer Implements IComparable.CompareTo
        Dim Result As Integer
        ' DirectCast throws InvalidCastException for objects that are not IIPSubnet. Ordering is
        ' by network address first, with the mask breaking ties.
        Dim Other As IIPSubnet = DirectCast(pObject, IIPSubnet)
        Result = mAddress.CompareTo(Other.Address)
        If Result = 0 Then
            Result = mMask.CompareTo(Other.Mask)
        End If
        Return Result
    End Function
    Private Function IIPSubnet_CompareTo(ByRef pRhs As IIPSubnet) As Integer Implements IIPSubnet.CompareTo
        Return IComparable_CompareTo(pRhs)
    End Function

#Region "Supporting the IEquatable interface"
    Public Overloads Function Equals(ByVal other As IPv4Subnet) As Boolean Implements IEquatable(Of IPv4Subnet).Equals
        ' Two subnets are equal when both the stored network address and the mask are equal.
        Return Address.Equals(other.Address) AndAlso Mask.Equals(other.Mask)
    End Function
    Public Overloads Overrides Function Equals(ByVal other As Object) As Boolean
        If other Is Nothing Then Return False
        Dim subnet As IPv4Subnet = TryCast(other, IPv4Subnet)
        If (subnet Is Nothing) Then Return False
        Return Me.Equals(subnet)
    End Function
    Public Overrides Function GetHashCode() As Integer
        ' Combines the address and mask hashes with Xor, using the same two fields that Equals
        ' compares.
        Return Address.GetHashCode() Xor Mask.GetHashCode()
    End Function
#End Region

#End Region

End Class
End Namespace
