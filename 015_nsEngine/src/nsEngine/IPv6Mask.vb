' Represents an IPv6 prefix length from 0 to 128 and applies it to addresses. GetMaskedAddress
' hands the address's full form to Return_IPv6_Subnet, which keeps the leading hex digits, masks
' the byte in which the prefix ends, and zero-fills the rest. The text is then wrapped in a new
' IPv6Address, which validates and compresses it again. Masks are ordered by prefix length alone.
#Region "---IMPORTS----------------------------------------------------"

Imports nsCommon

#End Region

Namespace nsEngine
''' <summary>
''' The ProgId attribute sets the COM programmatic identifier used when the class is exposed to COM.
''' </summary>
<Global.System.Runtime.InteropServices.ProgId("IPv6Mask_NET.IPv6Mask")> Public Class IPv6Mask
    Implements ICloneable
    Implements IComparable
    Implements IIPSubnetMask
    Implements IIPMask

    ''' <summary>
    ''' Prefix length in bits, fixed at construction; no member changes it afterwards.
    ''' </summary>
    Dim mMaskSlash As Integer

    Sub New(ByVal pMaskSlash As Integer)
        If IsValidMask(pMaskSlash) = True Then
            Me.mMaskSlash = pMaskSlash
        Else
            Err.Raise(5, "IPv6Mask::Initialize()", "Parameter pMaskSlash is not valid.")
        End If
    End Sub


#Region "---~~(ro)SLASH~~---------------------------------------------"

    ReadOnly Property Slash() As Integer
        Get
            Return mMaskSlash
        End Get
    End Property

    Private ReadOnly Property IIPSubnetMaskSlash() As Integer Implements IIPSubnetMask.Slash
        Get
            Return mMaskSlash
        End Get
    End Property

#End Region

#Region "---CREATION/VALIDATION---------------------------------------"

    ''' <summary>
    ''' This function determines whether a prefix length is a valid IPv6 subnet mask.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function IsValidMask(ByVal pMaskSlash As Integer) As Boolean

        ' Accepts 0 through 128 inclusive. Any other value makes the constructor raise error 5.
        If pMaskSlash < 0 Or pMaskSlash > 128 Then
            Return False
        End If

        Return True

    End Function

#End Region

#Region "---ICLONEABLE-------------------------------------------------"

    Public Function Clone() As IPv6Mask
        Return New IPv6Mask(Me.mMaskSlash)
    End Function

    Private Function IClone() As Object Implements System.ICloneable.Clone
        Return Me.Clone()
    End Function
#End Region

