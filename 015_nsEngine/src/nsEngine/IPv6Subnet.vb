' Pairs an IPv6 mask with the network address obtained by masking the given address, so subnets
' built from different hosts in one prefix hold the same address. Membership tests mask the
' candidate with the same mask and compare the bit strings from GetBinary. Ordering compares the
' address first and then the prefix length. TryParse turns "address/prefix" text into a subnet.
' Broadcast, first and last address throw NotImplementedException.
Namespace nsEngine
<Global.System.Runtime.InteropServices.ProgId("IPv6Subnet_NET.IPv6Subnet")> Public Class IPv6Subnet
    Implements IComparable
    Implements IIPSubnet

    Dim mAddress As IPv6Address
    Dim mMask As IPv6Mask

    Sub New(ByRef pAddress As IPv6Address, ByRef pMask As IPv6Mask)
        ' Or evaluates both tests; if either argument is Nothing, error 5 is raised and the fields
        ' stay unset.
        If pAddress Is Nothing Or pMask Is Nothing Then
            Err.Raise(5, "IPv6Subnet::Initialize()", "The given parameters were not valid.")
        Else

            ' The stored address is the masked one, not the caller's, so the digits after the
            ' prefix's last byte are zero.
            Me.mAddress = pMask.GetMaskedAddress(pAddress)
            Me.mMask = pMask

        End If
    End Sub


    ReadOnly Property Address() As IPv6Address
        Get
            Return Me.mAddress
        End Get
    End Property

    Private ReadOnly Property IIPSubnetAddress() As nsEngine.IIPAddress Implements nsEngine.IIPSubnet.Address
        Get
            Return Me.mAddress
        End Get
    End Property


    Private ReadOnly Property IIPSubnetBroadcastAddress() As nsEngine.IIPAddress Implements nsEngine.IIPSubnet.BroadcastAddress
        Get
            Throw New NotImplementedException("BroadcastAddress for an IPv6Subnet is unavailable.")
        End Get
    End Property

    Private ReadOnly Property IIPSubnetFirstAddress() As nsEngine.IIPAddress Implements nsEngine.IIPSubnet.FirstAddress
        Get
            Throw New NotImplementedException("FirstAddress for an IPv6Subnet is unavailable.")
        End Get
    End Property


    Private ReadOnly Property IIPSubnetLastAddress() As nsEngine.IIPAddress Implements nsEngine.IIPSubnet.LastAddress
        Get
            Throw New NotImplementedException("LastAddress for an IPv6Subnet is unavailable.")
        End Get
    End Property

    ReadOnly Property Mask() As IPv6Mask
        Get
            Return Me.mMask
        End Get
    End Property

    Private ReadOnly Property IIPSubnetMask() As IIPSubnetMask Implements IIPSubnet.Mask
        Get
            Return Me.mMask
        End Get
    End Property


    Private ReadOnly Property IIPSubnetPrefixLength() As Integer Implements IIPSubnet.PrefixLength
        Get
            Return Me.mMask.Slash
        End Get
    End Property


    ''' <summary>
    ''' Both sides are masked by the same mask, so equal bit strings mean the candidate's prefix
    ''' matches this subnet's stored address.
    ''' </summary>
    Private Function IIPSubnetCoversAddress(ByRef pAddress As IIPAddress) As Boolean Implements IIPSubnet.CoversAddress
        Dim baseAddress As String = Me.mAddress.GetBinary()
        Dim comparerAddress As String = Me.mMask.GetMaskedAddress(pAddress).GetBinary()

        If baseAddress = comparerAddress Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Compares the masked candidate's bits with this subnet's bits from index 0 upward, and
    ''' returns False at the first difference.
    ''' </summary>
    Friend Function CoversAddress(ByVal address As IPv6Address) As Boolean
        Dim maskedAddress As String = (Me.mMask.GetMaskedAddress(address)).GetBinary()
        Dim thisSubnetAddress As String = Me.mAddress.GetBinary()

        For i As Integer = 0 To Me.mMask.Slash()
            If thisSubnetAddress(i) <> maskedAddress(i) Then
                Return False
            End If
        Next

        Return True


    End Function

    Private Function IIPSubnetToString() As String Implements IIPSubnet.ToString_Renamed
        Return Me.mAddress.ToString_Renamed & "/" & CStr(Me.mMask.Slash)
    End Function

    ''' <summary>
    ''' Address order decides, and only equal addresses fall back to comparing prefix lengths.
    ''' DirectCast throws InvalidCastException when pObject is not an IIPSubnet.
    ''' </summary>
    Private Function IComparableCompareTo(ByVal pObject As System.Object) As Integer Implements System.IComparable.CompareTo
        Dim rhs As IIPSubnet = DirectCast(pObject, IIPSubnet)

        Dim compareResult As Integer = Me.mAddress.CompareTo(rhs.Address)

        If compareResult = 0 Then
            compareResult = Me.mMask.CompareTo(rhs.Mask)
        End If

        Return compareResult

    End Function

    Private Function CompareTo(ByRef pRhs As IIPSubnet) As Integer Implements IIPSubnet.CompareTo
        Return IComparableCompareTo(pRhs)
    End Function

    ''' <summary>
    ''' On any False return, result is left as the caller passed it. The prefix bounds here are 1
    ''' and 128, so "/0" is refused even though IPv6Mask accepts 0.
    ''' </summary>
    Public Shared Function TryParse(ByVal input As String, ByRef result As IPv6Subnet) As Boolean
        If Not String.IsNullOrEmpty(input) Then
            ' Split the input into address and prefix.
            Dim addrParts() As String = input.Split("/"c)
            ' Address and mask should be specified.
            If addrParts.Length <> 2 Then
                Return False
            End If
            ' Address should be valid IPv6.
            If Not IPv6Address.IsValidAddress(addrParts(0)) Then
                Return False
            End If
            ' Prefix should be an integer between 1 and 128.
            If Not Common.IsNumericRange(addrParts(1), 1, 128) Then
                Return False
            End If
            ' Initialize the result IPv6Subnet.
            result = New IPv6Subnet(New IPv6Address(addrParts(0)), New IPv6Mask(CInt(addrParts(1))))
            Return True
        Else
            Return False
        End If
    End Function


End Class
End Namespace