#Region "---ICOMPARABLE------------------------------------------------"

    ''' <summary>
    ''' Shorter prefixes sort first; for example, /48 against /64 returns -1.
    ''' </summary>
    Function CompareTo(ByRef pObject As IPv6Mask) As Integer

        If Me.mMaskSlash < pObject.Slash Then
            Return -1
        ElseIf Me.mMaskSlash > pObject.Slash Then
            Return 1
        Else
            Return 0
        End If

    End Function

    Private Function IComparableCompareTo(ByVal pObject As System.Object) As Integer Implements System.IComparable.CompareTo
        Return Me.CompareTo(pObject)
    End Function

    Private Function IIPMaskCompareTo(ByRef pRhs As IIPMask) As Integer Implements IIPMask.CompareTo

        Return Me.CompareTo(pRhs)

    End Function

#End Region

#Region "---CALCULATIONS----------------------------------------------"

    Public Function GetMaskedAddress(ByRef pAddressToMask As IPv6Address) As IPv6Address

        Dim maskedAddress As String = Me.Return_IPv6_Subnet(pAddressToMask, CStr(Me.mMaskSlash))

        Return New IPv6Address(maskedAddress)

    End Function

    Private Function IIPMaskGetMaskedAddress(ByRef pAddressToMask As IIPAddress) As IIPAddress Implements IIPMask.GetMaskedAddress
        Return Me.GetMaskedAddress(pAddressToMask)
    End Function

    Private Function IIPSubnetMaskGetMaskedAddress(ByRef pAddressToMask As IIPAddress) As IIPAddress Implements IIPSubnetMask.GetMaskedAddress
        Return Me.GetMaskedAddress(pAddressToMask)
    End Function
#End Region

#Region "---~~(ro)DECIMAL~~--------------------------------------------"

    Public Function ToDecimal() As Double
    End Function

    Private Function IIPMaskDecimal() As Double Implements IIPMask.ToDecimal
        Return Me.ToDecimal()
    End Function
    Private Function IIPSubnetMaskDecimal() As Double Implements IIPSubnetMask.ToDecimal
    End Function
#End Region

    ''' <summary>
    ''' Produces the slash form, for example "/64".
    ''' </summary>
    Public Function ToString_Renamed() As String
        Return "/" & CStr(Me.mMaskSlash)
    End Function

    Private Function IIPMaskToString() As String Implements IIPMask.ToString_Renamed
        Return Me.ToString_Renamed()
    End Function
    Private Function IIPSubnetMaskToString() As String Implements IIPSubnetMask.ToString_Renamed
        Return Me.ToString_Renamed()
    End Function

    ''' <summary>
    ''' Works on the 32 hex digits of the full address. n_octets is the number of bytes the prefix
    ''' touches, counting a partial byte. For example, /60 gives 7 whole bytes plus 4 bits, so
    ''' n_octets = 8 and n_subnet_also_hex = 2^(8-4) = 16. The byte's mask is then 256 - 16 = 240,
    ''' whose top four bits are set.
    ''' </summary>
    Private Function Return_IPv6_Subnet(ByRef pAddress As IPv6Address, ByRef submask As String) As String
        Dim return_string As String
        Dim hex_ip_to_bitwise As String
        Dim hex_sub_to_bitwise As String
        Dim hex_not_ip_to_bitwise As String
        Dim hex_subnet As String
        Dim bitwise_subnet As String
        Dim n_octets As Short
        Dim n_subnet_bit As Short
        Dim n_subnet_also_hex As Short
        Dim ip_hex As String
        n_octets = submask \ 8
        n_subnet_bit = submask Mod 8
        If n_subnet_bit = 0 Then
            n_subnet_also_hex = 0
        Else
            n_octets = n_octets + 1
            n_subnet_also_hex = Math.Pow(2, (8 - n_subnet_bit))
        End If
        ' Only a /0 prefix touches no bytes, and the result is all zeros.
        If n_octets = 0 Then
            Return Add_Colons_to_IPV6(New String("0"c, 32))
        End If
        hex_subnet = Replace(pAddress.ToString_Renamed(True), ":", "")
        ' Byte n of the address occupies hex characters 2n-1 and 2n; for /64 these are characters
        ' 15 and 16.
        ip_hex = Mid(hex_subnet, (n_octets * 2) - 1, 2)

        ' Each hex digit of that byte goes through CommonMath.hex_to_bin and is left-padded to
        ' four characters, giving an eight-character bit string.
        hex_ip_to_bitwise = Right("0000" & CommonMath.hex_to_bin(Left(ip_hex, 1)), 4) & Right("0000" & CommonMath.hex_to_bin(Right(ip_hex, 1)), 4)

        ' A prefix that ends on a byte boundary keeps the whole byte with the mask 0xFF; otherwise
        ' only the top bits given by 256 - n_subnet_also_hex are kept.
        If n_subnet_also_hex = 0 Then
            hex_sub_to_bitwise = CommonMath.dec_to_bin(&HFF)
            bitwise_subnet = CommonMath.New_BOOLEAN_AND(hex_ip_to_bitwise, hex_sub_to_bitwise, 8)
        Else
            hex_not_ip_to_bitwise = CommonMath.dec_to_bin(256 - n_subnet_also_hex)
            bitwise_subnet = CommonMath.New_BOOLEAN_AND(hex_ip_to_bitwise, hex_not_ip_to_bitwise, 8)
        End If
        ip_hex = Hex(CInt(bitwise_subnet))
        If Len(ip_hex) = 1 Then
            ip_hex = "0" & ip_hex
        End If
        ' Keeps the digits before the boundary byte, puts the masked byte in its place, and fills
        ' the remaining 32 - 2n digits with zeros. For /64 that is 14 kept digits, 2 masked digits
        ' and 16 zeros.
        hex_subnet = Left(hex_subnet, (n_octets * 2) - 2) & ip_hex & Right("00000000000000000000000000000000", Len(hex_subnet) - n_octets * 2)
        return_string = Add_Colons_to_IPV6(hex_subnet)
        Return return_string
    End Function
    ''' <summary>
    ''' Expects 32 hex digits. The loop takes nine four-character slices, the last one empty, each
    ''' followed by ":", so the text ends in "::". Left(..., Len - 2) removes both colons and leaves
    ''' eight groups.
    ''' </summary>
    Private Function Add_Colons_to_IPV6(ByRef ipadd As String) As String
        Dim n_octet As Integer
        Dim temp_string As String
        Dim return_string As String
        For n_octet = 0 To 32 Step 4
            temp_string = temp_string & Mid(ipadd, n_octet + 1, 4) & ":"
        Next
        return_string = Left(temp_string, Len(temp_string) - 2)
        Return return_string
    End Function
End Class
End Namespace
